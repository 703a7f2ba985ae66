' Builds the season window's standings view. DisplayStandings sets the title and menu, clears the
' stack panel, then adds one bordered grid per table through ShowStandings, which hands off to
' ShowStandingsReal when the real-stats flag is set. Each table takes its row order from glLS or
' glLSC, its numbers from glStandingsDB, glStandingsConfDB or glTeamDB, and optional note rows
' from glLSM or glLSMC. Both click handlers change the flag or the chosen index and then redraw
' from scratch, so the panel must be cleared before any table is added.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Display_Standings

    ''' <summary>
    ''' Index picks the view. In college mode it is a zero-based conference offset, so Index 0 shows
    ''' glConfDB(1). Otherwise 0 means division standings and 1 means wild card standings. Calling
    ''' with no argument draws the first view.
    ''' </summary>
    Public Sub DisplayStandings(Optional Index As Integer = 0)
        If glUserOpt.College Then
            glSeasonW.lblstandingsName.Content = glGlobal.Year & " " & glConfDB(Index + 1).Name & " Standings"
        ElseIf Index = 0 Then
            glSeasonW.lblstandingsName.Content = glGlobal.Year & " Standings"
        Else
            glSeasonW.lblstandingsName.Content = glGlobal.Year & " Wild Card Standings"
        End If
        glSeasonW.lblstandingsName.FontSize = GetFontSize(20, False)

        SetHeader(glSeasonW.bdrstandings, True, glSeasonW.imgstandingsLogo)
        glSeasonW.imgstandingsLogo.Tag = "070207"
        glSeasonW.imgstandingsLogo.Cursor = Input.Cursors.Hand
        ShowStandingsMenu(Index)

        ' Clearing here is what gives each redraw a fresh start, because ShowStandings and
        ' ShowStandingsReal only append borders to this panel.
        With glSeasonW.stk_standings
            .Children.Clear()
            .Background = Brushes.Transparent

        End With

        ' College mode draws at most two tables for one conference. The conference-games-only
        ' table comes first, and only when Playoff_Stadium is zero or more; the all-games table
        ' follows. Index + 1 turns the zero-based menu index into the one-based glConfDB index.
        ' ShowStandings replaces the division argument with its own scan of all divisions.
        If glUserOpt.College Then
            If glSeasonOpt.Playoff_Stadium >= 0 Then
                ShowStandings(Index + 1, Index + 1, True)
            End If

            ShowStandings(Index + 1, Index + 1)
        Else
            ' The wild card view draws its own content, so the division loop below is skipped.
            If Index = 1 Then

                ShowWildCardStandings()
                Return
            End If

            ' Both tables are scanned from 1, so element 0 is never drawn. Grids come out
            ' conference by conference, one per division whose Conf matches, in glDivDB order
            ' within each conference.
            For i = 1 To glConfDB.Count - 1
                For j = 1 To glDivDB.Count - 1
                    If glDivDB(j).Conf = i Then ShowStandings(j, i)
                Next
            Next
        End If

    End Sub
    Sub RealStatsSched_Click(sender As Object, e As Windows.RoutedEventArgs)
        e.Handled = True
        ' Flipping the flag and redrawing switches every table between ShowStandings and
        ' ShowStandingsReal. The redraw uses the default index 0, so the view returns to the first
        ' menu entry.
        glGlobalOpt.ShowRealStatsSchedule = Not glGlobalOpt.ShowRealStatsSchedule
        DisplayStandings()
    End Sub
    Sub StandingsMenu_Click(sender As Object, e As Input.MouseButtonEventArgs)
        e.Handled = True
        ' The menu item's Tag holds the index as text. Val reads its leading number and gives 0
        ' for a non-numeric tag, which falls back to the first view.
        Dim Index As Integer = Val(CType(sender, FrameworkElement).Tag)
        DisplayStandings(Index)
    End Sub

    ''' <summary>
    ''' Draws one bordered grid for division iDiv in pro mode, or for every division of conference
    ''' iConf in college mode. CollConf swaps glLS, glStandingsDB and glLSM for the conference-games
    ''' data glLSC, glStandingsConfDB and glLSMC.
    ''' </summary>
    Sub ShowStandings(iDiv As Integer, iConf As Integer, Optional CollConf As Boolean = False)
        If glGlobalOpt.ShowRealStatsSchedule Then
            ShowStandingsReal(iDiv, iConf)
            Return
        End If
        Dim bdr As New Border
        bdr.Background = New SolidColorBrush(glSkin.Back_D)
        bdr.BorderBrush = New SolidColorBrush(glSkin.Back_VD)
        bdr.CornerRadius = New CornerRadius(GetThickness(2))
        bdr.Margin = New Thickness(3)
        bdr.HorizontalAlignment = Windows.HorizontalAlignment.Center
        Dim gdMain As New Grid
        bdr.Child = gdMain
        SetGrid(gdMain, 1, 12, glSeasonW.ActualHeight / 40, "511111122222")
        gdMain.HorizontalAlignment = Windows.HorizontalAlignment.Center

        ' Column 0 holds the team name and gets a twelfth of the window width, columns 1 to 7 get
        ' a twenty-fifth and columns 8 to 11 a twentieth. In a 1200-pixel-wide window that gives
        ' 100, 48 and 60 pixels.
        For x = 0 To 11
            Select Case x
                Case 0
                    gdMain.ColumnDefinitions(x).Width = New GridLength(glSeasonW.ActualWidth / 12)
                Case 1 To 7
                    gdMain.ColumnDefinitions(x).Width = New GridLength(glSeasonW.ActualWidth / 25)
                Case Else
                    gdMain.ColumnDefinitions(x).Width = New GridLength(glSeasonW.ActualWidth / 20)
            End Select
        Next
        glSeasonW.stk_standings.Children.Add(bdr)


        gdMain.Margin = New Thickness(GetThickness(5))
        gdMain.Background = New SolidColorBrush(glSkin.Back_D)
        Dim TeamCnt As Integer = 0
        For i = 1 To glTeamDb.Count - 1
            If glTeamDB(i).Div = iDiv Then TeamCnt += 1
        Next

        ' rowMax tracks the index of the last grid row. Each AddGridRow is followed by an
        ' increment so that new cells land in the row just added.
        Dim rowMax As Integer = gdMain.RowDefinitions.Count - 1

        Dim tStr As String = ""
        ' In college mode a banner spanning all 12 columns takes the first row. A fresh row is
        ' then added so that the first division header does not overwrite the banner.
        If glUserOpt.College Then
            If CollConf = False Then
                AddGridTB(gdMain, "All Games", New SolidColorBrush(glSkin.High), rowMax, 0, "LBM", 16, 1, 12, "", "", 0, 0F, 0F)
            Else
                AddGridTB(gdMain, "Conference Games Only", New SolidColorBrush(glSkin.High), rowMax, 0, "LBM", 16, 1, 12, "", "", 0, 0F, 0F)
            End If
            AddGridRow(gdMain, glSeasonW.ActualHeight / 40)
            rowMax += 1
        End If

        ' College mode scans every division and keeps those in conference iConf, so the loop
        ' overwrites the iDiv argument. Pro mode narrows the range to the one requested division.
        Dim iDiv1 As Integer = 1
        Dim bFirstDiv As Boolean = True
        Dim iDivN As Integer = glDivDB.Count - 1
        If glUserOpt.College = False Then
            iDiv1 = iDiv
            iDivN = iDiv
        End If

        For iDiv = iDiv1 To iDivN
            If glDivDB(iDiv).Conf = iConf Then
                ' Only the first matching division writes its header into the current last
                ' row. Every other matching division gets a new row first.
                If Not bFirstDiv Then
                    AddGridRow(gdMain, glSeasonW.ActualHeight / 40)
                    rowMax += 1
                End If
                bFirstDiv = False
                tStr = Trim(glDivDB(iDiv).Name)
                ' The division name spans the row, and the column labels are written into that
                ' same row. The first label is blank, so column 0 shows the name.
                AddGridTB(gdMain, tStr, New SolidColorBrush(glSkin.High), rowMax, 0, "LBM", 16, 1, 12, "", "", 0, 0F, 0F)
                tStr = "  *W*L*T*PCT*PF*PA*Home*Road*Conf*Div*Streak"
                Dim sSplit As String() = Split(tStr, "*")
                ' Label 0 is left aligned, labels 1 to 6 (W through PA) are right aligned, and
                ' labels 7 to 11 (Home through Streak) are centred, matching the data cells below
                ' them.
                For k = 0 To UBound(sSplit)
                    Dim sAlign As String = "R"
                    If k > 6 Then sAlign = "C"
                    If k = 0 Then sAlign = "L"
                    AddGridTB(gdMain, sSplit(k), New SolidColorBrush(glSkin.High), rowMax, k, sAlign, 16, 1, 1, "", "", 0, 0F, 0F)
                Next

                ' glLS or glLSC fixes the row order, so teams appear in the order these arrays
                ' hold them. Each entry's Div filters it to the division being drawn, and element
                ' 0 is skipped.
                Dim NumTeams As Integer = UBound(glLS)
                If CollConf Then NumTeams = UBound(glLSC)
                Dim sFore As New SolidColorBrush(glSkin.Fore)
                For j = 1 To NumTeams
                    Dim TB As c_TB = glLS(j)
                    If CollConf Then TB = glLSC(j)

                    With TB
                        If .Div = iDiv Then
                            AddGridRow(gdMain, glSeasonW.ActualHeight / 40)
                            rowMax += 1

                            ' The entry's id indexes the standings record, so the order arrays and
                            ' the standings tables must share team ids.
                            Dim Stand As c_StandingsDB = glStandingsDB(.id)

                            If CollConf Then Stand = glStandingsConfDB(.id)

                            With Stand
                                tStr = fGetYearName(.id)
                                AddGridTB(gdMain, tStr, sFore, rowMax, 0, "LM", 16, 1, 1, Format(.id), "", 1, 0F, 0F)
                                AddGridTB(gdMain, Format(.W), sFore, rowMax, 1, "R", 16, 1, 1, "", "", 0, 0F, 0F)
                                AddGridTB(gdMain, Format(.L), sFore, rowMax, 2, "R", 16, 1, 1, "", "", 0, 0F, 0F)
                                AddGridTB(gdMain, Format(.T), sFore, rowMax, 3, "R", 16, 1, 1, "", "", 0, 0F, 0F)
                                AddGridTB(gdMain, Format(.Pct, "#.000"), sFore, rowMax, 4, "R", 16, 1, 1, "", "", 0, 0F, 0F)
                                AddGridTB(gdMain, Format(.PF), sFore, rowMax, 5, "R", 16, 1, 1, "", "", 0, 0F, 0F)
                                AddGridTB(gdMain, Format(.PA), sFore, rowMax, 6, "R", 16, 1, 1, "", "", 0, 0F, 0F)
                                ' Split records show wins-losses and add ties only when there are
                                ' some. For example, HW 5, HL 3, HT 0 shows 5-3, while HT 1 shows
                                ' 5-3-1. The Conf column reads element 1 of the CW, CL and CT
                                ' arrays.
                                tStr = Format(.HW) & "-" & Format(.HL)
                                If .HT > 0 Then tStr = tStr & "-" & Format(.HT)
                                AddGridTB(gdMain, tStr, sFore, rowMax, 7, "C", 16, 1, 1, "", "", 0, 0F, 0F)
                                tStr = Format(.RW) & "-" & Format(.RL)
                                If .RT > 0 Then tStr = tStr & "-" & Format(.RT)
                                AddGridTB(gdMain, tStr, sFore, rowMax, 8, "C", 16, 1, 1, "", "", 0, 0F, 0F)
                                tStr = Format(.CW(1)) & "-" & Format(.CL(1))
                                If .CT(1) > 0 Then tStr = tStr & "-" & Format(.CT(1))
                                AddGridTB(gdMain, tStr, sFore, rowMax, 9, "C", 16, 1, 1, "", "", 0, 0F, 0F)
                                tStr = Format(.DW) & "-" & Format(.DL)
                                If .DT > 0 Then tStr = tStr & "-" & Format(.DT)
                                AddGridTB(gdMain, tStr, sFore, rowMax, 10, "C", 16, 1, 1, "", "", 0, 0F, 0F)
                                ' Streak is signed, with negative values counting losses and
                                ' positive values counting wins. So -3 shows Lost 3, 0 shows a
                                ' dash and 2 shows Won 2.
                                If .Streak < 0 Then
                                    tStr = "Lost " & Format(0 - .Streak)
                                ElseIf .Streak = 0 Then
                                    tStr = "-"
                                Else
                                    tStr = "Won " & Format(.Streak)
                                End If
                                AddGridTB(gdMain, tStr, sFore, rowMax, 11, "C", 16, 1, 1, "", "", 0, 0F, 0F)
                            End With
                        End If
                    End With
                Next

                ' When ShowTB is set, note rows follow the division's teams. In column j of the
                ' note table, row 0 holds a key and row 1 holds the text. The key's first two
                ' characters give the conference and its last two the division, so key 0203
                ' matches conference 2, division 3. Each match gets its own row, with the text
                ' spanning all 12 columns.
                If glGlobal.ShowTB Then

                    Dim tbUbound As Integer = 0
                    If CollConf Then
                        tbUbound = UBound(glLSMC, 2)
                    Else
                        tbUbound = UBound(glLSM, 2)
                    End If

                    For j = 1 To tbUbound
                        If CollConf Then

                            If (Val(Left(glLSMC(0, j), 2)) = glDivDB(iDiv).Conf And (Val(Right(glLSMC(0, j), 2))) = iDiv) Then

                                AddGridRow(gdMain, 0)
                                rowMax += 1
                                AddGridTB(gdMain, glLSMC(1, j), sFore, rowMax, 0, "LIW", 15, 1, 12, "", "", 0, 0F, 0F)

                            End If
                        Else

                            If (Val(Left(glLSM(0, j), 2)) = glDivDB(iDiv).Conf And (Val(Right(glLSM(0, j), 2))) = iDiv) Then

                                AddGridRow(gdMain, 0)
                                rowMax += 1
                                AddGridTB(gdMain, glLSM(1, j), sFore, rowMax, 0, "LIW", 15, 1, 12, "", "", 0, 0F, 0F)

                            End If
                        End If
                    Next

                End If

            End If
        Next
    End Sub

    Public Sub ShowStandingsReal(iDiv As Integer, iConf As Integer)

        Dim bdr As New Border
        bdr.Background = New SolidColorBrush(glSkin.Back_D)
        bdr.BorderBrush = New SolidColorBrush(glSkin.Back_VD)
        bdr.CornerRadius = New CornerRadius(GetThickness(2))
        bdr.Margin = New Thickness(3)
        bdr.HorizontalAlignment = Windows.HorizontalAlignment.Center
        Dim gdMain As New Grid
        bdr.Child = gdMain
        SetGrid(gdMain, 1, 13, glSeasonW.ActualHeight / 40, "5111111111111")
        gdMain.HorizontalAlignment = Windows.HorizontalAlignment.Center

        ' Column 0 gets a twelfth of the window width and all twelve numeric columns get a
        ' twenty-fifth.
        For x = 0 To 12
            Select Case x
                Case 0
                    gdMain.ColumnDefinitions(x).Width = New GridLength(glSeasonW.ActualWidth / 12)
                Case Else
                    gdMain.ColumnDefinitions(x).Width = New GridLength(glSeasonW.ActualWidth / 25)
            End Select
        Next
        glSeasonW.stk_standings.Children.Add(bdr)


        gdMain.Margin = New Thickness(GetThickness(5))
        gdMain.Background = New SolidColorBrush(glSkin.Back_D)
        Dim TeamCnt As Integer = 0
        For i = 1 To glTeamDb.Count - 1
            If glTeamDB(i).Div = iDiv Then TeamCnt += 1
        Next

        Dim rowMax As Integer = gdMain.RowDefinitions.Count - 1

        Dim tStr As String = ""
        If glUserOpt.College Then
            AddGridTB(gdMain, "All Games", New SolidColorBrush(glSkin.High), rowMax, 0, "LBM", 16, 1, 12, "", "", 0, 0F, 0F)
            AddGridRow(gdMain, glSeasonW.ActualHeight / 40)
            rowMax += 1
        End If

        Dim iDiv1 As Integer = 1
        Dim bFirstDiv As Boolean = True
        Dim iDivN As Integer = glDivDB.Count - 1
        If glUserOpt.College = False Then
            iDiv1 = iDiv
            iDivN = iDiv
        End If

        For iDiv = iDiv1 To iDivN
            If glDivDB(iDiv).Conf = iConf Then
                If Not bFirstDiv Then
                    AddGridRow(gdMain, glSeasonW.ActualHeight / 40)
                    rowMax += 1
                End If
                bFirstDiv = False
                tStr = Trim(glDivDB(iDiv).Name)
                AddGridTB(gdMain, tStr, New SolidColorBrush(glSkin.High), rowMax, 0, "LBM", 16, 1, 12, "", "", 0, 0F, 0F)
                tStr = "  *W*L*T*PCT*PF*PA*W*L*T*PCT*PF*PA"
                Dim sSplit As String() = Split(tStr, "*")
                For k = 0 To UBound(sSplit)
                    Dim sAlign As String = "R"
                    If k = 0 Then sAlign = "L"
                    If k > 6 Then sAlign &= "I"
                    AddGridTB(gdMain, sSplit(k), New SolidColorBrush(glSkin.High), rowMax, k, sAlign, 16, 1, 1, "", "", 0, 0F, 0F)
                Next

                Dim NumTeams As Integer = UBound(glLS)

                Dim sFore As New SolidColorBrush(glSkin.Fore)
                For j = 1 To NumTeams
                    Dim TB As c_TB = glLS(j)

                    With TB
                        If .Div = iDiv Then
                            AddGridRow(gdMain, glSeasonW.ActualHeight / 40)
                            rowMax += 1

                            Dim Stand As c_StandingsDB = glStandingsDB(.id)

                            With Stand
                                tStr = fGetYearName(.id)
                                AddGridTB(gdMain, tStr, sFore, rowMax, 0, "LM", 16, 1, 1, Format(.id), "", 1, 0F, 0F)
                                AddGridTB(gdMain, Format(.W), sFore, rowMax, 1, "R", 16, 1, 1, "", "", 0, 0F, 0F)
                                AddGridTB(gdMain, Format(.L), sFore, rowMax, 2, "R", 16, 1, 1, "", "", 0, 0F, 0F)
                                AddGridTB(gdMain, Format(.T), sFore, rowMax, 3, "R", 16, 1, 1, "", "", 0, 0F, 0F)
                                AddGridTB(gdMain, Format(.Pct, "#.000"), sFore, rowMax, 4, "R", 16, 1, 1, "", "", 0, 0F, 0F)
                                AddGridTB(gdMain, Format(.PF), sFore, rowMax, 5, "R", 16, 1, 1, "", "", 0, 0F, 0F)
                                AddGridTB(gdMain, Format(.PA), sFore, rowMax, 6, "R", 16, 1, 1, "", "", 0, 0F, 0F)

                                ' In the second set, StatsO(37), (38) and (39) fill the W, L and T
                                ' columns, StatsO(1) fills PF and StatsD(1) fills PA.
                                Dim tm As c_TeamDB = glTeamDB(.id)
                                AddGridTB(gdMain, Format(tm.StatsO(37)), sFore, rowMax, 7, "RI", 16, 1, 1, "", "", 0, 0F, 0F)
                                AddGridTB(gdMain, Format(tm.StatsO(38)), sFore, rowMax, 8, "RI", 16, 1, 1, "", "", 0, 0F, 0F)
                                AddGridTB(gdMain, Format(tm.StatsO(39)), sFore, rowMax, 9, "RI", 16, 1, 1, "", "", 0, 0F, 0F)

                                ' Pct depends on the year read from the first four characters of
                                ' glGlobal.Year. For years 1 to 1971, ties are left out of both
                                ' the games and the percentage, so 10-5-1 gives 10/15, shown as
                                ' .667. For any other value, including a year that does not parse,
                                ' a tie counts as half a win, so 10-5-1 gives 10.5/16, shown as
                                ' .656. With no games Pct stays 0 and shows .000.
                                Dim Pct As Single = 0.0#
                                Dim Games As Integer = tm.StatsO(37) + tm.StatsO(39) + tm.StatsO(38)
                                If Val(Left(glGlobal.Year, 4)) > 0 And Val(Left(glGlobal.Year, 4)) <= 1971 Then Games = tm.StatsO(37) + tm.StatsO(38)

                                If Games > 0 Then
                                    If Val(Left(glGlobal.Year, 4)) > 0 And Val(Left(glGlobal.Year, 4)) <= 1971 Then
                                        Pct = tm.StatsO(37) / Games
                                    Else
                                        Pct = (tm.StatsO(37) + tm.StatsO(39) / 2) / Games
                                    End If
                                End If
                                AddGridTB(gdMain, Format(Pct, "#.000"), sFore, rowMax, 10, "RI", 16, 1, 1, "", "", 0, 0F, 0F)
                                AddGridTB(gdMain, Format(tm.StatsO(1)), sFore, rowMax, 11, "RI", 16, 1, 1, "", "", 0, 0F, 0F)
                                AddGridTB(gdMain, Format(tm.StatsD(1)), sFore, rowMax, 12, "RI", 16, 1, 1, "", "", 0, 0F, 0F)
                            End With
                        End If
                    End With
                Next

                ' Note rows here always come from glLSM, matched by the same conference and
                ' division key as in ShowStandings.
                If glGlobal.ShowTB Then

                    Dim tbUbound As Integer = 0
                    tbUbound = UBound(glLSM, 2)

                    For j = 1 To tbUbound

                        If Val(Left(glLSM(0, j), 2)) = glDivDB(iDiv).Conf And (Val(Right(glLSM(0, j), 2))) = iDiv Then
                            AddGridRow(gdMain, 0)
                            rowMax += 1
                            AddGridTB(gdMain, glLSM(1, j), sFore, rowMax, 0, "LIW", 15, 1, 12, "", "", 0, 0F, 0F)
                        End If
                    Next

                End If

            End If
        Next
    End Sub
End Module
