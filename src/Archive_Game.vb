' Folds the just-finished game held in glGA(glGlobal.RTSGame) into the season-wide databases.
' PostGameArchiveDB drives the work: it updates the college poll, the standings and the schedule
' entry for both sides, marks the schedule game archived, adds the game's team totals, recomputes
' derived team rates and then runs the play-calling, stats, MVP, injury, best-game and OL archive
' steps. Nearly every routine loops over sides 0 and 1, where 1 - T is the opponent and Pts(0, T)
' is a side's final score. Call order matters: PollGame reads standings before UpdateLeagueDB adds
' this game, and UpdateScheduleDB reads them afterwards.
Option Explicit On

Module Archive_Game
    ''' <summary>
    ''' Reset by PostGameArchiveDB on every call and refilled with the summed standings games of the
    ''' counted teams.
    ''' </summary>
    Dim mGames As Integer = 0

    Public Sub PostGameArchiveDB()
        'updates databases following game completion

        ArchiveGameTeamsDB()
        ' The poll runs before UpdateLeagueDB, so glStandingsDB(...).Games does not yet include
        ' this game when PollGame uses it as a slot index.
        If glUserOpt.College = True And glSeasonOpt.CollegePoll = True And glSeasonOpt.Playoff = False Then PollGame()

        Dim GT As Integer
        Dim CheckTeam As Boolean

        For GT = 0 To 1
            CheckTeam = True
            ' In college mode with FreeTeams > 0, any team ID above FreeTeams is left out of the
            ' standings. For example, with FreeTeams = 120, team 125 gets no standings update, but
            ' its schedule entry is still written.
            If glUserOpt.College = True And glGA(glGlobal.RTSGame).TeamID(GT) > glSeasonOpt.FreeTeams And glSeasonOpt.FreeTeams > 0 Then CheckTeam = False

            ' Standings move only in the regular season, while the schedule box score is written
            ' for playoff games too.
            If glSeasonOpt.Playoff = False And CheckTeam = True Then UpdateLeagueDB(GT, glGA(glGlobal.RTSGame).TeamID(GT))

            UpdateScheduleDB(GT)
        Next GT

        ' Copies the quarter count, the overtime flag, the game-award counters and the attendance
        ' onto the schedule record. It then marks the game archived and no longer in progress.
        With glScheduleDB(glGA(glGlobal.RTSGame).Id)
            .Qtrs = glGA(glGlobal.RTSGame).Quarter
            .OT = glGA(glGlobal.RTSGame).OT
            .Archived = True
            .InProgress = False
            .GAS.Def = glGA(glGlobal.RTSGame).MVP.DefTD
            .GAS.fg = glGA(glGlobal.RTSGame).MVP.GAFG
            .GAS.QB = glGA(glGlobal.RTSGame).MVP.GAQB
            .GAS.Qtr = glGA(glGlobal.RTSGame).MVP.GAQtr
            .GAS.Safety = glGA(glGlobal.RTSGame).MVP.GASaf
            .GAS.Sec = glGA(glGlobal.RTSGame).MVP.GASec
            .GAS.TD = glGA(glGlobal.RTSGame).MVP.GATD
            .Attendance = glGA(glGlobal.RTSGame).Attendance
        End With

        ' Team totals are accumulated only after the standings and schedule are settled.
        ArchiveTeamDB()

        ' Starts at team 1, which leaves index 0 out. With FreeTeams = 0 every team counts;
        ' otherwise only IDs up to FreeTeams count.
        mGames = 0
        If glSeasonOpt.Playoff = False Then
            For GT = 1 To glTeamDB.Count - 1
                If glSeasonOpt.FreeTeams = 0 Or GT <= glSeasonOpt.FreeTeams Then mGames += glStandingsDB(GT).Games
            Next GT
        End If

        ' The default of 2 marks a tie. The next two lines overwrite it with the index of
        ' whichever side scored more.
        glGA(glGlobal.RTSGame).MVP.win = 2
        If glGA(glGlobal.RTSGame).Pts(0, 1) > glGA(glGlobal.RTSGame).Pts(0, 0) Then glGA(glGlobal.RTSGame).MVP.win = 1
        If glGA(glGlobal.RTSGame).Pts(0, 0) > glGA(glGlobal.RTSGame).Pts(0, 1) Then glGA(glGlobal.RTSGame).MVP.win = 0

        ArchivePlayCalling()

        ArchiveStats()

        SetGameMVP()

        ArchiveInjuries()

        ArchiveBestGames()

        ' The OL archive runs once for each side.
        ArchiveOLDB(0)
        ArchiveOLDB(1)


    End Sub

    ''' <summary>
    ''' Adds this game's play-call counts to each team's season PlayCalling. In the last index, 0
    ''' means calls the team made and 1 means calls its opponent made against it. For the side-1
    ''' team, its own calls come from game index 1 and its opponent's from game index 0. Slot Dn2 =
    ''' 0 collects the sum over Dn2 1 to 16.
    ''' </summary>
    Public Sub ArchivePlayCalling()
        For SchedTeamID = 0 To 1
            Dim DBTeamID As Integer = glGA(glGlobal.RTSGame).TeamID(SchedTeamID)

            With glTeamDB(DBTeamID).PlayCalling

                For Dn1 = 0 To 17
                    For Dn2 = 1 To 16
                        .Call_Off(Dn1, Dn2, 0, 0) += glGA(glGlobal.RTSGame).PlayCalling.Call_Off(Dn1, Dn2, SchedTeamID, 0)
                        .Call_Off(Dn1, Dn2, 0, 1) += glGA(glGlobal.RTSGame).PlayCalling.Call_Off(Dn1, Dn2, 1 - SchedTeamID, 0)
                        .Call_Off(Dn1, 0, 0, 0) += glGA(glGlobal.RTSGame).PlayCalling.Call_Off(Dn1, Dn2, SchedTeamID, 0)
                        .Call_Off(Dn1, 0, 0, 1) += glGA(glGlobal.RTSGame).PlayCalling.Call_Off(Dn1, Dn2, 1 - SchedTeamID, 0)

                        ' glTeamDB(0) gathers league-wide counts of each side's own offensive
                        ' calls. It receives no Dn2 = 0 total and no defensive counts.
                        glTeamDB(0).PlayCalling.Call_Off(Dn1, Dn2, 0, 0) += glGA(glGlobal.RTSGame).PlayCalling.Call_Off(Dn1, Dn2, SchedTeamID, 0)

                    Next Dn2
                Next Dn1

                ' Defensive calls span Dn2 1 to 19 and keep the same own/opponent split in the
                ' third index, without a summed slot.
                For Dn1 = 0 To 17
                    For Dn2 = 1 To 19
                        .Call_Def(Dn1, Dn2, 0) += glGA(glGlobal.RTSGame).PlayCalling.Call_Def(Dn1, Dn2, SchedTeamID)
                        .Call_Def(Dn1, Dn2, 1) += glGA(glGlobal.RTSGame).PlayCalling.Call_Def(Dn1, Dn2, 1 - SchedTeamID)

                    Next Dn2
                Next Dn1

            End With
        Next SchedTeamID

    End Sub

    ''' <summary>
    ''' Computes a poll value for each counted side from the opponent's strength, the opponent's win
    ''' share and the margin of the game. The value is stored in the team's per-game poll slot, and
    ''' slot 0 holds the running average.
    ''' </summary>
    Public Sub PollGame()

        Dim Gamestat(3, 1) As Integer
        Dim S As Integer
        Dim pctW, Qty, Qual, Poll, Conf, StatPct, OppPct As Single
        Dim Rank As Integer

        With glGA(glGlobal.RTSGame)


            ' Continues when either team ID is within FreeTeams, or when FreeTeams is 0 and
            ' neither team is named "FCS". Otherwise it leaves with no poll change.
            If (.TeamID(0) <= glSeasonOpt.FreeTeams) Or (.TeamID(1) <= glSeasonOpt.FreeTeams) Or (glSeasonOpt.FreeTeams = 0 And (glTeamDB(.TeamID(0)).Name <> "FCS" And glTeamDB(.TeamID(1)).Name <> "FCS")) Then
            Else : Exit Sub
            End If

            For T As Integer = 0 To 1

                ' Rows 1 to 3 of Gamestat come from StatsO 37 to 39, and row 0 is their sum. Later
                ' code uses row 1 divided by row 0 as a win share.
                Gamestat(1, T) = CInt(glTeamDB(.TeamID(T)).StatsO(37))
                Gamestat(2, T) = CInt(glTeamDB(.TeamID(T)).StatsO(38))
                Gamestat(3, T) = CInt(glTeamDB(.TeamID(T)).StatsO(39))

                Gamestat(0, T) = Gamestat(1, T) + Gamestat(2, T) + Gamestat(3, T)

            Next T

            ' Rank is the final margin. Overtime and ties force it to 1 so that Math.Log gets a
            ' positive argument.
            Rank = Math.Abs(.Pts(0, 0) - .Pts(0, 1))
            If .OT = True Then Rank = 1
            If Rank = 0 Then Rank = 1

            ' Confidence grows with the base-10 log of the margin. A margin of 1 or overtime gives
            ' 0.75, 10 gives 0.87, and 100 gives 0.99.
            Conf = CSng(((Math.Log(Rank) / Math.Log(10)) * 0.12) + 0.75)

            For T As Integer = 0 To 1
                ' Only a side whose team ID is at most FreeTeams gets a poll value.
                If .TeamID(T) <= glSeasonOpt.FreeTeams Then


                    Qual = Conf
                    ' The loser takes the complement, so a 10-point loss gives 0.13. A tie keeps
                    ' Conf for both sides.
                    If .Pts(0, T) < .Pts(0, 1 - T) Then Qual = 1 - Conf

                    ' Qty starts as the opponent's SAGSOS and is scaled further below.
                    Qty = glTeamDB(.TeamID(1 - T)).SAGSOS
                    ' When the opponent has no StatsO 37 to 39 record, a 12-game record is
                    ' substituted based on its trimmed name. For example, "Div IAA C" gives 2 of
                    ' 12, which is a win share of about 0.17. Row 3 is not set here.
                    If Gamestat(0, 1 - T) = 0 Then
                        Select Case Trim((glTeamDB(.TeamID(1 - T)).Name))
                            Case "Div IAA A"
                                Gamestat(1, 1 - T) = 6
                                Gamestat(2, 1 - T) = 6
                                Gamestat(0, 1 - T) = 12
                            Case "Div IAA B"
                                Gamestat(1, 1 - T) = 5
                                Gamestat(2, 1 - T) = 7
                                Gamestat(0, 1 - T) = 12
                            Case "Div IAA C"
                                Gamestat(1, 1 - T) = 2
                                Gamestat(2, 1 - T) = 10
                                Gamestat(0, 1 - T) = 12
                            Case "Div IAA D"
                                Gamestat(1, 1 - T) = 1
                                Gamestat(2, 1 - T) = 11
                                Gamestat(0, 1 - T) = 12
                            Case Else
                                Gamestat(1, 1 - T) = 6
                                Gamestat(2, 1 - T) = 6
                                Gamestat(0, 1 - T) = 12

                        End Select
                    End If

                    ' For a counted opponent, the real win percentage covers the games it has
                    ' played and the stat share covers the rest of Gamestat(0). For example, 4-1
                    ' after 5 games with 8 of 12 gives (0.8*5 + 0.667*7)/12 = 0.72.
                    If .TeamID(1 - T) <= glSeasonOpt.FreeTeams Then
                        pctW = 0
                        If glStandingsDB(.TeamID(1 - T)).Games > 0 Then pctW = glStandingsDB(.TeamID(1 - T)).W / glStandingsDB(.TeamID(1 - T)).Games
                        StatPct = Gamestat(1, 1 - T) / Gamestat(0, 1 - T)
                        OppPct = (pctW * glStandingsDB(.TeamID(1 - T)).Games + StatPct * (Gamestat(0, 1 - T) - glStandingsDB(.TeamID(1 - T)).Games)) / Gamestat(0, 1 - T)
                    Else : OppPct = Gamestat(1, 1 - T) / Gamestat(0, 1 - T)
                    End If

                    ' Qty = SAGSOS / 80 * OppPct * Qual * glOptions.Poll, rounded to 2 places. For
                    ' example, 40 / 80 * 0.75 * 0.87 * 1 = 0.33, and a winner is then raised to
                    ' the 0.51 floor.
                    Qty = CSng(Math.Round(CDbl(Qty / 80 * OppPct * Qual * glOptions.Poll), 2))
                    If .Pts(0, T) > .Pts(0, 1 - T) Then
                        If Qty < 0.51 Then Qty = CSng(0.51)
                    End If

                    Poll = 0
                    ' Slot Games + 1 is this game because the standings have not counted it yet.
                    ' Slot 0 becomes the mean of slots 1 to Games + 1. For example, 0.6, 0.51 and
                    ' 0.9 average to 0.67.
                    glCollPoll(.TeamID(T), glStandingsDB(.TeamID(T)).Games + 1) = Qty
                    For S = 1 To glStandingsDB(.TeamID(T)).Games + 1
                        Poll += glCollPoll(.TeamID(T), S)
                    Next S
                    glCollPoll(.TeamID(T), 0) = Poll / (glStandingsDB(.TeamID(T)).Games + 1)
                End If
            Next T

        End With

    End Sub

    ''' <summary>
    ''' Reads this game's injuries for each side as packed 7-character records and marks the injured
    ''' player's season slots in glPlayersDB and glDefDB.
    ''' </summary>
    Public Sub ArchiveInjuries()
        Dim A, B, S As Integer
        Dim PID, [When], Per, GA As Integer
        Dim GameIndex As Integer

        With glGA(glGlobal.RTSGame)

            For T As Integer = 0 To 1
                ' Makes one pass per 7-character record. Characters 1 to 4 are the player UID, 5
                ' to 6 are the number of games, and 7 is Per. For example, "0123021" is UID 123, 2
                ' games, Per 1.
                For A = 1 To Len(.Inj_Game(T)) / 7
                    GA = 0 : GameIndex = 0
                    PID = CInt(Val(Mid(.Inj_Game(T), 1 + (A - 1) * 7, 4)))
                    [When] = CInt(Val(Mid(.Inj_Game(T), 5 + (A - 1) * 7, 2)))
                    Per = CInt(Val(Mid(.Inj_Game(T), 7 + (A - 1) * 7, 1)))

                    ' The game number that fGetThisGameNumber returns for this team and game is
                    ' the first slot to mark.
                    GA = fGetThisGameNumber(.TeamID(T), glGA(glGlobal.RTSGame).Id, GameIndex)

                    S = GA
                    ' With Per = 1, marking starts one slot later, and the slot before it (S - 1 =
                    ' GA) is set to -3.
                    If Per = 1 Then S = GA + 1

                    ' A zero-length injury with Per 9 is stretched to one game so that the marking
                    ' loop runs at least once.
                    If [When] = 0 And Per = 9 Then [When] = 1

                    ' The same UID is searched for among this team's entries in both glPlayersDB
                    ' and glDefDB, and every match is updated.
                    For B = 1 To glPlayersDB.Count - 1
                        If glPlayersDB(B).Team = .TeamID(T) Then
                            If glPlayersDB(B).UID = PID Then
                                ' InjThisSeason is recounted from the slots instead of
                                ' incremented, so a player listed twice is not counted twice. Only
                                ' positive slots count, so -3 does not.
                                glPlayersDB(B).InjThisSeason = 0
                                If Per = 1 Then glPlayersDB(B).Injured(S - 1) = -3
                                ' Marks slots S to S + When - 1 with 2. It skips slots beyond 20
                                ' and keeps slots already set to 1. For example, GA 5, When 3 and
                                ' Per 0 mark slots 5 to 7; with Per 1, slot 5 gets -3 and slots 6
                                ' to 8 get 2.
                                For X As Integer = S To S + [When] - 1
                                    If X > 20 Then Continue For
                                    If glPlayersDB(B).Injured(X) = 1 Then Continue For
                                    glPlayersDB(B).Injured(X) = 2
                                Next X
                                For Yr As Integer = 1 To 20
                                    If glPlayersDB(B).Injured(Yr) > 0 Then glPlayersDB(B).InjThisSeason += 1
                                Next Yr
                            End If
                        End If
                    Next B

                    ' Repeats the same marking and recount for defensive players that share the
                    ' UID.
                    For B = 1 To glDefDB.Count - 1
                        If glDefDB(B).Team = .TeamID(T) Then
                            If glDefDB(B).UID = PID Then
                                glDefDB(B).InjThisSeason = 0
                                If Per = 1 Then glDefDB(B).Injured(S - 1) = -3
                                For X As Integer = S To S + [When] - 1
                                    If X > 20 Then Continue For
                                    If glDefDB(B).Injured(X) = 1 Then Continue For
                                    glDefDB(B).Injured(X) = 2
                                Next X
                                For Yr As Integer = 1 To 20
                                    If glDefDB(B).Injured(Yr) > 0 Then glDefDB(B).InjThisSeason += 1
                                Next Yr
                            End If
                        End If
                    Next B

                Next A
            Next T
        End With
    End Sub

    ''' <summary>
    ''' Same record format and marking as ArchiveInjuries, but it reads Inj_PreGame and has no Per 9
    ''' stretch for zero-length injuries. PostGameArchiveDB does not call it.
    ''' </summary>
    Public Sub ArchivePGInjuries()
        Dim A, B, S As Integer
        Dim PID, [When], Per, GA As Integer
        Dim GameIndex As Integer

        With glGA(glGlobal.RTSGame)

            For T As Integer = 0 To 1
                For A = 1 To Len(.Inj_PreGame(T)) / 7
                    GA = 0 : GameIndex = 0
                    ' Characters 1 to 4 are the UID, 5 to 6 the length in games, and 7 is Per, as
                    ' in the in-game records.
                    PID = CInt(Val(Mid(.Inj_PreGame(T), 1 + (A - 1) * 7, 4)))
                    [When] = CInt(Val(Mid(.Inj_PreGame(T), 5 + (A - 1) * 7, 2)))
                    Per = CInt(Val(Mid(.Inj_PreGame(T), 7 + (A - 1) * 7, 1)))

                    GA = fGetThisGameNumber(.TeamID(T), glGA(glGlobal.RTSGame).Id, GameIndex)

                    S = GA
                    ' Per = 1 again shifts the start by one slot, and the slot before it gets -3.
                    If Per = 1 Then S = GA + 1

                    For B = 1 To glPlayersDB.Count - 1
                        If glPlayersDB(B).Team = .TeamID(T) Then
                            If glPlayersDB(B).UID = PID Then
                                glPlayersDB(B).InjThisSeason = 0
                                If Per = 1 Then glPlayersDB(B).Injured(S - 1) = -3
                                ' Slots past 20 are skipped, and slots already holding 1 keep
                                ' their value.
                                For X As Integer = S To S + [When] - 1
                                    If X > 20 Then Continue For
                                    If glPlayersDB(B).Injured(X) = 1 Then Continue For
                                    glPlayersDB(B).Injured(X) = 2
                                Next X
                                ' The season count is rebuilt from the 20 slots, so overlapping
                                ' records do not inflate it.
                                For Yr As Integer = 1 To 20
                                    If glPlayersDB(B).Injured(Yr) > 0 Then glPlayersDB(B).InjThisSeason += 1
                                Next Yr
                            End If
                        End If
                    Next B

                    For B = 1 To glDefDB.Count - 1
                        If glDefDB(B).Team = .TeamID(T) Then
                            If glDefDB(B).UID = PID Then
                                glDefDB(B).InjThisSeason = 0
                                If Per = 1 Then glDefDB(B).Injured(S - 1) = -3
                                For X As Integer = S To S + [When] - 1
                                    If X > 20 Then Continue For
                                    If glDefDB(B).Injured(X) = 1 Then Continue For
                                    glDefDB(B).Injured(X) = 2
                                Next X
                                For Yr As Integer = 1 To 20
                                    If glDefDB(B).Injured(Yr) > 0 Then glDefDB(B).InjThisSeason += 1
                                Next Yr
                            End If
                        End If
                    Next B

                Next A
            Next T
        End With
    End Sub

    ''' <summary>
    ''' Offers each side's score to best-games category 1 and the combined score to category 2.
    ''' Category 3 keeps the lowest combined totals.
    ''' </summary>
    Public Sub ArchiveBestGames()
        For T As Integer = 0 To 1
            UpdateBest(glGA(glGlobal.RTSGame).Pts(0, T), T, 1)
        Next T

        Dim Total As Integer = glGA(glGlobal.RTSGame).Pts(0, 0) + glGA(glGlobal.RTSGame).Pts(0, 1)
        UpdateBest(Total, 0, 2)
        ' If the total beats slot 10 of the low-score list, slot 10 is overwritten with this game
        ' (Id 0 because no single side applies), and SortBest(3, True) puts the list back in
        ' order.
        If Total < glBestGames(10, 3).Total Then
            glBestGames(10, 3).Game = glGA(glGlobal.RTSGame).Id
            glBestGames(10, 3).Id = 0
            glBestGames(10, 3).Total = Total
            SortBest(3, True)
        End If

    End Sub
    ''' <summary>
    ''' Runs two passes. Pass 0 adds the game to each team's row and, for counted teams, to league
    ''' row 0. Pass 1 adds it to conference rows at index glTeamDB.Count - 1 + Conf.
    ''' </summary>
    Public Sub ArchiveTeamDB()
        'Update Team Stats, increment game totals
        Dim T, S As Integer
        Dim DBTeamID As Integer
        Dim StatVal, StatValOp As Single
        Dim CheckTeam As Boolean


        ' For example, with glTeamDB.Count = 33, a conference-2 team's conference row is 34.
        For Conf = 0 To 1
            For T = 0 To 1
                CheckTeam = True
                ' A team whose Conf is 0 has no conference row, so the empty branch skips it in
                ' pass 1.
                If (Conf = 1 And glTeamDB(glGA(glGlobal.RTSGame).TeamID(T)).Conf = 0) Then
                Else

                    If glUserOpt.College = True And glSeasonOpt.FreeTeams > 0 And glGA(glGlobal.RTSGame).TeamID(T) > glSeasonOpt.FreeTeams Then CheckTeam = False

                    DBTeamID = glGA(glGlobal.RTSGame).TeamID(T)
                    If Conf = 1 Then
                        DBTeamID = glTeamDB.Count - 1 + glTeamDB(glGA(glGlobal.RTSGame).TeamID(T)).Conf
                        ' Conference rows never also feed league row 0. That prevents the game
                        ' from being added to row 0 twice.
                        CheckTeam = False
                    End If

                    ' Reads all 180 stat slots for the side and its opponent. Offense totals take
                    ' the side's own values and defense totals take the opponent's.
                    For S = 1 To 180
                        StatVal = glGA(glGlobal.RTSGame).GATeam(S, T)
                        StatValOp = glGA(glGlobal.RTSGame).GATeam(S, 1 - T)

                        Select Case S
                            ' These slots keep the highest single-game value instead of a running
                            ' sum.
                            Case 38, 45, 53, 75, 87, 91, 96
                                If StatVal > glTStatsO(S, DBTeamID) Then glTStatsO(S, DBTeamID) = StatVal
                                If StatValOp > glTStatsD(S, DBTeamID) Then glTStatsD(S, DBTeamID) = StatValOp

                                If CheckTeam = True Then
                                    If StatVal > glTStatsO(S, 0) Then glTStatsO(S, 0) = StatVal
                                    If StatValOp > glTStatsD(S, 0) Then glTStatsD(S, 0) = StatValOp
                                End If
                            Case Else
                                glTStatsO(S, DBTeamID) += StatVal
                                glTStatsD(S, DBTeamID) += StatValOp


                                If CheckTeam = True Then
                                    glTStatsO(S, 0) += StatVal
                                    glTStatsD(S, 0) += StatValOp
                                End If
                        End Select

                    Next S

                End If
            Next T

            ' T = 0 and 1 recompute the two team rows (or conference rows in pass 1), and T = 2
            ' recomputes league row 0. Row 0 is therefore recomputed in both passes.
            For T = 0 To 2
                DBTeamID = 0
                If T < 2 Then
                    If Conf = 1 And glTeamDB(glGA(glGlobal.RTSGame).TeamID(T)).Conf = 0 Then
                        DBTeamID = -1
                    Else
                        DBTeamID = glGA(glGlobal.RTSGame).TeamID(T)
                        If Conf = 1 Then DBTeamID = glTeamDB.Count - 1 + glTeamDB(glGA(glGlobal.RTSGame).TeamID(T)).Conf
                    End If
                End If
                If DBTeamID > -1 Then
                    SetTeamCalcs(DBTeamID, True)
                    SetTeamCalcs(DBTeamID, False)
                End If
            Next T
        Next Conf

    End Sub
    ''' <summary>
    ''' Recomputes a row's derived stats from its raw totals and writes all 180 slots back. The
    ''' source is glTStatsO when Offense is True; otherwise it is the game row of side Game - 1 when
    ''' Game &gt; 0, or glTStatsD. An Object array is used, so the arithmetic below is late-bound.
    ''' </summary>
    Public Sub SetTeamCalcs(ByVal ID As Integer, ByVal Offense As Boolean, Optional ByVal Game As Integer = 0)
        'perform the calculations on team stats

        'Stat vars
        Dim tmpTot(180) As Object
        Dim tmpRate(4) As Single

        For S As Integer = 1 To 180
            If Offense = True Then
                tmpTot(S) = glTStatsO(S, ID)
            Else
                If Game > 0 Then
                    tmpTot(S) = glGA(glGlobal.RTSGame).GATeam(S, Game - 1)
                Else
                    tmpTot(S) = glTStatsD(S, ID)
                End If
            End If
        Next S

        ' Slots 106 to 114 are copies or sums of raw slots, and 115 adds 106, 107 and 108.
        tmpTot(106) = tmpTot(46)
        tmpTot(107) = tmpTot(39)
        tmpTot(108) = tmpTot(86) + tmpTot(90) + tmpTot(95) + tmpTot(100) + tmpTot(105)
        tmpTot(109) = tmpTot(73)
        tmpTot(110) = tmpTot(74)
        tmpTot(111) = tmpTot(61)
        tmpTot(112) = tmpTot(62)
        tmpTot(113) = tmpTot(99)
        tmpTot(114) = tmpTot(27)
        tmpTot(115) = tmpTot(106) + tmpTot(107) + tmpTot(108)
        tmpTot(33) = tmpTot(108)
        If tmpTot(15) > 0 Then tmpTot(23) = tmpTot(16) / tmpTot(15) * 100
        ' In pro mode, slot 42 is subtracted from 36 and slot 41 joins the divisor. College mode
        ' uses neither.
        If glUserOpt.College = True Then
            tmpTot(28) = tmpTot(36) + tmpTot(44)
        Else
            tmpTot(28) = tmpTot(36) - tmpTot(42) + tmpTot(44)
        End If
        If glUserOpt.College = True Then
            tmpTot(29) = tmpTot(34) + tmpTot(43)
        Else
            tmpTot(29) = tmpTot(34) + tmpTot(41) + tmpTot(43)
        End If
        If tmpTot(29) > 0 Then tmpTot(30) = tmpTot(28) / tmpTot(29)
        If glUserOpt.College = True Then
            tmpTot(31) = tmpTot(36)
        Else
            tmpTot(31) = tmpTot(36) - tmpTot(42)
        End If
        If tmpTot(35) > 0 Then tmpTot(32) = tmpTot(36) / tmpTot(35)
        tmpTot(33) = tmpTot(115) - tmpTot(106) - tmpTot(107)
        If tmpTot(17) > 0 Then tmpTot(24) = tmpTot(18) / tmpTot(17) * 100
        ' Slot 1 is the divisor for the per-game figures here and further down.
        tmpTot(116) = tmpTot(28) / tmpTot(1)
        If tmpTot(34) + tmpTot(43) + tmpTot(41) > 0 Then
            If glUserOpt.College = True Then
                tmpTot(117) = (tmpTot(36) + tmpTot(44)) / (tmpTot(34) + tmpTot(43))
            Else
                tmpTot(117) = (tmpTot(36) - tmpTot(42) + tmpTot(44)) / (tmpTot(34) + tmpTot(43) + tmpTot(41))
            End If
        End If
        If tmpTot(34) > 0 Then
            tmpTot(121) = tmpTot(35) / tmpTot(34)
            tmpTot(158) = tmpTot(36) / tmpTot(34)

            ' College rating: (35/34*100) + 3.3*(39/34*100) - 2*(40*100/34) + 8.4*(36/34). For
            ' example, slot 34 = 30, 35 = 20, 36 = 250, 39 = 2 and 40 = 1 gives 66.7 + 22.0 - 6.7
            ' + 70.0 = 152.0.
            If glUserOpt.College = True Then
                tmpRate(1) = tmpTot(35) / tmpTot(34) * 100
                tmpRate(4) = tmpTot(36) / tmpTot(34)
                tmpRate(2) = tmpTot(39) / tmpTot(34) * 100
                tmpRate(3) = (tmpTot(40) * 100) / tmpTot(34)
                tmpTot(123) = CDbl((tmpRate(1) + (tmpRate(2) * 3.3) - (2 * tmpRate(3)) + (8.4 * tmpRate(4))))
            Else
                ' Pro rating: four parts, each clamped to 0 to 2.375, summed, divided by 6 and
                ' multiplied by 100. The same example gives 1.833 + 1.333 + 1.333 + 1.542 = 6.042,
                ' which is 100.7.
                tmpRate(1) = CSng(((tmpTot(35) / tmpTot(34) * 100) - 30) * 0.05)
                If tmpRate(1) < 0 Then tmpRate(1) = 0
                If tmpRate(1) > 2.375 Then tmpRate(1) = CSng(2.375)

                tmpRate(2) = CSng(((tmpTot(36) / tmpTot(34)) - 3) * 0.25)
                If tmpRate(2) < 0 Then tmpRate(2) = 0
                If tmpRate(2) > 2.375 Then tmpRate(2) = CSng(2.375)

                tmpRate(3) = CSng((tmpTot(39) / tmpTot(34) * 100) * 0.2)
                If tmpRate(3) < 0 Then tmpRate(3) = 0
                If tmpRate(3) > 2.375 Then tmpRate(3) = CSng(2.375)

                tmpRate(4) = CSng(2.375 - (((tmpTot(40) * 100) / tmpTot(34)) * 0.25))
                If tmpRate(4) < 0 Then tmpRate(4) = 0
                If tmpRate(4) > 2.375 Then tmpRate(4) = CSng(2.375)

                tmpTot(123) = ((tmpRate(1) + tmpRate(2) + tmpRate(3) + tmpRate(4)) / 6) * 100
            End If
        End If

        tmpTot(118) = tmpTot(22) / tmpTot(1)
        tmpTot(119) = tmpTot(21) / tmpTot(1)

        tmpTot(120) = tmpTot(34) / tmpTot(1)
        tmpTot(122) = tmpTot(31) / tmpTot(1)
        tmpTot(124) = tmpTot(43) / tmpTot(1)
        If tmpTot(43) > 0 Then
            tmpTot(125) = tmpTot(44) / tmpTot(43)
            tmpTot(126) = tmpTot(44) / tmpTot(1)
        End If
        tmpTot(127) = tmpTot(36) / tmpTot(1)
        If tmpTot(78) > 0 Then tmpTot(128) = tmpTot(79) / tmpTot(78)
        If tmpTot(129) > 0 Then tmpTot(132) = tmpTot(130) / tmpTot(129)
        If tmpTot(88) > 0 Then tmpTot(133) = tmpTot(89) / tmpTot(88)
        If tmpTot(84) > 0 Then tmpTot(134) = tmpTot(85) / tmpTot(84)
        tmpTot(135) = tmpTot(27) / tmpTot(1)

        ' Slot 60 is slot 51 minus slot 52. The ratios over slot 50 are computed only when slot 50
        ' is positive.
        tmpTot(60) = tmpTot(51) - tmpTot(52)
        If tmpTot(50) > 0 Then
            tmpTot(136) = tmpTot(60) / tmpTot(50)
            tmpTot(137) = tmpTot(51) / tmpTot(50)
        End If

        If tmpTot(61) > 0 Then
            tmpTot(138) = tmpTot(62) / tmpTot(61)
        End If

        ' Slot 143 is the difference between the sums 139 + 140 and 40 + 102.
        tmpTot(141) = tmpTot(140) + tmpTot(139)
        tmpTot(142) = tmpTot(40) + tmpTot(102)
        tmpTot(143) = tmpTot(141) - tmpTot(142)

        If tmpTot(34) > 0 Then
            tmpTot(144) = tmpTot(40) / tmpTot(34)
            tmpTot(145) = tmpTot(39) / tmpTot(34)
        End If
        If tmpTot(93) > 0 Then tmpTot(146) = tmpTot(94) / tmpTot(93)
        If tmpTot(97) > 0 Then tmpTot(147) = tmpTot(98) / tmpTot(97)
        If tmpTot(73) > 0 Then tmpTot(148) = tmpTot(74) / tmpTot(73)

        tmpTot(149) = tmpTot(36) + tmpTot(44)

        ' Slots 162 to 165 are ratios over slot 161, computed only when slot 161 is positive. Slot
        ' 164 is set in the same branch.
        If tmpTot(161) > 0 Then
            tmpTot(164) = tmpTot(159) + tmpTot(160)
            tmpTot(162) = tmpTot(159) / tmpTot(161)
            tmpTot(163) = tmpTot(160) / tmpTot(161)
            tmpTot(165) = (tmpTot(159) + tmpTot(160)) / tmpTot(161)
        End If

        ' Season rows are stored with CSng, but game rows use CLng. A derived ratio written to a
        ' game row is therefore rounded to a whole number.
        For S As Integer = 1 To 180
            If Offense = True Then
                glTStatsO(S, ID) = CSng(tmpTot(S))
            Else
                If Game > 0 Then
                    glGA(glGlobal.RTSGame).GATeam(S, Game - 1) = CLng(tmpTot(S))
                Else
                    glTStatsD(S, ID) = CSng(tmpTot(S))
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds the game to standings row sID for side sT. A win means outscoring the opponent, equal
    ''' scores mean a tie, and anything else is a loss.
    ''' </summary>
    Public Sub UpdateLeagueDB(ByVal sT As Integer, ByVal sID As Integer)
        'update the league standings arrays for the specified team

        Dim GameWL As Integer
        Dim ConfNum As Integer
        Dim GameWin, GameTie As Boolean

        With glStandingsDB(sID)
            If glGA(glGlobal.RTSGame).Pts(0, sT) > glGA(glGlobal.RTSGame).Pts(0, 1 - sT) Then GameWin = True
            If glGA(glGlobal.RTSGame).Pts(0, sT) = glGA(glGlobal.RTSGame).Pts(0, 1 - sT) Then GameTie = True

            .Games += 1
            If GameWin = True Then
                .W += 1
            ElseIf GameTie = True Then
                .t += 1
            Else
                .L += 1
            End If
            ' Side 0 moves the R* counters and side 1 moves the H* counters.
            If sT = 0 Then

                If GameWin = True Then
                    .RW += 1
                ElseIf GameTie = True Then
                    .RT += 1
                Else
                    .RL += 1
                End If

            Else

                If GameWin = True Then
                    .HW += 1
                ElseIf GameTie = True Then
                    .HT += 1
                Else
                    .HL += 1
                End If

            End If

            ' Division record and division points change only when both teams share a Div value.
            If glTeamDB(glGA(glGlobal.RTSGame).TeamID(sT)).Div = glTeamDB(glGA(glGlobal.RTSGame).TeamID(1 - sT)).Div Then
                .PFD += glGA(glGlobal.RTSGame).Pts(0, sT)
                .PAD += glGA(glGlobal.RTSGame).Pts(0, 1 - sT)
                If GameWin = True Then
                    .dw += 1
                ElseIf GameTie = True Then
                    .DT += 1
                Else
                    .DL += 1
                End If
            End If


            ' The conference record is kept in index 1 of CW, CT and cl when both teams share a
            ' Conf value.
            ConfNum = glTeamDB(glGA(glGlobal.RTSGame).TeamID(1 - sT)).Conf
            If glTeamDB(glGA(glGlobal.RTSGame).TeamID(sT)).Conf = ConfNum Then
                If GameWin = True Then
                    .CW(1) += 1
                ElseIf GameTie = True Then
                    .CT(1) += 1
                Else
                    .cl(1) += 1
                End If
            End If
            .PF += glGA(glGlobal.RTSGame).Pts(0, sT)
            .PA += glGA(glGlobal.RTSGame).Pts(0, 1 - sT)

            ' Streak is positive for consecutive wins, negative for consecutive losses and 0 after
            ' a tie. For example, -2 followed by a win becomes 1, and 3 followed by a loss becomes
            ' -1.
            If GameWin = True Then
                If .Streak < 0 Then
                    .Streak = 1
                Else
                    .Streak += 1
                End If
            ElseIf GameTie = True Then
                .Streak = 0
            Else
                If .Streak > 0 Then
                    .Streak = -1
                Else
                    .Streak -= 1
                End If
            End If

            ' Ties count as half a win, so 8-4-2 gives 9/14 = 0.643. When the first 4 characters
            ' of Year parse to 1 through 1971, ties drop out completely, giving 8/12 = 0.667.
            GameWL = .W + .t + .L
            If Val(Left(glGlobal.Year, 4)) > 0 And Val(Left(glGlobal.Year, 4)) <= 1971 Then GameWL = .W + .L
            If GameWL > 0 Then
                If Val(Left(glGlobal.Year, 4)) > 0 And Val(Left(glGlobal.Year, 4)) <= 1971 Then
                    .Pct = CSng(.W / GameWL)
                Else
                    .Pct = CSng((.W + (.t / 2)) / GameWL)
                End If
            End If

        End With

        ' College games between teams of the same conference also update the conference-only
        ' standings, unless the schedule entry is flagged NoConf.
        If glUserOpt.College = True And glTeamDB(glGA(glGlobal.RTSGame).TeamID(0)).Conf = glTeamDB(glGA(glGlobal.RTSGame).TeamID(1)).Conf Then
            If glScheduleDB(glGA(glGlobal.RTSGame).Id).NoConf = False Then
                With glStandingsConfDB(sID)
                    .Games += 1
                    If GameWin = True Then
                        .W += 1
                    ElseIf GameTie = True Then
                        .t += 1
                    Else
                        .L += 1
                    End If
                    If sT = 0 Then
                        If GameWin = True Then
                            .RW += 1
                        ElseIf GameTie = True Then
                            .RT += 1
                        Else
                            .RL += 1
                        End If
                    Else
                        If GameWin = True Then
                            .HW += 1
                        ElseIf GameTie = True Then
                            .HT += 1
                        Else
                            .HL += 1
                        End If
                    End If

                    If glTeamDB(glGA(glGlobal.RTSGame).TeamID(sT)).Div = glTeamDB(glGA(glGlobal.RTSGame).TeamID(1 - sT)).Div Then
                        .PFD += glGA(glGlobal.RTSGame).Pts(0, sT)
                        .PAD += glGA(glGlobal.RTSGame).Pts(0, 1 - sT)
                        If GameWin = True Then
                            .dw += 1
                        ElseIf GameTie = True Then
                            .DT += 1
                        Else
                            .DL += 1
                        End If
                    End If
                    ConfNum = glTeamDB(glGA(glGlobal.RTSGame).TeamID(1 - sT)).Conf
                    ' The outer test already requires the same conference, so one of CW(1), CT(1)
                    ' or cl(1) always moves here.
                    If ConfNum = glTeamDB(glGA(glGlobal.RTSGame).TeamID(sT)).Conf Then
                        If GameWin = True Then
                            .CW(1) += 1
                        ElseIf GameTie = True Then
                            .CT(1) += 1
                        Else
                            .cl(1) += 1
                        End If
                    End If
                    .PF += glGA(glGlobal.RTSGame).Pts(0, sT)
                    .PA += glGA(glGlobal.RTSGame).Pts(0, 1 - sT)

                    If GameWin = True Then
                        If .Streak < 0 Then
                            .Streak = 1
                        Else
                            .Streak += 1
                        End If
                    ElseIf GameTie = True Then
                        .Streak = 0
                    Else
                        If .Streak > 0 Then
                            .Streak = -1
                        Else
                            .Streak -= 1
                        End If
                    End If

                    ' Uses the same tie rule by year as the overall Pct above.
                    GameWL = .W + .t + .L
                    If Val(Left(glGlobal.Year, 4)) > 0 And Val(Left(glGlobal.Year, 4)) <= 1971 Then GameWL = .W + .L
                    If GameWL > 0 Then
                        If Val(Left(glGlobal.Year, 4)) > 0 And Val(Left(glGlobal.Year, 4)) <= 1971 Then
                            .Pct = CSng(.W / GameWL)
                        Else
                            .Pct = CSng((.W + (.t / 2)) / GameWL)
                        End If
                    End If
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the schedule record for side sT with its W-L string, quarter box score and per-game
    ''' leaders taken from the game's player stat entries.
    ''' </summary>
    Public Sub UpdateScheduleDB(ByVal sT As Integer)
        'update the scheduleDB array for the specified team

        Dim TeamID As Integer
        Dim TeamWL As String

        TeamID = glGA(glGlobal.RTSGame).TeamID(sT)

        With glScheduleDB(glGA(glGlobal.RTSGame).Id)

            If glSeasonOpt.Playoff = False Then
                ' Uses standings already updated for this game. For example, 7 wins and 3 losses
                ' give "7-3", and a tie count of 1 gives "7-3-1".
                TeamWL = Format(glStandingsDB(TeamID).W, "") & "-" & Format(glStandingsDB(TeamID).L, "")
                If glStandingsDB(TeamID).t > 0 Then TeamWL &= "-" & Format(glStandingsDB(TeamID).t, "")
                .WLT(sT) = TeamWL
            End If

            ' SBQ(1 to 4) hold quarter points and SBQ(0) accumulates their sum.
            For Qtr As Integer = 1 To 4
                .SBQ(Qtr, sT) = glGA(glGlobal.RTSGame).Pts(Qtr, sT)
                .SBQ(0, sT) += glGA(glGlobal.RTSGame).Pts(Qtr, sT)
            Next Qtr
            ' SBQ(5) is whatever the final score has beyond the four quarters. For example,
            ' quarters 7, 3, 10 and 0 with a final of 23 give SBQ(5) = 3, and SBQ(0) then becomes
            ' 23.
            .SBQ(5, sT) = glGA(glGlobal.RTSGame).Pts(0, sT) - .SBQ(0, sT)
            .SBQ(0, sT) += .SBQ(5, sT)

            Dim BestQB As Integer = 0
            Dim BestWR As Integer = 0

            ' New leader objects on each call mean leaders from an earlier write do not carry
            ' over.
            glScheduleDB(glGA(glGlobal.RTSGame).Id).QB(sT) = New c_ScheduleQB
            glScheduleDB(glGA(glGlobal.RTSGame).Id).RB(sT) = New c_ScheduleRB
            glScheduleDB(glGA(glGlobal.RTSGame).Id).WR(sT) = New c_ScheduleRB
            glScheduleDB(glGA(glGlobal.RTSGame).Id).Def(sT) = New c_ScheduleDef
            glScheduleDB(glGA(glGlobal.RTSGame).Id).sT(sT) = New c_ScheduleST
            ' Scans the stat entries from index 2 and uses only those whose Data(1) equals this
            ' side.
            For S As Integer = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                With glGA(glGlobal.RTSGame).GAStats(S)
                    If .Data(1) = sT Then
                        ' A passer qualifies on Data(4) above 199 or Data(7) or Data(8) above 2.
                        ' Nothing is compared, so the last qualifying entry in list order is kept.
                        If .Data(4) > 199 Or .Data(7) > 2 Or .Data(8) > 2 Then

                            glScheduleDB(glGA(glGlobal.RTSGame).Id).QB(sT).UID = CInt(.Data(0))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).QB(sT).Att = CInt(.Data(2))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).QB(sT).Cmp = CInt(.Data(3))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).QB(sT).Ints = CInt(.Data(7))

                            glScheduleDB(glGA(glGlobal.RTSGame).Id).QB(sT).TD = CInt(.Data(6))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).QB(sT).Yds = CInt(.Data(4))
                        End If

                        ' A rusher must qualify and also exceed BestQB, the highest Data(11)
                        ' stored so far. For example, entries of 120 and then 105 keep the 120.
                        ' Because BestQB starts at 0, an entry that qualifies only on Data(13)
                        ' still needs Data(11) above 0.
                        If .Data(11) > 99 Or .Data(13) > 2 Then
                            If .Data(11) > BestQB Then
                                glScheduleDB(glGA(glGlobal.RTSGame).Id).RB(sT).UID = CInt(.Data(0))
                                glScheduleDB(glGA(glGlobal.RTSGame).Id).RB(sT).Att = CInt(.Data(10))
                                glScheduleDB(glGA(glGlobal.RTSGame).Id).RB(sT).TD = CInt(.Data(13))
                                glScheduleDB(glGA(glGlobal.RTSGame).Id).RB(sT).Yds = CInt(.Data(11))

                                BestQB = CInt(.Data(11))

                            End If
                        End If

                        ' Receivers follow the same rule, using BestWR against Data(79).
                        If .Data(79) > 99 Or .Data(81) > 2 Or .Data(78) > 6 Then
                            If .Data(79) > BestWR Then
                                BestWR = CInt(.Data(79))
                                glScheduleDB(glGA(glGlobal.RTSGame).Id).WR(sT).UID = CInt(.Data(0))
                                glScheduleDB(glGA(glGlobal.RTSGame).Id).WR(sT).Att = CInt(.Data(78))
                                glScheduleDB(glGA(glGlobal.RTSGame).Id).WR(sT).TD = CInt(.Data(81))
                                glScheduleDB(glGA(glGlobal.RTSGame).Id).WR(sT).Yds = CInt(.Data(79))
                            End If
                        End If

                        ' Sack, interception and tackle leaders need Data(24) > 1, Data(20) > 1
                        ' and Data(33) > 7. Each keeps the last qualifying entry.
                        If .Data(24) > 1 Then
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).Def(sT).UIDS = CInt(.Data(0))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).Def(sT).Sacks = CInt(.Data(24))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).Def(sT).YdsS = CInt(.Data(25))
                        End If

                        If .Data(20) > 1 Then
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).Def(sT).UIDI = CInt(.Data(0))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).Def(sT).Ints = CInt(.Data(20))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).Def(sT).YdsI = CInt(.Data(21))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).Def(sT).TD = CInt(.Data(22))
                        End If

                        If .Data(33) > 7 Then
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).Def(sT).UIDT = CInt(.Data(0))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).Def(sT).Tackles = CInt(.Data(28))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).Def(sT).Assists = CInt(.Data(32))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).Def(sT).Total = CInt(.Data(33))
                        End If

                        ' Kicker points are 3 per Data(37) plus Data(49). For example, 2 and 4
                        ' give 10, which is more than 9 and so qualifies.
                        If .Data(37) * 3 + .Data(49) > 9 Then
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).sT(sT).UIDK = CInt(.Data(0))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).sT(sT).FGA = CInt(.Data(36))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).sT(sT).FGM = CInt(.Data(37))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).sT(sT).Pts = CInt(.Data(37) * 3 + .Data(49))
                        End If

                        ' Kick returners qualify at 100 or more Data(60) or any Data(61). Punt
                        ' returners below qualify at 65 or more Data(64) or any Data(65).
                        If .Data(60) > 99 Or .Data(61) > 0 Then
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).sT(sT).UIDKR = CInt(.Data(0))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).sT(sT).AttKR = CInt(.Data(59))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).sT(sT).YdsKR = CInt(.Data(60))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).sT(sT).TDKR = CInt(.Data(61))
                        End If

                        If .Data(64) > 64 Or .Data(65) > 0 Then

                            glScheduleDB(glGA(glGlobal.RTSGame).Id).sT(sT).UIDPR = CInt(.Data(0))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).sT(sT).AttPR = CInt(.Data(63))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).sT(sT).YdsPR = CInt(.Data(64))
                            glScheduleDB(glGA(glGlobal.RTSGame).Id).sT(sT).TDPR = CInt(.Data(65))
                        End If


                    End If
                End With
            Next S

        End With

    End Sub

End Module
