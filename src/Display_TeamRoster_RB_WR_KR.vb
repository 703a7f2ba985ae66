' Builds the running back, receiver and kick returner roster tables as bordered WPF grids, and
' handles clicks that step per-game counts up or down. Each roster function sizes a grid, calls
' GetRosterPlayers to set the sorted order, and writes a header on row 0. It then walks glSortNo
' from index 1 and adds one cell per column for each player read from glPlayersDB. Some cells are
' passed the player's database index as text and a nonzero DeleteFormat code. The click handlers
' read an index back from the sender's Tag, move a count between 0 and its base value, and redraw
' the text in the roster's format.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Partial Module Display_TeamRoster
	''' <summary>
	''' When fOutRun() is true, inside and outside ratings sit at grid columns 12 and 13 and every
	''' later column moves right by two; ofset applies that shift to the widths and rplmath applies
	''' it to the cells.
	''' </summary>
	Public Function RosterRB() As Border
		Dim bdr As Border = GetRosterBorder()
		Dim gr As Grid = GetRosterGrid(5)
		Dim ofset As Integer = 0
		If fOutRun() Then ofset = 2
		' Widths are fractions of one 28th of glSeasonW's width. With ActualWidth 1400 the unit is
		' 50, so the three PCR sub-columns get 20, 10 and 20.
		gr.ColumnDefinitions(16 + ofset).Width = New GridLength((glSeasonW.ActualWidth / 28) * 0.4)
		gr.ColumnDefinitions(17 + ofset).Width = New GridLength((glSeasonW.ActualWidth / 28) * 0.2)
		gr.ColumnDefinitions(18 + ofset).Width = New GridLength((glSeasonW.ActualWidth / 28) * 0.4)

		' Columns 9 to 11 hold the run rating, its '*' mark and its TD letter, so the rating
		' column is the widest at 0.6 of a unit.
		gr.ColumnDefinitions(9).Width = New GridLength((glSeasonW.ActualWidth / 28) * 0.6)
		gr.ColumnDefinitions(10).Width = New GridLength((glSeasonW.ActualWidth / 28) * 0.2)
		gr.ColumnDefinitions(11).Width = New GridLength((glSeasonW.ActualWidth / 28) * 0.2)

		gr.ColumnDefinitions(19 + ofset).Width = New GridLength((glSeasonW.ActualWidth / 28) * 0.6)
		gr.ColumnDefinitions(20 + ofset).Width = New GridLength((glSeasonW.ActualWidth / 28) * 0.4)
		gr.RowDefinitions.Add(New RowDefinition)
		bdr.Child = gr
		' GetRosterPlayers runs before the loops because the rows are read from glSortNo and
		' glPlayersDB after it.
		GetRosterPlayers(2)
		' Splitting on '*' leaves empty titles under the multi-column headings. The outrun version
		' inserts IN and OUT at indices 12 and 13.
		Dim s As String() = Split("AGE*INJ*IN*OUT*PV*RUNNING BACKS*POS*RPG*FUM*RAT***LGR*WH*CPG*PRR*PCR***YDS**LGR*F*%*Y*Fum", "*")
		If fOutRun() Then s = Split("AGE*INJ*IN*OUT*PV*RUNNING BACKS*POS*RPG*FUM*RAT***IN*OUT*LGR*WH*CPG*PRR*PCR***YDS**LGR*F*%*Y*Fum", "*")

		For i As Integer = 0 To UBound(s)
			Dim sFmt As String = "CBU"
			Dim span As Integer = 1
			' Spans must match the blank titles. RAT covers 9 to 11, PCR covers three columns from
			' 16 (18 with outrun), and YDS covers two columns from 19 (21 with outrun).
			If fOutRun() = False Then
				Select Case i
					Case 5
						sFmt = "LBU"
					Case 9, 16
						span = 3
					Case 19
						span = 2
				End Select
			Else
				Select Case i
					Case 5
						sFmt = "LBU"
					Case 9, 18
						span = 3
					Case 21
						span = 2
				End Select
			End If
			AddGridTB(gr, s(i), New SolidColorBrush(glSkin.high), 0, i, sFmt, 16, 1, span)
		Next
		' Row 0 is the header, so the player at sort position RPlayer goes on grid row RPlayer,
		' and index 0 of glSortNo is not read.
		For RPlayer As Integer = 1 To UBound(glSortNo)
			gr.RowDefinitions.Add(New RowDefinition)
			With glPlayersDB(glSortNo(RPlayer))
				' Inactive players use the skin's Disable colour and never get the reduced-count
				' highlight, since both bRed tests also require fInact to be False.
				Dim fInact As Boolean = fInactive(.GIn, .GOut)
				Dim sSun As String = ""
				' A '+' after the name marks an existing photo. The file name joins trimmed cName
				' and sName with '_' and drops dots, so 'A.' and 'B' look for 'A_B.jpg'.
				If File.Exists(glGraphicsPath + "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(.cName) + "_" + Trim(.sName), ".", "") & ".jpg") Then sSun = "+"
				Dim fBrush As Brush = New SolidColorBrush(glSkin.Fore)
				If fInact Then fBrush = New SolidColorBrush(glSkin.Disable)
				' Column 25 is the last shared column; 26 and 27 are only reached with fOutRun().
				Dim iTo As Integer = 25
				If fOutRun() Then iTo = 27
				For fCol As Integer = 0 To iTo
					Dim DeleteFormat As Integer = 0
					Dim sFmt As String = ""
					Dim sT As String = "   "
					Dim sAlign As String = "C"
					Dim bRed As Boolean = False
					Select Case fCol
						Case 0 'Age
							If .Age > 0 Then sT = Format(.Age)
						Case 1 'Injured
							If .InjRat > 0 Then sT = Format(.InjRat)
							sFmt = Format(glSortNo(RPlayer))
							DeleteFormat = 666
						Case 2
							If .GIn > 0 Then sT = Format(.GIn)
						Case 3
							If .GOut > 0 Then sT = Format(.GOut)
						Case 4
							sT = Format(.PV)
						Case 5
							sAlign = "L"
							sFmt = Format(glSortNo(RPlayer))
							DeleteFormat = 3
							sT = Trim(.cName) + " " + Trim(.sName) + fGetPYear(.UID, mDraft) + sSun
						Case 6 'Pos
							sT = fGetPosShort(.RB.Pos, .Team)
							' When no short position is found, two RealStatsT entries are shown
							' together instead.
							If sT = "" Then sT = .RealStatsT(12) + .RealStatsT(17)
						Case 7 'RB RPG 
							sT = Format(.RB.RPG)
							' With RPGAdd set the value reads as a range, so RPG 5 gives '4-5'.
							' RPGS appends 's', and only counts without that suffix get the index
							' and code 4.
							If .RB.RPGAdd = 1 Then sT = Format(.RB.RPG - 1) + "-" + sT
							If .RB.RPGS = 1 Then
								sT += "s"
							Else
								sFmt = Format(glSortNo(RPlayer))
								DeleteFormat = 4
							End If
							If .RB.RPG < .RB.BaseRPG And fInact = False Then bRed = True
							' A plain zero count is blanked, but '0s' and ranges stay.
							If sT = "0" Then sT = ""
						Case 8 'RB Fum
							sT = Format(.RB.FumbRat)
							If .RB.Fumble = -1 Or fGetPosShort(.RB.Pos, .Team) = "" Then sT = ""
						Case 9 'RB Run ratings
							If .RB.RPG > 0 Then
								If (glGlobal.Drafting And glGlobal.SingleTeamDoing <> 1) Then
									' While drafting, and unless SingleTeamDoing is 1, the base
									' rating is shown unconverted. '###.0' gives one decimal and
									' no leading zero, so 12.34 shows as '12.3' and 0.5 as '.5'.
									sT = Format(.RB.BaseRat, "###.0")
								Else
									sT = Format(fGetRun(.RB.BaseRat, glGlobal.Team), "###.0")
								End If
								sAlign = "R"
							End If
						Case 10
							If .RB.RPG > 0 Then
								If .RB.RatA = 1 Then sT = "*"
								sAlign = "L"
							End If
						Case 11
							If .RB.RPG > 0 Then
								If .RB.RatTD = 1 Then
									sT = "a+"
								Else
									' RatTD 1 is shown as 'a+'. Other values map through Chr with
									' offset 63, so 2 gives 'a' and 3 gives 'b'.
									sT = LCase(Chr(.RB.RatTD + 63))
								End If
								sAlign = "L"
							End If
						Case 12
							If .RB.RPG > 0 Then
								sT = Format(.RB.LGR)
								If .RB.LGRD = 1 Then sT += "db"
							End If
						Case 13
							' The offset here is 64, so WH 1 gives 'a'.
							If .RB.RPG > 0 Then sT = LCase(Chr(.RB.WH + 64))
						Case 14
							If .Rec.CPG > 0 Then
								sT = Format(.Rec.CPG)
								If .Rec.CPGAdd = 1 Then sT = Format(.Rec.CPG - 1) + "-" + sT
								If .Rec.CPGS = 1 Then sT += "s"
								If .Rec.CPG < .Rec.BaseCPG And fInact = False Then bRed = True
							End If
							' The index and code 5 are set whenever CPGS isn't 1, even when CPG is
							' 0 and the cell stays blank.
							If .Rec.CPGS <> 1 Then
								sFmt = Format(glSortNo(RPlayer))
								DeleteFormat = 5
							End If
						Case 15 'catching
							If .Rec.CPG > 0 Then sT = LCase(Chr(.Rec.PRR + 64)) 'PRR
						Case 16 'catching
							If .Rec.CPG > 0 Then sT = Format(.Rec.PCRS)
						Case 17 'catching
							If .Rec.CPG > 0 Then sT = "/"
						Case 18 'catching
							If .Rec.CPG > 0 Then sT = Format(.Rec.PCRL)

						Case 19 'catching
							If .Rec.CPG > 0 Then
								sT = Format(.Rec.Yds(1))
								' Yards show as a range only when the bounds differ by more than
								' one: 3 and 7 give '3-7', while 3 and 4 give just '4'.
								If .Rec.Yds(1) - .Rec.Yds(0) > 1 Then sT = Format(.Rec.Yds(0)) + "-" + sT
							End If
							sAlign = "R"
						Case 20
							If .Rec.CPG > 0 Then sT = fGetYdsPM(.Rec.YDSPM)
							sAlign = "L"
						Case 21
							If .Rec.CPG > 0 Then sT = Format(.Rec.LGR)
						Case 22
							sT = Format(.RB.OptionF)
							If .RB.OptionF = 0 Then sT = "-"
						Case 23
							If .RB.OptionF > 0 Then
								sT = Format(.RB.OptionP)
							Else
								sT = ""
							End If
						Case 24
							' OptionY 3 gives 'C'.
							If .RB.OptionY > 0 Then sT = Chr(64 + .RB.OptionY)
						Case 25
							' A negative Fumble shows 'N/A', while column 8 blanks the fumble
							' rating for -1.
							If .RB.Fumble < 0 Then
								sT = "N/A"
							Else
								sT = Format(.RB.Fumble)
							End If
							sFmt = Format(glSortNo(RPlayer))
							DeleteFormat = 14
						Case 26 ''Inside RB Rating
							' These two columns fill only with fOutRun(). Unlike column 9 they
							' show whole numbers and test only Drafting.
							If .RB.RPG > 0 And fOutRun() Then
								If glGlobal.Drafting Then
									sT = Format(.RB.BaseRatI)
								Else
									sT = Format(fGetRun(.RB.BaseRatI, glGlobal.Team))
								End If
							End If
							sFmt = Format(glSortNo(RPlayer))
							DeleteFormat = 12
						Case 27 ''Outside RB Rating
							If .RB.RPG > 0 And fOutRun() Then
								If glGlobal.Drafting Then
									sT = Format(.RB.BaseRatO)
								Else
									sT = Format(fGetRun(.RB.BaseRatO, glGlobal.Team))
								End If
							End If
							sFmt = Format(glSortNo(RPlayer))
							DeleteFormat = 13
					End Select
					' rplmath turns the loop's column into the grid column. With fOutRun(),
					' columns above 11 move right by two, and 26 and 27 fill the gap at 12 and 13.
					' So column 19 (yards) lands on grid column 21, under its header.
					Dim rplcol As Integer = RPlayer
					Dim rplmath As Integer = fCol
					If fCol > 11 And fOutRun() Then rplmath = rplmath + 2
					If fCol = 26 Then rplmath = 12
					If fCol = 27 Then rplmath = 13
					' Only the cell whose reduced value set bRed is drawn in the highlight colour.
					' TeamFromGame always wins. The Drafting step that follows maps 0 to 0, so a
					' game team gets no editable cells.
					If glGlobal.TeamFromGame = True Then DeleteFormat = 0

					' While drafting, only the name cell keeps a code, recoded from 3 to 999;
					' every other code becomes 0.
					If glGlobal.Drafting Then
						If DeleteFormat = 3 Then
							DeleteFormat = 999
						Else
							DeleteFormat = 0
						End If
					End If
					AddGridTB(gr, sT, If(bRed, New SolidColorBrush(glSkin.high), fBrush), rplcol, rplmath, sAlign, 16, 1, 1, sFmt, "", DeleteFormat)
				Next
			End With
		Next

		Return bdr
	End Function
	''' <summary>
	''' The receiver table has no outrun shift, so loop column and grid column are the same. Here pT
	''' holds the cell text and sT the player index, the reverse of RosterRB's naming.
	''' </summary>
	Public Function RosterWR() As Border
		Dim bdr As Border = GetRosterBorder()
		Dim gr As Grid = GetRosterGrid(3)
		' Columns 9 to 11 are the PCRS, '/' and PCRL cells (0.4, 0.2, 0.4 of a unit), and 12 to 13
		' are the yards cells.
		gr.ColumnDefinitions(9).Width = New GridLength((glSeasonW.ActualWidth / 28) * 0.4)
		gr.ColumnDefinitions(10).Width = New GridLength((glSeasonW.ActualWidth / 28) * 0.2)
		gr.ColumnDefinitions(11).Width = New GridLength((glSeasonW.ActualWidth / 28) * 0.4)
		gr.ColumnDefinitions(12).Width = New GridLength((glSeasonW.ActualWidth / 28) * 0.6)
		gr.ColumnDefinitions(13).Width = New GridLength((glSeasonW.ActualWidth / 28) * 0.4)
		gr.RowDefinitions.Add(New RowDefinition)
		bdr.Child = gr
		GetRosterPlayers(3)
		' PCR at index 9 spans three columns and YDS at 12 spans two, matching the blank titles
		' after them.
		Dim s As String() = Split("AGE*INJ*IN*OUT*PV*RECEIVERS*POS*CPG*PRR*PCR***YDS**LGR*EAR*RZ*F*%*Y", "*")

		For i As Integer = 0 To UBound(s)
			Dim sFmt As String = "CBU"
			Dim span As Integer = 1
			Select Case i
				Case 5
					sFmt = "LBU"
				Case 9
					span = 3
				Case 12
					span = 2
			End Select
			AddGridTB(gr, s(i), New SolidColorBrush(glSkin.high), 0, i, sFmt, 16, 1, span)
		Next
		For RPlayer As Integer = 1 To UBound(glSortNo)
			gr.RowDefinitions.Add(New RowDefinition)
			With glPlayersDB(glSortNo(RPlayer))
				Dim fInact As Boolean = fInactive(.GIn, .GOut)
				Dim sSun As String = ""
				If File.Exists(glGraphicsPath + "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(.cName) + "_" + Trim(.sName), ".", "") & ".jpg") Then sSun = "+"
				Dim fBrush As Brush = New SolidColorBrush(glSkin.Fore)
				If fInact Then fBrush = New SolidColorBrush(glSkin.Disable)
				For fCol As Integer = 0 To 19
					Dim DeleteFormat As Integer = 0
					Dim sT As String = ""
					Dim pT As String = ""
					Dim sAlign As String = "C"
					Dim bRed As Boolean = False
					Select Case fCol
						Case 0 'Age
							If .Age > 0 Then pT = Format(.Age)
						Case 1 'Injured
							If .InjRat > 0 Then pT = Format(.InjRat)
							sT = Format(glSortNo(RPlayer))
							DeleteFormat = 666
						Case 2
							If .GIn > 0 Then pT = Format(.GIn)
						Case 3
							If .GOut > 0 Then pT = Format(.GOut)
						Case 4
							pT = Format(.PV)
						Case 5
							sAlign = "L"
							sT = Format(glSortNo(RPlayer))
							DeleteFormat = 3
							pT = Trim(.cName) + " " + Trim(.sName) + fGetPYear(.UID, mDraft) + sSun
						Case 6 'Pos
							pT = fGetPosShort(.Rec.Pos, .Team)
						Case 7 'catching
							If .Rec.CPG > 0 Then
								pT = Format(.Rec.CPG)
								If .Rec.CPGAdd = 1 Then pT = Format(.Rec.CPG - 1) + "-" + pT
								If .Rec.CPGS = 1 Then pT += "s"
								If .Rec.CPG < .Rec.BaseCPG And fInact = False Then bRed = True
							End If
							If .Rec.CPGS <> 1 Then
								sT = Format(glSortNo(RPlayer))
								DeleteFormat = 5
							End If
						Case 8 'catching
							If .Rec.CPG > 0 Then pT = LCase(Chr(.Rec.PRR + 64)) 'PRR
						Case 9 'catching
							If .Rec.CPG > 0 Then pT = Format(.Rec.PCRS)
						Case 10 'catching
							If .Rec.CPG > 0 Then pT = "/"
						Case 11 'catching
							If .Rec.CPG > 0 Then pT = Format(.Rec.PCRL)

						Case 12 'catching
							If .Rec.CPG > 0 Then
								pT = Format(.Rec.Yds(1))
								If .Rec.Yds(1) - .Rec.Yds(0) > 1 Then pT = Format(.Rec.Yds(0)) + "-" + pT
							End If
							sAlign = "R"
						Case 13
							If .Rec.CPG > 0 Then pT = fGetYdsPM(.Rec.YDSPM)
							sAlign = "L"
						Case 14
							If .Rec.CPG > 0 Then pT = Format(.Rec.LGR)
						Case 15
							If .Rec.EARFreq > 0 Then
								' EARRat picks a letter from 'abcde' (2 gives 'b'), EARPlus adds
								' '-' or '+', and the frequency goes first. So EARFreq 4, EARRat 2
								' and EARPlus 1 show '4b+'.
								pT = Mid("abcde", .Rec.EARRat, 1)
								If .Rec.EARPlus = -1 Then pT += "-"
								If .Rec.EARPlus = 1 Then pT += "+"
								pT = Format(.Rec.EARFreq) + pT
							End If
						Case 16
							If .Rec.RZRat > 0 Then
								' RZPlus 1 or 2 appends one or two '+' signs.
								pT = Format(.Rec.RZRat)
								If .Rec.RZPlus = 1 Then pT += "+"
								If .Rec.RZPlus = 2 Then pT += "++"
							End If
						Case 17
							pT = Format(.RB.OptionF)
							If .RB.OptionF = 0 Then pT = "-"
						Case 18
							If .RB.OptionF > 0 Then
								pT = Format(.RB.OptionP)
							Else
								pT = ""
							End If
						Case 19
							If .RB.OptionY > 0 Then pT = Chr(64 + .RB.OptionY)
					End Select
					Dim rplcol As Integer = RPlayer
					' The code order matches RosterRB: a game team clears every code, then
					' drafting keeps only the name cell as 999.
					If glGlobal.TeamFromGame = True Then DeleteFormat = 0
					If glGlobal.Drafting Then
						If DeleteFormat = 3 Then
							DeleteFormat = 999
						Else
							DeleteFormat = 0
						End If
					End If
					AddGridTB(gr, pT, If(bRed, New SolidColorBrush(glSkin.high), fBrush), RPlayer, fCol, sAlign, 16, 1, 1, sT, "", DeleteFormat)
				Next
			End With
		Next
		Return bdr
	End Function
	''' <summary>
	''' The kick returner table uses ten fixed columns with no width changes.
	''' </summary>
	Public Function RosterKR() As Border
		Dim bdr As Border = GetRosterBorder()
		Dim gr As Grid = GetRosterGrid(0)
		gr.RowDefinitions.Add(New RowDefinition)
		bdr.Child = gr
		GetRosterPlayers(4)
		Dim s As String() = Split("AGE*INJ*IN*OUT*PV*KICK RETURNERS*ATT*RAT*TD*LGR", "*")

		For i As Integer = 0 To UBound(s)
			Dim sFmt As String = "CBU"
			If i = 5 Then sFmt = "LBU"
			AddGridTB(gr, s(i), New SolidColorBrush(glSkin.high), 0, i, sFmt, 16, 1, 1)
		Next

		For RPlayer As Integer = 1 To UBound(glSortNo)
			gr.RowDefinitions.Add(New RowDefinition)
			With glPlayersDB(glSortNo(RPlayer))
				Dim fInact As Boolean = fInactive(.GIn, .GOut)
				Dim sSun As String = ""
				If File.Exists(glGraphicsPath + "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(.cName) + "_" + Trim(.sName), ".", "") & ".jpg") Then sSun = "+"

				Dim fBrush As Brush = New SolidColorBrush(glSkin.Fore)
				If fInact Then fBrush = New SolidColorBrush(glSkin.Disable)

				For fCol As Integer = 0 To 9
					Dim DeleteFormat As Integer = 0
					Dim sT As String = ""
					Dim pT As String = ""
					Dim sAlign As String = "C"
					Dim bRed As Boolean = False
					Select Case fCol
						Case 0 'Age
							If .Age > 0 Then pT = Format(.Age)
						Case 1 'Injured
							If .InjRat > 0 Then pT = Format(.InjRat)
							sT = Format(glSortNo(RPlayer))
							DeleteFormat = 666
						Case 2
							If .GIn > 0 Then pT = Format(.GIn)
						Case 3
							If .GOut > 0 Then pT = Format(.GOut)
						Case 4
							pT = Format(.PV)
						Case 5
							sAlign = "L"
							sT = Format(glSortNo(RPlayer))
							DeleteFormat = 3
							pT = Trim(.cName) + " " + Trim(.sName) + fGetPYear(.UID, mDraft) + sSun
						Case 6
							pT = Format(.KR.KR_Att)
							' Attempts below the base are highlighted. The cell gets the index and
							' code 10 only when the base count is above zero.
							If .KR.KR_Att < .KR.BaseKR_Att And fInact = False Then bRed = True
							If .KR.BaseKR_Att > 0 Then
								sT = Format(glSortNo(RPlayer))
								DeleteFormat = 10
							End If
						Case 7
							pT = Format(.KR.Rat)
						Case 8
							' TD 2 shows as '1-2'.
							If .KR.TD > 0 Then pT = "1-" + Format(.KR.TD)
						Case 9
							pT = Format(.KR.LGR)
							If .KR.LGRD = 1 Then pT += "db"
					End Select

					Dim rplcol As Integer = RPlayer
					' Here TeamFromGame is applied after the drafting recode, so it still clears
					' the 999 the name cell would get. The result matches the other two rosters.
					If glGlobal.Drafting Then
						If DeleteFormat = 3 Then
							DeleteFormat = 999
						Else
							DeleteFormat = 0
						End If
					End If
					If glGlobal.TeamFromGame = True Then DeleteFormat = 0
					AddGridTB(gr, pT, If(bRed, New SolidColorBrush(glSkin.high), fBrush), RPlayer, fCol, sAlign, 16, 1, 1, sT, "", DeleteFormat)
				Next
			End With
		Next
		Return bdr
	End Function
	''' <summary>
	''' Right-click raises Rec.CPG by one, up to BaseCPG. Any other click lowers it by one, down to
	''' 0. The text is then rebuilt in the same form as the roster cell. e.RightButton converts to
	''' True only when that button is Pressed.
	''' </summary>
	Public Sub RBCPG_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
		' Marking the event handled stops it routing further up the element tree.
		e.Handled = True
		' Tag holds the glPlayersDB index as text. Val returns 0 for text that isn't numeric.
		Dim RPlayer As Integer = Val(CType(sender, FrameworkElement).Tag)
		Dim tb As TextBlock = CType(sender, TextBlock)
		Dim fBr As Boolean = e.RightButton
		With glPlayersDB(RPlayer).Rec
			If fBr Then
				If .CPG < .BaseCPG Then .CPG += 1
			Else
				If .CPG > 0 Then .CPG -= 1
			End If

			Dim sT As String = "   "
			If .CPG > 0 Then
				sT = Format(.CPG)
				If .CPGAdd = 1 Then sT = Format(.CPG - 1) + "-" + sT
				If .CPGS = 1 Then sT += "s"
			End If
			tb.Text = sT
			' Colours come from glGlobal's brushes rather than the skin, and the highlight shows
			' while CPG is below BaseCPG.
			tb.Foreground = glGlobal.fBrush
			If .CPG < .BaseCPG Then tb.Foreground = glGlobal.hbrush
		End With
	End Sub
	''' <summary>
	''' The same step rule applies to the kicker's FG_Att, between 0 and BaseFG_Att. The text is the
	''' bare count, or three spaces once it reaches 0.
	''' </summary>
	Public Sub KFG_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
		e.Handled = True
		Dim RPlayer As Integer = Val(CType(sender, FrameworkElement).Tag)
		Dim tb As TextBlock = CType(sender, TextBlock)
		Dim fBr As Boolean = e.RightButton
		With glPlayersDB(RPlayer).K
			If fBr Then
				If .FG_Att < .BaseFG_Att Then .FG_Att += 1
			Else
				If .FG_Att > 0 Then .FG_Att -= 1
			End If
			Dim sT As String = "   "
			If .FG_Att > 0 Then
				sT = Format(.FG_Att)
			End If
			tb.Text = sT
			tb.Foreground = glGlobal.fBrush
			If .FG_Att < .BaseFG_Att Then tb.Foreground = glGlobal.hbrush
		End With
	End Sub
End Module
