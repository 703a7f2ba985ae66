' Moves a knockout bracket forward as games are archived. UpdateTourneyNew waits until
' fFinishedWeek reports a week complete. It then writes each winner into the first open team slot
' of the schedule and sets that game's venue. With Draw = 4, winners are stored as negative team
' numbers, and RandomDraw later shuffles them into real placements. fSetEditPO finds the current
' and last-archived weeks and can call ReSeed, which reorders a week's teams by seed.
' SetTourneyDate gives every schedule row a calendar day from its week number.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Module Archive_Tourney
	
	
	Sub UpdateTourneyNew()
		Dim i, T, Conf, ID, RID, j, n As Integer
		Dim iMod, Cap As Integer
		
		' T first holds the last schedule index. The For bound below reads it once, so T can then
		' be reused for the winning team.
		T = glScheduleDB.Count - 1
		
		'Can't update the last game
		If glGA.Item(glGlobal.RTSGame).id = T Then Exit Sub
		
		i = glScheduleDB(glGA.Item(glGlobal.RTSGame).id).Week
		
		If fFinishedWeek(i) = False Then Exit Sub
		
		iMod = 1
		If glSeasonOpt.Draw = 4 Then iMod = -1
		
		'Fill in this week
		For Conf = 1 To T
			If glScheduleDB(Conf).Week = i Then
				
				' Ties go to t(1), because t(0) only wins on a strictly higher score.
				If glScheduleDB(Conf).SBQ(0, 0) > glScheduleDB(Conf).SBQ(0, 1) Then
					T = glScheduleDB(Conf).t(0)
				Else
					T = glScheduleDB(Conf).t(1)
				End If
				'Get next team
				For ID = 1 To glScheduleDB.Count - 1
					If glScheduleDB(ID).t((0)) = 0 Then
						glScheduleDB(ID).t((0)) = T * iMod
						Exit For
					ElseIf glScheduleDB(ID).t((1)) = 0 Then
						glScheduleDB(ID).t((1)) = T * iMod
						If glScheduleDB(ID).t((1)) > 0 Then
							' When the filled row is the last one and Playoff_Stadium is set, that
							' venue is used, and the game is neutral unless it is t(1)'s own
							' stadium. Otherwise the placed team's stadium is used.
							If ID = glScheduleDB.Count - 1 And glSeasonOpt.Playoff_Stadium <> 0 Then
								glScheduleDB.Item(ID).Stadium = Math.Abs(glSeasonOpt.Playoff_Stadium)
								If glTeamDB(glScheduleDB(ID).t(1)).Stadium <> Math.Abs(glSeasonOpt.Playoff_Stadium) Then
									glScheduleDB(ID).Neutral = True
								End If
							Else
								glScheduleDB(ID).Stadium = glTeamDB(T).Stadium
							End If
						End If
						Exit For
					End If
				Next 
				'The is a switch half-way through, so that who ever goes first is swapped
				'Away team goes first
				If glSeasonOpt.Draw = 2 Then ' Boise style
					' If no open slot was found, the loop leaves ID one past the last row, and
					' this check skips the swap.
					If ID <= glScheduleDB.Count - 1 Then
						If glScheduleDB(ID).t(1) > 0 And glScheduleDB.Item(ID).t(0) > 0 Then
							' Swaps so that the lower team number sits in t(1), the slot whose
							' stadium is used, and then resets the venue.
							If glScheduleDB(ID).t(1) > glScheduleDB(ID).t(0) Then
								RID = glScheduleDB(ID).t(1)
								glScheduleDB(ID).t(1) = glScheduleDB(ID).t(0)
								glScheduleDB(ID).t(0) = RID
								If ID = glScheduleDB.Count - 1 And Math.Abs(glSeasonOpt.Playoff_Stadium) <> 0 Then
									glScheduleDB.Item(ID).Stadium = Math.Abs(glSeasonOpt.Playoff_Stadium)
									If glTeamDB(glScheduleDB(ID).t(1)).Stadium <> Math.Abs(glSeasonOpt.Playoff_Stadium) Then
										glScheduleDB(ID).Neutral = True
									Else
										glScheduleDB(ID).Neutral = False
									End If
								Else
									glScheduleDB(ID).Stadium = glTeamDB(glScheduleDB(ID).t(1)).Stadium
								End If
							End If
						End If
					End If
				End If
			End If
		Next Conf
		' Negative placeholders from Draw = 4 are only resolved when no RTS game is in progress.
		If iMod = -1 Then If glRTS.InProgress = False Then RandomDraw()
		
		'Clear weather for this week
		For n = 1 To glScheduleDB.Count - 1
			' A Cloud value of -99 marks the week's weather as unset before SetWeatherForecast
			' runs.
			If glScheduleDB(n).Week = i Then glScheduleDB(n).Weather.Cloud = -99
		Next 
		
		SetWeatherForecast(0)
		
		
	End Sub
	
	Function fFinishedWeek(ByVal sW As Integer) As Boolean
		'Returns true if all games are archived for a particular week
		'sW = week to check for archives
		
		fFinishedWeek = True
		Dim i, n As Integer
		
		For i = 1 To glScheduleDB.Count - 1
			If glScheduleDB(i).Week = sW Then
				If glScheduleDB(i).Archived = False Then
					fFinishedWeek = False
					Exit For
				End If
			End If
		Next 
		
		Exit Function
	End Function
	
	
	Function fSeedings() As Boolean
		'Returns true if there seed set for any teams
		
		Dim i As Integer
		
		For i = 1 To glTeamDB.Count - 1
			If glTeamDB(i).Seed > 0 Then Return True
		Next 
	End Function
	
	Function fSetEditPO(Optional ByVal sSeed As Boolean = False) As Boolean
		
		'If returns true then new week is set and Playoffs is ready to be edited
		'If False then this last week still needs to be played before continuing with the new week
		
		Dim Sweek, CWeek, Nsweek, WC As Integer
		Dim i As Integer
		Dim ID As Integer
		
		fSetEditPO = False
		
		'Set current week to lowest week that isn't archived
		For i = 1 To glScheduleDB.Count - 1
			' Rows are visited in glScheduleNos order. Sweek ends as the week of the last archived
			' row in that order, and CWeek as the week of the first unarchived row with both teams
			' placed.
			ID = glScheduleNos(i)
			If glScheduleDB(ID).Archived = True Then Sweek = glScheduleDB(ID).Week
			If CWeek = 0 Then If glScheduleDB(ID).t(0) > 0 Then If glScheduleDB(ID).t(1) > 0 Then If glScheduleDB(ID).Archived = False Then CWeek = glScheduleDB(ID).Week
			If CWeek = glScheduleDB(ID).Week Then WC += 1
		Next 
		
		' With sSeed set, the function only reseeds and returns False. Without it, it returns True
		' when the previous week is fully archived or nothing is archived yet. Week 1 always
		' returns False.
		If sSeed = True Then
			'Set the correct seeding for the next weeks games
			If Sweek = CWeek - 1 Then ' If CWeek - 1 isn't archived yet then don't resset the seeding
				If glSeasonOpt.Seeded = True Or fSeedings() = True Then ReSeed(CWeek)
			End If
		Else 'Change the flag that Playoffs is ready to be edited
			If Sweek = CWeek - 1 Or Sweek = 0 Then fSetEditPO = True
		End If
		
		SetWeatherForecast(0)
		If CWeek = 1 Then fSetEditPO = False
	End Function
	
	Sub ReSeed(ByVal sWeek As Integer)
		'Sorts the teams so that they meet properly according to seeding
		
		Dim t(8), Seed(8) As Integer
		Dim X, ID, T1, Y, i, n As Integer
		Dim Match As String = ""
		Dim Start, Stop_Renamed As Integer
		
		'Leave if one team is undecided
		For i = 1 To 31
			If glScheduleDB(i).Week = sWeek Then
				If glScheduleDB(i).t(0) = 0 Or glScheduleDB(i).t(1) = 0 Then Exit Sub
			End If
		Next 
		
		For n = 1 To 2
			'Get the match numbers rights
			Select Case sWeek
				Case 2
					' In VB, True converts to -1, so n = 2 shifts the range. For week 2, n = 1
					' covers rows 17 to 20 and n = 2 covers rows 21 to 24. For week 5, both passes
					' cover row 31.
					Start = 17 - (n = 2) * 4
					Stop_Renamed = 20 - (n = 2) * 4
					Match = "63725481"
				Case 3
					Start = 25 - (n = 2) * 2
					Stop_Renamed = 26 - (n = 2) * 2
					Match = "3241"
				Case 4
					Start = 29 - (n = 2)
					Stop_Renamed = 29 - (n = 2)
					Match = "21"
				Case 5
					Start = 31
					Stop_Renamed = 31
					Match = "21"
			End Select
			X = 0
			Dim Done As Boolean
			For i = Start To Stop_Renamed
				X = X + 1
				t(X) = glScheduleDB(i).t(0)
				Seed(X) = glTeamDB.Item(glScheduleDB(i).t(0)).Seed
				X = X + 1
				t(X) = glScheduleDB(i).t(1)
				Seed(X) = glTeamDB.Item(glScheduleDB(i).t(1)).Seed
			Next 
			' Bubble sort by seed, lowest first, which moves the team numbers along with their
			' seeds.
			Do 
				Done = True
				For i = 1 To X - 1
					If Seed(i) > Seed(i + 1) Then
						Y = Seed(i)
						Seed(i) = Seed(i + 1)
						Seed(i + 1) = Y
						Y = t(i)
						t(i) = t(i + 1)
						t(i + 1) = Y
						Done = False
					End If
				Next 
			Loop Until Done = True
			
			X = 0
			For i = Start To Stop_Renamed
				X = X + 1
				' Each digit of Match picks a position in the sorted list. With "21", t(0) gets
				' the team at position 2 and t(1) the team at position 1.
				glScheduleDB.Item(i).t(0) = t(Val(Mid(Match, X, 1)))
				X = X + 1
				glScheduleDB.Item(i).t(1) = t(Val(Mid(Match, X, 1)))
				
				' Row 31 uses Playoff_Stadium whenever it is nonzero. The other rows use it only
				' when it is negative, and otherwise take t(1)'s stadium.
				If i = 31 Then
					If glSeasonOpt.Playoff_Stadium <> 0 Then
						glScheduleDB.Item(i).Stadium = Math.Abs(glSeasonOpt.Playoff_Stadium)
						glScheduleDB.Item(i).Neutral = False
						If glScheduleDB(i).t(1) > 0 Then If glTeamDB(glScheduleDB(i).t(1)).Stadium <> Math.Abs(glSeasonOpt.Playoff_Stadium) Then glScheduleDB(i).Neutral = True
					Else
						If glScheduleDB.Item(i).t(1) > 0 Then
							glScheduleDB.Item(i).Stadium = glTeamDB.Item(glScheduleDB.Item(i).t(1)).Stadium
							glScheduleDB(i).Neutral = False
						End If
					End If
				Else
					If glSeasonOpt.Playoff_Stadium < 0 Then
						glScheduleDB.Item(i).Stadium = -glSeasonOpt.Playoff_Stadium
						If glTeamDB(glScheduleDB(i).t(1)).Stadium <> Math.Abs(glSeasonOpt.Playoff_Stadium) Then glScheduleDB(i).Neutral = True
					Else
						If glScheduleDB.Item(i).t(1) > 0 Then glScheduleDB.Item(i).Stadium = glTeamDB.Item(glScheduleDB.Item(i).t(1)).Stadium
					End If
				End If
			Next 
			
		Next 
		
	End Sub
	
	Sub RandomDraw()
		'Draws Manually if needed
		
		Dim Draw() As Integer
		Dim i, X, Y, T, k, Week As Integer
		k = 0
		Week = 0
		
		ReDim Draw(0)
		' Collects the team numbers from every negative placeholder, positive, into Draw(1..k), in
		' schedule order.
		For i = 1 To glScheduleDB.Count - 1
			If glScheduleDB(i).t(0) < 0 Then
				k = k + 1
				ReDim Preserve Draw(k)
				Draw(k) = -glScheduleDB(i).t(0)
			End If
			If glScheduleDB(i).t(1) < 0 Then
				k = k + 1
				ReDim Preserve Draw(k)
				Draw(k) = -glScheduleDB(i).t(1)
			End If
		Next 
		
		'Leave is no teams to allocate
		If k = 0 Then Exit Sub
		
		'Allocate teams at random
		
		For i = 1 To 1000
			X = fRand(CUInt(k), 0)
			Y = fRand(CUInt(k), 0)
			T = Draw(X)
			Draw(X) = Draw(Y)
			Draw(Y) = T
		Next 
		
		k = 0
		
		' Hands the shuffled teams back in the same slot order. Only the first week found with
		' placeholders gets real, positive teams. Later weeks keep negative values until a later
		' draw.
		For i = 1 To glScheduleDB.Count - 1
			If glScheduleDB(i).t(0) < 0 Then
				If Week = 0 Then Week = glScheduleDB(i).Week
				k = k + 1
				If Week = glScheduleDB(i).Week Then
					glScheduleDB(i).t(0) = Draw(k)
				Else
					glScheduleDB(i).t(0) = -Draw(k)
				End If
			End If
			If glScheduleDB(i).t(1) < 0 Then
				If Week = 0 Then Week = glScheduleDB(i).Week
				k = k + 1
				If Week = glScheduleDB(i).Week Then
					glScheduleDB(i).t(1) = Draw(k)
				Else
					glScheduleDB(i).t(1) = -Draw(k)
				End If
			End If
			' Resets the venue for every row whose t(1) is a real team, not only the rows just
			' drawn.
			If glScheduleDB(i).t(1) > 0 Then
				If i = glScheduleDB.Count - 1 And glSeasonOpt.Playoff_Stadium <> 0 Then
					glScheduleDB.Item(i).Stadium = Math.Abs(glSeasonOpt.Playoff_Stadium)
					If glTeamDB(glScheduleDB(i).t(1)).Stadium <> Math.Abs(glSeasonOpt.Playoff_Stadium) Then glScheduleDB(i).Neutral = True
				Else
					glScheduleDB(i).Stadium = glTeamDB(glScheduleDB(i).t(1)).Stadium
				End If
			End If
		Next 
	End Sub
	
	
	Sub SetTourneyDate(ByVal sStartDay As Integer, ByVal sStartMonth As Integer, ByVal sStartYear As Integer)
		
		Dim D, i As Integer
		Dim Done As Boolean
		
		For i = 1 To glScheduleDB.Count - 1
			
			' Each week is seven days on from the start, and the last row moves one week further
			' when ByeWeek is on. For example, start day 28, week 2 gives day 35. In a 31-day
			' month, that becomes day 4 of the next month.
			glScheduleDB.Item(i).Day = sStartDay + (glScheduleDB.Item(i).Week - 1) * 7
			If i = glScheduleDB.Count - 1 Then If glSeasonOpt.ByeWeek = True Then glScheduleDB.Item(i).Day += 7
			glScheduleDB.Item(i).Month = sStartMonth
			glScheduleDB.Item(i).Year = sStartYear
			Done = False
			Do 
				Select Case glScheduleDB.Item(i).Month
					Case 4, 6, 9, 11
						D = 30
					Case 2
						D = 28
						' Gregorian leap rule: years divisible by 4 have 29 days in February,
						' except century years not divisible by 400.
						If glScheduleDB.Item(i).Year Mod 4 = 0 And (glScheduleDB.Item(i).Year Mod 100 <> 0 Or glScheduleDB.Item(i).Year Mod 400 = 0) Then D = 29
					Case Else
						D = 31
				End Select
				If glScheduleDB.Item(i).Day > D Then
					glScheduleDB.Item(i).Month = glScheduleDB.Item(i).Month + 1
					If glScheduleDB.Item(i).Month = 13 Then
						glScheduleDB.Item(i).Month = 1
						glScheduleDB.Item(i).Year = glScheduleDB.Item(i).Year + 1
					End If
					glScheduleDB.Item(i).Day = glScheduleDB.Item(i).Day - D
				Else
					Done = True
				End If
			Loop Until Done = True
			
		Next 
		
		glSeasonOpt.TourneyDate = True
	End Sub
	
End Module
