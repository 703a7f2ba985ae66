''' <summary>
''' Resolves a fake punt for the current game. FakePuntNew rolls the dice and may shift the main die
''' by ±50 depending on the defense's return setting. It then sorts the result into a run by the
''' punter or a back, or into a complete, incomplete or intercepted pass, and writes yardage, score
''' and out-of-bounds flags to both the game play and the play-by-play record. fGetFakeRB picks the
''' ball carrier or receiver, skipping the player already stored as the play-by-play QB. For that
''' reason every branch records the QB before calling it.
''' </summary>
Module Engine_Punt_Fake
    Public Sub FakePuntNew()
        Dim PuntDist As Integer
        Dim OrigDD As Integer
        With glGame(glGlobal.RTSGame)
            ' When the defending team is AI-run, AIPRDecision sets Play.PuntReturn first, and the
            ' play-by-play defense code is that value plus 13.
            If .Teams(1 - .Poss).AIDef Then
                AIPRDecision()
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Defense = .Play.PuntReturn + 13
            End If
            .Play.PlayType = 13
            ShowDD()
            ShowComm("Punt\Punt", "Punt", "", False, False)
            PuntDefenseComm()
            glGlobal.RollDiceTitle = "Fake Punt"
            RollDice()
            .Trick(.Poss) += 1
            IRN("Fake Punt RKDice")
            .Play.RKDice = Int(fRand(10, 1) - 1)
            PuntDist = .Dice(2) * 10 + .Play.RKDice + 1
            ' OrigDD keeps the main die before any ±50 shift below; the run branch's out-of-bounds
            ' test reads its units digit.
            OrigDD = .Dice(1)
            ShowDice("Fake Punt", False)
            ' A return setting of 3 with a roll of 50 or less can add 50 when DiceH is at most
            ' PR_Fake_50. For example, 25, a 10+2*Dice(3) gain, becomes 75, which falls in the
            ' pass bucket and ends as an incomplete pass.
            If .Play.PuntReturn = 3 And .Dice(1) < 51 Then
                glGlobal.RollDiceTitle = "Fake+50"
                RollDiceH()
                If .DiceH <= glOptions.PR_Fake_50 Then
                    ShowDice("Fake+50*", True)
                    .Dice(1) = .Dice(1) + 50
                Else
                    ShowDice("Fake+50", True)
                End If
            End If
            ' A return setting of 1 with a roll above 50 loses 50 when DiceH is at most 50. For
            ' example, 80, a short back run, becomes 30, a 10+2*Dice(3) gain.
            If .Play.PuntReturn = 1 And .Dice(1) > 50 Then
                glGlobal.RollDiceTitle = "Fake-50"
                RollDiceH()
                If .DiceH <= 50 Then
                    ShowDice("Fake-50*", True)
                    .Dice(1) = .Dice(1) - 50
                Else
                    ShowDice("Fake-50", True)
                End If
            End If
            .Play.Player = .Punt(.Poss)
            ' Rolls of 6-10, 21-30, 41-50 and 76-95 end in a run by the punter or a back; every
            ' other value from 1 to 100 goes to the pass branch.
            Select Case .Dice(1)
                Case 6 To 10, 21 To 30, 41 To 50, 76 To 85, 86 To 95
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.Play.Player).UID
                    .Play.OriginalQB = .Play.Player
                    .Play.VeryOriginalQB = .Play.Player
                    Select Case .Dice(1)
                        ' Below 51, a coin flip picks between a back and the punter as carrier,
                        ' but the yardage depends only on the roll band. For example, a roll of 8
                        ' with Dice(3)=5 gains 45.
                        Case Is < 51 'pass
                            IRN("FakePunt<51")
                            If fRand(2, 1) = 1 Then
                                .Play.Player = fGetFakeRB()
                                If .Players(.Poss).Players(.Play.Player).UID = 0 Then
                                    .Players(.Poss).Players(.Play.Player).UID = 0
                                End If
                                .Play.PlayType = 17
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 30
                            Else
                                .Play.Player = .Punt(.Poss)
                                .Play.PlayType = 13
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Punt(.Poss)).UID
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 10
                            End If
                            Select Case .Dice(1)
                                Case 6 To 10
                                    .Play.ReturnYds = 30 + 3 * .Dice(3)
                                Case 21 To 30
                                    .Play.ReturnYds = 10 + 2 * .Dice(3)
                                Case 41 To 50
                                    .Play.ReturnYds = 1 + .Dice(3)
                            End Select
                        Case 76 To 85
                            .Play.Player = fGetFakeRB()
                            If .Players(.Poss).Players(.Play.Player).UID = 0 Then
                                .Players(.Poss).Players(.Play.Player).UID = 0
                            End If
                            .Play.PlayType = 17
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 30
                            ' Dice(3)/2 is floating-point division, and the result is rounded when
                            ' stored as an integer. With Dice(3)=3, -3.5 rounds to even and gives
                            ' -4.
                            .Play.ReturnYds = -5 + .Dice(3) / 2
                        Case 86 To 95
                            .Play.Player = .Punt(.Poss)
                            .Play.PlayType = 13
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Punt(.Poss)).UID
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 10
                            .Play.ReturnYds = -9 + .Dice(3)
                    End Select
                    ' Gains are capped at the goal line. Losses that would reach or pass the own
                    ' goal line are set to exactly -YardLine, so the ball lands on 0 and scores a
                    ' safety just below. For example, from the 5, a loss of 8 becomes a loss of 5.
                    If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
                    If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = 0 - .YardLine
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                    .YardLine = .YardLine + .Play.ReturnYds
                    If .YardLine >= 100 Then
                        .Play.TD = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                        .Play.RushTD = True
                    ElseIf .YardLine < 1 Then
                        .Play.SAF = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                    ElseIf OrigDD Mod 10 = 7 Then
                        .Play.OB = True
                        .Play.PlayOB = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                    End If
                    ' A back's carry uses the run commentary with a tackle lookup, while the
                    ' punter's carry has its own commentary.
                    If .Play.PlayType = 17 Then
                        GetTackle(False)
                        ShowComm("Punt\FakePunt", "FakeRunRB", "", False, False)
                        CommRun(False, False, False)
                    Else
                        ShowComm("Punt\FakePunt", "FakeRun", "", False, False)
                        CommFakePunt(False)
                    End If
                    FinishPlay(False)
                ' The punter is recorded as QB here before fGetFakeRB runs, so the receiver chosen
                ' is never the passer.
                Case 1 To 5, 11 To 20, 31 To 40, 51 To 75, 96 To 100  'complete pass
                    ShowComm("Punt\FakePunt", "FakePass", "", False, False)
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.Play.Player).UID
                    .Play.OriginalQB = .Play.Player
                    .Play.VeryOriginalQB = .Play.Player
                    .Play.ThisPlay = 4
                    .Play.Player = fGetFakeRB()
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    .Play.PassLength = 3
                    'Collect output for internet
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = 8 'Numbers.Pass1Sack2Hold3Spike4QBMiss5Run6Punt7Kickoff8FakePunt9Fumble
                    ' A roll of 50 belongs to the run bucket, so completions here come only from
                    ' 1-5, 11-20 and 31-40. Rolls of 51-75 and any shifted value up to 95 are
                    ' incomplete, and 96-100 are intercepted.
                    If .Dice(1) < 50 Then
                        .Play.PlayType = 3
                        .Play.Complete = True
                        Select Case .Dice(1)
                            Case 1 To 5
                                .Play.ReturnYds = 40 + .Dice(3) * 4
                            Case 11 To 20
                                .Play.ReturnYds = 20 + .Dice(3) * 2
                            Case 31 To 40
                                .Play.ReturnYds = 1 + .Dice(3)
                        End Select
                        ' A gain that would go past the 99 is cut to reach exactly 100, so the
                        ' following test scores the touchdown.
                        If .YardLine + .Play.ReturnYds > 99 Then .Play.ReturnYds = 100 - .YardLine
                        ' GetPassCatch runs while YardLine still holds the line of scrimmage; the
                        ' line moves only afterwards.
                        GetPassCatch()
                        .YardLine = .YardLine + .Play.ReturnYds
                        If .YardLine >= 100 Then
                            .Play.TD = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                            .Play.PassTD = True
                        ' A non-scoring completion stops the clock out of bounds on 2, 4 or any
                        ' roll ending in 5, 7 or 9. Rolls ending in 1 or 3 go out of bounds only
                        ' when the offense is in hurry mode.
                        ElseIf .Dice(1) = 4 Or .Dice(1) = 2 Or .Dice(1) Mod 10 = 5 Or .Dice(1) Mod 10 = 7 Or .Dice(1) Mod 10 = 9 Then
                            .Play.OB = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                            .Play.PlayOB = True
                        ElseIf (.Dice(1) Mod 10 = 1 Or .Dice(1) Mod 10 = 3) And .Hurry(.Poss) Then
                            .Play.OB = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                            .Play.PlayOB = True
                        End If
                        GetTackle(False)
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 28
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID

                        .Play.PlayType = 3
                        CommComplete(False)
                        FinishPlay(False)
                    ElseIf .Dice(1) < 96 Then
                        IncompletePass(False)
                    Else
                        Interception(True)
                    End If
            End Select
        End With
    End Sub
    ''' <summary>
    ''' Returns a slot number from the offense's RBNos list. The list is scanned from index 1, and a
    ''' back counts only if their UID is positive, differs from the play-by-play QB and they are not
    ''' injured. With fewer than three such backs, the last one found is returned, or 0 if none
    ''' qualify. Otherwise a second scan returns the RBN-th qualifying back.
    ''' </summary>
    Public Function fGetFakeRB() As Integer
        Dim Player As Integer = 0
        Dim a As Integer
        Dim RBCount As Integer
        Dim RBNo As Integer
        Dim RBN As Integer
        With glGame(glGlobal.RTSGame)
            For a = 1 To .Teams(.Poss).RBNos.Count - 1
                With .Players(.Poss).Players(.Teams(.Poss).RBNos(a))
                    If .UID <> glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).QB And .UID > 0 Then
                        If Not .InjNew_Inj Then
                            RBCount += 1
                            RBNo = glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).RBNos(a)
                        End If
                    End If
                End With
            Next
            If RBCount < 3 Then
                Player = RBNo
            Else
                IRN("Fake RB")
                ' RBN is 2 plus fRand(RBCount - 2, 1), so the first qualifying back is never drawn
                ' here. For example, with four qualifying backs and a draw of 1, the third is
                ' returned.
                RBN = 2 + fRand(RBCount - 2, 1)
                ' The counter restarts, and the second scan applies the same filter as the first
                ' so the positions match.
                RBCount = 0
                For a = 1 To .Teams(.Poss).RBNos.Count - 1
                    With .Players(.Poss).Players(.Teams(.Poss).RBNos(a))
                        If .UID <> glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).QB And .UID > 0 Then
                            If Not .InjNew_Inj Then
                                RBCount += 1
                                If RBCount = RBN Then
                                    Player = glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).RBNos(a)
                                    Exit For
                                End If
                            End If
                        End If
                    End With
                Next
            End If
        End With
        ' Player stays 0 only when no back qualifies.
        Return Player
    End Function
End Module
