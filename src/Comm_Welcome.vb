''' <summary>
''' Opens each broadcast with welcome lines for regular-season, exhibition and postseason games.
''' ShowWelcomeV4 builds both teams' records and streaks from glStandingsDB. It shows the welcome,
''' then streak lines, then milestone lines for players close to season yardage marks. ShowWelcomePS
''' names the round and adds a semifinal or final line. Every line goes through ShowComm1 with the
''' Game\GameStart file, so the strings passed in the sNo and sNo1 slots fill *NO* and *NO1*.
''' </summary>
Module Comm_Welcome
    Sub ShowWelcomeV4()
        Dim sRecord1 As String = ""
        Dim sRecord2 As String = ""
        Dim sStreak1, sStreak2 As Integer
        Dim g As c_GA = glGA(glGlobal.RTSGame)
        ' Records and streaks are read only when offline. Online, both records stay empty and both
        ' streaks stay 0, so no streak line follows.
        If glInternet.Connected = False Then
            If glStandingsDB(g.TeamID(0)).Games > 0 Then
                ' A 5-3-1 team reads "5-3-1 " and a team without ties reads "5-3 "; the trailing
                ' space is part of the value.
                sRecord1 = Format(glStandingsDB(g.TeamID(0)).W, "") & "-" & Format(glStandingsDB(g.TeamID(0)).L, "")
                If glStandingsDB(g.TeamID(0)).t > 0 Then sRecord1 &= "-" & Format(glStandingsDB(g.TeamID(0)).t, "")
                sRecord1 &= " "
                sStreak1 = glStandingsDB(g.TeamID(0)).Streak
            End If
            If glStandingsDB(g.TeamID(1)).Games > 0 Then
                sRecord2 = Format(glStandingsDB(g.TeamID(1)).W, "") & "-" & Format(glStandingsDB(g.TeamID(1)).L, "")
                If glStandingsDB(g.TeamID(1)).t > 0 Then sRecord2 &= "-" & Format(glStandingsDB(g.TeamID(1)).t, "")
                sRecord2 &= " "
                sStreak2 = glStandingsDB(g.TeamID(1)).Streak
            End If
        End If

        ' In college mode, teams with an ID above glSeasonOpt.FreeTeams get no record here and are
        ' also skipped for streak and milestone lines. A scheduled game with a name is welcomed as
        ' a bowl, and its trimmed name fills *BOWL*.
        If glUserOpt.College Then
            If g.TeamID(0) > glSeasonOpt.FreeTeams Then sRecord1 = ""
            If g.TeamID(1) > glSeasonOpt.FreeTeams Then sRecord2 = ""
            If Trim(glScheduleDB(g.id).Name) <> "" Then
                ShowComm1("Game\GameStart", "WelcomeRSBowl", , sRecord1, sRecord2, , Trim(glScheduleDB(g.id).Name))
            Else
                ShowComm1("Game\GameStart", "WelcomeRS", , sRecord1, sRecord2)
            End If

        Else
            ShowComm1("Game\GameStart", "WelcomeRS", , sRecord1, sRecord2)

        End If

        ' A streak is mentioned from 3 games on. Its sign picks win or loss and its size is shown,
        ' so -4 gives HomeStreakLoss with "4". The N sections serve NickAll teams, and the home
        ' team's line comes before the visitor's.
        If Math.Abs(sStreak2) > 2 And Not (glUserOpt.College And g.TeamID(1) > glSeasonOpt.FreeTeams) Then
            If glGame(glGlobal.RTSGame).Teams(1).NickAll Then
                If sStreak2 < 0 Then
                    ShowComm1("Game\GameStart", "HomeStreakLossN", , Format(Math.Abs(sStreak2), ""))
                Else
                    ShowComm1("Game\GameStart", "HomeStreakWinN", , Format(Math.Abs(sStreak2), ""))
                End If
            Else
                If sStreak2 < 0 Then
                    ShowComm1("Game\GameStart", "HomeStreakLoss", , Format(Math.Abs(sStreak2), ""))
                Else
                    ShowComm1("Game\GameStart", "HomeStreakWin", , Format(Math.Abs(sStreak2), ""))
                End If
            End If
        End If

        If Math.Abs(sStreak1) > 2 And Not (glUserOpt.College And g.TeamID(0) > glSeasonOpt.FreeTeams) Then
            If glGame(glGlobal.RTSGame).Teams(0).NickAll Then
                If sStreak1 < 0 Then
                    ShowComm1("Game\GameStart", "VisitingStreakLossN", , Format(Math.Abs(sStreak1), ""))
                Else
                    ShowComm1("Game\GameStart", "VisitingStreakWinN", , Format(Math.Abs(sStreak1), ""))
                End If
            Else
                If sStreak1 < 0 Then
                    ShowComm1("Game\GameStart", "VisitingStreakLoss", , Format(Math.Abs(sStreak1), ""))

                Else
                    ShowComm1("Game\GameStart", "VisitingStreakWin", , Format(Math.Abs(sStreak1), ""))
                End If
            End If
        End If

        ' Each listed player from index 1 on is checked against five marks. A gap of 1 to 300
        ' yards to 3000 or 4000 passing, or 1 to 100 yards to 1000 or 2000 rushing or 1000
        ' receiving, yields a line that gives the gap. For example, SeasonYds 2850 gives "150".
        ' One player can produce several lines.
        For mTeam = 0 To 1
            If Not (glUserOpt.College And g.TeamID(mTeam) > glSeasonOpt.FreeTeams) Then
                With glGame(glGlobal.RTSGame)
                    For mCount = 1 To .Players(mTeam).Players.Count - 1
                        With .Players(mTeam).Players(mCount)
                            If .SeasonYds > 2699 And .SeasonYds < 3000 Then
                                sRecord1 = Format(3000 - .SeasonYds, "")
                                ShowComm1("Game\GameStart", "QB3000Yds", Trim(.cName) & " " & Trim(.sName), sRecord1)
                            End If
                            If .SeasonYds > 3699 And .SeasonYds < 4000 Then
                                sRecord1 = Format(4000 - .SeasonYds, "")
                                ShowComm1("Game\GameStart", "QB4000Yds", Trim(.cName) & " " & Trim(.sName), sRecord1)
                            End If
                            If .SeasonRYds > 899 And .SeasonRYds < 1000 Then
                                sRecord1 = Format(1000 - .SeasonRYds, "")
                                ShowComm1("Game\GameStart", "RB1000Yds", Trim(.cName) & " " & Trim(.sName), sRecord1)
                            End If
                            If .SeasonRYds > 1899 And .SeasonRYds < 2000 Then
                                sRecord1 = Format(2000 - .SeasonRYds, "")
                                ShowComm1("Game\GameStart", "RB2000Yds", Trim(.cName) & " " & Trim(.sName), sRecord1)
                            End If
                            If .SeasonPYds > 899 And .SeasonPYds < 1000 Then
                                sRecord1 = Format(1000 - .SeasonPYds, "")
                                ShowComm1("Game\GameStart", "WR1000Yds", Trim(.cName) & " " & Trim(.sName), sRecord1)
                            End If
                        End With
                    Next
                End With
            End If
        Next
        g = Nothing
    End Sub

    Sub ShowWelcomeEX()
        ShowComm1("Game\GameStart", "WelcomeEX")
    End Sub
    Sub ShowWelcomePS()
        Dim sRound As String
        ' In tourney seasons, fGetRound names the round from the week; otherwise the week indexes
        ' glSeasonOpt.Playoff_Round.
        If glSeasonOpt.Tourney Then
            sRound = fGetRound(glScheduleDB(glGA(glGlobal.RTSGame).id).Week)
        Else
            sRound = glSeasonOpt.Playoff_Round(glScheduleDB(glGA(glGlobal.RTSGame).id).Week)
        End If
        ShowComm1("Game\GameStart", "WelcomePS", , Trim(sRound))
        If glSeasonOpt.Tourney Then
            ' The final week is the week of the last entry in glScheduleNos. With 0 weeks left the
            ' final line is shown; otherwise a semifinal line names the next week's round.
            Dim mMaxWeek As Integer = glScheduleDB(glScheduleNos(glScheduleNos.Count - 1)).Week
            Dim mWeeksLeft As Integer = mMaxWeek - glScheduleDB(glGA(glGlobal.RTSGame).id).Week
            Select Case mWeeksLeft
                Case 0
                    ShowComm1("Game\GameStart", "PSFinal")
                Case Else
                    ShowComm1("Game\GameStart", "PSSemi", , fGetRound(glScheduleDB(glGA(glGlobal.RTSGame).id).Week + 1))
            End Select
        Else
            ' Outside tourneys the weeks are fixed: week 4 names round 5 in a semifinal line, and
            ' week 5 is the final.
            If glScheduleDB(glGA(glGlobal.RTSGame).id).Week = 4 Then
                ShowComm1("Game\GameStart", "PSSemi", , Trim(glSeasonOpt.Playoff_Round(5)))
            End If

            If glScheduleDB(glGA(glGlobal.RTSGame).id).Week = 5 Then
                ShowComm1("Game\GameStart", "PSFinal")
            End If
        End If
    End Sub
End Module
