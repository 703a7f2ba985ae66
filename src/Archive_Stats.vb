' Folds one finished game's per-player stat rows into running totals and into best-game
' leaderboards. ArchiveStats walks the current game's stat rows. For each player it asks
' GetStatID, GetStatTeamID and GetStatConfID for an index into the shared glPStats list, and
' AddStats adds the game row into each of those totals. The three lookups store the new index in
' the player's glUIDDB record, so later games reuse the same total rows. UpdateBest and SortBest
' keep a ten-place table per category in glBestGames.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Module Archive_Stats
	''' <summary>
	''' Looks up or creates the player's total row for one team. The six StatTeam slots fill in
	''' order, so the first zero slot means the team is not there yet. A new glPStats row is then
	''' appended with the player and team in Data(0) and Data(1), and its index is stored in the
	''' matching StatTeamID slot.
	''' </summary>
	Function GetStatTeamID(ByVal UID As Integer, ByVal Team As Integer) As Integer
		'Returns Team ID
		
		Dim i, n As Integer
		With glUIDDB(UID)
			For i = 0 To 5
				If .StatTeam(i) = Team Then Return .StatTeamID(i)
				If .StatTeam(i) = 0 Then
					.StatTeam(i) = Team
					glPStats.Add(New c_Stats1_COL(150))
					With glPStats(glPStats.Count - 1)
						.Data(0) = UID
						.Data(1) = Team
					End With
					.StatTeamID(i) = glPStats.Count - 1
					Return glPStats.Count - 1
				End If
			Next i
		End With
	End Function
	
	
	''' <summary>
	''' A stored index of 0 means no conference row yet. A new row is tagged in Data(1) with 200
	''' plus the conference number, and its index is stored in StatConfID(Conf).
	''' </summary>
	Function GetStatConfID(ByVal UID As Integer, ByVal Conf As Integer) As Integer
		'Returns Conference stat ID
		
		Dim i, n As Integer
		With glUIDDB(UID)
			If .StatConfID(Conf) > 0 Then Return .StatConfID(Conf)
			glPStats.Add(New c_Stats1_COL(150))
			With glPStats(glPStats.Count - 1)
				.Data(0) = UID
				.Data(1) = 200 + Conf
			End With
			.StatConfID(Conf) = glPStats.Count - 1
			Return glPStats.Count - 1
		End With
	End Function
	
	''' <summary>
	''' An overall row has no team tag: only Data(0) is set. StatID = 0 means none has been made
	''' yet.
	''' </summary>
	Function GetStatID(ByVal UID As Integer) As Integer
		'Returns stat ID
		
		Dim i, n As Integer
		With glUIDDB(UID)
			If .StatID = 0 Then
				glPStats.Add(New c_Stats1_COL(150))
				With glPStats(glPStats.Count - 1)
					.Data(0) = UID
				End With
				.StatID = glPStats.Count - 1
				Return glPStats.Count - 1
			End If
			Return .StatID
		End With
	End Function
	
	Sub ArchiveStats()
		
		'Sort stats into database
		Dim ID, i, Team As Integer
		
		With glGA.Item(glGlobal.RTSGame)
			' Stat rows before index 2 are not treated as player rows here.
			For i = 2 To .GAStats.Count - 1
				With .GAStats(i)
					Dim ok As Boolean = True
					
					' In college mode with FreeTeams set, players whose team ID is above FreeTeams
					' are left out of the archive. Their best-game entries below are still
					' updated.
					If glUserOpt.College = True And (glGA(glGlobal.RTSGame).TeamID(CInt(.Data(1))) > glSeasonOpt.FreeTeams And glSeasonOpt.FreeTeams > 0) Then
						ok = False
					End If
					
					If ok = True Then
						
						
						'Set player stat games played
						Dim j, ID2 As Integer
						' Stores the game id in the player's first empty slot of twenty. If all
						' twenty are taken, the game is not listed.
						For j = 1 To 20
							If glUIDDB(.Data(0)).Games(j) = 0 Then
								glUIDDB(.Data(0)).Games(j) = glGA(glGlobal.RTSGame).id
								Exit For
							End If
						Next j
						
						'Set player stats
						ID2 = GetStatID(.Data(0))
						AddStats(glPStats.Item(ID2), glGA.Item(glGlobal.RTSGame).GAStats.Item(i))
						' Must follow AddStats, because it reads Data(108), which AddStats
						' recomputes.
						glPStats(ID2).Data(118) = Math.Round((glPStats(ID2).Data(108) + glPStats(ID2).Data(75) - glPStats(ID2).Data(74) * 20 - glPStats(ID2).Data(77) * 20) / 10, 0)
						
						
						'Set player team stats
						ID2 = GetStatTeamID(.Data(0), glGA(glGlobal.RTSGame).TeamID((.Data(1))))
						AddStats(glPStats.Item(ID2), glGA.Item(glGlobal.RTSGame).GAStats.Item(i))
						
						'Set the Conference players stats
						ID2 = GetStatConfID(.Data(0), glTeamDB(glGA(glGlobal.RTSGame).TeamID((.Data(1)))).Conf)
						AddStats(glPStats.Item(ID2), glGA.Item(glGlobal.RTSGame).GAStats.Item(i))
						
					End If
					
					'Update Best Numbers
					Dim Sorter As Integer
					' Repeats the Data(112) points formula from AddStats for this single game. For
					' example, two summed fields equal to 1, with Data(37)=1, Data(26)=1 and
					' Data(49)=0, give 12 + 3 + 2 = 17.
					Sorter = CInt((.Data(13) + .Data(19) + .Data(22) + .Data(27) + .Data(61) + .Data(65) + .Data(81)) * 6)
					Sorter = CInt(Sorter + (.Data(37) * 3 + .Data(26) * 2 + .Data(49)))
					' The points score goes to category 4 when Data(36)+Data(48) is positive, and
					' to category 5 otherwise.
					If .Data(36) + .Data(48) > 0 Then
						UpdateBest(Sorter, CInt(.Data(0)), 4)
					Else
						UpdateBest(Sorter, CInt(.Data(0)), 5)
					End If
					UpdateBest(CInt(.Data(4)), CInt(.Data(0)), 6)
					UpdateBest(CInt(.Data(6)), CInt(.Data(0)), 7)
					UpdateBest(CInt(.Data(7)), CInt(.Data(0)), 8)
					UpdateBest(CInt(.Data(11)), CInt(.Data(0)), 9)
					UpdateBest(CInt(.Data(10)), CInt(.Data(0)), 10)
					UpdateBest(CInt(.Data(13)), CInt(.Data(0)), 11)
					UpdateBest(CInt(.Data(79)), CInt(.Data(0)), 12)
					UpdateBest(CInt(.Data(78)), CInt(.Data(0)), 13)
					UpdateBest(CInt(.Data(81)), CInt(.Data(0)), 14)
					UpdateBest(CInt(.Data(20)), CInt(.Data(0)), 15)
					UpdateBest(CInt(.Data(24)), CInt(.Data(0)), 16)
					UpdateBest(CInt(.Data(37)), CInt(.Data(0)), 17)
					UpdateBest(CInt(.Data(49)), CInt(.Data(0)), 18)
					UpdateBest(CInt(.Data(68)), CInt(.Data(0)), 19)
					UpdateBest(CInt(.Data(59)), CInt(.Data(0)), 20)
					UpdateBest(CInt(.Data(60)), CInt(.Data(0)), 21)
					UpdateBest(CInt(.Data(63)), CInt(.Data(0)), 22)
					UpdateBest(CInt(.Data(64)), CInt(.Data(0)), 23)
					
					
				End With
				
			Next i
		End With
	End Sub
	
	''' <summary>
	''' Row 10 is the lowest of the ten places. A value only enters if it strictly beats that row,
	''' and SortBest then moves it up to its place. Ties with the tenth entry are dropped.
	''' </summary>
	Sub UpdateBest(ByVal iStat As Integer, ByVal iID As Integer, ByVal iBest As Integer)
		If iStat > glBestGames(10, iBest).Total Then
			glBestGames(10, iBest).Game = glGA.Item(glGlobal.RTSGame).id
			glBestGames(10, iBest).id = iID
			glBestGames(10, iBest).Total = iStat
			SortBest(iBest)
		End If
	End Sub
	
	''' <summary>
	''' Works as one insertion pass. It assumes rows 1 to 9 are already in order and moves row 10 up
	''' by adjacent swaps, stopping at the first pair already in order. For example, totals 9,7,5
	''' with a new 8 in the last place swap past 5 and 7, then stop at 9. Down = True sorts
	''' ascending instead.
	''' </summary>
	Sub SortBest(ByVal iWhich As Integer, Optional ByVal Down As Boolean = False)
		Dim i As Integer
		Dim B As New c_BestGames
		
		For i = 9 To 1 Step -1
			Dim ok As Boolean = False
			If glBestGames(i + 1, iWhich).Total > glBestGames(i, iWhich).Total And Not Down Then ok = True
			If glBestGames(i + 1, iWhich).Total < glBestGames(i, iWhich).Total And Down Then ok = True
			
			If ok = True Then
				B.Game = glBestGames((i + 1), iWhich).Game
				B.id = glBestGames((i + 1), iWhich).id
				B.Total = glBestGames((i + 1), iWhich).Total
				glBestGames((i + 1), iWhich).Game = glBestGames(i, iWhich).Game
				glBestGames((i + 1), iWhich).id = glBestGames(i, iWhich).id
				glBestGames((i + 1), iWhich).Total = glBestGames(i, iWhich).Total
				glBestGames(i, iWhich).Game = B.Game
				glBestGames(i, iWhich).id = B.id
				glBestGames(i, iWhich).Total = B.Total
			Else
				Exit For
			End If
		Next i
	End Sub
	
	''' <summary>
	''' With FromGame = True, nothing is added and only the derived values from Data(91) upward are
	''' recomputed from the existing totals.
	''' </summary>
	Sub AddStats(ByRef iStat As c_Stats1_COL, ByRef iGame As c_Stats1_COL, Optional ByVal FromGame As Boolean = False)
		
		Dim D(4) As Single
		
		If FromGame = False Then
			' Data(84) counts the games added, and it is the divisor for the per-game averages
			' below.
			iStat.Data(84) += 1
			
			Dim i As Integer
			For i = 2 To 83
				Select Case i
					' These columns keep the largest single-game value instead of a running sum.
					Case 5, 12, 23, 50, 62, 66, 71, 80
						If iGame.Data(i) > iStat.Data(i) Then iStat.Data(i) = iGame.Data(i)
					Case Else
						iStat.Data(i) += iGame.Data(i)
				End Select
			Next i
			
			'Do totals here
			iStat.Data(89) += iGame.Data(89)
			iStat.Data(90) += iGame.Data(90)
			
		End If
		
		'Do percents here
		If iStat.Data(2) > 0 Then
			If glUserOpt.College Then
				D(1) = iStat.Data(3) / (iStat.Data(2)) * 100
				D(4) = iStat.Data(4) / iStat.Data(2)
				D(2) = iStat.Data(6) / iStat.Data(2) * 100
				D(3) = iStat.Data(7) * 100 / iStat.Data(2)
				iStat.Data(91) = CSng(D(1) + D(2) * 3.3 - (2 * D(3)) + 8.4 * D(4))
			Else
				'NFL QBR
				D(1) = CSng(((iStat.Data(3) / iStat.Data(2) * 100) - 30) * 0.05)
				If D(1) < 0 Then D(1) = 0
				If D(1) > 2.375 Then D(1) = 2.375
				D(2) = CSng(((iStat.Data(4) / iStat.Data(2)) - 3) * 0.25)
				If D(2) < 0 Then D(2) = 0
				If D(2) > 2.375 Then D(2) = 2.375
				D(3) = CSng(iStat.Data(6) / iStat.Data(2) * 100 * 0.2)
				If D(3) < 0 Then D(3) = 0
				If D(3) > 2.375 Then D(3) = 2.375
				D(4) = CSng(2.375 - (iStat.Data(7) * 100 / iStat.Data(2) * 0.25))
				If D(4) < 0 Then D(4) = 0
				If D(4) > 2.375 Then D(4) = 2.375
				iStat.Data(91) = (D(1) + D(2) + D(3) + D(4)) / 6 * 100
			End If
			iStat.Data(92) = iStat.Data(3) / iStat.Data(2)
			iStat.Data(93) = iStat.Data(7) / iStat.Data(2)
			iStat.Data(94) = iStat.Data(6) / iStat.Data(2)
			iStat.Data(95) = iStat.Data(4) / iStat.Data(2)
		End If
		If iStat.Data(3) > 0 Then iStat.Data(96) = iStat.Data(4) / iStat.Data(3)
		If iStat.Data(84) > 0 Then
			iStat.Data(97) = iStat.Data(2) / iStat.Data(84)
			iStat.Data(98) = iStat.Data(4) / iStat.Data(84)
		End If
		
		If iStat.Data(10) > 0 Then iStat.Data(99) = iStat.Data(11) / iStat.Data(10)
		If iStat.Data(84) > 0 Then
			iStat.Data(100) = iStat.Data(10) / iStat.Data(84)
			iStat.Data(101) = iStat.Data(11) / iStat.Data(84)
		End If
		If iStat.Data(78) > 0 Then iStat.Data(102) = iStat.Data(79) / iStat.Data(78)
		If iStat.Data(84) > 0 Then iStat.Data(103) = iStat.Data(79) / iStat.Data(84)
		If iStat.Data(53) > 0 Then iStat.Data(104) = iStat.Data(54) / iStat.Data(53)
		
		If iStat.Data(36) > 0 Then iStat.Data(105) = iStat.Data(37) / iStat.Data(36)
		If iStat.Data(48) > 0 Then iStat.Data(106) = iStat.Data(49) / iStat.Data(48)
		If iStat.Data(68) > 0 Then
			iStat.Data(107) = iStat.Data(69) / iStat.Data(68)
			iStat.Data(108) = (iStat.Data(69) - iStat.Data(70)) / iStat.Data(68)
		End If
		If iStat.Data(59) > 0 Then iStat.Data(109) = iStat.Data(60) / iStat.Data(59)
		If iStat.Data(63) > 0 Then iStat.Data(110) = iStat.Data(64) / iStat.Data(63)
		
		'Do "Points" here
		iStat.Data(111) = iStat.Data(13) + iStat.Data(19) + iStat.Data(22) + iStat.Data(27) + iStat.Data(61) + iStat.Data(65) + iStat.Data(81)
		' Data(111) is multiplied by 6, plus 3 per Data(37), 2 per Data(26) and 1 per Data(49).
		iStat.Data(112) = iStat.Data(111) * 6 + iStat.Data(37) * 3 + iStat.Data(26) * 2 + iStat.Data(49)
		iStat.Data(113) = iStat.Data(111) - iStat.Data(13) - iStat.Data(81)
		iStat.Data(114) = iStat.Data(37) * 3
		
	End Sub
	
End Module
