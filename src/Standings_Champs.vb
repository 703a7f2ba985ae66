Module Standings_Champs

	''' <summary>
	''' mTextNo is the index of the explanation entry currently being written in glChampM.
	''' </summary>
	Private mTextNo As Int32
	''' <summary>
	''' mToSort holds the glChamp slots of the tied group, starting at index 1, so at most 20 teams
	''' can tie.
	''' </summary>
	Private mToSort(20) As Int32

	Public Sub SaveChamps()
		Dim t As Int32
		Dim i As Int32
		Dim tStr As String = ""

		' Champions are written only outside the playoffs, and only when the schedule has at least
		' one game.
		If Not glSeasonOpt.Playoff And glScheduleDB.Count - 1 > 0 Then
			Dim tArch As Boolean = True
			' The file is written only once every game is archived.
			For t = 1 To glScheduleDB.Count - 1
				If Not glScheduleDB(t).Archived Then
					tArch = False
					Exit For
				End If
			Next t

			If tArch Then
				For i = 1 To glConfDB.Count - 1
					For t = 1 To 8
						' Up to 8 ids per conference are written, all joined with "*". Example:
						' ids 3, 7 and 12 give "3*7*12*" before the trailing "*" is cut.
						If glChampP(t, i).id > 0 Then tStr &= Format(glChampP(t, i).id, "") & "*"
					Next t
				Next i
				tStr = Left(tStr, Len(tStr) - 1)
				PutTextToFile(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\DivWinners.s10", tStr)
			End If
		End If
	End Sub

	Public Sub SortChampMaster()
		Dim c As Int32
		Dim t As Int32
		Dim tCt As Int32

		' Clears all explanations before the conferences are sorted again.
		ReDim glChampM(1, 0)
		mTextNo = 0

		'this loads values into glChamp by conference and send to sort routine to sort
		'	playoff qualifiers in each conf 
		For c = 1 To glConfDB.Count - 1
			tCt = 0
			For t = 1 To 8
				glChamp(t) = glChampP(t, c)

				' Only the first tCt slots are sorted, so filled slots must come before the empty
				' ones.
				If glChamp(t).id > 0 Then tCt += 1

			Next t

			SortChamp(tCt, c)

			'store them back in glChampP
			For t = 1 To 8
				glChampP(t, c) = glChamp(t)
			Next t
		Next c
	End Sub

	Public Sub SortChamp(ByVal mNoTeams As Int32, ByVal sConf As Int32)
		Dim i As Int32
		Dim j As Int32
		Dim mNOT As Int32
		Dim tSort As Int32
		Dim tPct As Single
        Dim tHTHSweep As Boolean
		Dim tSorted As Boolean
		Dim tEliminated As Int32
		Dim tFirstLoser As Int32

		'this sort puts then in order based on win percentage on which
		'	the head-to-head tiebreaker will be run on teams tied for 1st

		Do
			tSorted = True
			' This first pass orders the teams by Pct, highest first. Equal Pct is ordered by pos,
			' lowest first, and the tie groups below are built on this order.
			For i = 1 To mNoTeams - 1
				If glChamp(i).Pct < glChamp(i + 1).Pct Then
					SortTB(glChamp(i), glChamp(i + 1))
					tSorted = False
				End If

				If glChamp(i).Pct = glChamp(i + 1).Pct Then
					If glChamp(i).pos > glChamp(i + 1).pos Then
			   			SortTB(glChamp(i), glChamp(i + 1))
						tSorted = False
					End If
				End If
			Next i
		Loop Until tSorted

		'this is the sort routine to see if there is a winner
		Do
			mNOT = 0
			tHTHSweep = False
			tSort = 0
			tPct = -1

			'reset tie process variable 
			For i = 1 To mNoTeams
				mToSort(i) = 0
			Next i

			' After the first sort, the first unsorted team has the highest remaining Pct. The
			' group is that team plus every other unsorted team with the same Pct.
			For i = 1 To mNoTeams
				If Not glChamp(i).Sorted Then
					' -1 marks that no team has been taken yet. A winning percentage is never
					' negative.
					If tPct = -1 Then
						tPct = glChamp(i).Pct
						j = i
					End If

					If glChamp(i).Pct = tPct Then
						mNOT += 1
						mToSort(mNOT) = i
					End If
				End If
			Next i

			'first see if there is a winner 
			If mNOT = 1 Then
				glChamp(mToSort(1)).Sorted = True
			Else                    'if tie apply tiebreaker 
				SortChampTeams(mNOT, sConf)
			End If

			'this will make sure there aren't teams with same record that
			'	weren't sorted together 
			tSorted = True
			' The last team is left once all others are placed, so it needs no Sorted flag.
			For i = 1 To mNoTeams - 1
				If Not glChamp(i).Sorted Then
					tSorted = False
					Exit For
				End If
			Next i
		Loop Until tSorted

	End Sub

	''' <summary>
	''' Opens a new explanation entry. Every later append writes to entry mTextNo, so this call must
	''' come before AddWCOver, SetChampOverTeams or SetElimChamp.
	''' </summary>
	Public Sub AddChampText(ByVal sT As Int32)
		mTextNo += 1
		' ReDim Preserve can only grow the last dimension, so entries are indexed by the second
		' subscript. Row 0 holds the conference and row 1 holds the text.
		ReDim Preserve glChampM(1, mTextNo)

		glChampM(0, mTextNo) = Format(glChamp(sT).Conf, "")
	End Sub

	Public Sub AddWCOver(ByVal sT As Int32)
		Dim tStr As String
		tStr = Trim(glTeamDB(sT).AKA)

		' Outside the first year, teams that are not Draft get a leading apostrophe and a year
		' from fGetYearRight.
		If Not glSeasonOpt.Year1 And Not glTeamDB(sT).Draft Then tStr = "'" & fGetYearRight(glTeamDB(sT).Year, 2, -1) & " " & tStr

		glChampM(1, mTextNo) = tStr & " over "
	End Sub

	''' <summary>
	''' Appends the teams in slots sStart to sStop of mToSort, joined with " and ", followed by the
	''' reason sW.
	''' </summary>
	Public Sub SetChampOverTeams(ByVal sStart As Int32, ByVal sStop As Int32, ByVal sW As String)
		Dim i As Int32
		Dim tStr As String

		For i = sStart To sStop
			tStr = Trim(glTeamDB(glChamp(mToSort(i)).id).AKA)

			If Not glSeasonOpt.Year1 And Not glTeamDB(glChamp(mToSort(i)).id).Draft Then tStr = "'" & fGetYearRight(glTeamDB(glChamp(mToSort(i)).id).Year, 2, -1) & " " & tStr

			If i = sStart Then
				glChampM(1, mTextNo) &= tStr
			Else
				glChampM(1, mTextNo) &= " and " & tStr
			End If
		Next i

		glChampM(1, mTextNo) &= sW
	End Sub

	Public Function fChampConfRecord(ByRef sNOT As Int32, ByVal sConf As Int32) As Boolean
		Dim i As Int32
		Dim bSorted As Boolean
		Dim j As Int32
		Dim tElims As Int32

		fChampConfRecord = False

		'First find the winning percentage in conference games of those teams 
		'	tied from 3rd tiebreaker.

		i = 1

		'first sort the teams in conference
		Do
			bSorted = True

			For j = i To i - 1 + sNOT - 1
				If glChamp(mToSort(j)).ConfPct < glChamp(mToSort(j + 1)).ConfPct Then
					SortTB(glChamp(mToSort(j)), glChamp(mToSort(j + 1)))
					bSorted = False
				End If
			Next j
		Loop Until bSorted

		j = i

		' Only a strict lead over the second team wins. Equal values fall through to elimination.
		If glChamp(mToSort(j)).ConfPct > glChamp(mToSort(j + 1)).ConfPct Then
			glChamp(mToSort(j)).Sorted = True

			AddChampText(mToSort(j))
			AddWCOver(glChamp(mToSort(j)).Id)
			SetChampOverTeams(i + 1, i - 1 + sNOT, " based on conference record")

			For j = i To i - 1 + sNOT
				If j = i + 1 Then
					glChampM(1, mTextNo) &= " to "
				ElseIf j > i + 1 Then
					glChampM(1, mTextNo) &= " and "
				End If
				' Conference record is shown as W-L, with the tie count added only when it is
				' above zero.
				glChampM(1, mTextNo) &= " " & Format(glStandingsDB(glChamp(mToSort(j)).id).CW(1), "") & "-" & Format(glStandingsDB(glChamp(mToSort(j)).id).CL(1), "")
				If glStandingsDB(glChamp(mToSort(j)).id).CT(1) > 0 Then glChampM(1, mTextNo) &= "-" & Format(glStandingsDB(glChamp(mToSort(j)).id).CT(1), "")
			Next j
			fChampConfRecord = True
		Else
			' With only two teams left, no winner means the two are exactly level, so nobody is
			' eliminated.
			If sNOT > 2 Then
				' Walking back from the tail, every team whose value differs from the leader's is
				' eliminated. After the descending sort these are exactly the trailing entries, so
				' cutting sNOT drops them from the group.
				For j = i - 1 + sNOT To i + 1 Step -1
					If glChamp(mToSort(j)).ConfPct <> glChamp(mToSort(1)).ConfPct Then
						AddChampText(mToSort(j))

						' Eliminated teams stay unsorted. A later pass of SortChamp gathers them
						' again and restarts the tiebreakers from the first one.
						SetElimChamp(mToSort(j), " eliminated at conference record stage.")
						tElims += 1
					End If
				Next j
				sNOT -= tElims
			End If
		End If

	End Function

	Public Sub SetElimChamp(ByVal sStart As Int32, ByVal sW As String)
		Dim tStr As String

		tStr = Trim(glTeamDB(glChamp(sStart).id).AKA)

		If Not glSeasonOpt.Year1 And Not glTeamDB(glChamp(sStart).id).Draft Then tStr = "'" & fGetYearRight(glTeamDB(glChamp(sStart).id).Year, 2, -1) & " " & tStr

		glChampM(1, mTextNo) &= tStr & sW

	End Sub

	Public Function fChampHTH(ByRef sNOT As Int32, ByVal sConf As Int32) As Boolean
		' HTH(i, j) is the net result of tied slot i against tied slot j. A win adds 1 for the
		' winner and subtracts 1 for the loser; a tie changes neither.
		Dim HTH(sNOT, sNOT) As Int32
		Dim i As Int32
		Dim j As Int32
		Dim rg As Int32
		Dim rs As Int32
		Dim rsl As Int32
		Dim rt As Int32
		Dim bSorted As Boolean
		Dim tFound As Boolean
		Dim tWon As Boolean, tLost As Boolean

		fChampHTH = False
		bSorted = False

		'initialize variables
		rs = 1
		For i = 1 To sNOT
			' HTHPct is scratch space shared by the head-to-head and common-games stages, so it is
			' reset before reuse.
			glChamp(mToSort(i)).HTHPct = 0
			glChamp(mToSort(i)).W = 0
			glChamp(mToSort(i)).L = 0
			glChamp(mToSort(i)).T = 0
		Next i
		For rg = 1 To glScheduleDB.Count - 1
			tFound = False

			With glScheduleDB(rg)
				'the next lines compiles the team's head-to-head records vs. other teams
				If .Archived Then
					For i = 1 To sNOT
						'first check if team is a comparison team
						If .t(0) = glChamp(mToSort(i)).id Then
							For j = 1 To sNOT
								' see if other team is also a comparison team
								If Not j = i Then
									If .t(1) = glChamp(mToSort(j)).id Then
										'They are both comparison teams, record result
										If .SBQ(0, 0) > .SBQ(0, 1) Then     'win/lose
											glChamp(mToSort(i)).W += 1
											HTH(i, j) += 1
											glChamp(mToSort(j)).L += 1
											HTH(j, i) -= 1
										ElseIf .SBQ(0, 0) < .SBQ(0, 1) Then 'other team won
											glChamp(mToSort(i)).L += 1
											HTH(i, j) -= 1
											glChamp(mToSort(j)).W += 1
											HTH(j, i) += 1
										Else                    'tie
											glChamp(mToSort(i)).T += 1
											glChamp(mToSort(j)).T += 1
										End If
										' Each game has one t(1), so once the opponent is matched
										' no other slot can match this game.
										Exit For
									End If
								End If
							Next j

						End If
					Next i
				End If
			End With
		Next rg

		'is there a sweep?
		For i = 1 To sNOT
			tWon = True
			tLost = True
			For j = 1 To sNOT
				If Not i = j Then
					' A sweep needs a net of exactly 1 against every other tied team. A net of 2
					' from two wins over the same team does not count.
					If Not HTH(i, j) = 1 Then     'there is NO sweep
						tWon = False
						Exit For
					End If
				End If
			Next j
			If tWon Then glChamp(mToSort(i)).HTHPct = 1
			For j = 1 To sNOT
				If Not i = j Then
					If Not HTH(i, j) = -1 Then
						tLost = False
						Exit For
					End If
				End If
			Next j
			' A team losing by a net of exactly 1 to every other tied team gets -1. Only the last
			' team after the sort can be eliminated this way, and only one per call.
			If tLost Then glChamp(mToSort(i)).HTHPct = -1
		Next i

		'now sort the teams on record
		Do
			bSorted = True

			For i = 1 To sNOT - 1
				If glChamp(mToSort(i)).HTHPct < glChamp(mToSort(i + 1)).HTHPct Then
					SortTB(glChamp(mToSort(i)), glChamp(mToSort(i + 1)))
					bSorted = False
				End If
			Next i
		Loop Until bSorted

		i = 1

		If glChamp(mToSort(i)).HTHPct = 1 Then
			glChamp(mToSort(i)).Sorted = True
			AddChampText(mToSort(i))
			AddWCOver(glChamp(mToSort(i)).id)

			'Set this up as "win" or based on sweep"
			SetChampOverTeams(2, sNOT, " based on HTH sweep")

			fChampHTH = True

		Else
			If sNOT > 2 Then
				If glChamp(mToSort(sNOT)).HTHPct = -1 Then

					AddChampText(mToSort(sNOT))

					SetElimChamp(mToSort(sNOT), " eliminated due to head-to-head sweep.")
					sNOT -= 1
				End If
			End If
		End If

	End Function

	Public Function fChampCommonRecord(ByRef sNOT As Int32, ByVal sConf As Int32) As Boolean
		Dim i As Int32
		Dim HTH(,) As Boolean
		Dim j As Int32
		Dim rg As Int32
		Dim rs As Int32
		Dim rsl As Int32
		Dim rt As Int32
		Dim tOther As Int32
		Dim bSorted As Boolean
		Dim tFound As Boolean
		Dim tWon As Boolean, tLost As Boolean
		Dim tElims As Int32
		Dim tSkip As Boolean
		Dim tLTFive As Boolean

		fChampCommonRecord = False
		bSorted = False
		tSkip = False
		tLTFive = False

		' Here HTH is Boolean and indexed by team id. HTH(id, i) is true when team id met tied
		' slot i in an archived game. Team ids must stay below glTeamDB.Count.
		ReDim HTH(glTeamDB.Count - 1, sNOT)

		'initialize variables
		rs = 1
		For i = 1 To sNOT
			glChamp(mToSort(i)).W = 0
			glChamp(mToSort(i)).T = 0
			glChamp(mToSort(i)).L = 0
			glChamp(mToSort(i)).CommonNP = 0

		Next i

		For rg = 1 To glScheduleDB.Count - 1
			tFound = False

			'First compile these teams' opponents to find their common game records.
			If glScheduleDB(rg).Archived Then
				With glScheduleDB(rg)
					'the next lines compiles the team's head-to-head records vs. other teams
					For i = 1 To sNOT
						tOther = mToSort(i)

						'first check if team is a comparison team
						If .t(0) = glChamp(tOther).id Then
							HTH(.t(1), i) = True
							'They are both comparison teams record result
						End If

						If .t(1) = glChamp(tOther).id Then
							HTH(.t(0), i) = True
							'They are both comparison teams record result
						End If
					Next i
				End With
			End If
		Next rg

		For i = 1 To glTeamDB.Count - 1
			tWon = True
			For j = 1 To sNOT
				If Not HTH(i, j) Then     'there is NO sweep
					tWon = False
					Exit For
				End If
			Next j
			' Column 0 marks a common opponent, one that met every tied team.
			HTH(i, 0) = tWon
		Next i

		'compile the records
		For rg = 1 To glScheduleDB.Count - 1
			If glScheduleDB(rg).Archived Then
				With glScheduleDB(rg)
					If HTH(.t(0), 0) Then
						'add wins to other teams record
						For i = 1 To sNOT
							tOther = mToSort(i)
							If .t(1) = glChamp(tOther).id Then        'record the result
								If .SBQ(0, 1) > .SBQ(0, 0) Then
									'game day win for other team
									glChamp(tOther).W += 1
								ElseIf .SBQ(0, 1) < .SBQ(0, 0) Then         'game day win for team
									glChamp(tOther).L += 1
								Else
									glChamp(tOther).T += 1
								End If

								'tie break scenerio
								glChamp(tOther).CommonNP += (.SBQ(0, 1) - .SBQ(0, 0))
							End If
						Next i
					End If

					If HTH(.t(1), 0) Then
						'add wins to other teams record
						For i = 1 To sNOT
							tOther = mToSort(i)
							If .t(0) = glChamp(tOther).id Then        'record the result
								If .SBQ(0, 0) > .SBQ(0, 1) Then
									'game day win for other team
									glChamp(tOther).W += 1
								ElseIf .SBQ(0, 0) < .SBQ(0, 1) Then         'game day win for team
									glChamp(tOther).L += 1
								Else
									glChamp(tOther).T += 1
								End If

								'tie break scenerio
								glChamp(tOther).CommonNP += (.SBQ(0, 0) - .SBQ(0, 1))
							End If
						Next i
					End If
				End With
			End If
		Next rg

		For i = 1 To sNOT
			tOther = mToSort(i)

			'Now find the winning percentage in conference games of those teams 
			If glChamp(tOther).W + glChamp(tOther).L + glChamp(tOther).T > 3 Then
				glChamp(tOther).HTHPct = (glChamp(tOther).W + (glChamp(tOther).T / 2)) /
				  (glChamp(tOther).W + glChamp(tOther).L + glChamp(tOther).T)
			Else			'no winner because of less than 4 common games
				glChamp(tOther).HTHPct = 0
				tLTFive = True
			End If
		Next i

		' No team is eliminated when the common-games sample is too small.
		If tLTFive Then Exit Function

		'now sort the teams on record
		Do
			bSorted = True

			For i = 1 To sNOT - 1
				If glChamp(mToSort(i)).HTHPct < glChamp(mToSort(i + 1)).HTHPct Then
					SortTB(glChamp(mToSort(i)), glChamp(mToSort(i + 1)))
					bSorted = False
				End If
			Next i
		Loop Until bSorted

		'if there is a winner, record the winner
		If glChamp(mToSort(rs)).HTHPct > glChamp(mToSort(rs + 1)).HTHPct Then
			glChamp(mToSort(rs)).Sorted = True

			AddChampText(mToSort(rs))

			AddWCOver(glChamp(mToSort(rs)).Id)

			SetChampOverTeams(rs + 1, rs - 1 + sNOT, " based on common games record")

			For i = rs To rs - 1 + sNOT
				If i = rs + 1 Then
					glChampM(1, mTextNo) &= " to "
				ElseIf i > rs + 1 Then
					glChampM(1, mTextNo) &= " and "
				End If
				' Common-games record is shown as W-L or W-L-T. Example: "5-3" or "5-2-1".
				glChampM(1, mTextNo) &= " " & Format(glChamp(mToSort(i)).W, "") & "-" & Format(glChamp(mToSort(i)).L, "")
				If glChamp(mToSort(i)).T > 0 Then glChampM(1, mTextNo) &= "-" & Format(glChamp(mToSort(i)).T, "")
			Next i
			fChampCommonRecord = True

		Else				'no winner keep going
			If sNOT > 2 Then
				For i = rs - 1 + sNOT To rs + 1 Step -1
					If glChamp(mToSort(i)).HTHPct <> glChamp(mToSort(1)).HTHPct Then
						AddChampText(mToSort(i))
						SetElimChamp(mToSort(i), " eliminated at common games record stage.")
						tElims += 1
					End If
				Next i
				sNOT -= tElims
			End If
		End If
	End Function

	Public Function fChampSOV(ByRef sNOT As Int32, ByVal sConf As Int32) As Boolean
		Dim i As Int32
		Dim j As Int32
		Dim bSorted As Boolean
		Dim tElims As Int32

		fChampSOV = False

		'First find the winning percentage in conference games of those teams 
		'	tied from 3rd tiebreaker.

		i = 1

		'first sort the teams in conference
		Do
			bSorted = True

			For j = i To i - 1 + sNOT - 1
				If glChamp(mToSort(j)).SOVPct < glChamp(mToSort(j + 1)).SOVPct Then
					SortTB(glChamp(mToSort(j)), glChamp(mToSort(j + 1)))
					bSorted = False
				End If
			Next j
		Loop Until bSorted

		j = i

		If glChamp(mToSort(j)).SOVPct > glChamp(mToSort(j + 1)).SOVPct Then
			glChamp(mToSort(j)).Sorted = True

			AddChampText(mToSort(j))
			AddWCOver(glChamp(mToSort(j)).Id)
			SetChampOverTeams(i + 1, i - 1 + sNOT, " based on strength of victory")

			For j = i To i - 1 + sNOT
				If j = i + 1 Then
					glChampM(1, mTextNo) &= " to "
				ElseIf j > i + 1 Then
					glChampM(1, mTextNo) &= " and "
				End If
				glChampM(1, mTextNo) &= " " & Format(glChamp(mToSort(j)).SOVPct, "#.000")
			Next j
			fChampSOV = True
		Else
			If sNOT > 2 Then
				For j = i - 1 + sNOT To i + 1 Step -1
					If glChamp(mToSort(j)).SOVPct <> glChamp(mToSort(1)).SOVPct Then
						AddChampText(mToSort(j))
						SetElimChamp(mToSort(j), " eliminated at strength of victory stage.")
						tElims += 1
					End If
				Next j
				sNOT -= tElims
			End If
		End If
	End Function

	Public Function fChampSOS(ByRef sNOT As Int32, ByVal sConf As Int32) As Boolean
		Dim i As Int32
		Dim j As Int32
		Dim bSorted As Boolean
		Dim tElims As Int32

		fChampSOS = False

		'First find the winning percentage in conference games of those teams 
		'	tied from 3rd tiebreaker.

		i = 1

		'first sort the teams in conference
		Do
			bSorted = True

			For j = i To i - 1 + sNOT - 1
				If glChamp(mToSort(j)).SOSPct < glChamp(mToSort(j + 1)).SOSPct Then
					SortTB(glChamp(mToSort(j)), glChamp(mToSort(j + 1)))
					bSorted = False
				End If
			Next j
		Loop Until bSorted

		j = i

		If glChamp(mToSort(j)).SOSPct > glChamp(mToSort(j + 1)).SOSPct Then
			glChamp(mToSort(j)).Sorted = True

			AddChampText(mToSort(j))
			AddWCOver(glChamp(mToSort(j)).Id)

			SetChampOverTeams(i + 1, i - 1 + sNOT, " based on strength of schedule")

			For j = i To i - 1 + sNOT
				If j = i + 1 Then
					glChampM(1, mTextNo) &= " to "
				ElseIf j > i + 1 Then
					glChampM(1, mTextNo) &= " and "
				End If
				glChampM(1, mTextNo) &= " " & Format(glChamp(mToSort(j)).SOSPct, "#.000")
			Next j
			fChampSOS = True
		Else
			If sNOT > 2 Then
				For j = i - 1 + sNOT To i + 1 Step -1
					If glChamp(mToSort(j)).SOSPct <> glChamp(mToSort(1)).SOSPct Then
						AddChampText(mToSort(j))
						SetElimChamp(mToSort(j), " eliminated at strength of schedule stage.")
						tElims += 1
					End If
				Next j
				sNOT -= tElims
			End If
		End If
	End Function

	Public Function fChampPSC(ByRef sNOT As Int32, ByVal sConf As Int32) As Boolean
		Dim i As Int32
		Dim bSorted As Boolean
		Dim j As Int32
		Dim tElims As Int32
		Dim rs As Int32

		fChampPSC = False

		'First find the winning percentage in conference games of those teams 
		'	tied from 3rd tiebreaker.

		rs = 1

		'first sort the teams in conference
		Do
			bSorted = True

			For j = rs To rs - 1 + sNOT - 1
				' This stage sorts ascending, so the lowest combined PSC + PAC wins. Example: 3 +
				' 5 = 8 beats 4 + 6 = 10.
				If glChamp(mToSort(j)).PSC + glChamp(mToSort(j)).PAC >
				 glChamp(mToSort(j + 1)).PSC + glChamp(mToSort(j + 1)).PAC Then
					SortTB(glChamp(mToSort(j)), glChamp(mToSort(j + 1)))
					bSorted = False
				End If
			Next j
		Loop Until bSorted

		j = rs

		If glChamp(mToSort(j)).PSC + glChamp(mToSort(j)).PAC <
		 glChamp(mToSort(j + 1)).PSC + glChamp(mToSort(j + 1)).PAC Then
			glChamp(mToSort(j)).Sorted = True

			AddChampText(mToSort(j))
			AddWCOver(glChamp(mToSort(j)).Id)
			SetChampOverTeams(rs + 1, rs - 1 + sNOT, " based on combined conference ranking for pts scored and conceded")

			For j = rs To rs - 1 + sNOT
				If j = rs + 1 Then
					glChampM(1, mTextNo) &= " to "
				ElseIf j > rs + 1 Then
					glChampM(1, mTextNo) &= " and "
				End If
				glChampM(1, mTextNo) &= " " & Format(glChamp(mToSort(j)).PSC + glChamp(mToSort(j)).PAC, "")
			Next j
			fChampPSC = True
		Else
			If sNOT > 2 Then
				For j = rs - 1 + sNOT To rs + 1 Step -1
					If Not glChamp(mToSort(j)).PSC + glChamp(mToSort(j)).PAC =
					 glChamp(mToSort(1)).PSC + glChamp(mToSort(1)).PAC Then
						AddChampText(mToSort(j))
						SetElimChamp(mToSort(j), " eliminated at conference points ranking stage.")
						tElims += 1
					End If
				Next j
				sNOT -= tElims
			End If
		End If
	End Function

	Public Function fChampPS(ByRef sNOT As Int32, ByVal sConf As Int32) As Boolean
		Dim i As Int32
		Dim bSorted As Boolean
		Dim j As Int32
		Dim tElims As Int32
		Dim rs As Int32

		fChampPS = False

		'First find the winning percentage in conference games of those teams 
		'	tied from 3rd tiebreaker.

		rs = 1

		'first sort the teams in conference
		Do
			bSorted = True

			For j = rs To rs - 1 + sNOT - 1
				' As with PSC + PAC, the lowest combined PS + PA wins.
				If glChamp(mToSort(j)).PS + glChamp(mToSort(j)).PA >
				 glChamp(mToSort(j + 1)).PS + glChamp(mToSort(j + 1)).PA Then
					SortTB(glChamp(mToSort(j)), glChamp(mToSort(j + 1)))
					bSorted = False
				End If
			Next j
		Loop Until bSorted

		j = rs

		If glChamp(mToSort(j)).PS + glChamp(mToSort(j)).PA <
		 glChamp(mToSort(j + 1)).PS + glChamp(mToSort(j + 1)).PA Then
			glChamp(mToSort(j)).Sorted = True

			AddChampText(mToSort(j))

			AddWCOver(glChamp(mToSort(j)).Id)

			SetChampOverTeams(rs + 1, rs - 1 + sNOT, " based on combined ranking for pts scored and conceded")

			For j = rs To rs - 1 + sNOT
				If j = rs + 1 Then
					glChampM(1, mTextNo) &= " to "
				ElseIf j > rs + 1 Then
					glChampM(1, mTextNo) &= " and "
				End If
				glChampM(1, mTextNo) &= " " & Format(glChamp(mToSort(j)).PS + glChamp(mToSort(j)).PA, "")
			Next j
			fChampPS = True
		Else
			If sNOT > 2 Then
				For j = rs - 1 + sNOT To rs + 1 Step -1
					If Not glChamp(mToSort(1)).PS + glChamp(mToSort(1)).PA =
					 glChamp(mToSort(j)).PS + glChamp(mToSort(j)).PA Then
						AddChampText(mToSort(j))
						SetElimChamp(mToSort(j), " eliminated at points ranking stage.")
						tElims += 1
					End If
				Next j

				sNOT -= tElims
			End If
		End If
	End Function

	Public Function fChampNPConf(ByRef sNOT As Int32, ByVal sConf As Int32) As Boolean
		Dim i As Int32
		Dim j As Int32
		Dim bSorted As Boolean
		Dim tElims As Int32
		Dim rs As Int32

		fChampNPConf = False

		'	sort by net points in conference
		rs = 1

		Do
			bSorted = True

			For j = rs To rs - 1 + sNOT - 1
				If glChamp(mToSort(j)).NPConf < glChamp(mToSort(j + 1)).NPConf Then
					SortTB(glChamp(mToSort(j)), glChamp(mToSort(j + 1)))
					bSorted = False
				End If
			Next j
		Loop Until bSorted

		''Last find net points and sort
		j = rs

		If glChamp(mToSort(j)).NPConf > glChamp(mToSort(j + 1)).NPConf Then
			glChamp(mToSort(j)).Sorted = True

			AddChampText(mToSort(j))
			AddWCOver(glChamp(mToSort(j)).Id)
			SetChampOverTeams(rs + 1, rs - 1 + sNOT, " based on net conference points")

			For j = rs To rs - 1 + sNOT
				If j = rs + 1 Then
					glChampM(1, mTextNo) &= " to "
				ElseIf j > rs + 1 Then
					glChampM(1, mTextNo) &= " and "
				End If
				glChampM(1, mTextNo) &= " " & Format(glChamp(mToSort(j)).NPConf, "")
			Next j
			fChampNPConf = True
		Else
			If sNOT > 2 Then
				For j = rs - 1 + sNOT To rs + 1 Step -1
					If Not glChamp(mToSort(j)).NPConf = glChamp(mToSort(1)).NPConf Then
						AddChampText(mToSort(j))
						SetElimChamp(mToSort(j), " eliminated at net conference points stage.")
						tElims += 1
					End If
				Next j
				sNOT -= tElims
			End If
		End If
	End Function

	Public Function fChampNetPtsAll(ByRef sNOT As Int32, ByVal sConf As Int32) As Boolean
		Dim i As Int32
		Dim j As Int32
		Dim bSorted As Boolean
		Dim tElims As Int32
		Dim rg As Int32
		Dim rt As Int32
		Dim rs As Int32

		fChampNetPtsAll = False

		'a sort on net points all games

		rs = 1

		Do
			bSorted = True

			For j = rs To rs - 1 + sNOT - 1
				If glChamp(mToSort(j)).NPTot < glChamp(mToSort(j + 1)).NPTot Then
					SortTB(glChamp(mToSort(j)), glChamp(mToSort(j + 1)))
					bSorted = False
				End If
			Next j
		Loop Until bSorted

		''Net points all games
		j = rs

		If glChamp(mToSort(j)).NPTot > glChamp(mToSort(j + 1)).NPTot Then
			glChamp(mToSort(j)).Sorted = True

			AddChampText(mToSort(j))

			AddWCOver(glChamp(mToSort(j)).Id)

			SetChampOverTeams(rs + 1, rs - 1 + sNOT, " based on total net points")

			For j = rs To rs - 1 + sNOT
				If j = rs + 1 Then
					glChampM(1, mTextNo) &= " to "
				ElseIf j > rs + 1 Then
					glChampM(1, mTextNo) &= " and "
				End If
				glChampM(1, mTextNo) &= " " & Format(glChamp(mToSort(j)).NPTot, "")
			Next j
			fChampNetPtsAll = True
		Else
			If sNOT > 2 Then
				For j = rs - 1 + sNOT To rs + 1 Step -1
					If Not glChamp(mToSort(j)).NPTot = glChamp(mToSort(1)).NPTot Then
						AddChampText(mToSort(j))

						SetElimChamp(mToSort(j), " eliminated at net total points stage.")
						tElims += 1
					End If
				Next j
				sNOT -= tElims
			End If
		End If

	End Function

	Public Function fChampNetTD(ByRef sNOT As Int32, ByVal sConf As Int32) As Boolean
		Dim i As Int32
		Dim j As Int32
		Dim bSorted As Boolean
		Dim tElims As Int32
		Dim rt As Int32
		Dim rs As Int32

		fChampNetTD = False

		'a sort on net points all games
		rs = 1

		Do
			bSorted = True

			For j = rs To rs - 1 + sNOT - 1
				If glChamp(mToSort(j)).NTDs < glChamp(mToSort(j + 1)).NTDs Then
					SortTB(glChamp(mToSort(j)), glChamp(mToSort(j + 1)))
					bSorted = False
				End If
			Next j
		Loop Until bSorted

		'go across w/ team id to compile record
		j = rs

		'Net touchdowns all games
		If glChamp(mToSort(j)).NTDs > glChamp(mToSort(j + 1)).NTDs Then
			glChamp(mToSort(j)).Sorted = True
			AddChampText(mToSort(j))
			AddWCOver(glChamp(mToSort(j)).Id)
			SetChampOverTeams(rs + 1, rs - 1 + sNOT, " based on total net touchdowns")

			For j = rs To rs - 1 + sNOT
				If j = rs + 1 Then
					glChampM(1, mTextNo) &= " to "
				ElseIf j > rs + 1 Then
					glChampM(1, mTextNo) &= " and "
				End If
				glChampM(1, mTextNo) &= " " & Format(glChamp(mToSort(j)).NTDs, "")
			Next j
			fChampNetTD = True
		Else
			If sNOT > 2 Then
				For j = rs - 1 + sNOT To rs + 1 Step -1
					If Not glChamp(mToSort(j)).NTDs = glChamp(mToSort(1)).NTDs Then
						AddChampText(mToSort(j))
						SetElimChamp(mToSort(j), " eliminated at total net touchdowns stage.")
						tElims += 1
					End If
				Next j
				sNOT -= tElims
			End If
		End If

	End Function

	''' <summary>
	''' Runs the tiebreakers in the order held in glTBWC for one tied group. Each stage may shrink
	''' sNOT by dropping eliminated teams from the tail of mToSort. The group ends when one stage
	''' names a winner or every slot has been tried.
	''' </summary>
	Public Sub SortChampTeams(ByVal sNOT As Int32, ByVal sConf As Int32)
		' this routine will sort for the tournament selection
		Dim i As Int32
		Dim bFound As Boolean
		Dim sStart As Int32
		Dim bSortAgain As Boolean

		sStart = sNOT

		Do
			bSortAgain = False

			'this loop runs each routine and tests for criteria until teams are sorted or
			'	2 left and 5 softing processes are run

			For i = 1 To 20
				' A zero slot in glTBWC is skipped. Codes 1 to 10 choose the stage.
				If glTBWC(i) > 0 Then
					Select Case glTBWC(i)
						Case 1                  'good
							bFound = fChampHTH(sNOT, sConf)
						Case 2                  'good
							bFound = fChampConfRecord(sNOT, sConf)        'good 
						Case 3                  'good
							bFound = fChampCommonRecord(sNOT, sConf)
						Case 4                  'good
							bFound = fChampSOV(sNOT, sConf)               'GOOD
						Case 5                  'good
							bFound = fChampSOS(sNOT, sConf)               'GOOD

						Case 6                  'good
							bFound = fChampPSC(sNOT, sConf)

						Case 7                  'good
							bFound = fChampPS(sNOT, sConf)
						Case 8
							bFound = fChampNPConf(sNOT, sConf)
						Case 9
							bFound = fChampNetPtsAll(sNOT, sConf)
						Case 10
							bFound = fChampNetTD(sNOT, sConf)
					End Select
				End If

				'if down to 2 sort again
				If sNOT = 2 And sStart > 2 And Not bFound Then
					bSortAgain = True
					sStart = 2
				End If

				' Leaving the For loop after a restart lets the Do loop begin again from slot 1.
				If bFound Or bSortAgain Then Exit For

			Next i
		Loop While bSortAgain

		' If no stage separates the teams, the first sNOT - 1 of them are marked sorted in their
		' current order.
		If bFound = False Then      'set remaining tied teams to wild card
			For i = 1 To sNOT - 1
				glChamp(mToSort(i)).Sorted = True

				AddChampText(mToSort(i))

				AddWCOver(glChamp(mToSort(i)).Id)
				SetChampOverTeams(i + 1, sNOT, " based on the toss of a coin ")
			Next i
		End If      'end of setting remaining tied teams to wildcard because of tiebreaker
	End Sub

End Module
