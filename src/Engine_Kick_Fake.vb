''' <summary>
''' Resolves a fake field goal: after the field-goal preamble and dice roll it turns the attempt
''' into a quarterback run, a pass to a tight end, an incompletion or an interception, all chosen
''' from the main die, and writes the outcome to both the live play state and the play-by-play
''' record. The receiver search depends on the play-by-play QB already being set for the fake, so
''' FakeFieldGoalNew assigns the QB before it calls fGetFakeTE. FinishPlay closes the two resolved
''' branches, while IncompletePass and Interception handle the rest.
''' </summary>
Module Engine_Kick_Fake
    ''' <summary>
    ''' Returns the record number of a healthy position-5 player on the offense, or of a position-6
    ''' player if no position-5 player qualifies, and returns 0 if neither is found.
    ''' </summary>
    Function fGetFakeTE() As Integer
        Dim tPlnr As Integer = 0

        With glGame(glGlobal.RTSGame)
            ' Walks from the end of the roster list down to index 1, so index 0 is never checked
            ' and the later entries win.
            For tCnt As Integer = .Teams(.Poss).RecNos.Count - 1 To 1 Step -1
                Dim aRecNo As Integer
                aRecNo = .Teams(.Poss).RecNos(tCnt)

                With .Players(.Poss).Players(aRecNo)
                    ' The play's QB is skipped, so the passer can't also be named as the receiver.
                    If .UID > 0 And .UID <> glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).QB Then
                        If .InjNew_Inj = False Then
                            If .Rec.Pos = 5 Then tPlnr = aRecNo : Exit For
                        End If
                    End If
                End With
            Next tCnt
            ' The second pass runs only when the first one found no position-5 player.
            If tPlnr = 0 Then
                For tCnt As Integer = .Teams(.Poss).RecNos.Count - 1 To 1 Step -1
                    Dim aRecNo As Integer
                    aRecNo = .Teams(.Poss).RecNos(tCnt)

                    With .Players(.Poss).Players(aRecNo)
                        If .UID > 0 And .UID <> glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).QB Then
                            If .InjNew_Inj = False Then
                                If .Rec.Pos = 6 Then tPlnr = aRecNo : Exit For
                            End If
                        End If
                    End With
                Next tCnt
            End If
        End With

        Return tPlnr
    End Function

    Public Sub FakeFieldGoalNew()

        With glGame(glGlobal.RTSGame)
            Dim KickDist As Integer
            Dim Adj As Integer

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FakeFG = True

            ' Turns the line of scrimmage into the distance the kick would have covered; for
            ' example, YardLine 70 with FGDist 17 gives 100 - 53 = 47.
            KickDist = 100 - (.YardLine - .FGDist)

            ShowDD()

            KickAdj(9)
            .Trick(.Poss) += 1

            ' Each negative adjustment among slots 1 to 3 adds two yards to the range, so the
            ' range can grow by up to 6.
            If .Play.KickAdj(1) < 0 Then Adj += 2
            If .Play.KickAdj(2) < 0 Then Adj += 2
            If .Play.KickAdj(3) < 0 Then Adj += 2

            Dim kRnge As Integer

            ' A kicker whose longest kick is below the minimum option is still given the minimum
            ' as his base range.
            If .Players(.Poss).Players(.Kick(.Poss)).K.LNG < glOptions.FGMin Then
                kRnge = glOptions.FGMin + .Play.KickAdj(0) + Adj
            Else
                kRnge = Format$(.Players(.Poss).Players(.Kick(.Poss)).K.LNG + .Play.KickAdj(0) + Adj)
            End If

            ' The commentary variant is chosen only for show here, since the kick itself is never
            ' attempted.
            If kRnge - KickDist < 2 Then
                ShowComm("Kick\FG", "Long", Format$(KickDist))
            ElseIf .YardLine > 95 Then
                ShowComm("Kick\FG", "Short", Format$(KickDist))
            Else
                ShowComm("Kick\FG", "Normal", Format$(KickDist))
            End If

            ShowRecord()

            glGlobal.RollDiceTitle = "Fake FG"
            RollDice()

            If glInternet.Connected = True Then IRN("Fake FG RKDice")

            ' A second digit is drawn and combined with Dice(2) below to make a percentile-style
            ' number.
            .Play.RKDice = CInt(fRand(10, 1) - 1)

            Dim kCh As Integer

            kCh = fGetFGRating(False, 0, True)
            Dim pCh As Integer
            ' pCh is the inverse of the field-goal rating, so a weaker kicker gives a larger
            ' chance that the fake die is shifted.
            pCh = 100 - kCh

            If glGA(glGlobal.RTSGame).Pts(0, .Poss) < glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) - 3 Then
                'losing by at least 4
                If glGA(glGlobal.RTSGame).Quarter = 4 Then

                    ' The boost grows as the clock runs down in the final quarter; with more than
                    ' 360 seconds left, nothing is added, and under 120 seconds the boost makes
                    ' pCh at least 100.
                    Select Case .Seconds
                        Case 300 To 360
                            pCh += 20
                        Case 240 To 299
                            pCh += 40
                        Case 180 To 239
                            pCh += 60
                        Case 120 To 179
                            pCh += 80
                        Case Is < 120
                            pCh += 100
                    End Select
                End If
            End If

            ' For example, Dice(2) = 3 and RKDice = 4 give kPoints = 35.
            Dim kPoints As Integer = (.Dice(2) * 10) + .Play.RKDice + 1
            Dim pDice As Integer = .Dice(1)

            ' A die of 1 to 50 is shifted into 51 to 100, which moves it into a worse band for the
            ' offense: for example, 23 becomes 73, turning a run into an incomplete pass.
            If .Dice(1) < 51 And kPoints <= pCh Then
                .Dice(1) += 50
            End If

            ' The asterisk in the dice label marks a roll that was shifted.
            If pDice <> .Dice(1) Then
                ShowDice("Fake FG *")
            Else
                ShowDice("Fake FG")
            End If

            Dim pPlyr As Integer
            With glGame(glGlobal.RTSGame)
                ' A third QB entry (index 2) is used as the fake's passer when one exists and is
                ' healthy; otherwise the team's current QB takes the snap.
                If .Teams(.Poss).QBNos.Count - 1 > 1 Then
                    pPlyr = .Teams(.Poss).QBNos(2)
                    With .Players(.Poss).Players(pPlyr)
                        If .InjNew_Inj = False Then
                            glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).QB = .UID
                            glGame(glGlobal.RTSGame).Play.OriginalQB = glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).QBNos(2)
                            glGame(glGlobal.RTSGame).Play.VeryOriginalQB = glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).QBNos(2)
                        Else
                            glGA(glGlobal.RTSGame).GAPBP(glGame(glGlobal.RTSGame).PBPNo).QB = glGame(glGlobal.RTSGame).Players(glGame(glGlobal.RTSGame).Poss).Players(glGame(glGlobal.RTSGame).QB(glGame(glGlobal.RTSGame).Poss)).UID
                            glGame(glGlobal.RTSGame).Play.OriginalQB = glGame(glGlobal.RTSGame).QB(glGame(glGlobal.RTSGame).Poss)
                            glGame(glGlobal.RTSGame).Play.VeryOriginalQB = glGame(glGlobal.RTSGame).QB(glGame(glGlobal.RTSGame).Poss)
                        End If
                    End With
                Else
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                    .Play.OriginalQB = .QB(.Poss)
                    .Play.VeryOriginalQB = .QB(.Poss)
                End If
            End With

            Select Case .Dice(1)
            Case 6 To 10, 21 To 30, 41 To 50, 76 To 85, 86 To 95
                'running play

                .Play.Player = .Play.OriginalQB
                .Play.PlayType = 15
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 36

                Select Case .Dice(1)
                Case 6 To 10
                    ' Gains by band: 6 to 10 gives 20 plus twice Dice(3), 21 to 30 gives 10 plus
                    ' Dice(3), and 41 to 50 gives 1 plus Dice(3).
                    .Play.ReturnYds = 20 + 2 * .Dice(3)
                Case 21 To 30
                    .Play.ReturnYds = 10 + 1 * .Dice(3)
                Case 41 To 50
                    .Play.ReturnYds = 1 + .Dice(3)
                Case 76 To 85, 86 To 95
                    ' The division produces a Double that is rounded back into the integer field;
                    ' for example, Dice(3) = 4 gives -3.
                    .Play.ReturnYds = -5 + .Dice(3) / 2
                End Select

                ' The clamps keep the ball between the goal lines: a loss past the offense's own
                ' goal stops at YardLine 0, which then scores as a safety.
                If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
                If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = -.YardLine

                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                .YardLine += .Play.ReturnYds
                If .YardLine >= 100 Then
                    .Play.TD = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                    .Play.RushTD = True
                ElseIf .YardLine < 1 Then
                    .Play.SAF = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                ElseIf pDice Mod 10 = 7 Then
                    .Play.OB = True
                    .Play.PlayOB = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                End If

                ShowComm("Kick\FakeKick", "FakeRun", "")
                CommFakeFG()

                FinishPlay()

            Case 1 To 5, 11 To 20, 31 To 40, 51 To 75, 96 To 100
                'passing play
                ShowComm("Kick\FakeKick", "FakePass", "")
                .Play.ThisPlay = 3
                ' If no tight end is found, this is record 0.
                .Play.Player = fGetFakeTE()
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID

                .Play.PassLength = 3

                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = 8
                .Play.PlayType = 3

                ' Only the unshifted pass bands 1 to 5, 11 to 20 and 31 to 40 reach a completion,
                ' since 51 to 75 and 96 to 100 all lie above 50.
                If .Dice(1) < 50 Then
                    'complete pass to TE

                    .Play.Complete = True

                    Select Case .Dice(1)
                    Case 1 To 5
                        .Play.ReturnYds = 40 + .Dice(3) * 4
                    Case 11 To 20
                        .Play.ReturnYds = 20 + .Dice(3) * 2
                    Case 31 To 40
                        .Play.ReturnYds = 1 + .Dice(3) * 1
                    End Select

                    ' A catch that would carry past 99 is cut to the yards needed to reach the
                    ' goal line, so the gain becomes a touchdown.
                    If .YardLine + .Play.ReturnYds > 99 Then .Play.ReturnYds = 100 - .YardLine
                    '(PASS CATCH for Catch Time)
                    GetPassCatch()
                    .YardLine = .YardLine + .Play.ReturnYds
                    If .YardLine >= 100 Then
                        .Play.TD = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                        .Play.PassTD = True
                    ' The receiver steps out on a die of 2 or 4, or one ending in 5, 7 or 9; a die
                    ' ending in 1 or 3 also sends him out, but only when the offense is in
                    ' hurry-up.
                    ElseIf .Dice(1) = 4 Or .Dice(1) = 2 Or .Dice(1) Mod 10 = 5 Or .Dice(1) Mod 10 = 7 Or .Dice(1) Mod 10 = 9 Then
                        .Play.OB = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                        .Play.PlayOB = True
                    ElseIf (.Dice(1) Mod 10 = 1 Or .Dice(1) Mod 10 = 3) And .Hurry(.Poss) = True Then
                        .Play.OB = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                        .Play.PlayOB = True
                    End If

                    GetTackle(False)

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 32
                    ' This overwrites the placeholder play number 8 set earlier with the value
                    ' carried on the current play.
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID

                    .Play.PlayType = 3

                    CommComplete()

                    FinishPlay()

                ' Dice 51 to 95 fall incomplete, and 96 to 100 are intercepted.
                ElseIf .Dice(1) < 96 Then
                    'incomplete pass to TE
                    IncompletePass()
                Else
                    'their interception
                    Interception(True)
                End If
            End Select
        End With

    End Sub


End Module
