''' <summary>
''' Clears one season's results so the league can be replayed, working on shared global collections
''' and options rather than passing data between methods. ResetSeason is the entry point and calls
''' the other reset routines in a fixed order: misc options, UIDs, injuries, standings, schedule,
''' best lists and stats. It then deletes files, rebuilds play-calling and polls, and finishes with
''' LoadSaveSeason. Most collections keep a placeholder at index 0 and store real entries from 1,
''' and the reset routines rebuild them that way. fGetFullPos separately turns a position number
''' into a short label.
''' </summary>
Module Database_Reset

    ''' <summary>
    ''' bDraft is accepted but not read in this body. KeepInj and KeepQBStarts are passed down to
    ''' the injury resets, and KeepQBStarts also skips SetStartingQBs further on.
    ''' </summary>
    Public Sub ResetSeason(Optional ByVal KeepInj As Boolean = False, Optional ByVal KeepQBStarts As Boolean = False, Optional ByVal Refresh As Boolean = False, Optional ByVal bMsg As Boolean = False, Optional ByVal bDraft As Boolean = False)

        '********************************************************************************************
        '  Reset Players/Defense Injuries
        '    Optionally keep records of injuries
        '    Optionally keep records of QB starts
        '********************************************************************************************
        If bMsg Then
            ' Refresh forces the label to repaint at once, so the progress text shows while the
            ' long reset runs on the same thread.
            glGlobal.ResetMsg.Text = "Data Reset"
            glGlobal.ResetMsg.Refresh()
        End If
        ' ResetMisc must run before ResetSchedule because it reads glScheduleDB(1).Week from the
        ' schedule as it still stands.
        ResetMisc()
        '********************************************************************************************
        '  Reset UID (unique identifiers for players and teams)
        '********************************************************************************************
        ResetUID()
        '********************************************************************************************
        '  Reset Player Injuries
        '********************************************************************************************
        ResetDef(KeepInj)
        ' RecalcInjuries runs later, after both injury tables and the schedule have been reset, so
        ' it works from cleared data.
        ResetPlayers(KeepInj, KeepQBStarts)
        '********************************************************************************************
        '  Reset Season's Standings (remove records)
        '********************************************************************************************
        ResetStandings()
        '********************************************************************************************
        '  Reset Season's Schedule (remove results of all games)
        '********************************************************************************************
        ResetSchedule()
        '********************************************************************************************
        '  Recalculate the start of injuries in Players
        '********************************************************************************************
        RecalcInjuries()
        '********************************************************************************************
        '  Reset Season's best games, plays and teams
        '********************************************************************************************
        ResetBest()
        '********************************************************************************************
        '  Reset Season's Stats (team and player stats)
        '********************************************************************************************
        ResetStats()
        '********************************************************************************************
        '  We are getting ready for the new season.  Let's remove all savegames and boxscores.
        '********************************************************************************************
        If bMsg Then
            glGlobal.ResetMsg.Text = "Removing Files"
            glGlobal.ResetMsg.Refresh()
        End If
        ' Savegames are always removed. Box scores survive only when Refresh is True.
        RemoveFiles(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Savegame")
        If Refresh = False Then RemoveFiles(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\BoxScores")
        '********************************************************************************************
        '  We are ready to save the new schedule
        '********************************************************************************************
        If bMsg Then
            glGlobal.ResetMsg.Text = "Saving Season"
            glGlobal.ResetMsg.Refresh()
        End If
        '********************************************************************************************
        '  Reset playcalling
        '********************************************************************************************
        For i = 0 To glTeamDB.Count - 1
            ' Team index 0 is included here, so the placeholder team also gets a fresh
            ' play-calling object.
            glTeamDB(i).PlayCalling = New c_PlayCalling
        Next
        SetFixtures()
        If glUserOpt.College = True Then
            ' ReDim without Preserve discards the previous poll contents. glCollPoll gets a second
            ' dimension of 0 to 20.
            ReDim glCollPoll(glSeasonOpt.FreeTeams, 20)
            ReDim glPoll(glSeasonOpt.FreeTeams)
            For i = 1 To glSeasonOpt.FreeTeams
                ' Each poll slot starts out holding its own team number, so slot 3 holds team 3
                ' until the poll is recomputed.
                glPoll(i) = i
            Next
        End If
        '********************************************************************************************
        '  Set the starting QBs
        '********************************************************************************************
        For i = 1 To glTeamDB.Count - 1
            ' When KeepQBStarts is True the existing starters are left in place, which matches
            ' ResetPlayers keeping the -1 entries.
            If KeepQBStarts = False Then SetStartingQBs(i)
        Next
        '********************************************************************************************
        '  Reset the Season's Standings
        '********************************************************************************************
        If glSeasonOpt.Playoff = False And glGlobal.Drafting = False Then
            ' Master standings are rebuilt only for a regular season that is not drafting, and not
            ' when FreeTeams is exactly 1.
            If glSeasonOpt.FreeTeams <> 1 Then
                SetStandingsMaster()
                If glUserOpt.College = True Then SetStandingsMasterC()
            End If
        End If
        '********************************************************************************************
        '  Save the season.
        '********************************************************************************************
        LoadSaveSeason(False, False)
    End Sub

    ''' <summary>
    ''' With bLegacy True, glBestPlays is left as it was; glBestGames and glBestTeams are always
    ''' rebuilt.
    ''' </summary>
    Public Sub ResetBest(Optional ByVal bLegacy As Boolean = False)

        ' ReDim replaces the arrays outright. The loops start at 1, so row and column 0 stay
        ' Nothing and callers must index from 1.
        ReDim glBestGames(10, 25)
        For i = 1 To 10
            For j = 1 To 25
                glBestGames(i, j) = New c_BestGames
            Next
        Next

        For i = 1 To 10
            ' Column 3 of each best-games row starts at 999 rather than 0, unlike every other new
            ' entry.
            glBestGames(i, 3).Total = 999
        Next

        If bLegacy = False Then
            ReDim glBestPlays(20, 7)
            For i = 1 To 20
                For j = 1 To 7
                    glBestPlays(i, j) = New c_BestPlays
                Next
            Next
        End If

        ReDim glBestTeams(24, 5, 4)
        For i = 1 To 24
            For j = 1 To 5
                For k = 1 To 4
                    glBestTeams(i, j, k) = New c_BestGames
                Next
            Next
        Next

    End Sub

    Public Sub ResetStats()
        ' The second dimension has one column per team plus one per conference, each count without
        ' its index-0 placeholder. ReDim without Preserve zeroes every value.
        ReDim glTStatsO(200, glteamDB.Count - 1 + glConfDB.Count - 1)
        ReDim glTStatsD(200, glteamDB.Count - 1 + glConfDB.Count - 1)
        glPStats.Clear()
        ' Player stats restart as a single fresh collection built with the argument 150.
        glPStats.Add(New c_Stats1_COL(150))
    End Sub

    Public Sub ResetSchedule(Optional ByVal bLegacy As Boolean = False)

        ' Playoff seasons rebuild the 31-game bracket from the original playoff team string, while
        ' regular seasons keep their games and wipe only the results.
        If glSeasonOpt.Playoff = True Then
            If glSeasonOpt.Tourney = True Then
                SetTourneySchedule()
            Else
                ' Dates and stadiums are copied out first because glScheduleDB.Clear below
                ' discards the old entries. This needs at least 31 games already present.
                Dim Date1(31, 3) As Object, Stad(31) As Integer
                Dim j As Integer
                For j = 1 To 31
                    Date1(j, 1) = glScheduleDB(j).Day
                    Date1(j, 2) = glScheduleDB(j).Month
                    Date1(j, 3) = glScheduleDB(j).Year
                    Stad(j) = glScheduleDB(j).Stadium
                Next
                glScheduleDB.Clear()
                ' Index 0 is a placeholder, so game j sits at glScheduleDB(j) and glScheduleNos(j)
                ' = j.
                glScheduleDB.Add(New c_ScheduleDB)
                glScheduleNos.Clear()
                glScheduleNos.Add(0)
                For j = 1 To 31
                    '*****************************************************************************************
                    '   Add Date
                    '*****************************************************************************************
                    glScheduleDB.Add(New c_ScheduleDB)
                    glScheduleNos.Add(j)
                    glScheduleDB(j).Day = Date1(j, 1)
                    glScheduleDB(j).Month = Date1(j, 2)
                    glScheduleDB(j).Year = Date1(j, 3)
                    '*****************************************************************************************
                    '   Add Teams
                    '*****************************************************************************************
                    glScheduleDB(j).t(0) = Val(Mid(glSeasonOpt.Playoff_TeamsOriginal, 1 + ((j - 1) * 6), 3))
                    glScheduleDB(j).t(1) = Val(Mid(glSeasonOpt.Playoff_TeamsOriginal, 4 + ((j - 1) * 6), 3))
                    '*****************************************************************************************
                    '   Add Stadium
                    '*****************************************************************************************
                    If (j = 31) Then
                        ' Game 31 uses the absolute value of Playoff_Stadium when it is nonzero.
                        ' The game is neutral unless that stadium is t(1)'s own.
                        If Math.Abs(glSeasonOpt.playoff_Stadium) <> 0 Then
                            glScheduleDB(j).Stadium = Math.Abs(glSeasonopt.playoff_Stadium)
                            If glScheduleDB(j).t(1) > 0 Then
                                If glteamdb(glScheduleDB(j).t(1)).Stadium = Math.Abs(glSeasonOpt.Playoff_Stadium) Then
                                Else
                                    glScheduleDB(j).Neutral = True
                                End If
                            End If
                        Else
                            If glScheduleDB(j).t(1) > 0 Then
                                glScheduleDB(j).Stadium = glTeamDB(glScheduleDB(j).t(1)).Stadium
                                glScheduleDB(j).Neutral = False
                            End If
                        End If
                    Else
                        ' A negative Playoff_Stadium forces every earlier game to that neutral
                        ' site. Otherwise t(1) hosts, but a stadium already saved for the game
                        ' (Stad(j) > 0) takes precedence.
                        If glSeasonOpt.Playoff_Stadium < 0 Then
                            glScheduleDB(j).Stadium = -glSeasonOpt.Playoff_Stadium
                            glScheduleDB(j).Neutral = True
                        Else
                            If glScheduleDB(j).t(1) > 0 Then
                                glScheduleDB(j).Stadium = glTeamDB(glScheduleDB(j).t(1)).Stadium
                                If Stad(j) > 0 Then glScheduleDB(j).Stadium = Stad(j)
                            End If
                        End If
                    End If
                    ' The week follows from the bracket shape: games 1-16, 17-24, 25-28 and 29-30
                    ' make weeks 1-4, and game 31 is week 5.
                    Select Case j
                        Case 1 To 16
                            glScheduleDB(j).Week = 1
                        Case 17 To 24
                            glScheduleDB(j).Week = 2
                        Case 25 To 28
                            glScheduleDB(j).Week = 3
                        Case 29 To 30
                            glScheduleDB(j).Week = 4
                        Case Else
                            glScheduleDB(j).Week = 5
                    End Select
                    glScheduleDB(j).id = j
                Next
                For i = 1 To 31
                    ' StartWeek is the week of the first game that has any team. If games 1-16 are
                    ' all empty but game 17 is filled, play starts in week 2.
                    If glScheduleDB(i).t(0) > 0 Or glScheduleDB(i).t(1) > 0 Then
                        glSeasonOpt.StartWeek = glScheduleDB(i).Week
                        Exit For
                    End If
                Next
                glSeasonOpt.CurrentWeek = glSeasonOpt.StartWeek
            End If
        Else
            For i = 1 To glScheduleDB.Count - 1
                glScheduleDB(i).Archived = False
                glScheduleDB(i).InProgress = False
                glScheduleDB(i).OT = False
                ' Every per-game record (player lines, team stats, quarter scores, MVP) is
                ' replaced or zeroed, but teams, dates and stadium stay, so the same schedule can
                ' be replayed.
                glScheduleDB(i).QB(0) = New c_ScheduleQB
                glScheduleDB(i).QB(1) = New c_ScheduleQB
                glScheduleDB(i).RB(0) = New c_ScheduleRB
                glScheduleDB(i).RB(1) = New c_ScheduleRB
                glScheduleDB(i).WR(0) = New c_ScheduleRB
                glScheduleDB(i).WR(1) = New c_ScheduleRB
                glScheduleDB(i).Def(0) = New c_ScheduleDef
                glScheduleDB(i).Def(1) = New c_ScheduleDef
                glScheduleDB(i).sT(0) = New c_ScheduleST
                glScheduleDB(i).sT(1) = New c_ScheduleST
                glScheduleDB(i).GAS = New c_TGAS
                glScheduleDB(i).Qtrs = 0
                For j = 0 To 5
                    glScheduleDB(i).SBQ(j, 0) = 0
                    glScheduleDB(i).SBQ(j, 1) = 0
                Next
                For j = 0 To 25
                    glScheduleDB(i).MVPStats(j) = 0
                Next
                glScheduleDB(i).MVP = 0
                glScheduleDB(i).TotScore = 0
                glScheduleDB(i).WLT(0) = ""
                glScheduleDB(i).WLT(1) = ""
            Next
        End If

        glWeekDB.Clear()
        ' glWeekDB gets one placeholder plus one entry for each week 1..MaxWeek.
        glWeekDB.Add(New c_Week)

        If glScheduleDB.Count - 1 > 0 Then
            ' MaxWeek is taken from the game at the last entry of glScheduleNos, so that game is
            ' expected to be in the latest week.
            Dim MaxWeek As Integer = glScheduleDB(glScheduleNos(glScheduleNos.Count - 1)).Week
            For i = 1 To MaxWeek
                glWeekDB.Add(New c_Week)
            Next
        End If

        If bLegacy = False Then
            For i = 1 To glScheduleDB.Count - 1
                ' Cloud is set to -99 for every game unless KeepWeather is on, in which case games
                ' with rain or snow keep their weather. SetWeatherForecast runs afterwards.
                If glGlobalOpt.KeepWeather = False Or (glScheduleDB(i).Weather.Rain = 0 And glScheduleDB(i).Weather.sNoW = 0) Then glScheduleDB(i).Weather.Cloud = -99
            Next
        End If

        SetWeatherForecast(0)

    End Sub

    Public Sub ResetStandings()
        ' Playoff-only seasons keep their standings untouched.
        If glSeasonOpt.Playoff = True Then Exit Sub
        glStandingsDB.Clear()
        glStandingsDB.Add(New c_StandingsDB)
        For i = 1 To glTeamDB.Count - 1
            glStandingsDB.Add(New c_StandingsDB)
            ' Standings entry i is built to line up with team i, copying its id, conference and
            ' division. Entry 0 is a placeholder.
            glStandingsDB(i).id = glTeamDB(i).id
            glStandingsDB(i).Conf = glTeamDB(i).Conf
            glStandingsDB(i).Div = glTeamDB(i).Div
        Next
        If glUserOpt.College = True Then
            ' College mode keeps a second, separate standings list that is rebuilt the same way.
            glStandingsConfDB.Clear()
            glStandingsConfDB.Add(New c_StandingsDB)
            For i = 1 To glTeamDB.Count - 1
                glStandingsConfDB.Add(New c_StandingsDB)
                glStandingsConfDB(i).id = glTeamDB(i).id
                glStandingsConfDB(i).Conf = glTeamDB(i).Conf
                glStandingsConfDB(i).Div = glTeamDB(i).Div
            Next
        End If
    End Sub

    ''' <summary>
    ''' Keep and QBStarts control which Injured(1..20) codes survive; everything else is cleared.
    ''' </summary>
    Public Sub ResetPlayers(ByVal Keep As Boolean, ByVal QBStarts As Boolean)
        For i = 1 To glPlayersDB.Count - 1
            glPlayersDB(i).InjThisSeason = 0
            For j = 1 To 20
                If Keep = True Then
                    ' With Keep True, only codes 2 and -3 are cleared. With Keep False, every
                    ' positive code and -3 are cleared.
                    If glPlayersDB(i).Injured(j) = 2 Or glPlayersDB(i).Injured(j) = -3 Then glPlayersDB(i).Injured(j) = 0
                Else
                    If glPlayersDB(i).Injured(j) > 0 Or glPlayersDB(i).Injured(j) = -3 Then glPlayersDB(i).Injured(j) = 0
                End If
                If glPlayersDB(i).Injured(j) = 999 Then
                    glPlayersDB(i).Injured(j) = 0
                End If
                If QBStarts = False Then
                    ' A -1 entry survives only when QBStarts is True.
                    If glPlayersDB(i).Injured(j) = -1 Then glPlayersDB(i).Injured(j) = 0
                End If
            Next
        Next
        For i = 1 To glPlayersDB.Count - 1
            For j = 1 To 20
                If glPlayersDB(i).Injured(j) = -3 Then glPlayersDB(i).Injured(j) = 0
            Next
        Next
    End Sub

    Public Function fSeasonDir() As String
        fSeasonDir = "Seasons"
        ' College mode selects the separate "Seasons_C" folder name.
        If glUserOpt.College = True Then fSeasonDir = "Seasons_C"
    End Function

    Public Sub ResetDef(ByVal Keep As Boolean)
        For i = 1 To glDefDB.Count - 1
            glDefDB(i).InjThisSeason = 0
            For j = 1 To 20
                If Keep = True Then
                    ' With Keep True, a defense's weekly entry survives only when it equals 1.
                    ' With Keep False, all 20 entries are zeroed.
                    If glDefDB(i).Injured(j) <> 1 Then glDefDB(i).Injured(j) = 0
                Else
                    glDefDB(i).Injured(j) = 0
                End If
                If glDefDB(i).Injured(j) = 999 Then
                    glDefDB(i).Injured(j) = 0
                End If
            Next
        Next
    End Sub

    Public Sub ResetUID()

        For i = 0 To glUIDDB.Count - 1
            For j = 0 To 5
                ' Each UID's six team-stat slots, 20 weekly game entries, conference slots 0-16
                ' and MVP record are cleared. DisplayUID then runs on the cleared data.
                glUIDDB(i).StatTeamID(j) = 0
                glUIDDB(i).StatTeam(j) = 0
            Next
            For j = 1 To 20
                glUIDDB(i).Games(j) = 0
            Next
            glUIDDB(i).StatID = 0
            For j = 0 To 16
                glUIDDB(i).StatConfID(j) = 0
            Next
            glUIDDB(i).MVP = New c_MVPDB
        Next

        DisplayUID()

    End Sub

    Public Sub ResetMisc()
        glSeasonOpt.Playoff_Teams = glSeasonOpt.Playoff_TeamsOriginal
        glSeasonOpt.Playoff_Teams = Space(186)
        ' A schedule holding only the index-0 placeholder starts at week 1. Otherwise play starts
        ' at the first game's week, and a positive StartWeek overrides both.
        If glScheduleDB.Count < 2 Then
            glSeasonOpt.CurrentWeek = 1
        Else
            glSeasonOpt.CurrentWeek = glScheduleDB(1).Week
        End If
        If glSeasonOpt.StartWeek > 0 Then glSeasonOpt.CurrentWeek = glSeasonOpt.StartWeek
        glRTS = New c_RTSDB
        glSeasonOpt.RTSGames = 0
        glSeasonOpt.RTSScores = 0
        For i = 1 To 20
            ' The weekly MVP tables are cleared for weeks 1-20 in all three columns. Column and
            ' row 0 are not touched.
            glSeasonOpt.MVPWeek(i, 0) = 0
            glSeasonOpt.MVPWeek(i, 1) = 0
            glSeasonOpt.MVPWeek(i, 2) = 0
            glSeasonOpt.MVPWeekTot(i, 0) = 0
            glSeasonOpt.MVPWeekTot(i, 1) = 0
            glSeasonOpt.MVPWeekTot(i, 2) = 0
            glSeasonOpt.MVPWeekTm(i, 0) = 0
            glSeasonOpt.MVPWeekTm(i, 1) = 0
            glSeasonOpt.MVPWeekTm(i, 2) = 0
        Next
    End Sub

    ''' <summary>
    ''' sP = 0 gives an empty string. Otherwise sP selects a 2-character slot, where slot n starts
    ''' at character 1 + (n - 1) * 2; for sP = 3 that is characters 5-6, trimmed.
    ''' </summary>
    Public Function fGetFullPos(ByVal sP As Integer, ByVal sT As Integer) As String
        If sP = 0 Then
            fGetFullPos = ""
        Else
            ' A team number outside 1..Count-1 has no team record to consult, so only the
            ' season-wide Y50 option picks the table.
            If sT < 1 Or sT > glTeamDB.Count - 1 Then
                If glSeasonOpt.Y50 Then
                    fGetFullPos = Trim(Mid("BBFBRBHBE FLOLC G LGRGT LTRTDLDEDTLBLBLBDBCBCBCBS FSSS", 1 + ((sP - 1) * 2), 2))
                Else
                    fGetFullPos = Trim(Mid("BBFBRBHBTEWROLC G LGRGT LTRTDLDEDTLBLBLBDBCBCBCBS FSSS", 1 + ((sP - 1) * 2), 2))
                End If
            Else
                ' The two tables differ only in slots 5 and 6. A team's own Y50 flag counts only
                ' when the team's Draft flag is False.
                If glSeasonOpt.Y50 = True Or (glTeamDB(sT).Draft = False And glTeamDB(sT).Y50 = True) Then
                    fGetFullPos = Trim(Mid("BBFBRBHBE FLOLC G LGRGT LTRTDLDEDTLBLBLBDBCBCBCBS FSSS", 1 + ((sP - 1) * 2), 2))
                Else
                    fGetFullPos = Trim(Mid("BBFBRBHBTEWROLC G LGRGT LTRTDLDEDTLBLBLBDBCBCBCBS FSSS", 1 + ((sP - 1) * 2), 2))
                End If
            End If
            ' Because trimming leaves the one-letter "E" from the Y50 table, it is widened to
            ' "END" here.
            If fGetFullPos = "E" Then fGetFullPos = "END"
        End If
    End Function

End Module
