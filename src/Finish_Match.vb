' Runs the post-game chain for the current game unless its schedule row is already archived: best
' plays, injuries (skipped on import), archiving, saving, then the bracket or standings, and the
' weekly update.
Option Strict Off
Option Explicit On
Module Finish_Match
	
	Sub FinishMatch(Optional ByVal sImport As Boolean = False)
		If glScheduleDB(glGA.Item(glGlobal.RTSGame).id).Archived = True Then Exit Sub
		UpdateBestPlays()
		If sImport = False Then ClearGameInjuries()
		PostGameArchiveDB()
		If glQuick = False Then Save_GA_New(False)
		If glSeasonOpt.Playoff Then
			If glSeasonOpt.Tourney Then
				UpdateTourneyNew()
			Else
				UpDateMatches()
			End If
		Else
			If Not glSeasonOpt.FreeTeams = 1 Then
				SetStandingsMaster()
				If glUserOpt.College Then SetStandingsMasterC()
			End If
		End If
		If Not glSeasonOpt.Exhibition And Not glQuick Then UpdateWeekly()
	End Sub
	
End Module
