''' <summary>
''' Closes out a finished game and posts it to the season. FinishGame announces the end and, when a
''' connection is open, records the internet players' names by side. Only if the schedule entry is
''' not yet archived does it clear injuries, archive and save the game, advance the playoff bracket
''' or the standings, update weekly data and save the season. UpDateMatches is the bracket step: it
''' places the winner of one playoff game into a slot of the next game and sets that game's stadium
''' and weather forecast.
''' </summary>
Module Engine_FinishGame
    Public Sub FinishGame()
        ShowComm("Other\Time", "Over", "", False, False)
        If glInternet.Connected Then
            glGame(glGlobal.RTSGame).Internet = New c_GameInternet
            With glGame(glGlobal.RTSGame).Internet
                ' ClientTeam picks the side index for the client's names; the server's names take
                ' the other index.
                If glInternet.ClientTeam = 0 Then
                    .cName(0) = glInternet.ClientcName
                    .sName(0) = glInternet.ClientsName
                    .cName(1) = glInternet.ServercName
                    .sName(1) = glInternet.ServersName
                Else
                    .cName(1) = glInternet.ClientcName
                    .sName(1) = glInternet.ClientsName
                    .cName(0) = glInternet.ServercName
                    .sName(0) = glInternet.ServersName
                End If
                .Internet = True
            End With
        End If
        With glGame(glGlobal.RTSGame)
            KillSG(glGA(glGlobal.RTSGame).id)
            ' The schedule entry's Archived flag gates posting, so finishing a game whose entry is
            ' already archived only shows the finish screen.
            If glScheduleDB(glGA(glGlobal.RTSGame).id).Archived = False Then
                ClearGameInjuries()
                .Archived = True
                UpdateBestPlays()
                ClearGameInjuries()
                PostGameArchiveDB()
                Save_GA_New(False)
                If glSeasonOpt.Playoff Then
                    If glSeasonOpt.Tourney Then
                        UpdateTourneyNew()
                    Else
                        UpDateMatches()
                    End If
                Else
                    If glSeasonOpt.FreeTeams <> 1 Then
                        SetStandingsMaster()
                        If glUserOpt.College Then SetStandingsMasterC()
                    End If
                End If
                If glSeasonOpt.Exhibition = False Then UpdateWeekly()
                ' The season is saved here only outside an RTS run.
                If glRTS.InProgress = False Then LoadSaveSeason(False, False)
            End If
        End With
        ShowFinish()
    End Sub
    Public Sub UpDateMatches()
        ' Game 31 feeds no later game; the targets computed below end at 31.
        If glGA(glGlobal.RTSGame).id = 31 Then Exit Sub
        Dim TeamWin As Integer
        ' A tie goes to TeamID(1).
        If glGA(glGlobal.RTSGame).Pts(0, 0) > glGA(glGlobal.RTSGame).Pts(0, 1) Then
            TeamWin = glGA(glGlobal.RTSGame).TeamID(0)
        Else
            TeamWin = glGA(glGlobal.RTSGame).TeamID(1)
        End If
        Dim GameNo As Integer
        Dim d As Integer
        ' Games pair into the next round: ids 1 and 2 feed game 17, 3 and 4 feed 18, and so on up
        ' to 29 and 30 feeding 31. An odd id gives d 0 and an even id gives d 1, the winner's
        ' default slot.
        GameNo = 17 + Int((glGA(glGlobal.RTSGame).id - 1) / 2)
        d = (1 - (glGA(glGlobal.RTSGame).id Mod 2)) '0 = 1st, 1 = 2nd
        Dim Other As Integer
        Other = glScheduleDB(GameNo).t(1 - d)
        ' With no opponent placed yet, or with no seeding in force, the winner takes its default
        ' slot. Otherwise the lower Seed value goes to slot 0, and equal seeds leave the winner in
        ' slot 1.
        If Other = 0 Or (glSeasonOpt.Seeded = False And fSeedings() = False) Then
            glScheduleDB(GameNo).t(d) = TeamWin
        Else
            If glTeamDB(Other).Seed < glTeamDB(TeamWin).Seed Then
                glScheduleDB(GameNo).t(0) = TeamWin
                glScheduleDB(GameNo).t(1) = Other
            ElseIf glTeamDB(Other).Seed > glTeamDB(TeamWin).Seed Then
                glScheduleDB(GameNo).t(1) = TeamWin
                glScheduleDB(GameNo).t(0) = Other
            Else
                glScheduleDB(GameNo).t(1) = TeamWin
                glScheduleDB(GameNo).t(0) = Other
            End If
        End If
        ' For game 31, any nonzero Playoff_Stadium sets the site by its absolute value; for other
        ' games only a negative value does. The game is neutral when the slot 1 team's home
        ' stadium differs. Without a forced site, slot 1's stadium is used, and only game 31 then
        ' resets Neutral to False.
        If GameNo = 31 Then
            If glSeasonOpt.Playoff_Stadium <> 0 Then
                glScheduleDB(GameNo).Stadium = Math.Abs(glSeasonOpt.Playoff_Stadium)
                If glScheduleDB(GameNo).t(1) > 0 Then
                    glScheduleDB(GameNo).Neutral = False
                    If glTeamDB(glScheduleDB(GameNo).t(1)).Stadium <> Math.Abs(glSeasonOpt.Playoff_Stadium) Then glScheduleDB(GameNo).Neutral = True
                End If
            Else
                If glScheduleDB(GameNo).t(1) > 0 Then
                    glScheduleDB(GameNo).Stadium = glTeamDB(glScheduleDB(GameNo).t(1)).Stadium
                    glScheduleDB(GameNo).Neutral = False
                End If
            End If
        Else
            If glSeasonOpt.Playoff_Stadium < 0 Then
                glScheduleDB(GameNo).Stadium = -glSeasonOpt.Playoff_Stadium
                If glScheduleDB(GameNo).t(1) > 0 Then
                    glScheduleDB(GameNo).Neutral = False
                    If glTeamDB(glScheduleDB(GameNo).t(1)).Stadium <> Math.Abs(glSeasonOpt.Playoff_Stadium) Then glScheduleDB(GameNo).Neutral = True
                End If
            Else
                If glScheduleDB(GameNo).t(1) > 0 Then
                    glScheduleDB(GameNo).Stadium = glTeamDB(glScheduleDB(GameNo).t(1)).Stadium
                End If
            End If
        End If
        ' The cloud value is reset before SetWeatherForecast runs for the new pairing.
        glScheduleDB(GameNo).Weather.Cloud = -99
        SetWeatherForecast(GameNo)
        fSetEditPO(True)
    End Sub
End Module
