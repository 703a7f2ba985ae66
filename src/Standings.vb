''' <summary>
''' Builds the league standings table and the tie-breaker notes that explain it. SetStandingsMaster
''' loads each division's teams from glStandingsDB and the archived schedule into consecutive glLS
''' slots. It then calls SortLeagueMaster, which orders those slots by winning percentage and hands
''' each group still tied on Pct to SortTeamsMasterNew. That routine walks the rule order in glTBDiv
''' and calls the fDiv stage functions; each stage reorders the tied block on one measure, then
''' either marks a clear leader Sorted or drops the teams that fell behind. mStart and mNoTeams
''' bound the division being sorted, and mTextNo is the last glLSM column written, so AddText must
''' run before AddOver, SetOverTeams or SetElim append to it.
''' </summary>
Module Standings

    ' sort criteria
    Public Sub CopyTB(ByRef FromTB As c_TB, ByRef ToTB As c_TB)

        ' Copies every field one by one into the existing target object, so the target keeps its
        ' place in its array and only its values change. A field added to c_TB and left out here
        ' is lost by every SortTB swap and by the champion and wild-card copies.
        With FromTB

            ToTB.id = .id
            ToTB.Pct = .Pct
            ToTB.DivPct = .DivPct
            ToTB.HTHPct = .HTHPct
            ToTB.HTHG = .HTHG
            ToTB.SOSPct = .SOSPct
            ToTB.ConfPct = .ConfPct
            ToTB.NPConf = .NPConf
            ToTB.NPDiv = .NPDiv
            ToTB.NPTot = .NPTot
            ToTB.NTDs = .NTDs
            ToTB.WhichTB = .WhichTB

            ToTB.W = .W
            ToTB.t = .t
            ToTB.L = .L
            ToTB.Sorted = .Sorted
            ToTB.SOSW = .SOSW
            ToTB.SOST = .SOST
            ToTB.SOSL = .SOSL
            ToTB.Conf = .Conf
            ToTB.Div = .Div
            ToTB.pos = .pos
            ToTB.SOVW = .SOVW
            ToTB.SOVT = .SOVT
            ToTB.SOVL = .SOVL
            ToTB.SOVPct = .SOVPct
            ToTB.PS = .PS
            ToTB.PA = .PA
            ToTB.PSC = .PSC
            ToTB.PAC = .PAC
            ToTB.CommonNP = .CommonNP

        End With

    End Sub


    ''' <summary>
    ''' Swaps the values held by two slots, which is how every sort in this module moves teams:
    ''' glLS(t) and glLS(t + 1) trade their data while the slot objects stay where they are.
    ''' </summary>
    Public Sub SortTB(ByRef TB1 As c_TB, ByRef TB2 As c_TB)

        ' Scratch object that holds TB2's values; the three copies below must run in this order,
        ' since copying TB1 into TB2 first would destroy TB2's data.
        Dim tTB As New c_TB

        CopyTB(TB2, tTB)
        CopyTB(TB1, TB2)
        CopyTB(tTB, TB1)


    End Sub

    ''' <summary>
    ''' Orders the current division, glLS slots mStart + 1 through mNoTeams, which
    ''' SetStandingsMaster sets before calling. A first pass ranks by record alone. A second pass
    ''' repeatedly takes the best team not yet Sorted, counts the unsorted teams sharing its Pct,
    ''' and either marks a lone team Sorted or passes the tied block to SortTeamsMasterNew. Stages
    ''' settle only the top team of a block, so the teams still tied come back on the next pass and
    ''' their tie-break starts again from the first rule.
    ''' </summary>
    Sub SortLeagueMaster()

        Dim t As Integer
        Dim bSort As Boolean
        Dim tl As Integer
        Dim tS As Integer
        Dim bLeagueSortComplete As Boolean
        Dim tNO As Integer
        Dim tP As Single


        Do

            bSort = True

            ' Bubble sort over adjacent pairs; stopping at mNoTeams - 1 keeps t + 1 inside the
            ' division, and the outer loop repeats until a full pass makes no swap.
            For t = (mStart + 1) To (mNoTeams - 1)
                If glLS(t).Pct < glLS(t + 1).Pct Then
                    SortTB(glLS(t), glLS(t + 1))
                    bSort = False
                Else
                    ' Equal Pct falls back to more wins, then fewer losses. Example: 8-8-0 and
                    ' 7-7-2 both give .500, and 8-8-0 goes first on wins.
                    If glLS(t).Pct = glLS(t + 1).Pct Then
                        If glLS(t).W < glLS(t + 1).W Then
                            SortTB(glLS(t), glLS(t + 1))
                            bSort = False
                        Else
                            If glLS(t).W = glLS(t + 1).W Then
                                If glLS(t).L > glLS(t + 1).L Then
                                    SortTB(glLS(t), glLS(t + 1))
                                    bSort = False
                                End If
                            End If
                        End If
                    End If
                End If
            Next t

        Loop Until bSort


        ' Each round finds one group of unsorted teams with equal Pct; the first pass left such
        ' teams next to each other, so tNO, the first of them, and tl, their count, describe a
        ' contiguous block.
        Do
            tl = 0  ' number of tied teams
            bLeagueSortComplete = False

            tS = 0
            ' -1 marks that no unsorted team has been met yet in this round; the first one found
            ' sets tP and tNO.
            tP = -1


            For t = mStart + 1 To mNoTeams
                If Not glLS(t).Sorted Then
                    If tP = -1 Then
                        tP = glLS(t).Pct
                        tNO = t
                    End If
                    If glLS(t).Pct = tP Then tl += 1
                End If
            Next t

            ' Example: Pct .750, .500, .500, .250 in slots 1-4. Round one finds tl = 1 and marks
            ' slot 1; round two finds slots 2-3 with tl = 2 and sends them to
            ' SortTeamsMasterNew(2, 2); later rounds pick up whatever is still unsorted.
            If tl = 1 Then
                glLS(tNO).Sorted = True  '*** only 1
            ElseIf tl > 0 Then

                SortTeamsMasterNew(tNO, tl)   '***
            End If

            bLeagueSortComplete = True

            ' The division is done when every slot from mStart + 1 to mNoTeams - 1 is Sorted;
            ' otherwise another round runs.
            For t = mStart + 1 To mNoTeams - 1
                If Not glLS(t).Sorted Then
                    bLeagueSortComplete = False
                    Exit For
                End If
            Next t


        Loop Until bLeagueSortComplete

    End Sub


    ''' <summary>
    ''' Number of glLS slots filled so far; while a division is built and sorted it is also that
    ''' division's last slot.
    ''' </summary>
    Private mNoTeams As Integer
    ''' <summary>
    ''' Slot just before the current division's first team, so the division occupies mStart + 1 to
    ''' mNoTeams.
    ''' </summary>
    Private mStart As Integer
    ''' <summary>
    ''' Last glLSM column written; AddText advances it and the other text helpers append to that
    ''' column.
    ''' </summary>
    Private mTextNo As Integer
    ''' <summary>
    ''' Count of divisions loaded in the current SetStandingsMaster run.
    ''' </summary>
    Private mDiv As Integer
    Private mTeams() As Integer

    ''' <summary>
    ''' Rebuilds the league standings: glLS packed division by division (conference order) and
    ''' sorted inside each division with the tie-break text in glLSM, then the division winners of
    ''' each conference in glChampP and the other teams, ranked for the wild cards, in glWCP.
    ''' </summary>
    Public Sub SetStandingsMaster()
        Dim sC, sD, sT, sR As Integer
        ' Kept at least 1 so the conference dimension of the champion and wild-card arrays always
        ' has a slot past 0.
        Dim nConf As Integer = glConfDB.Count - 1
        If nConf < 1 Then nConf = 1

        ' One slot per team row; slots are filled from 1 upward, one per team placed in a
        ' division.
        ReDim glLS(glTeamDB.Count - 1)
        ' Resets the notes to a single empty column 0; AddText grows the second dimension one
        ' column per note, row 0 holding the conference-division key and row 1 the text.
        ReDim glLSM(1, 0)
        mNoTeams = 0
        mTextNo = 0
        mDiv = 0
        ' Each slot needs an object because CopyTB and SortTB write into existing objects rather
        ' than replacing them.
        For sT = 0 To glTeamDB.Count - 1
            glLS(sT) = New c_TB
        Next sT

        ' Index 0 of the conference and division lists is skipped; each division is matched to its
        ' conference through glDivDB(sD).Conf.
        For sC = 1 To glConfDB.Count - 1
            For sD = 1 To glDivDB.Count - 1
                If glDivDB(sD).Conf = sC Then
                    mDiv += 1
                    ' The division's teams will take slots mStart + 1 onward.
                    mStart = mNoTeams
                    For sT = 1 To glStandingsDB.Count - 1
                        Dim stand As c_StandingsDB = glStandingsDB(sT)
                        ' The standings row index sT must also be a valid team row, which keeps
                        ' mNoTeams within the bounds of glLS.
                        If stand.Div = sD And sT <= glTeamDB.Count - 1 Then
                            mNoTeams += 1
                            With glLS(mNoTeams)
                                .id = stand.id
                                .Pct = stand.Pct
                                .W = stand.W : .L = stand.L : .t = stand.t
                                .Conf = sC : .Div = sD
                                ' DivPct and ConfPct stay 0 when the team has no games of that
                                ' kind.
                                If stand.dw + stand.DL + stand.DT > 0 Then .DivPct = fStandPct(stand.dw, stand.DL, stand.DT)
                                If stand.CW(1) + stand.cl(1) + stand.CT(1) > 0 Then .ConfPct = fStandPct(stand.CW(1), stand.cl(1), stand.CT(1))
                                .NPDiv = stand.PFD - stand.PAD
                                .NPTot = CInt(stand.PF - stand.PA)
                                ' Feeds the net touchdowns stage: this team's entry in glTStatsO
                                ' minus its entry in glTStatsD at the same index.
                                .NTDs = CInt(glTStatsO(115, stand.id) - glTStatsD(115, stand.id))
                                ' Points scored and allowed are ranked league-wide (PS, PA) and in
                                ' the conference (PSC, PAC), 1 being the best.
                                .PS = 1 : .PA = 1 : .PSC = 1 : .PAC = 1
                                ' Each rank starts at 1 and goes up by one for every other team
                                ' strictly better, so equal teams share a rank. Example: with two
                                ' teams scoring more and one scoring the same, PS is 3. For PA,
                                ' fewer points allowed counts as better.
                                For sR = 1 To glStandingsDB.Count - 1
                                    If sR <> sT And sR <= glTeamDB.Count - 1 Then
                                        Dim o As c_StandingsDB = glStandingsDB(sR)
                                        If o.PF > stand.PF Then .PS += 1
                                        If o.PA < stand.PA Then .PA += 1
                                        ' Conference ranks compare the Conf fields in
                                        ' glStandingsDB, not the conference sC being built.
                                        If o.Conf = stand.Conf Then
                                            If o.PF > stand.PF Then .PSC += 1
                                            If o.PA < stand.PA Then .PAC += 1
                                        End If
                                    End If
                                Next sR
                                ' When the HTH option is on, NPConf, SOS and SOV are never filled
                                ' and stay 0 for every team, so the stages that use them find all
                                ' tied teams equal.
                                If glSeasonOpt.HTH = False Then
                                    ' Net conference points, strength of schedule and of victory
                                    ' come from the archived games.
                                    For sR = 1 To glScheduleDB.Count - 1
                                        With glScheduleDB(sR)
                                            If .Archived Then
                                                For k As Integer = 0 To 1
                                                    ' k is the side this team took in the game; the
                                                    ' opponent must be a valid glStandingsDB row, which
                                                    ' also skips an opponent id of 0.
                                                    If .t(k) = stand.id And .t(1 - k) > 0 And .t(1 - k) < glStandingsDB.Count Then
                                                        Dim o As c_StandingsDB = glStandingsDB(.t(1 - k))
                                                        ' The inner With refers to the schedule row, so the
                                                        ' team's slot is written through glLS(mNoTeams)
                                                        ' explicitly.
                                                        If o.Conf = sC Then glLS(mNoTeams).NPConf += .SBQ(0, k) - .SBQ(0, 1 - k)
                                                        ' Strength of schedule adds the opponent's whole
                                                        ' record once per game, so an opponent met twice
                                                        ' counts twice; a tied game adds to SOS but not to
                                                        ' SOV, which takes only games this team won.
                                                        glLS(mNoTeams).SOSW += o.W : glLS(mNoTeams).SOSL += o.L : glLS(mNoTeams).SOST += o.t
                                                        If .SBQ(0, k) > .SBQ(0, 1 - k) Then
                                                            glLS(mNoTeams).SOVW += o.W : glLS(mNoTeams).SOVL += o.L : glLS(mNoTeams).SOVT += o.t
                                                        End If
                                                    End If
                                                Next k
                                            End If
                                        End With
                                    Next sR
                                    ' Example: opponents' records summing to 60-40-0 give SOSPct
                                    ' .600.
                                    If .SOSW + .SOSL + .SOST > 0 Then .SOSPct = fStandPct(.SOSW, .SOSL, .SOST)
                                    If .SOVW + .SOVL + .SOVT > 0 Then .SOVPct = fStandPct(.SOVW, .SOVL, .SOVT)
                                End If
                                ' Cleared so SortLeagueMaster treats every new slot as still to be
                                ' placed.
                                .Sorted = False
                            End With
                        End If
                    Next sT
                    ' Sorts only this division's slots, which is why mStart and mNoTeams are set
                    ' before this call.
                    SortLeagueMaster()
                    ' pos is the place inside the division, 1 for the winner.
                    For sT = mStart + 1 To mNoTeams
                        glLS(sT).pos = sT - mStart
                    Next sT
                End If
            Next sD
        Next sC

        'Division winners and wild cards, per conference
        ReDim glChamp(8)
        ' Slot 0 and conference 0 get objects too, but the fill below uses slots and conferences
        ' from 1.
        ReDim glChampP(8, nConf)
        ReDim glWC(20)
        ReDim glWCP(20, nConf)
        ReDim glWCM(1, 0)
        ' Resets the wild-card note counter kept in Standings_WC, together with glWCM above.
        Standings_WC.mTextNO = 0
        ' Every slot gets an object because CopyTB writes into existing targets.
        For sR = 0 To 20
            glWC(sR) = New c_TB
            If sR <= 8 Then glChamp(sR) = New c_TB
            For sC = 0 To nConf
                glWCP(sR, sC) = New c_TB
                If sR <= 8 Then glChampP(sR, sC) = New c_TB
            Next sC
        Next sR

        For sC = 1 To glConfDB.Count - 1
            Dim nChamp As Integer = 0, nWC As Integer = 0
            ' pos was set per division, so pos = 1 marks each division winner; at most 8 per
            ' conference are kept.
            For sT = 1 To mNoTeams
                If glLS(sT).Conf = sC Then
                    If glLS(sT).pos = 1 And nChamp < 8 Then
                        nChamp += 1
                        CopyTB(glLS(sT), glChampP(nChamp, sC))
                        glChampP(nChamp, sC).Sorted = False
                    Else
                        ' The conference's best 20 are kept: the team takes the slot of the worst one
                        ' held (by Pct, then pos) if it is better. A new slot, Pct -1, is the worst.
                        If nWC < 20 Then nWC += 1 : glWC(nWC).Pct = -1
                        ' w ends at the worst held slot: lower Pct, or on equal Pct the higher
                        ' pos. Example: held slots .600, .400 and a new slot at -1 give w = 3, so
                        ' a team with any real Pct takes the new slot; with 20 already held it can
                        ' only displace the worst one.
                        Dim w As Integer = 1
                        For sR = 2 To nWC
                            If glWC(sR).Pct < glWC(w).Pct Or (glWC(sR).Pct = glWC(w).Pct And glWC(sR).pos > glWC(w).pos) Then w = sR
                        Next sR
                        ' A team replaces that slot only if strictly better, or on equal Pct has
                        ' the better place in its division.
                        If glLS(sT).Pct > glWC(w).Pct Or (glLS(sT).Pct = glWC(w).Pct And glLS(sT).pos < glWC(w).pos) Then
                            CopyTB(glLS(sT), glWC(w))
                            glWC(w).Sorted = False
                        End If
                    End If
                End If
            Next sT
            ' SortWC gets the number of slots filled and the conference.
            SortWC(nWC, sC)
            ' glWCP keeps this conference's wild-card entries and glWC gets fresh objects, so the
            ' next conference starts from blank slots.
            For sT = 1 To 20
                glWCP(sT, sC) = glWC(sT)
                glWC(sT) = New c_TB
            Next sT
        Next sC
        ' Division winners gathered in glChampP for every conference are handled together once all
        ' conferences are done.
        SortChampMaster()
        ' The tie-breaker notes belong to league seasons, college ones too (Standings_C writes
        ' theirs); the wild card tab only to the seasons whose options show the Tie Breakers page.
        glGlobal.ShowTB = Not (glSeasonOpt.Exhibition Or glSeasonOpt.Playoff)
        glGlobal.ShowWC = glGlobal.ShowTB And Not glUserOpt.College
    End Sub

    ''' <summary>
    ''' Winning percentage with a tie counted as half a win; up to 1971 ties are left out, as in
    ''' the conference standings.
    ''' </summary>
    Function fStandPct(ByVal W As Single, ByVal L As Single, ByVal T As Single) As Single
        ' The season year comes from the first four characters of glGlobal.Year; a non-numeric
        ' value gives 0 and uses the tie-as-half-a-win formula. Example: 10-5-1 gives (10 + 0.5) /
        ' 16 = .656 from 1972 on, and 10 / 15 = .667 up to 1971.
        If Val(Left(glGlobal.Year, 4)) > 0 And Val(Left(glGlobal.Year, 4)) <= 1971 Then
            ' Zero games, or only ties under the old formula, give 0 rather than dividing by zero.
            If W + L = 0 Then Return 0
            Return CSng(W / (W + L))
        End If
        If W + L + T = 0 Then Return 0
        Return CSng((W + T / 2) / (W + L + T))
    End Function

    ''' <summary>
    ''' Opens a new note column keyed by the team in glLS slot sT: row 0 holds the conference and
    ''' division as two digits each, so conference 1, division 3 gives "0103". Must run before
    ''' AddOver, SetOverTeams or SetElim, which write to column mTextNo.
    ''' </summary>
    Sub AddText(ByVal sT As Integer)

        mTextNo += 1
        ' ReDim Preserve can grow only the last dimension, which is why the note number is the
        ' second index.
        ReDim Preserve glLSM(0 To 1, 0 To mTextNo)
        glLSM(0, mTextNo) = Right("00" & Format(glLS(sT).Conf, ""), 2) & Right("00" & Format(glLS(sT).Div, ""), 2)

    End Sub

    ''' <summary>
    ''' Unlike the other helpers, sT here is a team id (callers pass glLS(t).id), used directly as
    ''' the glTeamDB index.
    ''' </summary>
    Sub AddOver(ByVal sT As Integer)
        Dim tS As String

        tS = Trim(glTeamDB(sT).AKA)

        ' Outside Year1 seasons and for teams without the Draft flag, the name is prefixed with an
        ' apostrophe and the two-character year from fGetYearRight.
        If Not glSeasonOpt.Year1 And Not glTeamDB(sT).Draft Then tS = "'" & fGetYearRight(glTeamDB(sT).Year, 2, -1) & " " & tS

        ' Assigns rather than appends, so it starts the text of the column AddText just opened.
        glLSM(1, mTextNo) = tS & " over "

    End Sub


    ''' <summary>
    ''' sStart and sStop are glLS slots; their names are joined with " and " after the "over" text,
    ''' then sW is added. Example: three tied teams give "A over B and C based on ...".
    ''' </summary>
    Sub SetOverTeams(ByVal sStart As Integer, ByVal sStop As Integer, ByVal sW As String)
        Dim i As Integer
        Dim tS As String

        For i = sStart To sStop

            tS = Trim(glTeamDB(glLS(i).id).AKA)
            If Not glSeasonOpt.Year1 And Not glTeamDB(glLS(i).id).Draft Then tS = "'" & fGetYearRight(glTeamDB(glLS(i).id).Year, 2, -1) & " " & tS
            If i = sStart Then
                glLSM(1, mTextNo) += tS
            Else
                glLSM(1, mTextNo) += " and " & tS
            End If

        Next i

        glLSM(1, mTextNo) += sW

    End Sub


    ''' <summary>
    ''' Appends one team's name and the elimination phrase sW to the current note; the caller opens
    ''' the note with AddText first.
    ''' </summary>
    Sub SetElim(ByVal sStart As Integer, ByVal sW As String)
        Dim tS As String

        tS = Trim(glTeamDB(glLS(sStart).id).AKA)
        If Not glSeasonOpt.Year1 And Not glTeamDB(glLS(sStart).id).Draft Then tS = "'" & fGetYearRight(glTeamDB(glLS(sStart).id).Year, 2, -1) & " " & tS

        glLSM(1, mTextNo) += tS & sW

    End Sub

    ''' <summary>
    ''' Head-to-head stage for the tied block glLS(sStart) to glLS(sStart + sNOT - 1). It overwrites
    ''' the block's W, L and t with their record in archived games among themselves, so those fields
    ''' no longer hold season totals afterwards, and stores the percentage in HTHPct. Returns True
    ''' when one team leads alone; otherwise it may cut sNOT, which is ByRef, to the teams still
    ''' level at the top.
    ''' </summary>
    Function fDivHTH(ByVal sStart As Integer, ByRef sNOT As Integer) As Boolean
        Dim bSort As Boolean
        Dim team1_win, team2_win As Boolean
        Dim t1 As Integer
        Dim id As Integer
        Dim bEqual As Boolean
        Dim tNOT As Integer
        Dim bNotPlayed As Boolean
        Dim temp_sch As c_ScheduleDB

        fDivHTH = False

        ' Clears the block's record before counting only games between its members.
        For x = 1 To sNOT
            glLS(sStart - 1 + x).W = 0
            glLS(sStart - 1 + x).t = 0
            glLS(sStart - 1 + x).L = 0

        Next x

        For z = 1 To glScheduleDB.Count - 1
            bEqual = False
            temp_sch = glScheduleDB(z)
            ' A game counts only when it is archived and both sides belong to the block.
            If temp_sch.Archived Then
                For x = 1 To sNOT
                    id = sStart - 1 + x

                    If temp_sch.t(0) = glLS(id).id Then
                        bEqual = True
                        Exit For
                    End If
                Next x
            End If
            If bEqual = True Then
                bEqual = False
                For x = 1 To sNOT
                    id = sStart - 1 + x
                    If temp_sch.t(1) = glLS(id).id Then
                        bEqual = True
                        Exit For
                    End If
                Next x
            End If
            If bEqual = True Then
                team1_win = False
                team2_win = False
                ' Neither side winning means equal scores, counted as a tie for both.
                If temp_sch.SBQ(0, 0) > temp_sch.SBQ(0, 1) Then
                    team1_win = True
                End If

                If temp_sch.SBQ(0, 1) > temp_sch.SBQ(0, 0) Then
                    team2_win = True
                End If
                For x = 1 To sNOT
                    id = sStart - 1 + x

                    If team1_win = True Then
                        If temp_sch.t(0) = glLS(id).id Then
                            glLS(id).W = glLS(id).W + 1
                        End If
                        If temp_sch.t(1) = glLS(id).id Then
                            glLS(id).L = glLS(id).L + 1
                        End If

                    End If
                    If team2_win = True Then
                        If temp_sch.t(1) = glLS(id).id Then
                            glLS(id).W = glLS(id).W + 1
                        End If
                        If temp_sch.t(0) = glLS(id).id Then
                            glLS(id).L = glLS(id).L + 1
                        End If

                    End If
                    If team2_win = False And team1_win = False Then
                        If temp_sch.t(1) = glLS(id).id Then
                            glLS(id).t = glLS(id).t + 1
                        End If
                        If temp_sch.t(0) = glLS(id).id Then
                            glLS(id).t = glLS(id).t + 1
                        End If
                    End If


                Next x

            End If
            temp_sch = Nothing
        Next z


        ' Example: A 2-0, B 1-1, C 0-2 among themselves give HTHPct 1, .5 and 0. Any team with no
        ' games against the others makes the whole stage fail without reordering.
        For x = 1 To sNOT
            id = sStart - 1 + x
            If glLS(id).W + glLS(id).L + glLS(id).t <> 0 Then
                glLS(id).HTHPct = (glLS(id).W + (glLS(id).t / 2)) / (glLS(sStart - 1 + x).W + glLS(sStart - 1 + x).L + glLS(sStart - 1 + x).t)
            Else
                glLS(id).HTHPct = 0
                bNotPlayed = True
            End If


        Next x
        If bNotPlayed Then
            ' try again later
            'sort coin flip

            fDivHTH = False
        Else

            ' Bubble sort by HTHPct, highest first, within the block only.
            Do
                bSort = True

                For t1 = sStart To sStart - 1 + sNOT - 1
                    If glLS(t1).HTHPct < glLS(t1 + 1).HTHPct Then
                        SortTB(glLS(t1), glLS(t1 + 1))
                        bSort = False
                    End If
                Next t1
            Loop Until bSort

            t1 = sStart


            ' Strictly ahead of the second team means a clear leader: it is marked Sorted and gets
            ' a note.
            If glLS(t1).HTHPct > glLS(t1 + 1).HTHPct Then

                glLS(t1).Sorted = True
                AddText(t1)
                AddOver(glLS(t1).id)
                SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on HTH record")
                ' Records are appended after the team list. With three teams the tail reads " 2-0
                ' to  1-1 and  0-2"; with two teams the loop stops at the second team, so only the
                ' leader's record is shown.
                For x = sStart To sStart - 1 + sNOT

                    If x = sStart + 1 Then
                        If sNOT = 2 Then
                            Exit For
                        End If
                        glLSM(1, mTextNo) += " to "
                    End If
                    If x > sStart + 1 Then
                        glLSM(1, mTextNo) += " and "
                    End If
                    glLSM(1, mTextNo) += " " & Format(glLS(x).W, "") & "-" & Format(glLS(x).L, "")
                    If glLS(x).t > 0 Then glLSM(1, mTextNo) += "-" & Format(glLS(x).t, "")

                Next x
                fDivHTH = True
            Else
                ' With only two teams level nothing can be eliminated, so sNOT is left unchanged.
                If sNOT > 2 Then


                    ' Walking up from the bottom of the sorted block, every team below the
                    ' leader's HTHPct gets an elimination note, and sNOT shrinks by their count so
                    ' the block keeps only the teams level at the top. Example: .75, .75, .25
                    ' leaves sNOT = 2.
                    For t1 = sStart - 1 + sNOT To sStart + 1 Step -1
                        If Not (glLS(t1).HTHPct = glLS(sStart).HTHPct) Then
                            'Sort elim
                            AddText(t1)

                            SetElim(t1, " eliminated at head-to-head record stage.")
                            tNOT += 1

                        End If

                    Next t1
                    sNOT = sNOT - tNOT
                End If


            End If 'do we have a leader ??


        End If
    End Function

    ''' <summary>
    ''' Division-record stage on the tied block: sorts by DivPct, highest first, and either settles
    ''' a clear leader or drops the teams behind, as the head-to-head stage does. The note quotes
    ''' each team's division W-L(-T) from glStandingsDB, indexed by team id.
    ''' </summary>
    Function fDivRecord(ByVal sStart As Integer, ByRef sNOT As Integer) As Boolean
        Dim bSort As Boolean
        Dim t As Integer
        Dim tNOT As Integer


        fDivRecord = False

        Do
            bSort = True

            For t = sStart To sStart - 1 + sNOT - 1
                If glLS(t).DivPct < glLS(t + 1).DivPct Then
                    SortTB(glLS(t), glLS(t + 1))
                    bSort = False
                End If
            Next t
        Loop Until bSort

        t = sStart

        If glLS(t).DivPct > glLS(t + 1).DivPct Then

            glLS(t).Sorted = True
            AddText(t)
            AddOver(glLS(t).id)

            SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on Divisional record ")

            ' Every team's record is listed, " to " after the leader and " and " between the rest,
            ' e.g. " 5-1 to  4-2 and  3-3".
            For x = sStart To sStart - 1 + sNOT

                If x = sStart + 1 Then
                    glLSM(1, mTextNo) += " to "
                End If
                If x > sStart + 1 Then
                    glLSM(1, mTextNo) += " and "
                End If

                With glStandingsDB(glLS(x).id)
                    glLSM(1, mTextNo) += " " & Format(.dw, "") & "-" & Format(.DL, "")
                    If .DT > 0 Then glLSM(1, mTextNo) += "-" & Format(.DT, "")
                End With

            Next x

            fDivRecord = True
        Else
            If sNOT > 2 Then


                For t = sStart - 1 + sNOT To sStart + 1 Step -1
                    If Not (glLS(t).DivPct = glLS(sStart).DivPct) Then
                        'Sort elim
                        AddText(t)

                        SetElim(t, " eliminated at divisional record stage.")
                        tNOT += 1

                    End If

                Next t
                sNOT = sNOT - tNOT
            End If

        End If
    End Function


    ''' <summary>
    ''' Conference-record stage: the same pattern on ConfPct, with the note quoting CW(1), cl(1) and
    ''' CT(1) from glStandingsDB.
    ''' </summary>
    Function fDivConfRecord(ByVal sStart As Integer, ByRef sNOT As Integer) As Boolean
        Dim bSort As Boolean
        Dim t As Integer
        Dim tNOT As Integer

        fDivConfRecord = False


        Do
            bSort = True

            For t = sStart To sStart - 1 + sNOT - 1
                If glLS(t).ConfPct < glLS(t + 1).ConfPct Then
                    SortTB(glLS(t), glLS(t + 1))
                    bSort = False

                End If
            Next t

        Loop Until bSort

        t = sStart
        If glLS(t).ConfPct > glLS(t + 1).ConfPct Then

            glLS(t).Sorted = True
            AddText(t)
            AddOver(glLS(t).id)
            SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on Conference record ")
            For x = sStart To sStart - 1 + sNOT

                If x = sStart + 1 Then
                    glLSM(1, mTextNo) += " to "
                End If
                If x > sStart + 1 Then
                    glLSM(1, mTextNo) += " and "
                End If

                With glStandingsDB(glLS(x).id)
                    glLSM(1, mTextNo) += " " & Format(.CW(1), "") & "-" & Format(.cl(1), "")
                    If .CT(1) > 0 Then glLSM(1, mTextNo) += "-" & Format(.CT(1), "")
                End With

            Next x

            fDivConfRecord = True
        Else
            If sNOT > 2 Then

                For t = sStart - 1 + sNOT To sStart + 1 Step -1
                    If Not (glLS(t).ConfPct = glLS(sStart).ConfPct) Then
                        AddText(t)

                        SetElim(t, " eliminated at conference record stage.")
                        tNOT += 1

                    End If

                Next t
                sNOT = sNOT - tNOT
            End If

        End If
    End Function

    ''' <summary>
    ''' Common-games stage: finds the opponents every team in the block has played in archived
    ''' games, then overwrites each block team's W, L and t with its record against those opponents
    ''' and CommonNP with its net points in those games. The percentage goes into HTHPct, replacing
    ''' any head-to-head value, and the block is ranked on it as in the head-to-head stage.
    ''' </summary>
    Function fDivCommonRecord(ByVal sStart As Integer, ByRef sNOT As Integer) As Boolean
        Dim z, t1 As Integer
        Dim team_has_played_all(,) As Boolean
        Dim id As Integer
        Dim bEqual As Boolean
        Dim tNOT As Integer
        Dim bNotPlayed As Boolean
        Dim bSort As Boolean
        Dim temp_sch As c_ScheduleDB
        Dim x As Integer

        ' Rows are opponent team ids and columns block positions 1 to sNOT; column 0 later records
        ' whether the opponent met every block team.
        ReDim team_has_played_all(0 To glTeamDB.Count - 1, 0 To sNOT)


        fDivCommonRecord = False


        For x = 1 To sNOT
            glLS(sStart - 1 + x).W = 0
            glLS(sStart - 1 + x).t = 0
            glLS(sStart - 1 + x).L = 0
            ' CommonNP is filled only here, so fDivNPCommon ranks on the values left by this
            ' stage's last run.
            glLS(sStart - 1 + x).CommonNP = 0
        Next x
        For z = 1 To glScheduleDB.Count - 1
            bEqual = False
            If glScheduleDB(z).Archived Then
                For x = 1 To sNOT
                    id = sStart - 1 + x

                    If glScheduleDB(z).t(0) = glLS(id).id Then

                        team_has_played_all(glScheduleDB(z).t(1), x) = True
                    End If
                    If glScheduleDB(z).t(1) = glLS(id).id Then

                        team_has_played_all(glScheduleDB(z).t(0), x) = True
                    End If


                Next x

            End If

        Next z

        ' Example: with A and B tied, an opponent that A played and B did not gets False in column
        ' 0, and its games are ignored.
        For y = 1 To glTeamDB.Count - 1
            bEqual = True
            For x = 1 To sNOT
                If Not team_has_played_all(y, x) Then
                    bEqual = False
                    Exit For
                End If
            Next x
            team_has_played_all(y, 0) = bEqual

        Next y

        For z = 1 To glScheduleDB.Count - 1
            If glScheduleDB(z).Archived Then
                ' Side 0 is a common opponent, so the game counts for side 1 if that team is in
                ' the block, scored from side 1's point of view; the next check handles the mirror
                ' case.
                If team_has_played_all(glScheduleDB(z).t(0), 0) Then
                    temp_sch = glScheduleDB(z)
                    For x = 1 To sNOT
                        id = sStart - 1 + x


                        If temp_sch.t(1) = glLS(id).id Then

                            If temp_sch.SBQ(0, 1) > temp_sch.SBQ(0, 0) Then
                                glLS(id).W = glLS(id).W + 1
                            ElseIf temp_sch.SBQ(0, 1) < temp_sch.SBQ(0, 0) Then
                                glLS(id).L = glLS(id).L + 1
                            Else
                                glLS(id).t = glLS(id).t + 1
                            End If
                            glLS(id).CommonNP = glLS(id).CommonNP + temp_sch.SBQ(0, 1) - temp_sch.SBQ(0, 0)
                        End If

                    Next x
                    temp_sch = Nothing

                End If
                If team_has_played_all(glScheduleDB(z).t(1), 0) Then
                    temp_sch = glScheduleDB(z)
                    For x = 1 To sNOT
                        id = sStart - 1 + x


                        If temp_sch.t(0) = glLS(id).id Then
                            If temp_sch.SBQ(0, 0) > temp_sch.SBQ(0, 1) Then
                                glLS(id).W = glLS(id).W + 1
                            ElseIf temp_sch.SBQ(0, 0) < temp_sch.SBQ(0, 1) Then
                                glLS(id).L = glLS(id).L + 1
                            Else
                                glLS(id).t = glLS(id).t + 1
                            End If
                            glLS(id).CommonNP = glLS(id).CommonNP + temp_sch.SBQ(0, 0) - temp_sch.SBQ(0, 1)
                        End If

                    Next x
                    temp_sch = Nothing

                End If
            End If

        Next z

        For x = 1 To sNOT
            id = sStart - 1 + x

            If glLS(id).W + glLS(id).L + glLS(id).t > 0 Then
                glLS(id).HTHPct = (glLS(id).W + (glLS(id).t / 2)) / (glLS(sStart - 1 + x).W + glLS(sStart - 1 + x).L + glLS(sStart - 1 + x).t)
            Else
                glLS(id).HTHPct = 0
                bNotPlayed = True
            End If
        Next x
        ' If any block team has no common games, the stage returns False and leaves the order as
        ' it was.
        If bNotPlayed Then
            ' try again later
            'sort coin flip


        Else

            Do
                bSort = True

                For t1 = sStart To sStart - 1 + sNOT - 1
                    If glLS(t1).HTHPct < glLS(t1 + 1).HTHPct Then
                        SortTB(glLS(t1), glLS(t1 + 1))
                        bSort = False
                    End If
                Next t1
            Loop Until bSort

            t1 = sStart

            ' HTHPct now holds the common-games percentage.
            If glLS(t1).HTHPct > glLS(t1 + 1).HTHPct Then

                glLS(t1).Sorted = True
                AddText(t1)
                AddOver(glLS(t1).id)

                SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on common games record")
                For x = sStart To sStart - 1 + sNOT

                    If x = sStart + 1 Then
                        glLSM(1, mTextNo) += " to "
                    End If
                    If x > sStart + 1 Then
                        glLSM(1, mTextNo) += " and "
                    End If
                    glLSM(1, mTextNo) += " " & Format(glLS(x).W, "") & "-" & Format(glLS(x).L, "")
                    If glLS(x).t > 0 Then glLSM(1, mTextNo) += "-" & Format(glLS(x).t, "")
                Next x
                fDivCommonRecord = True
            Else
                If sNOT > 2 Then


                    For t1 = sStart - 1 + sNOT To sStart + 1 Step -1
                        If Not (glLS(t1).HTHPct = glLS(sStart).HTHPct) Then
                            'Sort elim
                            AddText(t1)

                            SetElim(t1, " eliminated at common games record stage.")
                            tNOT += 1

                        End If

                    Next t1
                    sNOT = sNOT - tNOT
                End If

            End If
        End If
    End Function

    ''' <summary>
    ''' Net points in common games stage: ranks the block on CommonNP, highest first. Non-negative
    ''' values are written with a plus sign, so 0 shows as "+0" and -7 as "-7".
    ''' </summary>
    Function fDivNPCommon(ByVal sStart As Integer, ByRef sNOT As Integer) As Boolean

        Dim bSort As Boolean
        Dim t As Integer
        Dim tNOT As Integer
        fDivNPCommon = False


        Do
            bSort = True

            For t = sStart To sStart - 1 + sNOT - 1
                If glLS(t).CommonNP < glLS(t + 1).CommonNP Then
                    SortTB(glLS(t), glLS(t + 1))
                    bSort = False
                End If
            Next t
        Loop Until bSort


        t = sStart
        If glLS(t).CommonNP > glLS(t + 1).CommonNP Then

            glLS(t).Sorted = True
            AddText(t)
            AddOver(glLS(t).id)
            SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on net points in common games ")
            For x = sStart To sStart - 1 + sNOT


                If x = sStart + 1 Then
                    glLSM(1, mTextNo) += " to "
                End If
                If x > sStart + 1 Then
                    glLSM(1, mTextNo) += " and "
                End If

                If glLS(x).CommonNP > -1 Then
                    glLSM(1, mTextNo) += " +" & Format(glLS(x).CommonNP, "")
                Else
                    glLSM(1, mTextNo) += " " & Format(glLS(x).CommonNP, "")
                End If
            Next x

            fDivNPCommon = True
        Else
            If sNOT > 2 Then

                For t = sStart - 1 + sNOT To sStart + 1 Step -1
                    If Not (glLS(t).CommonNP = glLS(sStart).CommonNP) Then
                        AddText(t)

                        SetElim(t, " eliminated at net points in common games stage.")
                        tNOT += 1

                    End If

                Next t
                sNOT = sNOT - tNOT
            End If

        End If
    End Function

    ''' <summary>
    ''' Net touchdowns stage: ranks the block on NTDs, highest first, with the same plus-sign
    ''' display as the net points stages.
    ''' </summary>
    Function fDivNetTD(ByVal sStart As Integer, ByRef sNOT As Integer) As Boolean
        Dim bSort As Boolean
        Dim t As Integer
        Dim tNOT As Integer

        fDivNetTD = False
        Do
            bSort = True

            For t = sStart To sStart - 1 + sNOT - 1
                If glLS(t).NTDs < glLS(t + 1).NTDs Then
                    SortTB(glLS(t), glLS(t + 1))
                    bSort = False
                End If
            Next t

        Loop Until bSort

        t = sStart
        If glLS(t).NTDs > glLS(t + 1).NTDs Then


            glLS(t).Sorted = True
            AddText(t)
            AddOver(glLS(t).id)
            SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on Net Touchdowns ")

            For x = sStart To sStart - 1 + sNOT

                If x = sStart + 1 Then
                    glLSM(1, mTextNo) += " to "
                End If
                If x > sStart + 1 Then
                    glLSM(1, mTextNo) += " and "
                End If


                If glLS(x).NTDs > -1 Then
                    glLSM(1, mTextNo) += " +" & Format(glLS(x).NTDs, "")
                Else
                    glLSM(1, mTextNo) += " " & Format(glLS(x).NTDs, "")
                End If
            Next x

            fDivNetTD = True
        Else
            If sNOT > 2 Then

                For t = sStart - 1 + sNOT To sStart + 1 Step -1
                    If Not (glLS(t).NTDs = glLS(sStart).NTDs) Then
                        AddText(t)

                        SetElim(t, " eliminated at net touchdowns stage.")
                        tNOT += 1

                    End If

                Next t
                sNOT = sNOT - tNOT
            End If

        End If
    End Function

    ''' <summary>
    ''' Strength of victory stage: ranks the block on SOVPct, highest first; values are shown with
    ''' three decimals, so 0.5 appears as ".500".
    ''' </summary>
    Function fDivSOV(ByVal sStart As Integer, ByRef sNOT As Integer) As Boolean
        Dim bSort As Boolean
        Dim t As Integer
        Dim tNOT As Integer
        fDivSOV = False


        Do
            bSort = True

            For t = sStart To sStart - 1 + sNOT - 1
                If glLS(t).SOVPct < glLS(t + 1).SOVPct Then
                    SortTB(glLS(t), glLS(t + 1))
                    bSort = False
                End If
            Next t
        Loop Until bSort

        t = sStart

        If glLS(t).SOVPct > glLS(t + 1).SOVPct Then

            glLS(t).Sorted = True
            AddText(t)
            AddOver(glLS(t).id)
            SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on Strength of Victory record ")

            For x = sStart To sStart - 1 + sNOT


                If x = sStart + 1 Then
                    glLSM(1, mTextNo) += " to "
                End If
                If x > sStart + 1 Then
                    glLSM(1, mTextNo) += " and "
                End If


                glLSM(1, mTextNo) += " " & Format(glLS(x).SOVPct, "#.000")
            Next x

            fDivSOV = True
        Else
            If sNOT > 2 Then

                For t = sStart - 1 + sNOT To sStart + 1 Step -1
                    If Not (glLS(t).SOVPct = glLS(sStart).SOVPct) Then
                        AddText(t)

                        SetElim(t, " eliminated at strength of victory stage.")
                        tNOT += 1

                    End If

                Next t
                sNOT = sNOT - tNOT
            End If

        End If
    End Function

    ''' <summary>
    ''' Strength of schedule stage: the same pattern on SOSPct.
    ''' </summary>
    Function fDivSOS(ByVal sStart As Integer, ByRef sNOT As Integer) As Boolean
        Dim bSort As Boolean
        Dim t As Integer
        Dim tNOT As Integer
        fDivSOS = False


        Do
            bSort = True

            For t = sStart To sStart - 1 + sNOT - 1
                If glLS(t).SOSPct < glLS(t + 1).SOSPct Then
                    SortTB(glLS(t), glLS(t + 1))
                    bSort = False
                End If
            Next t
        Loop Until bSort

        t = sStart

        If glLS(t).SOSPct > glLS(t + 1).SOSPct Then

            glLS(t).Sorted = True
            AddText(t)
            AddOver(glLS(t).id)
            SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on Strength of Schedule record ")

            For x = sStart To sStart - 1 + sNOT


                If x = sStart + 1 Then
                    glLSM(1, mTextNo) += " to "
                End If
                If x > sStart + 1 Then
                    glLSM(1, mTextNo) += " and "
                End If


                glLSM(1, mTextNo) += " " & Format(glLS(x).SOSPct, "#.000")
            Next x

            fDivSOS = True
        Else
            If sNOT > 2 Then

                For t = sStart - 1 + sNOT To sStart + 1 Step -1
                    If Not (glLS(t).SOSPct = glLS(sStart).SOSPct) Then
                        AddText(t)

                        SetElim(t, " eliminated at strength of schedule stage.")
                        tNOT += 1

                    End If

                Next t
                sNOT = sNOT - tNOT
            End If

        End If
    End Function

    ''' <summary>
    ''' Conference points-ranking stage: a lower sum of PSC and PAC is better, so this sort runs
    ''' lowest first and the leader test is "less than". Example: ranks 2 and 5, sum 7, beat ranks 4
    ''' and 4, sum 8.
    ''' </summary>
    Function fDivPSC(ByVal sStart As Integer, ByRef sNOT As Integer) As Boolean
        Dim bSort As Boolean
        Dim t As Integer
        Dim tNOT As Integer
        fDivPSC = False


        Do
            bSort = True

            For t = sStart To sStart - 1 + sNOT - 1
                If glLS(t).PAC + glLS(t).PSC > glLS(t + 1).PAC + glLS(t + 1).PSC Then
                    SortTB(glLS(t), glLS(t + 1))
                    bSort = False
                End If
            Next t
        Loop Until bSort

        t = sStart

        If glLS(t).PAC + glLS(t).PSC < glLS(t + 1).PAC + glLS(t + 1).PSC Then
            glLS(t).Sorted = True
            AddText(t)
            AddOver(glLS(t).id)
            SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on combined conference ranking for pts scored and conceded ")
            For x = sStart To sStart - 1 + sNOT

                If x = sStart + 1 Then
                    glLSM(1, mTextNo) += " to "
                End If
                If x > sStart + 1 Then
                    glLSM(1, mTextNo) += " and "
                End If
                glLSM(1, mTextNo) += " " & Format(glLS(x).PAC + glLS(x).PSC, "")
            Next x

            fDivPSC = True
        Else
            If sNOT > 2 Then

                For t = sStart - 1 + sNOT To sStart + 1 Step -1
                    If Not (glLS(t).PSC + glLS(t).PAC = glLS(sStart).PSC + glLS(sStart).PAC) Then
                        AddText(t)

                        SetElim(t, " eliminated at conference points ranking stage.")
                        tNOT += 1

                    End If

                Next t
                sNOT = sNOT - tNOT
            End If

        End If
    End Function

    ''' <summary>
    ''' League-wide points-ranking stage: the same pattern on PS + PA, lowest first.
    ''' </summary>
    Function fDivPS(ByVal sStart As Integer, ByRef sNOT As Integer) As Boolean
        Dim bSort As Boolean
        Dim t As Integer
        Dim tNOT As Integer
        fDivPS = False


        Do
            bSort = True

            For t = sStart To sStart - 1 + sNOT - 1
                If glLS(t).PA + glLS(t).PS > glLS(t + 1).PA + glLS(t + 1).PS Then
                    SortTB(glLS(t), glLS(t + 1))
                    bSort = False
                End If
            Next t
        Loop Until bSort

        t = sStart

        If glLS(t).PA + glLS(t).PS < glLS(t + 1).PA + glLS(t + 1).PS Then
            glLS(t).Sorted = True
            AddText(t)
            AddOver(glLS(t).id)
            SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on Combined Ranking for Pts Scored and Conceded ")

            For x = sStart To sStart - 1 + sNOT

                If x = sStart + 1 Then
                    glLSM(1, mTextNo) += " to "
                End If
                If x > sStart + 1 Then
                    glLSM(1, mTextNo) += " and "
                End If

                glLSM(1, mTextNo) += " " & Format(glLS(x).PA + glLS(x).PS, "")
            Next x

            fDivPS = True
        Else
            If sNOT > 2 Then

                For t = sStart - 1 + sNOT To sStart + 1 Step -1
                    If Not (glLS(t).PS + glLS(t).PA = glLS(sStart).PS + glLS(sStart).PA) Then
                        AddText(t)

                        SetElim(t, " eliminated at divisional points ranking stage.")
                        tNOT += 1

                    End If

                Next t
                sNOT = sNOT - tNOT
            End If

        End If
    End Function


    ''' <summary>
    ''' Total net points stage: ranks the block on NPTot, highest first.
    ''' </summary>
    Function fDivNetPtsAll(ByVal sStart As Integer, ByRef sNOT As Integer) As Boolean
        Dim bSort As Boolean
        Dim t As Integer
        Dim tNOT As Integer
        fDivNetPtsAll = False


        Do
            bSort = True

            For t = sStart To sStart - 1 + sNOT - 1
                If glLS(t).NPTot < glLS(t + 1).NPTot Then
                    SortTB(glLS(t), glLS(t + 1))
                    bSort = False
                End If
            Next t
        Loop Until bSort

        t = sStart

        If glLS(t).NPTot > glLS(t + 1).NPTot Then
            glLS(t).Sorted = True
            AddText(t)
            AddOver(glLS(t).id)
            SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on Total Net Points ")
            For x = sStart To sStart - 1 + sNOT


                If x = sStart + 1 Then
                    glLSM(1, mTextNo) += " to "
                End If
                If x > sStart + 1 Then
                    glLSM(1, mTextNo) += " and "
                End If

                If glLS(x).NPTot > -1 Then
                    glLSM(1, mTextNo) += " +" & Format(glLS(x).NPTot, "")
                Else
                    glLSM(1, mTextNo) += " " & Format(glLS(x).NPTot, "")
                End If

            Next x

            fDivNetPtsAll = True
        Else
            If sNOT > 2 Then

                For t = sStart - 1 + sNOT To sStart + 1 Step -1
                    If Not (glLS(t).NPTot = glLS(sStart).NPTot) Then
                        AddText(t)

                        SetElim(t, " eliminated at total net points stage.")
                        tNOT += 1

                    End If

                Next t
                sNOT = sNOT - tNOT
            End If

        End If
    End Function


    ''' <summary>
    ''' Division net points stage: ranks the block on NPDiv, highest first.
    ''' </summary>
    Function fDivNetPtsDiv(ByVal sStart As Integer, ByRef sNOT As Integer) As Boolean
        Dim bSort As Boolean
        Dim t As Integer
        Dim tNOT As Integer
        fDivNetPtsDiv = False


        Do
            bSort = True

            For t = sStart To sStart - 1 + sNOT - 1
                If glLS(t).NPDiv < glLS(t + 1).NPDiv Then
                    SortTB(glLS(t), glLS(t + 1))
                    bSort = False
                End If
            Next t
        Loop Until bSort

        t = sStart

        If glLS(t).NPDiv > glLS(t + 1).NPDiv Then
            glLS(t).Sorted = True
            AddText(t)
            AddOver(glLS(t).id)
            SetOverTeams(sStart + 1, sStart - 1 + sNOT, " based on Net Division Points ")
            For x = sStart To sStart - 1 + sNOT

                If x = sStart + 1 Then
                    glLSM(1, mTextNo) += " to "
                End If
                If x > sStart + 1 Then
                    glLSM(1, mTextNo) += " and "
                End If

                If glLS(x).NPDiv > -1 Then
                    glLSM(1, mTextNo) += " +" & Format(glLS(x).NPDiv, "")
                Else
                    glLSM(1, mTextNo) += " " & Format(glLS(x).NPDiv, "")
                End If


            Next x

            fDivNetPtsDiv = True
        Else
            If sNOT > 2 Then

                For t = sStart - 1 + sNOT To sStart + 1 Step -1
                    If Not (glLS(t).NPDiv = glLS(sStart).NPDiv) Then
                        AddText(t)

                        SetElim(t, " eliminated at net divisional points stage.")
                        tNOT += 1

                    End If

                Next t
                sNOT = sNOT - tNOT
            End If

        End If
    End Function



    ''' <summary>
    ''' Breaks a tie among sNOT teams starting at glLS(sStart) by applying the stage codes stored in
    ''' glTBDiv(1) to glTBDiv(20) in order, stopping at the first stage that settles a leader.
    ''' Entries of 0 or less are skipped, and codes outside 1 to 12 run nothing.
    ''' </summary>
    Sub SortTeamsMasterNew(ByVal sStart As Integer, ByRef sNOT As Integer)
        '   could be many Teams Sort Master -  all teams tied
        Dim t1 As Integer
        Dim bSortCompleted As Boolean
        Dim bDuplicate As Boolean
        Dim tSNOT As Integer


        ' tSNOT records the block size the current run of rules started with.
        tSNOT = sNOT


        Do '   makes sure that no more actions can be undertaken. ie no progress possible by dup rules - only way to break the tie is by coin flip
            bDuplicate = False
            t1 = 1

            Do
                ' bSortCompleted keeps its previous value across skipped entries; it stays False
                ' until some stage reports a leader.
                If glTBDiv(t1) > 0 Then
                    Select Case glTBDiv(t1)
                        Case 1
                            bSortCompleted = fDivHTH(sStart, sNOT)
                        Case 2
                            bSortCompleted = fDivRecord(sStart, sNOT)
                        Case 3
                            bSortCompleted = fDivCommonRecord(sStart, sNOT)
                        Case 4
                            bSortCompleted = fDivConfRecord(sStart, sNOT)
                        Case 5
                            bSortCompleted = fDivSOV(sStart, sNOT)
                        Case 6
                            bSortCompleted = fDivSOS(sStart, sNOT)
                        Case 7
                            bSortCompleted = fDivPSC(sStart, sNOT)
                        Case 8
                            bSortCompleted = fDivPS(sStart, sNOT)
                        Case 9
                            bSortCompleted = fDivNPCommon(sStart, sNOT)
                        Case 10
                            bSortCompleted = fDivNetPtsAll(sStart, sNOT)
                        Case 11
                            bSortCompleted = fDivNetTD(sStart, sNOT)
                        Case 12
                            bSortCompleted = fDivNetPtsDiv(sStart, sNOT)
                    End Select
                End If

                ' When a larger block has been cut down to two teams without a leader, the rules
                ' restart from the first entry for that pair. Example: three teams, head-to-head
                ' eliminates one, sNOT becomes 2 and the two-team run begins. Setting tSNOT to 2
                ' prevents a second restart.
                If sNOT = 2 And tSNOT > 2 And Not bSortCompleted Then
                    bDuplicate = True
                    tSNOT = 2
                End If

                If bSortCompleted Or bDuplicate Then Exit Do
                t1 += 1
            Loop Until t1 > 20

        Loop While bDuplicate ' keep looping until no more can be done or it has been sorted out

        ' When no rule separates the teams, the present order stands: each team is marked Sorted,
        ' and every team except the last gets a note naming it over all the teams below it "based
        ' on the toss of a coin". Three teams give two notes.
        If Not bSortCompleted Then
            For t1 = sStart To sStart - 1 + sNOT
                glLS(t1).Sorted = True
                If t1 < sStart - 1 + sNOT Then
                    AddText(t1)
                    AddOver(glLS(t1).id)
                    SetOverTeams(t1 + 1, sStart - 1 + sNOT, " based on the toss of a coin ")
                End If
            Next t1
        End If


    End Sub

End Module
