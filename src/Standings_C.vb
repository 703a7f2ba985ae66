Module Standings_C

    ''' <summary>
    ''' mNoTeams is the last filled slot in glLSC, mStart the slot before the current division's
    ''' first team, and mTextNo the last used column of glLSMC.
    ''' </summary>
    Dim mNoTeams As Integer
    Dim mStart As Integer
    Dim mTextNo As Integer
    Dim mDiv As Integer

    ''' <summary>
    ''' Rebuilds glLSC for every division, packed in conference then division order, and rewrites
    ''' all tiebreak text in glLSMC. Each division is sorted as soon as its teams are filled in.
    ''' </summary>
    Public Sub SetStandingsMasterC()

        'get the masters for the conferences and divisions
        'logic:   start with the divisional, which defines the conference
        '   for each team in the division, collect the records and sort the division

        Dim sC As Integer
        Dim sD As Integer
        Dim sT As Integer
        Dim s1 As Integer
        Dim sR As Integer

        ' Slot 0 is never filled. Each team has one Div, so it lands in at most one slot from 1
        ' up, and Count-1 slots are enough.
        ReDim glLSC(glTeamDB.Count - 1)
        ' Column 0 stays unused. AddText grows the second dimension one column per tiebreak line.
        ReDim glLSMC(1, 0)
        'clear out older data
        mNoTeams = 0
        mTextNo = 0

        ' Each slot gets a fresh c_TB because NPConf, SOSW, SOSL, SOST and the SOV fields are
        ' added to below, so values from an earlier call must not carry over.
        For sT = 1 To glTeamDB.Count - 1
            glLSC(sT) = New c_TB
        Next sT
        mDiv = 0
        'loop through the all the Divisions
        For sC = 1 To glConfDB.Count - 1
            'The teams in a division are copied over to a temp array and swapped (sorted)
            s1 = 0
            For sD = 1 To glDivDB.Count - 1
                If glDivDB(sD).Conf = sC Then
                    mDiv = mDiv + 1
                    ' The current division occupies slots mStart+1 to mNoTeams. SortLeagueMaster
                    ' works only inside that range.
                    mStart = mNoTeams
                    For sT = 1 To glTeamDB.Count - 1
                        If glStandingsConfDB(sT).Div = sD Then
                            mNoTeams = mNoTeams + 1
                            Dim teamStandings As c_StandingsDB = glStandingsConfDB(sT)
                            glLSC(mNoTeams).id = teamStandings.id
                            If teamStandings.id = 0 Then teamStandings.id = teamStandings.id
                            glLSC(mNoTeams).Pct = teamStandings.Pct
                            'If we have no division games played, then there is no division pct
                            If teamStandings.dw + teamStandings.DL + teamStandings.DT > 0 Then
                                'the old way of comparing the pcts was not using the weighed (ties) method
                                If Val(Left(glGlobal.Year, 4)) > 0 And Val(Left(glGlobal.Year, 4)) <= 1971 Then
                                    ' Years up to 1971 ignore ties, e.g. 4-2-1 gives 4 / 6 = .667.
                                    ' The guard avoids dividing by zero when only ties were
                                    ' played, and DivPct then keeps its default.
                                    If teamStandings.dw + teamStandings.DL > 0 Then glLSC(mNoTeams).DivPct = teamStandings.dw / (teamStandings.dw + teamStandings.DL)
                                Else
                                    ' Later years count ties as half a win, e.g. 4-2-1 gives (4 +
                                    ' 0.5) / 7 = .643.
                                    glLSC(mNoTeams).DivPct = CSng((teamStandings.dw + (teamStandings.DT / 2)) / (teamStandings.dw + teamStandings.DL + teamStandings.DT))
                                End If
                            End If
                            'If we have no conference games played, then there is no conference pct
                            If teamStandings.CW(1) + teamStandings.cl(1) + teamStandings.CT(1) > 0 Then glLSC(mNoTeams).ConfPct = fStandPct(teamStandings.CW(1), teamStandings.cl(1), teamStandings.CT(1))
                            glLSC(mNoTeams).NPDiv = teamStandings.PFD - teamStandings.PAD
                            glLSC(mNoTeams).NPTot = teamStandings.PF - teamStandings.PA
                            glLSC(mNoTeams).W = teamStandings.W
                            glLSC(mNoTeams).L = teamStandings.L
                            glLSC(mNoTeams).t = teamStandings.t
                            glLSC(mNoTeams).Conf = sC
                            glLSC(mNoTeams).Div = sD
                            glLSC(mNoTeams).NTDs = glTStatsO(115, teamStandings.id) - glTStatsD(115, teamStandings.id)
                            ' Only archived games count, and only when the HTH option is off. With
                            ' it on, NPConf and the SOS/SOV totals stay at their starting values.
                            For sR = 1 To glScheduleDB.Count - 1
                                'Collect the conference net points and the strength of schedule / victory
                                If glScheduleDB(sR).Archived = True And glSeasonOpt.HTH = False Then
                                    'Team is the home team
                                    If glScheduleDB(sR).t(0) = teamStandings.id Then
                                        ' glStandingsConfDB is indexed by team id. Net conference
                                        ' points take only games against an opponent in conference
                                        ' sC.
                                        If glStandingsConfDB(glScheduleDB(sR).t(1)).Conf = sC Then
                                            glLSC(mNoTeams).NPConf = glLSC(mNoTeams).NPConf + glScheduleDB(sR).SBQ(0, 0) - glScheduleDB(sR).SBQ(0, 1)
                                        End If
                                        ' Opponent records are added once per game, so an opponent
                                        ' met twice counts twice.
                                        glLSC(mNoTeams).SOSW = glLSC(mNoTeams).SOSW + glStandingsConfDB(glScheduleDB(sR).t(1)).W
                                        glLSC(mNoTeams).SOSL = glLSC(mNoTeams).SOSL + glStandingsConfDB(glScheduleDB(sR).t(1)).L
                                        glLSC(mNoTeams).SOST = glLSC(mNoTeams).SOST + glStandingsConfDB(glScheduleDB(sR).t(1)).t
                                        ' Strength of victory takes only games this team won. Ties
                                        ' and losses add nothing.
                                        If glScheduleDB(sR).SBQ(0, 0) > glScheduleDB(sR).SBQ(0, 1) Then
                                            glLSC(mNoTeams).SOVW = glLSC(mNoTeams).SOVW + glStandingsConfDB(glScheduleDB(sR).t(1)).W
                                            glLSC(mNoTeams).SOVL = glLSC(mNoTeams).SOVL + glStandingsConfDB(glScheduleDB(sR).t(1)).L
                                            glLSC(mNoTeams).SOVT = glLSC(mNoTeams).SOVT + glStandingsConfDB(glScheduleDB(sR).t(1)).t

                                        End If

                                    End If

                                    'Team is the visitor
                                    If glScheduleDB(sR).t(1) = teamStandings.id Then

                                        If glStandingsConfDB(glScheduleDB(sR).t(0)).Conf = sC Then glLSC(mNoTeams).NPConf = glLSC(mNoTeams).NPConf + glScheduleDB(sR).SBQ(0, 1) - glScheduleDB(sR).SBQ(0, 0)

                                        glLSC(mNoTeams).SOSW = glLSC(mNoTeams).SOSW + glStandingsConfDB(glScheduleDB(sR).t(0)).W
                                        glLSC(mNoTeams).SOSL = glLSC(mNoTeams).SOSL + glStandingsConfDB(glScheduleDB(sR).t(0)).L
                                        glLSC(mNoTeams).SOST = glLSC(mNoTeams).SOST + glStandingsConfDB(glScheduleDB(sR).t(0)).t
                                        If glScheduleDB(sR).SBQ(0, 1) > glScheduleDB(sR).SBQ(0, 0) Then
                                            glLSC(mNoTeams).SOVW = glLSC(mNoTeams).SOVW + glStandingsConfDB(glScheduleDB(sR).t(0)).W
                                            glLSC(mNoTeams).SOVL = glLSC(mNoTeams).SOVL + glStandingsConfDB(glScheduleDB(sR).t(0)).L
                                            glLSC(mNoTeams).SOVT = glLSC(mNoTeams).SOVT + glStandingsConfDB(glScheduleDB(sR).t(0)).t

                                        End If

                                    End If
                                End If
                            Next sR


                            If glSeasonOpt.HTH = False Then
                                ' Ties count half, e.g. opponents totalling 50-40-2 give (50 + 1)
                                ' / 92 = .554. The guard avoids dividing by zero when no games
                                ' were collected.
                                If glLSC(mNoTeams).SOSW + glLSC(mNoTeams).SOSL + glLSC(mNoTeams).SOST > 0 Then glLSC(mNoTeams).SOSPct = (glLSC(mNoTeams).SOSW + (glLSC(mNoTeams).SOST / 2)) / (glLSC(mNoTeams).SOSW + glLSC(mNoTeams).SOSL + glLSC(mNoTeams).SOST)
                                ' SortLeagueMaster forms tie groups only from teams whose Sorted
                                ' is False.
                                glLSC(mNoTeams).Sorted = False
                            End If
                            teamStandings = Nothing
                        End If
                    Next
                    'Sort the Teams
                    SortLeagueMaster()
                End If
            Next sD
        Next sC

    End Sub

    ''' <summary>
    ''' Sorts only slots mStart+1 to mNoTeams. The first phase orders by Pct, then W. The second
    ''' repeatedly takes the first unsorted team and all unsorted teams sharing its Pct, then breaks
    ''' that tie.
    ''' </summary>
    Public Sub SortLeagueMaster()
        'Keep going until every team of the division is sorted
        Dim sT As Integer
        Dim sTStart As Integer
        Dim sPct As Single
        Dim sNoTies As Integer
        Dim sAllTiesMatch As Boolean
        Dim sDone As Boolean
        Dim sL As Integer

        '   Starting from the first team, if the next team has a bigger pct, then swap them; else, do nothing and move on
        '   Keep doing until we can get through the loop without making any swaps
        Do
            sDone = True
            ' The range stops one short of the end because each slot is compared with the next.
            For sT = mStart + 1 To mNoTeams - 1
                If glLSC(sT).Pct < glLSC(sT + 1).Pct Then
                    Standings.SortTB(glLSC(sT), glLSC(sT + 1))
                    sDone = False
                Else

                    'Same pct, compare the next level of ordering
                    If glLSC(sT).Pct = glLSC(sT + 1).Pct Then
                        ' With equal Pct the team with more wins goes first, e.g. 8-8-0 ahead of
                        ' 7-7-2 when both carry the same Pct.
                        If glLSC(sT).W < glLSC(sT + 1).W Then

                            Standings.SortTB(glLSC(sT), glLSC(sT + 1))
                            sDone = False
                        End If
                    End If
                End If
            Next sT
        Loop Until sDone

        '        Starting from the first unsorted team, count the teams with the same pct
        '        If there is only one, it is sorted; else, break the tie
        '        Loop back here again, till we have no more unsorted teams
        Do
            ' After the first phase, equal Pct values sit next to each other. SortTeamsMasterC
            ' only reorders inside its group, so the count found here is a contiguous run from
            ' sTStart.
            sNoTies = 0
            sAllTiesMatch = False
            sL = 0
            ' -1 marks that no group has started on this pass. This relies on no team ever
            ' carrying a Pct of -1.
            sPct = -1
            For sT = mStart + 1 To mNoTeams
                If glLSC(sT).Sorted = False Then
                    'Set the pct that everybody has to be originally
                    If sPct = -1 Then
                        sPct = glLSC(sT).Pct
                        sTStart = sT
                    End If
                    'determine the number with the same pct


                    If glLSC(sT).Pct = sPct Then sNoTies = sNoTies + 1

                End If
            Next sT
            ' Each call to SortTeamsMasterC marks at least the top team of the group Sorted, and
            ' that is what lets this loop end. The teams left unsorted come back on a later pass
            ' as a smaller group.
            If sNoTies = 1 Then
                glLSC(sTStart).Sorted = True
            Else
                SortTeamsMasterC(sTStart, sNoTies)
            End If
            'test to see if we can quit yet (all have been sorted)
            sAllTiesMatch = True
            ' Only slots up to mNoTeams-1 are tested, so the last slot does not have to be Sorted
            ' for the loop to end.
            For sT = mStart + 1 To mNoTeams - 1
                If glLSC(sT).Sorted = False Then
                    sAllTiesMatch = False
                    Exit For
                End If
            Next sT
        Loop Until sAllTiesMatch
    End Sub

    ''' <summary>
    ''' ReDim Preserve can only resize the last dimension, which is why the line number is the
    ''' second index. The code is two-digit conference then two-digit division, e.g. conference 1,
    ''' division 3 gives "0103".
    ''' </summary>
    Public Sub AddText(ByVal sT As Integer)
        'glLSMC(0, n) holds the conference and division code of the text line
        'glLSMC(1, n) holds the text of the tie break
        mTextNo = mTextNo + 1
        '
        ReDim Preserve glLSMC(1, mTextNo)
        glLSMC(0, mTextNo) = Right("00" & Format(glLSC(sT).Conf, ""), 2) & Right("00" & Format(glLSC(sT).Div, ""), 2)

    End Sub


    ''' <summary>
    ''' sT here is a team id into glTeamDB, not a glLSC slot. It overwrites the text of the current
    ''' line, so AddText must run first.
    ''' </summary>
    Public Sub AddOver(ByVal sT As Integer)
        'Adds the over team

        'Set the text for the New over team
        Dim sTeam As String
        sTeam = Trim(glTeamDB(sT).AKA)
        ' Outside Year1, non-draft teams get an apostrophe and the value from fGetYearRight in
        ' front of the name.
        If glSeasonOpt.Year1 = False And (glTeamDB(sT).Draft = False) Then
            sTeam = "'" & fGetYearRight(glTeamDB(sT).Year, 2, -1) & " " & sTeam
        End If
        glLSMC(1, mTextNo) = sTeam & " over "
    End Sub

    ''' <summary>
    ''' sStart to sStop are glLSC slots. Names are joined with " and " and sW is appended, e.g. "A
    ''' over B and C based on HTH record".
    ''' </summary>
    Public Sub SetOverTeams(ByVal sStart As Integer, ByVal sStop As Integer, ByVal sW As String)
        Dim sT As Integer
        Dim sTeam As String
        'Adds the over, teams, and the W
        For sT = sStart To sStop
            sTeam = Trim(glTeamDB(glLSC(sT).id).AKA)
            If glSeasonOpt.Year1 = False And glTeamDB(glLSC(sT).id).Draft = False Then
                sTeam = "'" & fGetYearRight(glTeamDB(glLSC(sT).id).Year, 2, -1) & " " & sTeam
            End If
            'Add the two teams
            If sT = sStart Then
                glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & sTeam
            Else
                glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " and " & sTeam
            End If
        Next sT
        'Add the W
        glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & sW
    End Sub

    ''' <summary>
    ''' The group occupies slots sStart to sStart+sNOT-1. Each step bubble-sorts the group on one
    ''' key, highest first, and settles the top team only if it leads outright. Otherwise the next
    ''' key is tried.
    ''' </summary>
    Public Sub SortTeamsMasterC(ByVal sStart As Integer, ByVal sNOT As Integer)
        'sNOT is the number of teams with the same pct
        'sStart is the entry number in the array of the first team
        'sNOT=1 then has already been set as sorted=true
        '   Order of the tie breaks:
        '   HTH, Div, Conf, SOS, Net Div Points, Total Net Points, Net TDs and the toss of a coin
        Dim sT As Integer
        Dim sG As Integer
        Dim sTeamSt As Integer
        Dim sTDw As Boolean
        Dim sTWIns As Boolean
        Dim sTIns As Boolean
        Dim sItem As Integer
        Dim sChange As Boolean
        'IF sstart=0, the exit the routine
        If sStart = 0 Then
            Exit Sub
        End If
        'clear out last routine results
        For sT = 1 To sNOT
            ' From here on glLSC W, L and t hold only games played among the tied teams. The HTH
            ' text below prints these values, and the season totals are not put back into glLSC.
            glLSC(sStart - 1 + sT).W = 0
            glLSC(sStart - 1 + sT).t = 0
            glLSC(sStart - 1 + sT).L = 0
        Next sT
        For sG = 1 To glScheduleDB.Count - 1
            'Both teams of the game must be in the sStart to sNOT grouping
            sTWIns = False
            ' A game counts only if both the home team and the visitor are in the group.
            If glScheduleDB(sG).Archived = True Then
                For sTeamSt = 1 To sNOT
                    sItem = sStart - 1 + sTeamSt
                    If glScheduleDB(sG).t(0) = glLSC(sItem).id Then
                        sTWIns = True
                        Exit For
                    End If
                Next sTeamSt
                If sTWIns = True Then
                    sTWIns = False
                    For sTeamSt = 1 To sNOT
                        sItem = sStart - 1 + sTeamSt
                        If glScheduleDB(sG).t(1) = glLSC(sItem).id Then
                            sTWIns = True
                            Exit For
                        End If
                    Next sTeamSt
                End If
            End If
            If sTWIns = True Then
                'Only set win if their is a wIN
                sTDw = False
                sTIns = False
                ' Equal scores set neither flag and count as a tie for both teams.
                If glScheduleDB(sG).SBQ(0, 0) > glScheduleDB(sG).SBQ(0, 1) Then
                    sTDw = True
                End If
                If glScheduleDB(sG).SBQ(0, 1) > glScheduleDB(sG).SBQ(0, 0) Then
                    sTIns = True
                End If
                For sTeamSt = 1 To sNOT
                    sItem = sStart - 1 + sTeamSt
                    'Home team won
                    If sTDw = True Then
                        If glScheduleDB(sG).t(0) = glLSC(sItem).id Then
                            glLSC(sItem).W = glLSC(sItem).W + 1
                        End If
                        'Loser
                        If glScheduleDB(sG).t(1) = glLSC(sItem).id Then
                            glLSC(sItem).L = glLSC(sItem).L + 1
                        End If
                    End If
                    'Visitor won
                    If sTIns = True Then
                        'Winning 
                        If glScheduleDB(sG).t(1) = glLSC(sItem).id Then
                            glLSC(sItem).W = glLSC(sItem).W + 1
                        End If
                        'Loser
                        If glScheduleDB(sG).t(0) = glLSC(sItem).id Then
                            glLSC(sItem).L = glLSC(sItem).L + 1
                        End If
                    End If
                    'Tie
                    If sTDw = False And sTIns = False Then
                        If glScheduleDB(sG).t(1) = glLSC(sItem).id Then
                            glLSC(sItem).t = glLSC(sItem).t + 1
                        End If
                        If glScheduleDB(sG).t(0) = glLSC(sItem).id Then
                            glLSC(sItem).t = glLSC(sItem).t + 1
                        End If
                    End If
                Next sTeamSt
            End If
        Next sG
        'calculate the HTHPct (only during sorting in the tie)
        '
        For sTeamSt = 1 To sNOT
            sItem = sStart - 1 + sTeamSt
            If (glLSC(sItem).W + glLSC(sItem).L + glLSC(sItem).t <> 0) Then
                ' Head-to-head ties count half, e.g. 2-1-1 gives (2 + 0.5) / 4 = .625. Teams that
                ' never met get 0, so they tie and fall through.
                glLSC(sItem).HTHPct = (glLSC(sItem).W + (glLSC(sItem).t / 2)) / (glLSC(sStart - 1 + sTeamSt).W + glLSC(sStart - 1 + sTeamSt).L + glLSC(sStart - 1 + sTeamSt).t)
            Else
                glLSC(sItem).HTHPct = 0
            End If
        Next sTeamSt
        'Now sort them for HTH
        Do
            ' sChange True means the pass made no swap. The loop repeats until a pass makes none.
            sChange = True
            For sTeamSt = sStart To sStart - 1 + sNOT - 1
                If glLSC(sTeamSt).HTHPct < glLSC(sTeamSt + 1).HTHPct Then
                    Standings.SortTB(glLSC(sTeamSt), glLSC(sTeamSt + 1))
                    sChange = False
                End If
            Next sTeamSt
        Loop Until sChange

        'If one of first two teams is tied, then stop sort, set as over that team
        sTeamSt = sStart ' the first team so no need to loop through it all
        ' The top team is settled only when its value is strictly greater than the second team's.
        ' Equal top values fall through to the next tiebreak.
        If glLSC(sTeamSt).HTHPct > glLSC(sTeamSt + 1).HTHPct Then
            glLSC(sTeamSt).Sorted = True
            ' With only two tied teams, settling the first also settles the second.
            If sTeamSt = sStart And sNOT = 2 Then
                glLSC(sTeamSt + 1).Sorted = True
            End If
            AddText(sTeamSt)
            AddOver(glLSC(sTeamSt).id)
            SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on HTH record")
            ' With two teams the loop exits after the winner's record, e.g. " 2-1". With more
            ' teams the text reads like " 3-1 to  1-2 and  1-2".
            For sT = sStart To sStart - 1 + sNOT
                If sT = sStart + 1 Then
                    If sNOT = 2 Then
                        Exit For
                    Else
                        glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " to "
                    End If
                End If
                If sT > sStart + 1 Then
                    glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " and "
                End If
                glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " " & Format(glLSC(sT).W, "") & "-" & Format(glLSC(sT).L, "")
                If glLSC(sT).t > 0 Then
                    glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & "-" & Format(glLSC(sT).t, "")
                End If
            Next sT
            If sTeamSt = sStart And sNOT = 2 Then
                glLSC(sTeamSt + 1).Sorted = True
            End If
        Else
            'No H2H, so now lets use Div pcts
            Do
                '   The team(s) from above did not have a winning H2H team or the record in H2H was tied.
                sChange = True
                For sTeamSt = sStart To sStart - 1 + sNOT - 1
                    'swap if one is less
                    If glLSC(sTeamSt).DivPct < glLSC(sTeamSt + 1).DivPct Then
                        Standings.SortTB(glLSC(sTeamSt), glLSC(sTeamSt + 1))
                        sChange = False

                    End If
                Next sTeamSt
            Loop Until sChange

            'If one of first two teams is tied, then stop sort, set as over that team
            sTeamSt = sStart ' the first team so no need to loop through it all
            ' Divisional, conference and SOS text prints every team, even when only two are tied,
            ' and the records come from glStandingsConfDB for the team id rather than from the pct
            ' compared.
            If glLSC(sTeamSt).DivPct > glLSC(sTeamSt + 1).DivPct Then
                glLSC(sTeamSt).Sorted = True
                If sTeamSt = sStart And sNOT = 2 Then
                    glLSC(sTeamSt + 1).Sorted = True
                End If
                AddText(sTeamSt)
                AddOver(glLSC(sTeamSt).id)
                SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on Divisional record ")
                For sT = sStart To sStart - 1 + sNOT

                    'Add the next W

                    If sT = sStart + 1 Then glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " to "
                    If sT > sStart + 1 Then glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " and "
                    With glStandingsConfDB(glLSC(sT).id)
                        glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " " & Format(.dw, "") & "-" & Format(.DL, "")
                        If .DT > 0 Then
                            glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & "-" & Format(.DT, "")
                        End If
                    End With
                Next sT
            Else
                'Lets try the Conference record
                Do
                    sChange = True
                    For sTeamSt = sStart To sStart - 1 + sNOT - 1
                        'swap if one is less
                        If glLSC(sTeamSt).ConfPct < glLSC(sTeamSt + 1).ConfPct Then
                            Standings.SortTB(glLSC(sTeamSt), glLSC(sTeamSt + 1))
                            sChange = False

                        End If
                    Next sTeamSt
                Loop Until sChange

                'this is the same code and in the method, the only diff is the
                'set W and Tie between Div and Others
                'just one line of code in each
                sTeamSt = sStart ' the first team so no need to loop through it all
                If glLSC(sTeamSt).ConfPct > glLSC(sTeamSt + 1).ConfPct Then
                    glLSC(sTeamSt).Sorted = True
                    If sTeamSt = sStart And sNOT = 2 Then
                        glLSC(sTeamSt + 1).Sorted = True
                    End If
                    AddText(sTeamSt)
                    AddOver(glLSC(sTeamSt).id)
                    SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on Conference record ")
                    For sT = sStart To sStart - 1 + sNOT
                        'Add the next W
                        If sT = sStart + 1 Then glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " to "
                        If sT > sStart + 1 Then glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " and "
                        With glStandingsConfDB(glLSC(sT).id)
                            glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " " & Format(.CW(1), "") & "-" & Format(.cl(1), "")
                            If .CT(1) > 0 Then
                                glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & "-" & Format(.CT(1), "")
                            End If
                        End With
                    Next sT
                Else
                    'Lets try the SOSPct
                    Do
                        sChange = True
                        For sTeamSt = sStart To sStart - 1 + sNOT - 1
                            'swap if one is less
                            If glLSC(sTeamSt).SOSPct < glLSC(sTeamSt + 1).SOSPct Then
                                Standings.SortTB(glLSC(sTeamSt), glLSC(sTeamSt + 1))
                                sChange = False

                            End If
                        Next sTeamSt
                    Loop Until sChange

                    'this is the same code and in the method, the only diff is the
                    'set W and Tie between Div and Others
                    'just one line of code in each
                    sTeamSt = sStart ' the first team so no need to loop through it all
                    ' The printed record is the raw sum of opponent wins, losses and ties.
                    If glLSC(sTeamSt).SOSPct > glLSC(sTeamSt + 1).SOSPct Then
                        glLSC(sTeamSt).Sorted = True
                        If sTeamSt = sStart And sNOT = 2 Then
                            glLSC(sTeamSt + 1).Sorted = True
                        End If
                        AddText(sTeamSt)
                        AddOver(glLSC(sTeamSt).id)
                        SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on Strength of Schedule record ")
                        For sT = sStart To sStart - 1 + sNOT
                            'Add the next W
                            If sT = sStart + 1 Then glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " to "
                            If sT > sStart + 1 Then glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " and "
                            glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " " & Format(glLSC(sT).SOSW, "") & "-" & Format(glLSC(sT).SOSL, "")
                            If glLSC(sT).SOST > 0 Then
                                glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & "-" & Format(glLSC(sT).SOST, "")
                            End If
                        Next sT
                    Else
                        'Lets try the Net Div Pt
                        Do
                            sChange = True
                            For sTeamSt = sStart To sStart - 1 + sNOT - 1
                                If glLSC(sTeamSt).NPDiv < glLSC(sTeamSt + 1).NPDiv Then
                                    Standings.SortTB(glLSC(sTeamSt), glLSC(sTeamSt + 1))
                                    sChange = False

                                End If
                            Next sTeamSt
                        Loop Until sChange

                        'this is the same code and in the method, the only diff is the
                        'set W and Tie between Div and Others
                        sTeamSt = sStart ' the first team so no need to loop through it all
                        If glLSC(sTeamSt).NPDiv > glLSC(sTeamSt + 1).NPDiv Then
                            glLSC(sTeamSt).Sorted = True
                            If sTeamSt = sStart And sNOT = 2 Then
                                glLSC(sTeamSt + 1).Sorted = True
                            End If
                            '---------------------------------------------------------------------------------------------------
                            AddText(sTeamSt)
                            AddOver(glLSC(sTeamSt).id)
                            SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on Net Division Points ")
                            For sT = sStart To sStart - 1 + sNOT
                                'Add the W

                                If sT = sStart + 1 Then glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " to "
                                If sT > sStart + 1 Then glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " and "
                                ' Zero counts as positive here, so a net of 0 prints as "+0", 14
                                ' as "+14" and -7 as "-7".
                                If glLSC(sT).NPDiv > -1 Then
                                    glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " +" & Format(glLSC(sT).NPDiv, "")
                                Else
                                    glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " " & Format(glLSC(sT).NPDiv, "")
                                End If
                            Next sT
                        Else
                            Do
                                sChange = True
                                'THIS IS THE SAME CODE BUT THE VARIABLE CHECKED IS DIFFERENT
                                For sTeamSt = sStart To sStart - 1 + sNOT - 1
                                    If glLSC(sTeamSt).NPTot < glLSC(sTeamSt + 1).NPTot Then
                                        Standings.SortTB(glLSC(sTeamSt), glLSC(sTeamSt + 1))
                                        sChange = False

                                    End If
                                Next sTeamSt
                            Loop Until sChange

                            'this is the same code and in the method, the only diff is the
                            'set W and Tie between Div and Others then Pcts
                            sTeamSt = sStart ' the first team so no need to loop through it all
                            If glLSC(sTeamSt).NPTot > glLSC(sTeamSt + 1).NPTot Then
                                glLSC(sTeamSt).Sorted = True
                                If sTeamSt = sStart And sNOT = 2 Then
                                    glLSC(sTeamSt + 1).Sorted = True
                                End If
                                '---------------------------------------------------------------------------------------------------
                                AddText(sTeamSt)
                                AddOver(glLSC(sTeamSt).id)
                                SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on Total Net Points ")
                                For sT = sStart To sStart - 1 + sNOT
                                    'Add the W

                                    If sT = sStart + 1 Then glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " to "
                                    If sT > sStart + 1 Then glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " and "
                                    If glLSC(sT).NPTot > -1 Then
                                        glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " +" & Format(glLSC(sT).NPTot, "")
                                    Else
                                        glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " " & Format(glLSC(sT).NPTot, "")
                                    End If
                                Next sT
                            Else
                                Do
                                    sChange = True
                                    For sTeamSt = sStart To sStart - 1 + sNOT - 1
                                        If glLSC(sTeamSt).NTDs < glLSC(sTeamSt + 1).NTDs Then
                                            Standings.SortTB(glLSC(sTeamSt), glLSC(sTeamSt + 1))
                                            sChange = False

                                        End If
                                    Next sTeamSt
                                Loop Until sChange

                                'this is the same code and in the method, the only diff is the
                                'set W and Tie between Div and Others then Pcts then TotNP
                                sTeamSt = sStart ' the first team so no need to loop through it all
                                If glLSC(sTeamSt).NTDs > glLSC(sTeamSt + 1).NTDs Then
                                    glLSC(sTeamSt).Sorted = True
                                    If sTeamSt = sStart And sNOT = 2 Then
                                        glLSC(sTeamSt + 1).Sorted = True
                                    End If
                                    '---------------------------------------------------------------------------------------------------
                                    AddText(sTeamSt)
                                    AddOver(glLSC(sTeamSt).id)
                                    SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on Net Touchdowns ")
                                    For sT = sStart To sStart - 1 + sNOT
                                        'Add the W

                                        If sT = sStart + 1 Then glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " to "
                                        If sT > sStart + 1 Then glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " and "
                                        If glLSC(sT).NTDs > -1 Then
                                            glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " +" & Format(glLSC(sT).NTDs, "")
                                        Else
                                            glLSMC(1, mTextNo) = glLSMC(1, mTextNo) & " " & Format(glLSC(sT).NTDs, "")
                                        End If
                                    Next sT
                                Else


                                    ' No order is drawn here, and the order left by the net
                                    ' touchdown sort stands. Every team in the group is marked
                                    ' Sorted so SortLeagueMaster can finish, and each team but
                                    ' the last gets a text line over the teams below it.
                                    For sTeamSt = sStart To sStart - 1 + sNOT

                                        glLSC(sTeamSt).Sorted = True
                                        'Add textcode
                                        If sTeamSt < sStart - 1 + sNOT Then
                                            AddText(sTeamSt)
                                            AddOver(glLSC(sTeamSt).id)
                                            SetOverTeams(sTeamSt + 1, sStart - 1 + sNOT, " based on the toss of a coin ")
                                        End If

                                    Next sTeamSt
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub
End Module
