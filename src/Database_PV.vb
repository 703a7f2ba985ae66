Module Database_PV

    'PV is a computer player value which takes into account a player's ratings and
    'statistics.  The PV value is used to help determine if two players are of equal value
    'in a trade.  For example, if two players have the same PV value you could consider
    'it to be a fair trade.
    '
    'After the position PV values have been determined, they are adjusted against the
    'league mean and deviation settings so that the mean is 100.
    Public Sub SetPV(Optional sDraftPV As Boolean = False)

        'Set initial PV values for all players in the db

        Call CalculatePVQB()
        Call CalculatePVRB(sDraftPV)
        Call CalculatePVWR(6)
        Call CalculatePVWR(5)
        Call CalculatePVK()
        Call CalculatePVP()
        Call CalculatePVKR()
        Call CalculatePVPR()
        Call CalculatePVOL()
        Call CalculatePVDL()
        Call CalculatePVLB()
        Call CalculatePVDB()

        'Combine the position PV's into each player's overall PV
        Call CrossPv()

    End Sub

    ''' <summary>
    ''' Combines the position values into one overall PV. The best position is the base, and other
    ''' positions of 60 or more add a graded bonus. It reads the PV, PVO and PVD values set by the
    ''' CalculatePV routines, so it must run after all of them.
    ''' </summary>
    Public Sub CrossPv()

        Dim J, maxPV As Integer
        Dim Over34 As Boolean

        'Will look for the highest PV from all players, and use it for both sides

        For J = 1 To glPlayersDB.Count - 1
            Over34 = False
            maxPV = 0
            With glPlayersDB(J)

                If .QB.PV > maxPV Then maxPV = .QB.PV
                If .RB.PV > maxPV Then maxPV = .RB.PV
                If .Rec.PV > maxPV Then maxPV = .Rec.PV
                If .K.PV > maxPV Then maxPV = .K.PV
                If .P.PV > maxPV Then maxPV = .P.PV
                If .KR.PV > maxPV Then maxPV = .KR.PV
                If .PR.PV > maxPV Then maxPV = .PR.PV
                ' CrossDef is bounds-checked against glDefDB before each use; zero or an
                ' out-of-range value means no defensive side is counted.
                If .CrossDef > 0 And .CrossDef <= glDefDB.Count - 1 Then
                    If glDefDB(.CrossDef).Def.PVO > maxPV Then maxPV = glDefDB(.CrossDef).Def.PVO
                    If glDefDB(.CrossDef).Def.PVD > maxPV Then maxPV = glDefDB(.CrossDef).Def.PVD
                End If
                .PV = maxPV
                ' Running backs who also rate above 90 as receivers are not credited twice. The
                ' two values are averaged into RB.PV and Rec.PV is zeroed, so the receiving score
                ' adds no bonus below. RB 100 and Rec 94 give an RB value of 97.
                If .RB.PV > 90 And .Rec.PV > 90 Then
                    ' When one of the two was the best position, the averaged value replaces both
                    ' the overall PV and maxPV, so the equality tests below skip the averaged RB
                    ' value.
                    If .RB.PV = maxPV Or .Rec.PV = maxPV Then
                        .RB.PV = (.RB.PV + .Rec.PV) / 2
                        .Rec.PV = 0
                        .PV = .RB.PV
                        maxPV = .RB.PV
                    Else
                        .RB.PV = (.RB.PV + .Rec.PV) / 2
                        .Rec.PV = 0
                    End If
                End If
                ' Over34 lets exactly one position act as the base: the first, in the order QB,
                ' RB, Rec, K, P, KR, PR, PVO, PVD, that equals maxPV. Every other position adds a
                ' bonus, including a second one tied at maxPV.
                If .QB.PV = maxPV And Over34 = False Then
                    Over34 = True
                Else
                    Select Case .QB.PV
                        ' Bonus bands are: 60 to 79 adds (x-60)/4, 80 to 99 adds 5+(x-80)/2, and
                        ' above 99 adds 15+(x-100). Below 60 adds nothing. Math.Round rounds
                        ' halves to even, so 70 adds 2, 90 adds 10 and 110 adds 25.
                        Case 60 To 79
                            .PV = .PV + Math.Round((.QB.PV - 60) / 4, 0)
                        Case 80 To 99
                            .PV = .PV + (5 + Math.Round((.QB.PV - 80) / 2, 0))
                        Case Is > 99
                            .PV = .PV + (15 + .QB.PV - 100)
                    End Select
                End If
                If .RB.PV = maxPV And Over34 = False Then
                    Over34 = True
                Else
                    Select Case .RB.PV
                        Case 60 To 79
                            .PV = .PV + Math.Round((.RB.PV - 60) / 4, 0)
                        Case 80 To 99
                            .PV = .PV + (5 + Math.Round((.RB.PV - 80) / 2, 0))
                        Case Is > 99
                            .PV = .PV + (15 + .RB.PV - 100)
                    End Select
                End If
                If .Rec.PV = maxPV And Over34 = False Then
                    Over34 = True
                Else
                    Select Case .Rec.PV
                        Case 60 To 79
                            .PV = .PV + Math.Round((.Rec.PV - 60) / 4, 0)
                        Case 80 To 99
                            .PV = .PV + (5 + Math.Round((.Rec.PV - 80) / 2, 0))
                        Case Is > 99
                            .PV = .PV + (15 + .Rec.PV - 100)
                    End Select
                End If
                If .K.PV = maxPV And Over34 = False Then
                    Over34 = True
                Else
                    Select Case .K.PV
                        Case 60 To 79
                            .PV = .PV + Math.Round((.K.PV - 60) / 4, 0)
                        Case 80 To 99
                            .PV = .PV + (5 + Math.Round((.K.PV - 80) / 2, 0))
                        Case Is > 99
                            .PV = .PV + (15 + .K.PV - 100)
                    End Select
                End If
                If .P.PV = maxPV And Over34 = False Then
                    Over34 = True
                Else
                    Select Case .P.PV
                        Case 60 To 79
                            .PV = .PV + Math.Round((.P.PV - 60) / 4, 0)
                        Case 80 To 99
                            .PV = .PV + (5 + Math.Round((.P.PV - 80) / 2, 0))
                        Case Is > 99
                            .PV = .PV + (15 + .P.PV - 100)
                    End Select
                End If
                If .KR.PV = maxPV And Over34 = False Then
                    Over34 = True
                Else
                    Select Case .KR.PV
                        Case 60 To 79
                            .PV = .PV + Math.Round((.KR.PV - 60) / 4, 0)
                        Case 80 To 99
                            .PV = .PV + (5 + Math.Round((.KR.PV - 80) / 2, 0))
                        Case Is > 99
                            .PV = .PV + (15 + .KR.PV - 100)
                    End Select
                End If
                If .PR.PV = maxPV And Over34 = False Then
                    Over34 = True
                Else
                    Select Case .PR.PV
                        Case 60 To 79
                            .PV = .PV + Math.Round((.PR.PV - 60) / 4, 0)
                        Case 80 To 99
                            .PV = .PV + (5 + Math.Round((.PR.PV - 80) / 2, 0))
                        Case Is > 99
                            .PV = .PV + (15 + .PR.PV - 100)
                    End Select
                End If
                If .CrossDef > 0 And .CrossDef <= glDefDB.Count - 1 Then
                    If glDefDB(.CrossDef).Def.PVO = maxPV And Over34 = False Then
                        Over34 = True
                    Else
                        Select Case glDefDB(.CrossDef).Def.PVO
                            Case 60 To 79
                                .PV = .PV + Math.Round((glDefDB(.CrossDef).Def.PVO - 60) / 4, 0)
                            Case 80 To 99
                                .PV = .PV + (5 + Math.Round((glDefDB(.CrossDef).Def.PVO - 80) / 2, 0))
                            Case Is > 99
                                .PV = .PV + (15 + glDefDB(.CrossDef).Def.PVO - 100)
                        End Select
                    End If
                    If glDefDB(.CrossDef).Def.PVD = maxPV And Over34 = False Then
                        Over34 = True
                    Else
                        Select Case glDefDB(.CrossDef).Def.PVD
                            Case 60 To 79
                                .PV = .PV + Math.Round((glDefDB(.CrossDef).Def.PVD - 60) / 4, 0)
                            Case 80 To 99
                                .PV = .PV + (5 + Math.Round((glDefDB(.CrossDef).Def.PVD - 80) / 2, 0))
                            Case Is > 99
                                .PV = .PV + (15 + glDefDB(.CrossDef).Def.PVD - 100)
                        End Select
                    End If
                End If
                ' The combined value never drops below 40.
                If .PV < 40 Then .PV = 40
                ' The linked defensive record receives the combined value here, while the second
                ' loop scores only records whose CrossSkill is 0.
                If .CrossDef > 0 And .CrossDef <= glDefDB.Count - 1 Then glDefDB(.CrossDef).PV = .PV

            End With

        Next

        ' Defensive records are scored from their own PVO and PVD only, with the same base and
        ' bonus rules.
        For J = 1 To glDefDB.Count - 1
            Over34 = False
            maxPV = 0
            With glDefDB(J)
                If .CrossSkill = 0 Then
                    If .Def.PVO > maxPV Then maxPV = .Def.PVO
                    If .Def.PVD > maxPV Then maxPV = .Def.PVD
                    .PV = maxPV
                    If .Def.PVO = maxPV And Over34 = False Then
                        Over34 = True
                    Else
                        Select Case .Def.PVO
                            Case 60 To 79
                                .PV = .PV + Math.Round((.Def.PVO - 60) / 4, 0)
                            Case 80 To 99
                                .PV = .PV + (5 + Math.Round((.Def.PVO - 80) / 2, 0))
                            Case Is > 99
                                .PV = .PV + (15 + .Def.PVO - 100)
                        End Select
                    End If
                    If .Def.PVD = maxPV And Over34 = False Then
                        Over34 = True
                    Else
                        Select Case .Def.PVD
                            Case 60 To 79
                                .PV = .PV + Math.Round((.Def.PVD - 60) / 4, 0)
                            Case 80 To 99
                                .PV = .PV + (5 + Math.Round((.Def.PVD - 80) / 2, 0))
                            Case Is > 99
                                .PV = .PV + (15 + .Def.PVD - 100)
                        End Select
                    End If
                    If .PV < 40 Then .PV = 40
                End If
            End With
        Next

    End Sub

    Public Sub CalculatePVQB()

        'Set initial PV values for all QBs in the db
        '
        'This system is based on adding up the core
        'elements of the Qb's game.

        Dim J, BaseVal As Integer
        Dim QbScore, MissPer, CompPer, RunVal, PassVal, RushScore, fudge As Single

        ' Index 0 is never scored; every loop in this module starts at 1.
        For J = 1 To glPlayersDB.Count - 1
            With glPlayersDB(J)             'This With statement to make typing easier on the developer and improve performance by reducing code access to glPlayersDB
                If .QB.IsQB = True Then
                    If glUserOpt.College = True Then
                        BaseVal = 200
                    Else
                        ' Outside college play BaseVal grows by 10 for each point of BaseHUR below
                        ' 36, so BaseHUR 30 gives 260. The (200 - BaseVal) term in CompPer takes
                        ' that excess back out.
                        BaseVal = 200 + (10 * (36 - .QB.BaseHUR))
                    End If
                    ' With BaseVal 200, Sack 21 and SCR 10, MissPer is 160, RunVal is 20 and
                    ' CompPer is 820.
                    MissPer = BaseVal * ((101 - .QB.Sack) / 100)
                    RunVal = BaseVal * (.QB.SCR / 100)
                    CompPer = 1000 - MissPer - RunVal + (200 - BaseVal)
                    QbScore = CompPer * ((101 - .QB.Intercept) / 100)
                    RushScore = CompPer / 3 * .QB.PC(2) / 100
                    RushScore = RushScore + CompPer / 3 * .QB.PC(3) / 100
                    RushScore = RushScore + CompPer / 3 * .QB.PC(4) / 100
                    PassVal = CompPer / 3 * .QB.PC(2) / 100 * 24.5
                    PassVal = PassVal + CompPer / 3 * .QB.PC(3) / 100 * 15.5
                    PassVal = PassVal + CompPer / 3 * .QB.PC(4) / 100 * 10.8
                    PassVal = (PassVal - (QbScore * 45) - (MissPer * 14))
                    PassVal = PassVal + (((70 + (.QBRB.Runs * 20) + 50 + (.RB.LGR * 20)) / 100) * RunVal)
                    ' Rushing is added here only for QBs with no RB position; QBs that also hold
                    ' one are scored as runners by CalculatePVRB.
                    If .RB.Pos = 0 Then
                        If .RB.RPG - (.RB.RPGAdd / 2) > 0 Then
                            Dim QBLGD As Integer
                            Dim QBRushFreq As Single
                            Dim QBRushYds As Single
                            Dim QBRushRat As Single
                            Dim QBYPA As Integer
                            Dim QBRBRushRat As Integer
                            Dim QBRBYPA As Integer
                            Dim QBPlayAdj As Integer
                            Dim QBRunPts As Single
                            'this should model some of the possible scoring configurations involving the QB
                            QBLGD = .RB.LGRD           '0=freq; 1=normal
                            QBRushYds = ((50 + (.RB.LGR * 20)) / 20)     ' get base LGR, adjust by long-gain die
                            If .RB.LGRD = 1 Then
                                Select Case .RB.LGR
                                    Case 4
                                        QBRushYds = 7.5
                                    Case 5
                                        QBRushYds = 9
                                    Case 6
                                        QBRushYds = 11
                                    Case 7
                                        QBRushYds = 13
                                    Case Else
                                        QBRushYds = 15
                                End Select
                            End If
                            QBRushFreq = (.RB.RPG - (.RB.RPGAdd / 2))
                            ' RPGS = 1 replaces the rushing frequency with a fixed 0.25.
                            If .RB.RPGS = 1 Then QBRushFreq = 0.25
                            QBRBRushRat = .RB.RatA * 2
                            QBYPA = 7 - .RB.RatTD
                            QBRBYPA = (7 - .RB.WH) * 2
                            'calculate runs adjustment to compare rushing runs to passing runs in PV
                            QBPlayAdj = 6
                            If glUserOpt.College = True Then QBPlayAdj = 0
                            QBRushRat = ((.RB.BaseRat + QBPlayAdj + QBRushYds + QBRBRushRat + 7) * 20 + 50) / 100
                            QBRunPts = ((QBRushRat - 3) * 16 * QBRushFreq) + ((QBYPA - 1) * 10) - ((4 - QBRBYPA) * 20)
                            PassVal = PassVal + QBRunPts
                        End If
                    End If

                    'add big play checks
                    PassVal = PassVal + (.QB.RZP * 200)
                    ' Scales the raw total down before it is compared with the slot 1 mean and
                    ' deviation.
                    PassVal /= 1000
                    ' This normalization is shared by every position. The raw score becomes
                    ' deviations from the league mean in slot 1, then 20 points per deviation
                    ' around 100, scaled by PVAdj. One deviation above the mean with PVAdj 1 gives
                    ' 120.
                    fudge = (PassVal - glOptions.PVMean(1)) / glOptions.PVSTD(1)
                    .QB.PV = ((100 + (fudge * 20)) * glOptions.PVAdj(1))
                    .QB.PVBase = .QB.PV
                    ' With fewer than 25 attempts, a value above 60 is pulled toward 60 in
                    ' proportion to attempts. PV 100 with 10 attempts becomes (1000 + 15*60)/25 =
                    ' 76. PVBase keeps the unblended value, and values of 60 or less are left
                    ' alone.
                    If .QB.ATTS < 25 And .QB.PV > 60 Then
                        .QB.PV = ((.QB.PV * .QB.ATTS) + ((25 - .QB.ATTS) * 60)) / 25
                    End If
                End If
            End With

        Next J

    End Sub

    Public Sub CalculatePVRB(Optional sDraftPV As Boolean = False)

        'Purpose:   Calculate and set PV values for all RBs in the db based on
        '           rushing and receiving.

        Dim J, FBAdj, LGD As Integer
        Dim fudge1, RunYds, RushRating, RushPV, ReceivePV, MissPer, RushCarries As Single
        Dim BlkA, BlkTD, RBCY As Integer
        Dim RecGames, RushGames As Single

        Dim RushFumb As Integer

        RushGames = 16

        For J = 1 To glPlayersDB.Count - 1
            With glPlayersDB(J)
                RushGames = 16
                If .Games > 0 Then RushGames = .Games
                If .RB.Pos > 0 Then

                    'FIRST, calculate RushPV
                    'get long-gain
                    LGD = .RB.LGRD          '0=freq; 1=normal
                    RunYds = (50 + (.RB.LGR * 20)) / 20     ' get base LGR, adjust by long-gain die
                    If .RB.LGRD = 1 Then
                        Select Case .RB.LGR
                            Case 4
                                RunYds = 7.5
                            Case 5
                                RunYds = 9
                            Case 6
                                RunYds = 11
                            Case 7
                                RunYds = 13
                            Case Else
                                RunYds = 15
                        End Select
                    End If
                    RushCarries = .RB.RPG                    'carries per game
                    If .RB.RPGS = 1 Then RushCarries = 0.25
                    BlkA = .RB.RatA * 2                     'short-yardage rushing skill
                    BlkTD = 7 - .RB.RatTD       'goal-line rushing factor
                    RBCY = (7 - .RB.WH) * 2     'ball-carrying prowess
                    'compute average ypc
                    FBAdj = 6
                    If glUserOpt.College = True Then FBAdj = 0
                    RushRating = ((.RB.BaseRat + FBAdj + RunYds + BlkA + 7) * 20 + 50) / 100
                    MissPer = ((RushRating - 3) * RushGames * RushCarries) + ((BlkTD - 1) * 10) - ((4 - RBCY) * 20)

                    'check fumbling penalty on run back value from fumble percent
                    If .RB.Fumble = -1 Then     ' old db
                        RushFumb = 40
                    Else
                        RushFumb = .RB.FumbRat  ' newer db's
                    End If
                    ' FumbRat 40 is neutral. FumbRat 60 with 20 carries gives 2*20/40*320/100*-25
                    ' = -80, and a rating below 40 adds points instead. The result is stored as an
                    ' Integer.
                    RushFumb = 2 * (RushFumb - 40) / 40 * (RushCarries * 16) / 100 * -25
                    MissPer = MissPer + RushFumb

                    ' No carries means no rushing score, whatever the fumble term produced.
                    If RushCarries = 0 Then MissPer = 0

                    ' Players with no carries per game get the floor value 40 instead of a
                    ' normalized score.
                    If .RB.RPG > 0 Then
                        fudge1 = (MissPer - glOptions.PVMean(2)) / glOptions.PVSTD(2)
                        RushPV = Math.Round((100 + (fudge1 * 20)) * glOptions.PVAdj(2), 0)
                    Else
                        RushPV = 40
                    End If

                    'SECOND, calculate ReceivePV
                    'get number of catches per game
                    RecGames = .Rec.CPG - (.Rec.CPGAdd / 2)     'avg #catches/game
                    ' CPGS = 1 replaces the catch rate with a fixed one quarter.
                    If .Rec.CPGS = 1 Then RecGames = 1 / 4   'rule-of-4's

                    'big-play factors
                    ReceivePV = 100 + (.Rec.PCRS * 10)   'possession catch roll
                    BlkA = .Rec.Yds(1)         ' yardage rating
                    ' A yardage rating of 5 counts as 6 when Yds(0) is 3.
                    If BlkA = 5 And .Rec.Yds(0) = 3 Then BlkA = 6       ' 20% boost in 3-WR situations
                    ReceivePV = ReceivePV + ((BlkA - 4) * 20)
                    ReceivePV = ReceivePV + ((.Rec.LGR - 5) * 2) + (.Rec.YDSPM * 10)        ' long gain and yards magnifier
                    ReceivePV = ReceivePV + ((8 - .Rec.PRR) * 5)    ' up to a five-point bonus for best pass-rush avoidance
                    ReceivePV = ReceivePV + (RecGames * 4)    ' scale PlayPV by # of catches
                    If RecGames = 0 Then ReceivePV = 0

                    'get # catches/game
                    RecGames = .Rec.CPG - (.Rec.CPGAdd / 2)     'avg #catches/game
                    If .Rec.CPGS = 1 Then RecGames = 1 / 4   'rule-of-4's
                    If RecGames > 0 Then            'should cover any remaining RB receivers ;)
                        fudge1 = (ReceivePV - glOptions.PVMean(3)) / glOptions.PVSTD(3)
                        ReceivePV = Math.Round((100 + (fudge1 * 20)) * glOptions.PVAdj(3), 0)
                    Else
                        ' Without catches, the receiving part is the floor value 40.
                        ReceivePV = 40
                    End If

                    'FINALLY, calculate rb's total PV as weighted average of rec-pv and rush-pv
                    .RB.PV = ((RushPV * 3) + ReceivePV) / 4
                    .RB.PVR = RushPV
                    .RB.PVRec = ReceivePV
                End If
            End With
        Next J

    End Sub

    Public Sub CalculatePVWR(ByVal sPos As Integer)

        'Purpose:   Calculate and set PV values for specific WRs  in the db by location

        Dim J, BlkA As Integer
        Dim RecGames, fudge1, RouteVal, EARg, RZg As Single
        Dim UsePos As Boolean

        For J = 1 To glPlayersDB.Count - 1
            With glPlayersDB(J)

                If .Rec.Pos > 0 Then

                    'first check for "161" 5-WR teams
                    UsePos = (.Rec.Pos = sPos)
                    If .Team > 0 Then
                        If glTeamDB(.Team).Y50 = True Then UsePos = (sPos = 6) ' 5-WR team
                    End If
                    If glSeasonOpt.Y50 = True Then UsePos = (sPos = 6) ' 5-WR team (entire team)
                    If UsePos = True Then
                        'big-play factors
                        RecGames = .Rec.CPG - (.Rec.CPGAdd / 2)     'avg #catches/game
                        If .Rec.CPGS = 1 Then RecGames = 1 / 4   'rule-of-4's

                        RouteVal = 100 + (.Rec.PCRS * 10)   'possession catch roll
                        BlkA = .Rec.Yds(1)         ' yardage rating
                        If BlkA = 5 And .Rec.Yds(0) = 3 Then BlkA = 6       ' 20% boost in 3-WR situations
                        RouteVal = RouteVal + ((BlkA - 4) * 20)
                        RouteVal = RouteVal + ((.Rec.LGR - 5) * 2) + (.Rec.YDSPM * 10)        ' long gain and yards magnifier
                        RouteVal = RouteVal + ((8 - .Rec.PRR) * 5)    ' up to a five-point bonus for best pass-rush avoidance
                        RouteVal = RouteVal + (RecGames * 4)    ' scale PlayPV by # of catches
                        'sure-hand wideouts
                        If .Rec.PRR < 3 Then RouteVal = RouteVal + 20
                        'EAR and RZ stuff
                        EARg = 0
                        ' EARg counts only when EARRat is positive. RZg becomes 5 plus 5 per
                        ' RZPlus when RZRat is positive.
                        If .Rec.EARRat > 0 Then EARg = ((5 - .Rec.EARRat) / 2) * .Rec.EARFreq
                        RZg = .Rec.RZRat
                        If RZg > 0 Then RZg = 5 + (.Rec.RZPlus * 5)
                        RouteVal = RouteVal + EARg + RZg

                        If RecGames = 0 Then RouteVal = 0
                        RecGames = .Rec.CPG - (.Rec.CPGAdd / 2)     'avg #catches/game
                        If .Rec.CPGS = 1 Then RecGames = 1 / 4   'rule-of-4's
                        If RecGames > 0 Then
                            ' sPos 6 reads setting slot 5, and sPos 5 reads slot 4.
                            fudge1 = (RouteVal - glOptions.PVMean(sPos - 1)) / glOptions.PVSTD(sPos - 1)
                            .Rec.PV = ((100 + (fudge1 * 20)) * glOptions.PVAdj(sPos - 1))
                        Else
                            .Rec.PV = 40
                        End If
                    End If
                End If
            End With
        Next J

    End Sub

    Public Sub CalculatePVK()

        'Purpose:   Calculate and set PV values for all kickers in the db

        Dim J As Integer
        Dim PlayValue, fudge1 As Single

        For J = 1 To glPlayersDB.Count - 1
            With glPlayersDB(J)
                ' Players without attempts keep whatever PV the position already held; every
                ' CalculatePV routine follows this rule.
                If .K.FG_Att + .K.XP_Att > 0 Then
                    PlayValue = ((9 * .K.R30 / 10) + (3 * .K.XP / 10)) + .K.LNG - 49
                    fudge1 = (PlayValue - glOptions.PVMean(6)) / glOptions.PVSTD(6)
                    .K.PV = ((100 + (fudge1 * 20)) * glOptions.PVAdj(6))
                    .K.PVBase = .K.PV
                    ' Kickers with fewer than 40 base field-goal attempts and a value above 60 are
                    ' blended toward 60. PV 90 with 20 attempts gives (1800 + 1200)/40 = 75.
                    If .K.BaseFG_Att < 40 And .K.PV > 60 Then
                        .K.PV = ((.K.PV * .K.BaseFG_Att) + ((40 - .K.BaseFG_Att) * 60)) / 40
                    End If
                End If
            End With

        Next J

    End Sub

    Public Sub CalculatePVP()

        'Purpose:   Calculate and set PV values for all punters in the db

        Dim J As Integer
        Dim PlayValue, fudge1, puntblock As Single

        For J = 1 To glPlayersDB.Count - 1
            With glPlayersDB(J)
                If .P.P_Att > 0 Then
                    If .P.Blk = 0 Then puntblock = 0
                    ' A Blk value of 101 is neutral, and each point below costs 120 raw. Blk 95
                    ' takes 720 off before the division by 100.
                    If .P.Blk > 0 Then puntblock = (.P.Blk - 101) * 120
                    PlayValue = (3410 + (.P.Rating * 100) + (.P.LG * 50)) + puntblock
                    PlayValue = PlayValue / 100
                    fudge1 = (PlayValue - glOptions.PVMean(7)) / glOptions.PVSTD(7)
                    .P.PV = ((100 + (fudge1 * 20)) * glOptions.PVAdj(7))
                    .P.PVBase = .P.PV
                    If .P.BaseP_Att < 40 And .P.PV > 60 Then
                        .P.PV = ((.P.PV * .P.BaseP_Att) + ((40 - .P.BaseP_Att) * 60)) / 40
                    End If
                End If
            End With

        Next J

    End Sub

    Public Sub CalculatePVKR()

        'Purpose:   Calculate and set PV values for all kick returners in the db

        Dim J, LGR As Integer
        Dim fudge1, PlayValue As Single
        Dim TDValue As Long

        For J = 1 To glPlayersDB.Count - 1
            With glPlayersDB(J)
                If .KR.KR_Att > 0 Then
                    If .KR.LGRD <> 0 Then
                        ' The long-gain value is a four-character field taken at offset LGR*4 from
                        ' one of two tables, with LGRD choosing the table.
                        LGR = Val(Mid("0000000000000000077008800990111013051475", 1 + (.KR.LGR * 4), 4))
                    Else
                        LGR = Val(Mid("0210031005100570067007500790092010001120", 1 + (.KR.LGR * 4), 4))
                    End If
                    TDValue = 0
                    ' TD is capped at 100 in the stored record itself, not only in this
                    ' calculation.
                    If .KR.TD > 100 Then .KR.TD = 100
                    ' Only returns beyond the third count, so TD 5 adds 140 raw.
                    If .KR.TD > 3 Then TDValue = (.KR.TD - 3) * 70
                    PlayValue = (780 + (.KR.Rat * 100) + (LGR + TDValue)) / 100
                    fudge1 = (PlayValue - glOptions.PVMean(8)) / glOptions.PVSTD(8)
                    .KR.PV = ((100 + (fudge1 * 20)) * glOptions.PVAdj(8))
                    .KR.PVBase = .KR.PV
                    If .KR.BaseKR_Att < 40 And .KR.PV > 60 Then
                        .KR.PV = ((.KR.PV * .KR.BaseKR_Att) + ((40 - .KR.BaseKR_Att) * 60)) / 40
                    End If
                End If
            End With
        Next J

    End Sub

    Public Sub CalculatePVPR()

        'Purpose:   Calculate and set PV values for all punt returners in the db

        Dim J, LGR As Integer
        Dim fudge1, PlayValue As Single
        Dim TDValue As Long

        For J = 1 To glPlayersDB.Count - 1
            With glPlayersDB(J)
                If .PR.PR_Att > 0 Then
                    If .PR.TD > 100 Then .PR.TD = 100
                    If .PR.LGRD <> 0 Then
                        LGR = Val(Mid("0000000000000490061007600910103011101110", 1 + (.PR.LGR * 4), 4))
                    Else
                        LGR = Val(Mid("0090019003100410051006100710083009300990", 1 + (.PR.LGR * 4), 4))
                    End If
                    TDValue = .PR.TD * 25
                    ' The fc value scales the result linearly with 10 as neutral; fc 0 gives a raw
                    ' value of 0.
                    PlayValue = ((-100 + (.PR.Rat * 100) + (LGR + TDValue)) / 100) * .PR.fc / 10
                    'punt returner catches determine the value of a punt return
                    fudge1 = (PlayValue - glOptions.PVMean(9)) / glOptions.PVSTD(9)
                    .PR.PV = ((100 + (fudge1 * 20)) * glOptions.PVAdj(9))
                    .PR.PVBase = .PR.PV
                    ' Punt returners use a 30-attempt threshold instead of 40.
                    If .PR.BasePR_Att < 30 And .PR.PV > 60 Then
                        .PR.PV = ((.PR.PV * .PR.BasePR_Att) + ((30 - .PR.BasePR_Att) * 60)) / 30
                    End If
                End If
            End With
        Next J

    End Sub

    Public Sub CalculatePVOL()

        'Purpose:   Calculate and set PV values for all OL and C players in the db
        '           based on games played

        Dim J, IR, Games As Integer
        Dim RBlock, Rec As Integer
        Dim fudge1, Inter, [Catch] As Single

        'Data source for team creation is always in (.../teamdb(1)/win/loss/tie)

        If glGlobal.TeamCreation = True Then
            ' During team creation the game count comes from team 1's record; otherwise it comes
            ' from the season's PVGames. A record's own Games value replaces either.
            Games = glTeamDB(1).win + glTeamDB(1).Loss + glTeamDB(1).Tie
        Else
            Games = glSeasonOpt.PVGames
        End If
        Dim BaseGames As Integer = Games

        For J = 1 To glDefDB.Count - 1
            With glDefDB(J)
                Games = BaseGames
                If .Games > 0 Then Games = .Games
                ' 16 games is assumed here so the averages below never divide by zero.
                If Games = 0 Then Games = 16
                If .Def.OffPos > 0 Then
                    IR = .InjRat
                    ' When both blocking values are below 5, the injury rating is ignored.
                    If .Def.RunOff < 5 And .Def.PROff < 5 Then IR = 0
                    'if block numbers are too low then base the injury rating on the
                    'numbers only for computing PV.  We do not want to penalize players
                    'for totals higher because they missed games.
                    Inter = glOptions.Draft_Min
                    If .Def.RunOff < Inter Then Inter = .Def.RunOff - 0.5
                    ' Injured games are filled in at Draft_Min, or at half a point under the
                    ' player's own value if that is lower. RunOff 10, Draft_Min 4, IR 4 and 16
                    ' games give (120 + 16)/16 = 8.5.
                    [Catch] = ((.Def.RunOff * (Games - IR)) + (Inter * IR)) / Games
                    fudge1 = ([Catch] - glOptions.PVMean(10)) / glOptions.PVSTD(10)
                    ' RBlock and Rec are Integers, so each half is rounded before the two are
                    ' averaged.
                    RBlock = ((100 + (fudge1 * 20)) * glOptions.PVAdj(10))
                    Inter = glOptions.Draft_Min
                    If .Def.PROff < Inter Then Inter = .Def.PROff - 0.5
                    [Catch] = ((.Def.PROff * (Games - IR)) + (Inter * IR)) / Games
                    fudge1 = ([Catch] - glOptions.PVMean(11)) / glOptions.PVSTD(11)
                    Rec = ((100 + (fudge1 * 20)) * glOptions.PVAdj(11))
                    .Def.PVO = ((RBlock + Rec) / 2)
                End If
            End With
        Next J

    End Sub

    Public Sub CalculatePVDL()

        'Purpose:   Calculate and set PV values for all DL in the db
        '           based on games played

        Dim J, IR, PassDef, Games As Integer
        Dim fudge1, fRunDef, fSackDef, PCat As Single

        'Data source for team creation is always in
        '(.../glTeamDB(1)/win/loss/tie)

        If glGlobal.TeamCreation = True Then
            Games = glTeamDB(1).win + glTeamDB(1).Loss + glTeamDB(1).Tie
        Else
            Games = glSeasonOpt.PVGames
        End If
        Dim BaseGames As Integer = Games

        For J = 1 To glDefDB.Count - 1
            With glDefDB(J)
                Games = BaseGames
                If .Games > 0 Then Games = .Games
                If Games = 0 Then Games = 16
                ' DefPos 15 to 17.
                If .Def.DefPos > 14 And .Def.DefPos < 18 Then
                    IR = .InjRat
                    If .Def.RunDef < 5 And .Def.SackDef < 5 And .Def.IntDef < 5 Then IR = 0
                    'if numbers are too low then base the injury rating on the
                    'numbers only for computing PV.  We do not want to penalize players
                    'for totals higher because they missed games.
                    Dim Add_In As Single
                    Add_In = glOptions.Draft_Min
                    If .Def.RunDef < Add_In Then Add_In = .Def.RunDef - 0.5
                    PCat = ((.Def.RunDef * (Games - IR)) + (Add_In * IR)) / Games
                    PassDef = ((.Def.IntDef * (Games - IR)) / Games)
                    fudge1 = (PCat - glOptions.PVMean(12)) / glOptions.PVSTD(12)
                    fRunDef = fudge1
                    '
                    PCat = ((.Def.SackDef * (Games - IR)) / Games)
                    fudge1 = (PCat - glOptions.PVMean(13)) / glOptions.PVSTD(13)
                    fSackDef = fudge1
                    ' Run defense weighs 2 and sacks weigh 3 in the normalized part. The
                    ' interception term is added afterward without normalization. Deviations of 1
                    ' for run and 0.5 for sacks give 100 + 0.7*20 = 114 before PVAdj.
                    .Def.PVD = ((100 + ((((fRunDef * 2) + (fSackDef * 3)) / 5) * 20)) * glOptions.PVAdj(12))
                    .Def.PVD = .Def.PVD + PassDef
                End If
            End With
        Next J

    End Sub

    Public Sub CalculatePVLB()

        'Purpose:   Calculate and set PV values for all LB in the db
        '           based on games played

        Dim J, IR, Games As Integer
        Dim fudge1, fRunDef, fSackDef, fPCDef, fINTDef, PCat As Single

        'Data source for team creation is always in
        '(..../teamdb(1)/win/loss/tie)

        If glGlobal.TeamCreation = True Then
            Games = glTeamDB(1).win + glTeamDB(1).Loss + glTeamDB(1).Tie
        Else
            Games = glSeasonOpt.PVGames
        End If
        Dim BaseGames As Integer = Games

        For J = 1 To glDefDB.Count - 1
            With glDefDB(J)
                Games = BaseGames
                If .Games > 0 Then Games = .Games
                If Games = 0 Then Games = 16
                ' DefPos 18 and 19.
                If .Def.DefPos > 17 And .Def.DefPos < 20 Then
                    IR = .InjRat
                    If .Def.RunDef < 5 And .Def.SackDef < 5 And .Def.IntDef < 5 And .Def.PCDef < 5 Then IR = 0
                    'if numbers are too low then base the injury rating on the
                    'numbers only for computing PV.  We do not want to penalize players
                    'for totals higher because they missed games.
                    Dim Add_In As Single
                    Add_In = glOptions.Draft_Min
                    If .Def.RunDef < Add_In Then Add_In = .Def.RunDef - 0.5
                    PCat = (((.Def.RunDef * (Games - IR)) + (Add_In * IR)) / Games)
                    fudge1 = (PCat - glOptions.PVMean(14)) / glOptions.PVSTD(14)
                    fRunDef = fudge1
                    'LB Pass Completion penalization
                    Add_In = glOptions.Draft_Min
                    If .Def.PCDef < Add_In Then Add_In = .Def.PCDef - 0.5
                    PCat = ((.Def.PCDef * (Games - IR)) + (Add_In * IR)) / Games
                    fudge1 = (PCat - glOptions.PVMean(15)) / glOptions.PVSTD(15)
                    fPCDef = fudge1
                    'SACK DEFENSE
                    PCat = ((.Def.SackDef * (Games - IR)) / Games)
                    fudge1 = (PCat - glOptions.PVMean(17)) / glOptions.PVSTD(17)
                    fSackDef = fudge1  'sack defense is weighted as strong as interception
                    'INTERCEPTIONS
                    PCat = ((.Def.IntDef * (Games - IR)) / Games)
                    fudge1 = (PCat - glOptions.PVMean(16)) / glOptions.PVSTD(16)
                    fINTDef = fudge1
                    ' The four deviations count equally.
                    .Def.PVD = ((100 + (((fRunDef + fPCDef + fSackDef + fINTDef) / 4) * 20)) * glOptions.PVAdj(16))
                End If
            End With
        Next J

    End Sub

    Public Sub CalculatePVDB()

        'Purpose:   Calculate and set PV values for all DB in the db
        '           based on games played

        Dim J, IR, Games As Integer
        Dim fudge1, MidPC, LongPC, Inter As Single

        'Data source for team creation is always in (.../glTeamDB(1)/win/loss/tie)

        If glGlobal.TeamCreation = True Then
            Games = glTeamDB(1).win + glTeamDB(1).Loss + glTeamDB(1).Tie
        Else
            Games = glSeasonOpt.PVGames
        End If
        Dim BaseGames As Integer = Games

        For J = 1 To glDefDB.Count - 1
            With glDefDB(J)
                Games = BaseGames
                If .Games > 0 Then Games = .Games
                If Games = 0 Then Games = 16
                ' DefPos 21 to 27.
                If .Def.DefPos > 20 And .Def.DefPos < 28 Then        'DB's and BoxB's
                    IR = .InjRat
                    If .Def.MPCDef < 5 And .Def.LPCDef < 5 And .Def.SackDef < 5 And .Def.IntDef < 5 And .Def.PCDef < 5 Then IR = 0
                    'if numbers are too low then base the injury rating on the
                    'numbers only for computing PV.  We do not want to penalize players
                    'for totals higher because they missed games.
                    Dim Add_In As Single
                    Add_In = glOptions.Draft_Min
                    If .Def.PCDef < Add_In Then Add_In = .Def.PCDef - 0.5
                    MidPC = (((.Def.PCDef * (Games - IR)) + (Add_In * IR)) / Games)
                    fudge1 = (MidPC - glOptions.PVMean(18)) / glOptions.PVSTD(18)
                    MidPC = fudge1
                    '
                    Add_In = glOptions.Draft_Min
                    If .Def.LPCDef < Add_In Then Add_In = .Def.LPCDef - 0.5
                    LongPC = (((.Def.LPCDef * (Games - IR)) + (Add_In * IR)) / Games)
                    fudge1 = (LongPC - glOptions.PVMean(19)) / glOptions.PVSTD(19)
                    LongPC = fudge1  'Deep coverage
                    '
                    'INTERCEPTIONS
                    Inter = ((.Def.IntDef * (Games - IR)) / Games)
                    fudge1 = (Inter - glOptions.PVMean(20)) / glOptions.PVSTD(20)
                    Inter = fudge1  'Interception are rare and important


                    ' The weights are 3 for mid coverage, 2 for deep coverage and 4 for
                    ' interceptions, divided by 9.
                    .Def.PVD = ((100 + ((((MidPC * 3) + (LongPC * 2) + (Inter * 4)) / 9) * 20)) * glOptions.PVAdj(20))
                    ' DefPos 22 to 24 also get 10 points per point of Star(1).
                    If .Def.DefPos > 21 And .Def.DefPos < 25 Then
                        .Def.PVD = .Def.PVD + (.Def.Star(1) * 10)       'adding small factor for star power in PV equation
                    End If
                End If
            End With

        Next J

    End Sub

End Module
