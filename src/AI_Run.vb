''' <summary>
''' Chooses the offensive running play for a computer-controlled offence on the current game,
''' glGame(glGlobal.RTSGame). AIRunTheBall first calls GetRunner, which builds a weighted list of
''' eligible ball carriers, picks one at random and writes the carrier into Play.Player and the run
''' kind into Play.ThisPlay. When that kind is 1 or 2, AIRunTheBall then sets Play.PlayNumber to a
''' draw (3) or one of two run directions (1 or 2) from down, distance, hurry-up and slow-down state
''' and recent draw history. Both routines read and write the shared game record through With blocks
''' and draw random numbers with fRand, so the order of those draws shapes the outcome.
''' </summary>
Module AI_Run
    Public Sub AIRunTheBall()
        With glGame(glGlobal.RTSGame)
            .PlayAction = False
            Dim DrawBase As Integer, DrawText As String
            Dim RandNum As Integer, ScreenText As String = ""
            'Adjustment Vars
            Dim YardsToTD As Integer
            Dim AvgNos As Integer, AvgThrown As Integer, RunThreshold As Boolean
            Dim PlayerCheck As Integer
            Dim PassingAI As Boolean
            ' Only applies when the defence is not AI-run and it is 1st or 2nd down. AvgThrown is
            ' a pass-frequency threshold by offence Type (5 gives 4, 3 or 4 give 5, 1 or 2 give
            ' 7). Any other Type leaves it at 0, so any positive APFreq sets PassingAI. PassingAI
            ' later turns the draw off entirely.
            If .Teams(1 - .Poss).AIDef = False Then
                If .Down < 3 Then
                    Select Case .Teams(.Poss).Type
                        Case 5
                            AvgThrown = 4
                        Case 3, 4
                            AvgThrown = 5
                        Case 1, 2
                            AvgThrown = 7
                    End Select
                    If .Teams(1 - .Poss).APFreq > AvgThrown Then
                        PassingAI = True
                    End If
                End If
            End If
            ' Distance that matters is the smaller of the first-down distance and the distance to
            ' the goal line. For example, YardLine 95 with ToGo 10 gives 5.
            YardsToTD = .ToGo
            'Switch to 2nd Place if 1 - TD
            If (100 - .YardLine) < YardsToTD Then YardsToTD = 100 - .YardLine
            ' GetRunner must run first because the draw and direction logic below depends on the
            ' Play.ThisPlay it sets. QB sneaks (10), receiver runs (9) and goal-line runs (11)
            ' skip that logic and leave PlayNumber untouched.
            GetRunner()
            If .Play.ThisPlay = 1 Or .Play.ThisPlay = 2 Then
                ' DrawBase is a percent-style threshold compared against RandNum. It stays 0 in
                ' any case not listed. Examples: Types 2 and 3 on 1st-and-under-20, or 3rd/4th
                ' down with 3 or fewer yards.
                Select Case .Down
                    Case 1
                        Select Case YardsToTD
                            Case 10 To 19
                                If .Teams(.Poss).Type = 1 Then DrawBase = 40
                                If .Teams(.Poss).Type > 3 Then DrawBase = 0
                            Case Is < 10
                                If .Teams(.Poss).Type = 1 Then DrawBase = 40
                                If .Teams(.Poss).Type > 3 Then DrawBase = 0
                            Case Is > 19
                                DrawBase = 40
                        End Select
                    Case 2
                        Select Case YardsToTD
                            Case 7 To 9
                                DrawBase = 20
                            Case 1 To 6
                                If .Teams(.Poss).Type = 1 Then DrawBase = 40
                                If .Teams(.Poss).Type > 3 Then DrawBase = 0
                            Case Is >= 10
                                DrawBase = 40
                        End Select
                    Case 3
                        Select Case YardsToTD
                            Case 4 To 7
                                DrawBase = 50
                            Case 8 To 12
                                DrawBase = 100
                            Case 13 To 19
                                DrawBase = 100
                            Case Is > 19
                                DrawBase = 100
                        End Select
                    Case 4, 5
                        Select Case YardsToTD
                            Case 4 To 7
                                DrawBase = 50
                            Case 8 To 12
                                DrawBase = 100
                            Case 13 To 19
                                DrawBase = 100
                            Case Is > 19
                                DrawBase = 100
                        End Select
                End Select
                ' Hurry-up raises the draw chance by 30. For example, 3rd-and-5 gives 50, which
                ' becomes 80.
                If .Hurry(.Poss) = True Then
                    DrawBase += 30
                    ScreenText = "Draw +30 (Hurry Up)"
                End If
                If .Hurry(.Poss) = True Then
                    DrawText = "Draw Chance=" & Format(DrawBase, "") & " - Outside on 0-6 (Hurry)"
                Else
                    DrawText = "Draw Chance=" & Format(DrawBase, "") & " - Inside run currently on ODD"
                End If
                If glInternet.Connected Then Call IRN("AI Run Type")
                ' RandNum drives both the draw test and the direction choice, so one draw decides
                ' both.
                RandNum = fRand(100, 0)
                ScreenText = "Random Number=" & Format(RandNum, "")
                'New Draw Code
                AvgNos = 1
                Do
                    If Mid$(.Teams(.Poss).Last5Draw, AvgNos, 1) = "1" Then PlayerCheck += 1
                    AvgNos += 1
                Loop While AvgNos <= 5
                Select Case PlayerCheck
                    Case 3
                        If fRand(100, 0) <= 50 Then RunThreshold = True
                    Case 4
                        If fRand(100, 0) <= 75 Then RunThreshold = True
                    Case 5
                        If fRand(100, 0) <= 100 Then RunThreshold = True
                End Select
                'End New Code
                If .YardLine > 95 Then DrawBase = 0 : RunThreshold = False
                If .YardLine < 6 Then DrawBase = 0 : RunThreshold = False
                If PassingAI = True Then DrawBase = 0 : RunThreshold = False
                If .SlowDown(.Poss) _
                    Or .Play.SlowDownPlay = True Then DrawBase = 0 : RunThreshold = False
                ' VB And binds tighter than Or, so the ElseIf picks PlayNumber 1 in these cases:
                ' odd RandNum without hurry, RandNum Mod 10 of 7-9 with hurry, any slow-down with
                ' RandNum Mod 10 not 0, inside the 10 or beyond the 95, or an AI kneel. Example:
                ' DrawBase 20, no hurry, RandNum 37 gives 1; RandNum 15 gives draw 3; RandNum 42
                ' gives 2.
                If RandNum <= DrawBase Or RunThreshold = True Then
                    .Play.PlayNumber = 3
                ElseIf RandNum Mod 2 = 1 And .Hurry(.Poss) = False _
                    Or RandNum Mod 10 > 6 And .Hurry(.Poss) = True _
                    Or (.SlowDown(.Poss) _
                    Or .Play.SlowDownPlay = True) _
                    And RandNum Mod 10 <> 0 _
                    Or .YardLine < 10 _
                    Or .YardLine > 95 _
                    Or .Play.AIKneel = True Then
                    .Play.PlayNumber = 1
                Else
                    .Play.PlayNumber = 2
                End If
                ' These overrides run after the random choice, so they always win. AIRunForce
                ' forces 1. In slow-down, a 4th-quarter 3rd down under 60 seconds against a
                ' defence with no time-outs also forces 1.
                If .AIRunForce = True Then .Play.PlayNumber = 1
                If .SlowDown(.Poss) _
                    Or .Play.SlowDownPlay = True Then
                    If glGA(glGlobal.RTSGame).Quarter = 4 Then
                        If .Down = 3 Then
                            If .Seconds < 60 And .TimeOuts(1 - .Poss) = 0 Then
                                .Play.PlayNumber = 1
                            End If
                        End If
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds parallel arrays indexed from 1 to RunCount. PlayerPoss holds the player index,
    ''' RunValues the selection weight and RunTypeLook the kind (1 QB, 2 back, 3 receiver). It then
    ''' picks by cumulative weight. The arrays hold 21 slots, so candidates beyond 20 would overflow
    ''' them.
    ''' </summary>
    Public Sub GetRunner()
        'Get Runner
        Dim RunValues(20) As Integer
        Dim RunTypeLook(20) As Integer
        Dim RunCount As Integer = 0
        Dim RunTotals As Integer = 0
        Dim PlayerPoss(20) As Integer
        Dim GetOtherHB As Integer
        Dim ToGo As Integer
        Dim GetNo As Integer, TempText As String
        Dim GetOut As Boolean
        Dim CountValue As Integer

        Dim HBVal As Integer
        Dim FullBack As Integer
        Dim AdjNO As Integer = 0
        Dim GetPlayer As Integer
        Dim QBUID As Integer
        Dim AvgNos As Integer
        Dim BCQBHB As Integer
        Dim RNReturn As Integer
        ' TempSit comes from GetSituation. Values above 4 enable the starter-rest checks below.
        Dim TempSit As Integer = GetSituation()
        RunCount = 0
        With glGame(glGlobal.RTSGame)
            'Check ToGo
            If .Poss = 1 Then ToGo = ToGo
            ToGo = .ToGo
            'Switch to 2nd Place if 1 - TD
            If (100 - .YardLine) < ToGo Then ToGo = 100 - .YardLine
            'chk back in with
            GetOut = True
            If .YardLine > 90 _
                Or .YardLine < 20 _
                Or .SlowDown(.Poss) Then GetOut = False
            If .Down > 2 Then
                If ToGo < 4 Then GetOut = False
            End If
            GetNo = glSeasonOpt.GamesPT
            If GetNo < 12 Then GetNo = 12
            'HB Type Adj
            If .YardLine < 98 Then
                If glInternet.Connected Then Call IRN("AI Get Runner")
                GetOtherHB = fRand(100, 0)
                ' A positive MrHillOld zeroes the random roll, so the QB qualifies through the
                ' glOptions.QBRun test whenever that option is not negative.
                If .Teams(.Poss).MrHillOld > 0 Then
                    If .Poss = 1 Then .Poss = 1
                    GetOtherHB = 0
                End If
                'Get QB Run
                If .Players(.Poss).Players(.QB(.Poss)).QBRun > 0 _
                    And .Players(.Poss).Players(.QB(.Poss)).InjNew_Inj = False _
                    And (.Players(.Poss).Players(.QB(.Poss)).RB.RPG > 0 _
                    Or GetOtherHB <= glOptions.QBRun) _
                    Then
                    RunCount += 1
                    PlayerPoss(RunCount) = .QB(.Poss)
                    'Depreciate QBRB.RPG if they had called them
                    If .Players(.Poss).Players(.QB(.Poss)).RB.RPG > 0 Then
                        AdjNO = .Players(.Poss).Players(.QB(.Poss)).QBRun
                    Else
                        AdjNO = .Players(.Poss).Players(.QB(.Poss)).QBRun - .Players(.Poss).Players(.QB(.Poss)).CalledRuns
                    End If
                    'Check for depreciation for sneaks
                    Select Case .Players(.Poss).Players(.QB(.Poss)).QBRun
                        Case Is < 3
                            If glInternet.Connected Then Call IRN("AI Get Runner")
                            If fRand(2, 0) = 1 Then CountValue = 1 Else CountValue = 0
                        Case Is < 9
                            If glInternet.Connected Then Call IRN("AI Get Runner")
                            If fRand(2, 0) = 1 Then CountValue = 3 Else CountValue = 2
                        Case Is < 15
                            If glInternet.Connected Then Call IRN("AI Get Runner")
                            If fRand(2, 0) = 1 Then CountValue = 5 Else CountValue = 4
                        Case Else
                            CountValue = 8
                    End Select
                    If AdjNO < CountValue Then AdjNO = CountValue
                    'Disbale QB Sack used for Sneak on 4th
                    If .Down > 2 And .ToGo = 1 Then
                        AdjNO = .Players(.Poss).Players(.QB(.Poss)).QBRun

                        If AdjNO > 3 Then AdjNO = 3
                        'HB Add for Sneak
                        AdjNO = AdjNO * (6 - .Players(.Poss).Players(.QB(.Poss)).QBRB.Sneak) * 2
                    End If
                    FullBack = 0
                    RunValues(RunCount) = AdjNO
                    RunTypeLook(RunCount) = 1
                    RunTotals += RunValues(RunCount)
                End If
                ' QBUID lets the back loop skip the QB if he also appears in RBNos.
                QBUID = .Players(.Poss).Players(.QB(.Poss)).UID
                'Get MiniHB Run
                For GetNo = 1 To .Teams(.Poss).RBNos.Count - 1
                    GetPlayer = .Teams(.Poss).RBNos(GetNo)
                    With .Players(.Poss).Players(GetPlayer)
                        If .UID <> QBUID And .RB.RPG > 0 And .InjNew_Inj = False Then
                            Call IRN("AI Get Runner - Top Adj")
                            ' A back is excluded only when all four tests fail: Quarter equals
                            ' 100, TempSit above 4, RPG above 15, and he is the first listed back.
                            ' Exclusion sets Play.RBRest to −1.
                            If glGA(glGlobal.RTSGame).Quarter <> 100 _
                                Or TempSit <= 4 _
                                Or .RB.RPG <= 15 _
                                Or GetNo <> 1 Then
                                RunCount += 1
                                PlayerPoss(RunCount) = GetPlayer
                                AdjNO = .RB.RPG
                                ' AdjNO is an Integer, so the multiply rounds back with banker's
                                ' rounding. RPG 8 becomes 10, and on 3rd down becomes 15.
                                If .RB.WH = 1 _
                                    And Not glGame(glGlobal.RTSGame).Teams(1 - glGame(glGlobal.RTSGame).Poss).AIDef = True _
                                    And glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).AIOff Then
                                    AdjNO *= 1.25
                                    If glGame(glGlobal.RTSGame).Down = 3 Then AdjNO *= 1.5
                                End If
                                ' A result of −1 from fGetQBCalled means no adjustment. Any other
                                ' value is subtracted, and a negative weight is lifted to 1; a
                                ' result of exactly 0 stays 0.
                                RNReturn = fGetQBCalled(.UID, glGame(glGlobal.RTSGame).Poss)
                                If RNReturn > -1 Then
                                    AdjNO -= RNReturn
                                    If AdjNO < 0 Then AdjNO = 1
                                End If
                                ' Against an AI defence, a WH-1 back whose RPG trails Data(10) of
                                ' his GAStats entry by more than 3 gets a fixed weight of 8. This
                                ' replaces the earlier adjustments.
                                If .RB.WH = 1 _
                                    And glGame(glGlobal.RTSGame).Teams(1 - glGame(glGlobal.RTSGame).Poss).AIDef Then
                                    BCQBHB = .StatID
                                    AvgNos = 0
                                    'Add Poss = 1 For Trap
                                    If BCQBHB > 0 Then AvgNos = glGA(glGlobal.RTSGame).GAStats(BCQBHB).Data(10)
                                    If .RB.RPG - AvgNos < -3 Then
                                        AdjNO = 8
                                    End If
                                End If
                                ' A WH-1 back's weight triples on 4th down. It is applied after
                                ' all earlier changes, so a weight of 8 becomes 24.
                                If glGame(glGlobal.RTSGame).Down = 4 Then
                                    If .RB.WH = 1 Then
                                        AdjNO *= 3
                                    End If
                                End If
                                'Don't run with a WR "Blocker"
                                If .RB.Pos = 1 Then
                                    If Not glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).BB = GetPlayer Then AdjNO = 0
                                End If
                                ' A SeasonRB weight is 1 only when fRand(10, 0) returns 1,
                                ' otherwise 0. That makes him a rare pick at most.
                                If .SeasonRB = True Then
                                    AdjNO = 1
                                    If fRand(10, 0) <> 1 Then AdjNO = 0
                                End If
                                RunValues(RunCount) = AdjNO
                                RunTypeLook(RunCount) = 2
                                RunTotals += RunValues(RunCount)
                            Else
                                glGame(glGlobal.RTSGame).Play.RBRest = -1
                            End If
                        End If
                    End With
                Next
                'Get LHaliben Run Get Rid if 5th Gets a Play
                If GetOut = True Then
                    For GetNo = 1 To .Teams(.Poss).RecNos.Count - 1
                        HBVal = .Teams(.Poss).RecNos(GetNo)
                        With .Players(.Poss).Players(HBVal)
                            ' A receiver is excluded only in the 4th quarter with TempSit above 4,
                            ' when he is TopWR and the roll is no higher than glOptions.WRRest.
                            ' Exclusion sets Play.WRRest to −1.
                            If glGA(glGlobal.RTSGame).Quarter <> 4 _
                                Or TempSit <= 4 _
                                Or glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).TopWR <> HBVal _
                                Or fRand(100, 0) > glOptions.WRRest Then
                                If .EARAI > 0 And .InjNew_Inj = False Then
                                    RunCount += 1
                                    PlayerPoss(RunCount) = HBVal
                                    CountValue = 1
                                    AvgNos = 0
                                    BCQBHB = .StatID
                                    'Add Poss = 1 For Trap
                                    If BCQBHB > 0 Then AvgNos = glGA(glGlobal.RTSGame).GAStats(BCQBHB).Data(10)
                                    RNReturn = fGetQBCalled(.UID, glGame(glGlobal.RTSGame).Poss)
                                    If RNReturn > -1 Then AvgNos = RNReturn
                                    RunValues(RunCount) = .EARAI
                                    ' Math.Round with 0 digits uses banker's rounding. For
                                    ' example, EARAI 5 × EARFactor 0.5 = 2.5 gives 2.
                                    RunValues(RunCount) = Math.Round(RunValues(RunCount) * glOptions.EARFactor, 0)
                                    ' A negative scaled weight becomes 0, with a one-in-three
                                    ' style chance (fRand(3, 0) = 1) of 1.
                                    If RunValues(RunCount) < 0 Then
                                        RunValues(RunCount) = 0
                                        If glInternet.Connected Then Call IRN("AI Get Runner - EAR")
                                        If fRand(3, 0) = 1 Then RunValues(RunCount) = 1
                                    End If

                                    RunTypeLook(RunCount) = 3
                                    RunTotals += RunValues(RunCount)
                                End If
                            Else
                                glGame(glGlobal.RTSGame).Play.WRRest = -1
                            End If
                        End With
                    Next
                End If
                FullBack = 0
                For GetNo = 1 To RunCount
                    FullBack += RunValues(GetNo)
                Next
                FullBack = 0
                Call IRN("AI Get Runner - Runner")
                ' Weighted pick: the first candidate whose running weight total reaches the draw
                ' wins. Example: weights QB 3, back 10, receiver 2 give a total of 15, and a draw
                ' of 7 passes 3 and is within 13, so the back is picked.
                HBVal = fRand(RunTotals, 0)
                For GetNo = 1 To RunCount
                    FullBack += RunValues(GetNo)
                    If HBVal <= FullBack Then
                        .Play.Player = PlayerPoss(GetNo)
                        ' The QB becomes ThisPlay 2, or 10 on 3rd/4th-and-1. A receiver becomes 9,
                        ' and a back becomes 1.
                        If RunTypeLook(GetNo) = 1 Then
                            .Play.ThisPlay = 2
                            If .ToGo = 1 And .Down > 2 Then .Play.ThisPlay = 10
                        ElseIf RunTypeLook(GetNo) = 3 Then
                            .Play.ThisPlay = 9
                        Else
                            .Play.ThisPlay = 1
                        End If
                        Exit For
                    End If
                Next GetNo
                'Mr Hill
                If .Teams(.Poss).MrHillOld > 0 Then
                    Call IRN("AI Get Runner - Mr Hill")
                    If .Poss = 1 Then .Poss = 1
                    HBVal = fRand(100, 0)
                    If HBVal <= 80 Then
                        .Play.Player = .QB(.Poss)
                        .Play.ThisPlay = 2 'Run 2 Yds
                        If .ToGo = 1 And .Down > 2 Then .Play.ThisPlay = 10
                    End If
                End If
            Else
                'Get QB Run
                If .YardLine = 99 Then
                    If .Players(.Poss).Players(.QB(.Poss)).QBRB.Sneak > 0 _
                        And .Players(.Poss).Players(.QB(.Poss)).InjNew_Inj = False Then
                        RunCount += 1
                        Select Case .Players(.Poss).Players(.QB(.Poss)).QBRB.Sneak
                            Case 1
                                'Save for Draw
                                RunValues(RunCount) = 80
                            Case 2
                                'Save for Draw
                                RunValues(RunCount) = 20
                            Case 3
                                'Save for Draw
                                RunValues(RunCount) = 5
                            Case 4
                                'Save for Draw
                                RunValues(RunCount) = 1
                            Case 5
                                'Save for Draw
                                RunValues(RunCount) = 0
                        End Select
                        PlayerPoss(RunCount) = .QB(.Poss)
                        RunTypeLook(RunCount) = 1
                        RunTotals += RunValues(RunCount)
                    End If
                End If
                For GetNo = 1 To .Teams(.Poss).RBNos.Count - 1
                    GetPlayer = .Teams(.Poss).RBNos(GetNo)
                    With .Players(.Poss).Players(GetPlayer)
                        If .InjNew_Inj = False Then
                            ' The first listed back with RPG above 15 is skipped only in the 4th
                            ' quarter with TempSit above 4 and a roll of 25 or less. He is then
                            ' simply left out, without touching RBRest.
                            If glGA(glGlobal.RTSGame).Quarter <> 4 _
                                Or TempSit <= 4 _
                                Or .RB.RPG <= 15 _
                                Or GetNo <> 1 _
                                Or fRand(100, 0) > 25 Then
                                ' Goal-line weight falls with RatTD: 1 to 7 give 80, 40, 20, 10,
                                ' 5, 1, 1. A back with no positive RatTD is not added, and
                                ' Play.RBRest is set to −1.
                                If .RB.RatTD > 0 Then
                                    RunCount += 1
                                    Select Case .RB.RatTD
                                        Case 1
                                            'Save for Draw
                                            RunValues(RunCount) = 80
                                        Case 2
                                            'Save for Draw
                                            RunValues(RunCount) = 40
                                        Case 3
                                            'Save for Draw
                                            RunValues(RunCount) = 20
                                        Case 4
                                            'Save for Draw
                                            RunValues(RunCount) = 10
                                        Case 5
                                            'Save for Draw
                                            RunValues(RunCount) = 5
                                        Case 6
                                            'Save for Draw
                                            RunValues(RunCount) = 1
                                        Case 7
                                            'Save for Draw
                                            RunValues(RunCount) = 1
                                    End Select
                                    PlayerPoss(RunCount) = GetPlayer
                                    RunTypeLook(RunCount) = 2
                                    'Don't run with a WR "Blocker"
                                    If .RB.Pos = 1 Then
                                        If Not glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).BB = GetPlayer Then RunValues(RunCount) = 0
                                    End If
                                    If .InjNew_Inj = True Then RunValues(RunCount) = 0
                                    RunTotals += RunValues(RunCount)
                                Else
                                    glGame(glGlobal.RTSGame).Play.RBRest = -1
                                End If
                            End If
                        End If
                    End With
                Next
                FullBack = 0
                For GetNo = 1 To RunCount
                    TempText = Format(RunValues(GetNo), "")
                    FullBack += RunValues(GetNo)
                    TempText = Format(FullBack, "")
                Next
                FullBack = 0
                HBVal = fRand(RunTotals, 0)
                HBVal = fRand(RunTotals, 0)
                For GetNo = 1 To RunCount
                    FullBack += RunValues(GetNo)
                    If HBVal <= FullBack Then
                        .Play.Player = PlayerPoss(GetNo)
                        ' At the goal line, the QB is always ThisPlay 10 and any back is 11.
                        If RunTypeLook(GetNo) = 1 Then
                            .Play.ThisPlay = 10
                        Else
                            .Play.ThisPlay = 11
                        End If
                        Exit For
                    End If
                Next GetNo
                'Mr Hill
                If .Teams(.Poss).MrHillOld > 0 Then
                    Call IRN("AI Get Runner - Mr Hill")
                    HBVal = fRand(100, 0)
                    If .Poss = 1 Then .Poss = 1
                    If HBVal <= 90 Then
                        .Play.Player = .QB(.Poss)
                        .Play.ThisPlay = 10 'Run GTG
                    End If
                End If
            End If
            ' Play.Player is not cleared on entry, so this fallback runs only if it was 0 and
            ' nothing above set it. It takes the first healthy back with Pos above 0, as ThisPlay
            ' 1, or 11 beyond the 97.
            If .Play.Player = 0 Then
                For GetNo = 1 To .Teams(.Poss).RBNos.Count - 1
                    GetPlayer = .Teams(.Poss).RBNos(GetNo)
                    With .Players(.Poss).Players(GetPlayer)
                        If .RB.Pos > 0 _
                            And .InjNew_Inj = False Then
                            glGame(glGlobal.RTSGame).Play.Player = GetPlayer
                            glGame(glGlobal.RTSGame).Play.ThisPlay = 1
                            If glGame(glGlobal.RTSGame).YardLine > 97 Then glGame(glGlobal.RTSGame).Play.ThisPlay = 11
                            Exit For
                        End If
                    End With
                Next
            End If
            ' A positive Resting value on the chosen carrier is flipped to its negative.
            If .Players(.Poss).Players(.Play.Player).Resting > 0 Then .Players(.Poss).Players(.Play.Player).Resting = -.Players(.Poss).Players(.Play.Player).Resting
            If .Players(.Poss).Players(.Play.Player).UID = 0 Then .Players(.Poss).Players(.Play.Player).UID = 0
            If .Players(.Poss).Players(.Play.Player).InjNew_Inj = True Then .Players(.Poss).Players(.Play.Player).InjNew_Inj = True
            If .Players(.Poss).Players(.Play.Player).InjTemp <> 0 Then .Players(.Poss).Players(.Play.Player).InjTemp = .Players(.Poss).Players(.Play.Player).InjTemp
        End With
    End Sub
End Module
