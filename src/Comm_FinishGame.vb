''' <summary>
''' Builds the end-of-game commentary for the game indexed by glGlobal.RTSGame. ShowFinish reads the
''' final score from glGA, where index 1 of Pts is the home side and index 0 the visitors. From it,
''' ShowFinish sends a series of keyed lines to ShowComm1: a result sound, scoring and margin
''' remarks, playoff round text, team records and streaks, the MVP line and individual stat
''' milestones. It then calls CommEOG_Injuries for per-team injury lines and ends with FireComm, so
''' every commentary call for the game is made before FireComm runs.
''' </summary>
Module Comm_FinishGame
    Sub ShowFinish()
        Dim M As Integer, ptHome As Integer, ptVisit As Integer, Years As String, Str As String, sHold As String = "", i As Integer, D As Integer
        ' Selects the commentary section: every line before the MVP line comes from GameEndNick
        ' instead when the visiting team's NickAll flag is set, while the MVP and milestone lines
        ' always use GameEnd.
        Dim Season As String = "GameEnd"

        With glGame(glGlobal.RTSGame)
            If .Teams(0).NickAll = True Then Season = "GameEndNick"

            ' Sounds play only when the game is not on autoplay or is being watched; 16 follows a
            ' home win, 17 a visiting win and 18 a tie.
            If glGA(glGlobal.RTSGame).Pts(0, 1) > glGA(glGlobal.RTSGame).Pts(0, 0) Then
                If .AutoPlay = False Or .Viewing = True Then PlaySound(16)
            ElseIf glGA(glGlobal.RTSGame).Pts(0, 1) < glGA(glGlobal.RTSGame).Pts(0, 0) Then
                If .AutoPlay = False Or .Viewing = True Then PlaySound(17)
            Else
                If .AutoPlay = False Or .Viewing = True Then PlaySound(18)
            End If

            ' The two scoring remarks are independent checks: more than 60 combined points draws
            ' Offense, and a total under 30 with both sides under 17, e.g. 13-10, draws Defense,
            ' while 28-28 gets neither.
            If glGA(glGlobal.RTSGame).Pts(0, 0) + glGA(glGlobal.RTSGame).Pts(0, 1) > 60 Then
                ShowComm1("Game\" & Season, "Offense")
            End If

            If glGA(glGlobal.RTSGame).Pts(0, 0) + glGA(glGlobal.RTSGame).Pts(0, 1) < 30 Then
                If glGA(glGlobal.RTSGame).Pts(0, 0) < 17 And glGA(glGlobal.RTSGame).Pts(0, 1) < 17 Then
                    ShowComm1("Game\" & Season, "Defense")
                End If
            End If

            ' An overtime game that did not end tied always uses ResultOT; otherwise the absolute
            ' margin picks a bucket, e.g. 24-17 gives 7 and Result4-7Pts, 35-20 gives 15 and
            ' Result15-28Pts.
            If glGA(glGlobal.RTSGame).OT = True And glGA(glGlobal.RTSGame).Pts(0, 0) <> glGA(glGlobal.RTSGame).Pts(0, 1) Then
                ShowComm1("Game\" & Season, "ResultOT")
            Else
                Select Case Math.Abs(glGA(glGlobal.RTSGame).Pts(0, 0) - glGA(glGlobal.RTSGame).Pts(0, 1))
                    Case 0
                        ShowComm1("Game\" & Season, "ResultTie")
                    Case 1
                        ShowComm1("Game\" & Season, "Result1Pt")
                    Case 2, 3
                        ShowComm1("Game\" & Season, "Result2-3Pts")
                    Case 4 To 7
                        ShowComm1("Game\" & Season, "Result4-7Pts")
                    Case 8 To 14
                        ShowComm1("Game\" & Season, "Result8-14Pts")
                    Case 15 To 28
                        ShowComm1("Game\" & Season, "Result15-28Pts")
                    Case Else
                        ShowComm1("Game\" & Season, "Result29+")
                End Select
            End If

            If glSeasonOpt.Playoff = True Then
                If glSeasonOpt.Tourney = True Then
                    ' In tournament play the week of the last entry in glScheduleNos marks the
                    ' final: a game in that week gets PSFinal with its own round name, and any
                    ' earlier game gets PSSemi with the name of the following week's round.
                    M = glScheduleDB(glScheduleNos(glScheduleNos.Count - 1)).Week
                    Select Case M - glScheduleDB(glGA(glGlobal.RTSGame).ID).Week
                        Case 0
                            ShowComm1("Game\" & Season, "PSFinal", , fGetRound(glScheduleDB(glGA(glGlobal.RTSGame).ID).Week))
                        Case Else
                            ShowComm1("Game\" & Season, "PSSemi", , fGetRound(glScheduleDB(glGA(glGlobal.RTSGame).ID).Week + 1))
                    End Select
                Else
                    ' Without a tournament, playoff weeks 1 to 4 announce the next round through
                    ' Playoff_Round(week + 1), and week 5 is treated as the final, reusing
                    ' Playoff_Round(5).
                    If glScheduleDB(glGA(glGlobal.RTSGame).ID).Week = 1 Then ShowComm1("Game\" & Season, "PSSemi", , Trim$(glSeasonOpt.Playoff_Round(2)))
                    If glScheduleDB(glGA(glGlobal.RTSGame).ID).Week = 2 Then ShowComm1("Game\" & Season, "PSSemi", , Trim$(glSeasonOpt.Playoff_Round(3)))
                    If glScheduleDB(glGA(glGlobal.RTSGame).ID).Week = 3 Then ShowComm1("Game\" & Season, "PSSemi", , Trim$(glSeasonOpt.Playoff_Round(4)))
                    If glScheduleDB(glGA(glGlobal.RTSGame).ID).Week = 4 Then ShowComm1("Game\" & Season, "PSSemi", , Trim$(glSeasonOpt.Playoff_Round(5)))
                    If glScheduleDB(glGA(glGlobal.RTSGame).ID).Week = 5 Then ShowComm1("Game\" & Season, "PSFinal", , Trim$(glSeasonOpt.Playoff_Round(5)))
                End If
            End If

            ' Records and streaks are reported only in the regular season and only when not
            ' connected online.
            If glSeasonOpt.Playoff = False And glInternet.Connected = False Then
                If glStandingsDB(glGA(glGlobal.RTSGame).TeamID(1)).Games > 0 Then
                    ' Record text is wins-losses, with ties appended only when nonzero and a
                    ' trailing space added, e.g. W 7, L 3, T 1 gives "7-3-1 "; it is only rebuilt
                    ' for a team that has played games.
                    sHold = Format$(glStandingsDB(glGA(glGlobal.RTSGame).TeamID(1)).W, "") & "-" & Format$(glStandingsDB(glGA(glGlobal.RTSGame).TeamID(1)).L, "")
                    If glStandingsDB(glGA(glGlobal.RTSGame).TeamID(1)).t > 0 Then
                        sHold = sHold & "-" & Format$(glStandingsDB(glGA(glGlobal.RTSGame).TeamID(1)).t, "")
                    End If
                    sHold = sHold & " "
                    ' Streak is signed: below -2 reports a losing streak of its magnitude, above 2
                    ' a winning streak, so runs of one or two games are never mentioned.
                    i = glStandingsDB(glGA(glGlobal.RTSGame).TeamID(1)).Streak
                End If

                ' In college mode only teams whose ID is at most FreeTeams get record and streak
                ' lines; with College off both teams get them.
                If glUserOpt.College = False Or .Teams(1).ID <= glSeasonOpt.FreeTeams Then
                    If glGA(glGlobal.RTSGame).Pts(0, 1) > glGA(glGlobal.RTSGame).Pts(0, 0) Then
                        ShowComm1("Game\" & Season, "HomeTeamRecordWin", , sHold)
                    ElseIf glGA(glGlobal.RTSGame).Pts(0, 1) = glGA(glGlobal.RTSGame).Pts(0, 0) Then
                        ShowComm1("Game\" & Season, "HomeTeamRecordTie", , sHold)
                    Else
                        ShowComm1("Game\" & Season, "HomeTeamRecordLose", , sHold)
                    End If

                    If i < -2 Then ShowComm1("Game\" & Season, "HomeTeamLoseStreak", , Format$(0 - i, ""))
                    If i > 2 Then ShowComm1("Game\" & Season, "HomeTeamWinStreak", , Format(i, ""))
                End If

                If glStandingsDB(glGA(glGlobal.RTSGame).TeamID(0)).Games > 0 Then
                    sHold = Format$(glStandingsDB(glGA(glGlobal.RTSGame).TeamID(0)).W, "") & "-" & Format$(glStandingsDB(glGA(glGlobal.RTSGame).TeamID(0)).L, "")
                    If glStandingsDB(glGA(glGlobal.RTSGame).TeamID(0)).t > 0 Then
                        sHold = sHold & "-" & Format$(glStandingsDB(glGA(glGlobal.RTSGame).TeamID(0)).t, "")
                    End If
                    sHold = sHold & " "
                    i = glStandingsDB(glGA(glGlobal.RTSGame).TeamID(0)).Streak
                End If

                If glUserOpt.College = False Or .Teams(0).ID <= glSeasonOpt.FreeTeams Then
                    If glGA(glGlobal.RTSGame).Pts(0, 0) > glGA(glGlobal.RTSGame).Pts(0, 1) Then
                        ShowComm1("Game\" & Season, "VisitingTeamRecordWin", , sHold)
                    ElseIf glGA(glGlobal.RTSGame).Pts(0, 0) = glGA(glGlobal.RTSGame).Pts(0, 1) Then
                        ShowComm1("Game\" & Season, "VisitingTeamRecordTie", , sHold)
                    Else
                        ShowComm1("Game\" & Season, "VisitingTeamRecordLose", , sHold)
                    End If

                    If i < -2 Then ShowComm1("Game\" & Season, "VisitingTeamLoseStreak", , Format$(0 - i, ""))
                    If i > 2 Then ShowComm1("Game\" & Season, "VisitingTeamWinStreak", , Format(i, ""))
                End If
            End If


            ' The MVP comes from this game's schedule entry, and fGetYearPlayer and fGetMVPString
            ' turn it into the two texts passed to the MVP line.
            ShowComm1("Game\GameEnd", "MVP", fGetYearPlayer(glScheduleDB(glGA(glGlobal.RTSGame).ID).MVP), fGetMVPString(glGA(glGlobal.RTSGame).ID))

            With glGA(glGlobal.RTSGame)
                ' Walks the per-player stat rows from index 2 onward; the game's MVP is excluded
                ' from every milestone, so the MVP is not announced twice.
                For i = 2 To .GAStats.Count - 1
                    With .GAStats(i)
                        ' Passing tiers are tested high to low, so 450 yards yields only 400Pass;
                        ' completions-attempts such as "25-38" go in sHold and the yardage goes in
                        ' Years.
                        If .Data(Stat.passYD) >= 300 And .Data(Stat.Player) <> glScheduleDB(glGA(glGlobal.RTSGame).ID).MVP Then
                            Str = Trim$(glUIDDB(.Data(Stat.Player)).cName) & " " & Trim$(glUIDDB(.Data(Stat.Player)).sName)
                            sHold = Format$(.Data(Stat.passC), "") & "-" & Format$(.Data(Stat.passA), "")
                            Years = Format$(.Data(Stat.passYD), "")
                            Select Case .Data(Stat.passYD)
                                Case Is >= 500
                                    ShowComm1("Game\GameEnd", "500Pass", Str, sHold, Years)
                                Case Is >= 400
                                    ShowComm1("Game\GameEnd", "400Pass", Str, sHold, Years)
                                Case Else
                                    ShowComm1("Game\GameEnd", "300Pass", Str, sHold, Years)
                            End Select
                        End If

                        If .Data(Stat.RushYD) >= 100 And .Data(Stat.Player) <> glScheduleDB(glGA(glGlobal.RTSGame).ID).MVP Then
                            Str = Trim$(glUIDDB(.Data(Stat.Player)).cName) & " " & Trim$(glUIDDB(.Data(Stat.Player)).sName)
                            Years = Format$(.Data(Stat.RushYD), "")
                            ' Rushing uses the same descending tiers at 200, 150 and 100 yards,
                            ' passing the player's name and yardage.
                            Select Case .Data(Stat.RushYD)
                                Case Is >= 200
                                    ShowComm1("Game\GameEnd", "200YRush", Str, Years)
                                Case Is >= 150
                                    ShowComm1("Game\GameEnd", "150YRush", Str, Years)
                                Case Else
                                    ShowComm1("Game\GameEnd", "100YRush", Str, Years)
                            End Select
                        End If
                        ' Catch, interception and sack milestones each have a single threshold and
                        ' are checked independently, so one player can draw several lines.
                        If .Data(Stat.rcv) >= 10 And .Data(Stat.Player) <> glScheduleDB(glGA(glGlobal.RTSGame).ID).MVP Then
                            Str = Trim$(glUIDDB(.Data(Stat.Player)).cName) & " " & Trim$(glUIDDB(.Data(Stat.Player)).sName)
                            Years = Format$(.Data(Stat.rcv), "")
                            ShowComm1("Game\GameEnd", "10Catches", Str, Years)
                        End If
                        If .Data(Stat.Int) >= 3 And .Data(Stat.Player) <> glScheduleDB(glGA(glGlobal.RTSGame).ID).MVP Then
                            Str = Trim$(glUIDDB(.Data(Stat.Player)).cName) & " " & Trim$(glUIDDB(.Data(Stat.Player)).sName)
                            Years = Format$(.Data(Stat.Int), "")
                            ShowComm1("Game\GameEnd", "3Interceptions", Str, Years)
                        End If
                        If .Data(Stat.Sack) >= 3 And .Data(Stat.Player) <> glScheduleDB(glGA(glGlobal.RTSGame).ID).MVP Then
                            Str = Trim$(glUIDDB(.Data(Stat.Player)).cName) & " " & Trim$(glUIDDB(.Data(Stat.Player)).sName)
                            Years = Format$(.Data(Stat.Sack), "")
                            ShowComm1("Game\GameEnd", "3Sacks", Str, Years)
                        End If

                    End With
                Next i
            End With

            CommEOG_Injuries()

            FireComm()
        End With
    End Sub

    ''' <summary>
    ''' For each team in turn, decides whether end-of-game injury lines may be shown; if so, it
    ''' sends a header with the team's AKA and one line per injured player, chosen by the number of
    ''' games missed.
    ''' </summary>
    Sub CommEOG_Injuries()
        '***********************************************************
        'this makes sure that injuries don't show up before completing the week these games were played
        Dim GDone As Boolean

        With glGA(glGlobal.RTSGame)
            '***********************************************************
            'This just shows the end of game  injuries

            Dim GamesBack(3) As String

            For g = 0 To 1
                Dim injID(1) As Integer, injGames(1) As Integer, inj As Integer, ss As Integer, ee As Integer, WeekDone As Integer
                Dim Player As String

                ' Counters are reset on every pass because a Dim inside the loop without an
                ' initializer keeps its value from the previous iteration.
                inj = 0
                ss = 0
                ee = 0
                WeekDone = 0

                'Get total games played and total games in regular season
                GetTeamGames(ss, ee, .TeamID(g), 0)

                'Count the archived games
                For i = 1 To glScheduleDB.Count - 1
                    ' Every archived schedule entry in which this team holds either slot adds one
                    ' to WeekDone.
                    If glScheduleDB(i).t(0) = .TeamID(g) Or glScheduleDB(i).t(1) = .TeamID(g) Then
                        If glScheduleDB(i).Archived = True Then
                            WeekDone = WeekDone + 1
                        End If
                    End If
                Next i

                GDone = True

                ' When the archived count equals ee, no games remain, e.g. ee 16 and WeekDone 16,
                ' and nothing is shown for this team.
                If ee - WeekDone = 0 Then GDone = False

                If glSeasonOpt.Playoff = True Then

                    ' In the playoffs, lines are also suppressed when this game is the last
                    ' schedule entry or when team g lost it.
                    If .ID = glScheduleDB.Count - 1 Then GDone = False
                    If .Pts(0, g) < .Pts(0, 1 - g) Then GDone = False
                End If


                '************************************************************************************************************************************************
                '
                '   LIST ALL PLAYERS WHO HAD INJURIES THIS GAME
                '
                '************************************************************************************************************************************************
                If GDone = True Then
                    If inj > 0 Then
                        ShowComm("Injury\EOGInjury", "EOGInjury-Header", Trim$(glTeamDB(.TeamID(g)).AKA), False, False)

                        For k = 1 To inj
                            Player = Trim$(glUIDDB(injID(k)).cName) & " " & Trim$(glUIDDB(injID(k)).sName)

                            ' Remaining games are ee - WeekDone, and an injury at least that long
                            ' is reported as season-ending: with 4 games left, a 5-game injury
                            ' gives EOGInjurySeason and a 3-game injury gives EOGInjury35.
                            If injGames(k) >= ee - WeekDone Then
                                ShowComm("Injury\EOGInjury", "EOGInjurySeason", Player, False, False)
                            Else
                                Select Case injGames(k)
                                    Case 1 To 2
                                        ShowComm("Injury\EOGInjury", "EOGInjury12", Player, False, False)
                                    Case 3 To 5
                                        ShowComm("Injury\EOGInjury", "EOGInjury35", Player, False, False)
                                    Case 6 To 10
                                        ShowComm("Injury\EOGInjury", "EOGInjury610", Player, False, False)
                                    Case Else
                                        ShowComm("Injury\EOGInjury", "EOGInjury11+", Player, False, False)
                                End Select
                            End If
                        Next
                    End If
                End If 'If GDone = True Then
            Next g
        End With
    End Sub
End Module
