''' <summary>
''' Resolves a single "UP-Pass" dice roll for the current game by reading and writing the shared
''' game record glGame(glGlobal.RTSGame) and its play-by-play entry
''' glGA(glGlobal.RTSGame).GAPBP(.PBPNo). fUPPass rolls the dice and records the roll. It then
''' branches on .Dice(1) across bands from 1 to 100, each of which sets yardage, scoring, penalty or
''' injury flags and usually hands off to FinishPlay, IncompletePass, an interception routine or a
''' raised flag. GetUPOL serves the 6 to 10 band by drawing an eligible offensive player at random,
''' weighted by starter status and injury rating, into .Play.Player. The Boolean result is True when
''' the band produced its own outcome and False when it left the play untouched or found no player
''' to credit.
''' </summary>
Module UP_Pass
    Public Function fUPPass() As Boolean
        Dim Temp As Boolean, i As Integer, int As Integer, Temp2 As Boolean, TempLength As Integer
        Dim Temp3 As Boolean, S As String = ""

        ' Temp is the function's result. It starts False, and each band that produces its own
        ' outcome sets it True, so bands that only check for an injury, or do nothing, return
        ' False.
        Temp = False
        With glGame(glGlobal.RTSGame)
            ' S is a suffix for the throw commentary keys. It is "O" for an outside pass, or "I"
            ' when sHurry is set for the team in possession and the pass is not outside, and it
            ' stays empty otherwise. For example, with PassLength 2 on an outside pass the key
            ' becomes "ThrowMLO".
            If .Play.PassOutside Then S = "O"
            If .sHurry(.Poss) And Not .Play.PassOutside Then S = "I"

            glGlobal.RollDiceTitle = "UP-Pass"
            ' RollDice fills .Dice, which everything below reads: Dice(1) picks the band, and
            ' Dice(2) and Dice(3) scale yardage and decide coin-flip style branches.
            RollDice()
            Temp2 = True

            ShowDice("UP-Pass", False)

            ' The UP flag and the band roll are written before branching, so every outcome,
            ' including those that return False, keeps the roll in the play-by-play entry.
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = True
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UPNO = .Dice(1)
            ' A Dice(1) value outside 1 to 100 matches no band and falls through with Temp still
            ' False.
            Select Case .Dice(1)
                Case 1 To 5
                    Temp = True
                    .UP = 100
                    'INTERCEPTION
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False
                    ' Both branches store the same player UID. Only the RBPass flag depends on
                    ' ThisPlay being 4, and the same pattern repeats in later bands.
                    If .Play.ThisPlay = 4 Then
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    Else
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    End If
                    ' InterceptionDL carries out the rest of this outcome; this band does not call
                    ' FinishPlay itself.
                    InterceptionDL()
                Case 6 To 10
                    ' Band 6 to 10: the pass is announced and then credited to an offensive player
                    ' chosen by GetUPOL, for a short gain or loss.
                    ShowComm("Snap\Snap", "Pass", "", False, False)
                    ' PassLength 1 to 5 picks the throw commentary key. Length 5 is further split
                    ' by PlayNumber: 4 gives "ThrowSC" with no suffix, 5 gives "ThrowSRB" plus S,
                    ' and any other value gives "ThrowS" plus S. Any other PassLength shows no
                    ' throw line.
                    Select Case .Play.PassLength
                        Case 1
                            ShowComm("Pass\Throw", "ThrowL" & S, "", False, False)
                        Case 2
                            ShowComm("Pass\Throw", "ThrowML" & S, "", False, False)
                        Case 3
                            ShowComm("Pass\Throw", "ThrowM" & S, "", False, False)
                        Case 4
                            ShowComm("Pass\Throw", "ThrowMS" & S, "", False, False)
                        Case 5
                            If .Play.PlayNumber = 4 Then
                                ShowComm("Pass\Throw", "ThrowSC", "", False, False)
                            ElseIf .Play.PlayNumber = 5 Then
                                ShowComm("Pass\Throw", "ThrowSRB" & S, "", False, False)
                            Else
                                ShowComm("Pass\Throw", "ThrowS" & S, "", False, False)
                            End If
                    End Select

                    ' GetUPOL leaves .Play.Player at 0 when no eligible player exists, which the
                    ' next test relies on.
                    GetUPOL()

                    ' With no player to credit, control jumps straight to the shared return, so
                    ' the function returns False after the throw commentary has already been
                    ' shown.
                    If .Play.Player = 0 Then
                        Temp = False
                        GoTo TenthLine
                    End If

                    Temp = True

                    ' The catcher's first and last names are trimmed and joined with one space to
                    ' fill the commentary.
                    ShowComm("UP\Complete", "OLCatch", Trim(.Players(.Poss).Players(.Play.Player).cName) & " " & Trim(.Players(.Poss).Players(.Play.Player).sName), False, False)

                    'CATCH
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OLPass = True
                    ' The gain is Dice(3) minus 5; for example, Dice(3) of 2 gives a 3-yard loss.
                    ' PassCatch mirrors the raw value before SetPassCatch runs.
                    .Play.ReturnYds = -5 + .Dice(3)
                    .PassCatch = .Play.ReturnYds
                    SetPassCatch()
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                    .Play.Complete = True
                    .Play.ThisPlay = 16
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 24
                    ' These two lines clamp the yardage so the yard line ends between 0 and 100.
                    ' For example, at YardLine 3 a 4-yard loss gives -1, which is below 1, so
                    ' ReturnYds becomes -3 and YardLine becomes 0, which is scored as a safety
                    ' below.
                    If .YardLine + .Play.ReturnYds > 99 Then .Play.ReturnYds = 100 - .YardLine
                    If .YardLine + .Play.ReturnYds < 1 Then .Play.ReturnYds = 0 - .YardLine
                    .YardLine = .YardLine + .Play.ReturnYds
                    ' Reaching 100 counts as Good rather than a touchdown when .Play.NeedXP is
                    ' set. A yard line below 1 sets the safety flags instead.
                    If .YardLine >= 100 Then
                        If .Play.NeedXP Then
                            .Play.Good = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                        Else
                            .Play.PassTD = True
                            .Play.TD = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                        End If
                    ElseIf .YardLine < 1 Then
                        .Play.SAF = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                    End If
                    ' PlayType is set, and the yard line is already final, before GetTackle runs,
                    ' and the safety commentary choice after it depends on the flags set above.
                    .Play.PlayType = 3
                    GetTackle(False)
                    If .Play.SAF Then
                        ShowComm("UP\Complete", "OLCatchYdsSAF", "", False, False)
                    Else
                        ShowComm("UP\Complete", "OLCatchYds", "", False, False)
                    End If
                    ' Touchdown commentary runs only when the pass-touchdown flag was set above.
                    ' FinishPlay then closes the play.
                    If .Play.PassTD Then Comm_Touchdown(-1, False)
                    FinishPlay(False)
                ' Band 11 to 25: the throw is announced, and the result depends first on field
                ' position and then on PassLength.
                Case 11 To 25
                    Temp = True
                    ShowComm("Snap\Snap", "Pass", "", False, False)
                    Select Case .Play.PassLength
                        Case 1
                            ShowComm("Pass\Throw", "ThrowL" & S, "", False, False)
                        Case 2
                            ShowComm("Pass\Throw", "ThrowML" & S, "", False, False)
                        Case 3
                            ShowComm("Pass\Throw", "ThrowM" & S, "", False, False)
                        Case 4
                            ShowComm("Pass\Throw", "ThrowMS" & S, "", False, False)
                        Case 5
                            If .Play.PlayNumber = 4 Then
                                ShowComm("Pass\Throw", "ThrowSC", "", False, False)
                            ElseIf .Play.PlayNumber = 5 Then
                                ShowComm("Pass\Throw", "ThrowSRB" & S, "", False, False)
                            Else
                                ShowComm("Pass\Throw", "ThrowS" & S, "", False, False)
                            End If
                    End Select

                    'IF SNAP IS INSIDE 5, THEN TFL
                    If .YardLine <= 5 Then
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                        .Play.PenTeam = .Poss
                        .Play.PenNo = 4
                        .Play.FlagDown = True
                        .Play.HoldSaf = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False
                        If .Play.ThisPlay = 4 Then
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                        Else
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                        End If
                    Else

                        ' PassLength 1 or 2 gives an incomplete pass with possible roughness, 3 or
                        ' 4 a tipped pass that is caught, and 5 a fumbled handoff. Any other
                        ' length does nothing more, although Temp is already True.
                        Select Case .Play.PassLength
                            Case 1, 2
                                IncompletePassUP(False)
                                ' fTOInj gates a possible injury after the incompletion. ThisPlay
                                ' 3 routes to WRInjury, and every other value routes to RBInjury.
                                If fTOInj() Then
                                    If .Play.ThisPlay = 3 Then
                                        WRInjury(True)
                                    Else
                                        RBInjury(True)
                                    End If
                                End If

                                'HOLD
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False
                                If .Play.ThisPlay = 4 Then
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = True
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                                Else
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                                End If

                                ' The labelled IRN call comes just before the FRand draw on the
                                ' next line, as it does before the draw in the fumbled-handoff
                                ' branch and in GetUPOL.
                                IRN("UP Injury Roughness")
                                ' On one of FRand(2, 1)'s outcomes the defence (1 - .Poss) is
                                ' flagged with PenNo 15. This never happens when both the college
                                ' option and overtime are set.
                                If FRand(2, 1) = 1 And Not (glUserOpt.College And glGA(glGlobal.RTSGame).OT) Then
                                    .Play.NoPens = .Play.NoPens + 1
                                    .Play.PenTeam = 1 - .Poss
                                    .Play.PenNo = 15
                                    .Play.FlagDown = True
                                End If

                                ' A flagged play skips FinishPlay here. An unflagged one is
                                ' finished as a plain incompletion.
                                If Not .Play.FlagDown Then FinishPlay(False)
                            Case 3, 4
                                Temp3 = False

                                ' FindReceiverUP chooses .Play.Player before the gain is read from
                                ' that player's LGR. The gain is LGR times 10 plus Dice(3); for
                                ' example, LGR 2 and Dice(3) 4 give 24. It is capped at 100 minus
                                ' the yard line.
                                FindReceiverUP()
                                .Play.ReturnYds = (.Players(.Poss).Players(.Play.Player).Rec.LGR * 10) + .Dice(3)
                                If .YardLine + .Play.ReturnYds > 99 Then .Play.ReturnYds = 100 - .YardLine
                                .Play.Complete = True
                                GetPassCatch()
                                ShowComm("UP\Tipped", "Tipped", "", False, False)

                                .YardLine = .YardLine + .Play.ReturnYds
                                If .YardLine >= 100 Then
                                    .Play.TD = True
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                                    .Play.PassTD = True
                                ' The out-of-bounds test reads Dice(1), so within this band 15,
                                ' 17, 19 and 25 always go out of bounds. 11, 13, 21 and 23 go out
                                ' of bounds only when .Hurry is set for the team in possession,
                                ' and a touchdown takes priority over both.
                                ElseIf .Dice(1) = 4 Or .Dice(1) = 2 Or .Dice(1) Mod 10 = 5 Or .Dice(1) Mod 10 = 7 Or .Dice(1) Mod 10 = 9 Then
                                    .Play.OB = True
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                                    .Play.PlayOB = True
                                ElseIf (.Dice(1) Mod 10 = 1 Or .Dice(1) Mod 10 = 3) And .Hurry(.Poss) Then
                                    .Play.OB = True
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                                    .Play.PlayOB = True
                                End If
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 2
                                .Play.PlayType = 3
                                ' Tipped is set before GetTackle and the tipped-catch commentary,
                                ' which both follow it.
                                .Play.Tipped = True

                                GetTackle(False)

                                ShowComm("UP\Tipped", "TippedCaught", "", False, False)
                                CommComplete(False)

                                'CATCH
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False
                                If .Play.ThisPlay = 4 Then
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = True
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                                Else
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                                End If

                                FinishPlay(False)
                            ' Fumbled handoff: the quarterback is charged with a loss of 6 minus
                            ' FRand(2, 1), which is a 5-yard loss if FRand returns 1 and a 4-yard
                            ' loss if it returns 2. The ball is then left live through FumbleIt.
                            Case 5
                                'HOLD/FH
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                                IRN("UP Fumbled Hand off")
                                .Play.ReturnYds = -6 + FRand(2, 1)
                                ShowComm("Incomplete\Inc-QB", "S", "", False, False)
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbledHandOff = True
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                                ' .Play.Player is switched to the quarterback so that the fumble
                                ' routine and the records below all point at the passer rather
                                ' than the intended receiver.
                                .Play.Player = .QB(.Poss)
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.QB(.Poss)).UID
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.QB(.Poss)).UID
                                ' FumbleYdsByOrig keeps the raw loss before the clamps below
                                ' adjust it. For example, from YardLine 3 a 5-yard loss is stored
                                ' as -5, while ReturnYds becomes -3 and the play ends at 0 as a
                                ' safety.
                                .Play.FumbleYdsByOrig = .Play.ReturnYds
                                If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
                                If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = 0 - .YardLine

                                .YardLine = .YardLine + .Play.ReturnYds
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds

                                If .YardLine >= 100 Then
                                    If .Play.NeedXP Then
                                        .Play.Good = True
                                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                                    Else
                                        .Play.TD = True
                                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                                        .Play.RushTD = True
                                    End If
                                ElseIf .YardLine < 1 Then
                                    .Play.SAF = True
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                                End If

                                ShowComm("UP\LiveBall", "LiveBall", "", False, False)
                                ' NoShowFumble is set just before FumbleIt, after the LiveBall
                                ' commentary has already been shown.
                                .Play.NoShowFumble = True
                                FumbleIt(False, False, True, True, False, False, False)

                                'FUMBLE
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 17
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                                .Play.PlayType = 10

                                FinishPlay(False)
                        End Select
                    End If
                Case 26 To 40
                    ' Band 26 to 40 only checks for a quarterback injury and returns False. The
                    ' injury needs the quarterback to be injurable, at least one timeout left and
                    ' fTOInj to succeed, and it is ruled out after the third quarter with under
                    ' 120 seconds left; for example, 90 seconds into the last two minutes of the
                    ' fourth quarter blocks it.
                    If fCanIBeInjured(.QB(.Poss), .Poss) Then
                        If Not (glGA(glGlobal.RTSGame).Quarter > 3 And .Seconds < 120) And .TimeOuts(.Poss) > 0 And fTOInj() Then
                            .Play.QBInj = 1
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 1
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryNumber = .Players(.Poss).Players(.QB(.Poss)).UID
                        End If
                    End If
                Case 41 To 55
                    ' Band 41 to 55 depends on the defence. DDefense 1, 2, 12, 13 or 14 forces an
                    ' audible and a defensive flag, 8, 9 or 10 run the same quarterback injury
                    ' check as the previous band, and any other value does nothing, so it returns
                    ' False.
                    Select Case .Defense.DDefense
                        Case 1, 2, 12, 13, 14
                            Temp = True
                            .Play.Audible = True
                            ShowComm("UP\Audible", "Audible", "", False, False)

                            ShowComm("Snap\Snap", "Pass", "", False, False)
                            'CHANGE PLAY
                            Select Case .YardLine
                                Case Is > 90
                                    .Play.PassLength = 4
                                    .Play.PlayNumber = 7
                                Case Is > 80
                                    .Play.PassLength = 3
                                    .Play.PlayNumber = 8
                                Case Is > 70
                                    .Play.PassLength = 2
                                    .Play.PlayNumber = 9
                                Case Else
                                    .Play.PassLength = 1
                                    .Play.PlayNumber = 10
                            End Select
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber

                            ' The receiver is chosen after the pass length is reset, so the new
                            ' length applies to the choice.
                            FindReceiverUP()

                            'INCOMPLETE PASS
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                            If .Play.ThisPlay = 4 Then
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = True
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                            Else
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                            End If

                            ' The defence is flagged with PenNo 5 unless the college option and
                            ' overtime are both set. IncompletePass then ends the play either way.
                            If Not (glUserOpt.College And glGA(glGlobal.RTSGame).OT) Then
                                .Play.NoPens = .Play.NoPens + 1
                                .Play.PenTeam = 1 - .Poss
                                .Play.PenNo = 5
                                .Play.FlagDown = True
                            End If

                            IncompletePass(False)

                        Case 8, 9, 10
                            If fCanIBeInjured(.QB(.Poss), .Poss) Then
                                If Not (glGA(glGlobal.RTSGame).Quarter > 3 And .Seconds < 120) And .TimeOuts(.Poss) > 0 And fTOInj() Then
                                    .Play.QBInj = 1
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 1
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryNumber = .Players(.Poss).Players(.QB(.Poss)).UID
                                End If
                            End If
                    End Select

                ' Band 56 to 70 is a completion. The gain is 30 plus Dice(3) for length 1, 20 plus
                ' Dice(3) for length 2, and 10 plus Dice(3) for any other length, capped at the
                ' goal line. For example, length 2 with Dice(3) 5 at YardLine 85 gives 25, which
                ' is capped to 15 and scores a touchdown.
                Case 56 To 70
                    Temp = True
                    ShowComm("Snap\Snap", "Pass", "", False, False)

                    .Play.Complete = True
                    If .Play.PassLength = 1 Then
                        .Play.ReturnYds = 30 + .Dice(3)
                    ElseIf .Play.PassLength = 2 Then
                        .Play.ReturnYds = 20 + .Dice(3)
                    Else
                        .Play.ReturnYds = 10 + .Dice(3)
                    End If
                    If .YardLine + .Play.ReturnYds > 99 Then .Play.ReturnYds = 100 - .YardLine

                    GetPassCatch()

                    .YardLine = .YardLine + .Play.ReturnYds
                    If .YardLine >= 100 Then
                        .Play.TD = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                        .Play.PassTD = True
                    ' The same out-of-bounds rule as the tipped catch applies, but here 65, 67 and
                    ' 69 always go out of bounds, while 61 and 63 go out only in a hurry
                    ' situation.
                    ElseIf .Dice(1) = 4 Or .Dice(1) = 2 Or .Dice(1) Mod 10 = 5 Or .Dice(1) Mod 10 = 7 Or .Dice(1) Mod 10 = 9 Then
                        .Play.OB = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                        .Play.PlayOB = True
                    ElseIf (.Dice(1) Mod 10 = 1 Or .Dice(1) Mod 10 = 3) And .Hurry(.Poss) Then
                        .Play.OB = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                        .Play.PlayOB = True
                    End If

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 2
                    .Play.PlayType = 3

                    GetTackle(False)
                    CommComplete(False)

                    ' A possible injury to the catcher is checked after the catch commentary.
                    ' ThisPlay 3 means a wide receiver and anything else a running back.
                    If fTOInj() Then
                        If .Play.ThisPlay = 3 Then
                            WRInjury(True)
                        Else
                            RBInjury(True)
                        End If
                    End If

                    'CATCH
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False
                    If .Play.ThisPlay = 4 Then
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    Else
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    End If

                    FinishPlay(False)
                ' Band 71 to 80 uses the same completion yardage but has no out-of-bounds test.
                ' Short of the goal line, it may add a lateral to a teammate.
                Case 71 To 80
                    Temp = True
                    ShowComm("Snap\Snap", "Pass", "", False, False)

                    .Play.Complete = True
                    If .Play.PassLength = 1 Then
                        .Play.ReturnYds = 30 + .Dice(3)
                    ElseIf .Play.PassLength = 2 Then
                        .Play.ReturnYds = 20 + .Dice(3)
                    Else
                        .Play.ReturnYds = 10 + .Dice(3)
                    End If
                    If .YardLine + .Play.ReturnYds > 99 Then .Play.ReturnYds = 100 - .YardLine

                    GetPassCatch()

                    .YardLine = .YardLine + .Play.ReturnYds
                    If .YardLine >= 100 Then
                        .Play.TD = True
                        .Play.PassTD = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                    End If

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 2
                    .Play.PlayType = 3

                    'CATCH
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False
                    If .Play.ThisPlay = 4 Then
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    Else
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    End If

                    ' Short of the goal line, the wide-receiver slots 1 to Formation(.Poss, 3) are
                    ' scanned for the first lateral target. A target must be in a filled slot,
                    ' uninjured, have a positive UID, not be the catcher (unless ThisPlay is 4),
                    ' not share the quarterback's UID, have Rec.Pos 6 and have PRR above 0.
                    If .YardLine < 100 Then
                        For i = 1 To .Formation(.Poss, 3)
                            If .WR(.Poss, i) <> 0 And Not .Players(.Poss).Players(.WR(.Poss, i)).InjNew_Inj And .Players(.Poss).Players(.WR(.Poss, i)).UID > 0 And (Not .WR(.Poss, i) = .Play.Player Or .Play.ThisPlay = 4) Then
                                If .Players(.Poss).Players(.WR(.Poss, i)).UID <> .Players(.Poss).Players(.QB(.Poss)).UID Then
                                    'LATERAL AVAILABLE
                                    If .Players(.Poss).Players(.WR(.Poss, i)).Rec.Pos = 6 Then
                                        If .Players(.Poss).Players(.WR(.Poss, i)).Rec.PRR > 0 Then
                                            .Play.LateralPlayer = .WR(.Poss, i)
                                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralWR = .Players(.Poss).Players(.WR(.Poss, i)).UID
                                            Exit For
                                        End If
                                    End If

                                End If
                            End If
                        Next

                        ' A recorded LateralWR UID means a target was found. Otherwise the play
                        ' ends as an ordinary completion.
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralWR > 0 Then
                            GetTackle(False)

                            'DO COMMENTARY THEN ROLL FUMBLE
                            CommLateral(Trim(.Players(.Poss).Players(.Play.LateralPlayer).cName) & " " & Trim(.Players(.Poss).Players(.Play.LateralPlayer).sName))

                            ' An odd Dice(2) from the first roll turns the lateral into a fumble
                            ' charged to the catcher. An even value rolls again and gains Dice(3)
                            ' plus six times Dice(2) from the new roll; for example, 3 plus 2
                            ' times 6 gives 15, capped at 100 minus the yard line.
                            If .Dice(2) Mod 2 = 1 Then
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.Player).UID
                                FumbleIt(False, False, True, False, False, False, False)
                            Else
                                glGlobal.RollDiceTitle = "UP-Pass Lateral"
                                RollDice()
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds = .Dice(3) + (.Dice(2) * 6)
                                If .YardLine + glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds > 99 Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds = 100 - .YardLine
                                .Play.LateralYds = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds
                                .YardLine = .YardLine + glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds
                                If .YardLine >= 100 Then
                                    .Play.PassTD = True
                                    .Play.TD = True
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                                End If
                                GetTackle(False)
                                CommLateralYards()
                            End If
                        Else
                            GetTackle(False)
                            CommComplete(False)
                        End If
                    Else
                        GetTackle(False)
                        CommComplete(False)
                    End If
                    FinishPlay(False)
                ' Band 81 to 85: the quarterback catches his own pass for a loss of Dice(3), with
                ' the same clamp and the same touchdown, Good and safety checks as the lineman
                ' catch.
                Case 81 To 85
                    Temp = True
                    ShowComm("Snap\Snap", "Pass", "", False, False)
                    Select Case .Play.PassLength
                        Case 1
                            ShowComm("Pass\Throw", "ThrowL" & S, "", False, False)
                        Case 2
                            ShowComm("Pass\Throw", "ThrowML" & S, "", False, False)
                        Case 3
                            ShowComm("Pass\Throw", "ThrowM" & S, "", False, False)
                        Case 4
                            ShowComm("Pass\Throw", "ThrowMS" & S, "", False, False)
                        Case 5
                            If .Play.PlayNumber = 4 Then
                                ShowComm("Pass\Throw", "ThrowSC", "", False, False)
                            ElseIf .Play.PlayNumber = 5 Then
                                ShowComm("Pass\Throw", "ThrowSRB" & S, "", False, False)
                            Else
                                ShowComm("Pass\Throw", "ThrowS" & S, "", False, False)
                            End If
                    End Select

                    ShowComm("UP\Complete", "QBCatch", "", False, False)

                    'QB CATCH OWN PASS
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.QB(.Poss)).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber

                    ' .Play.Player is pointed at the quarterback so GetTackle and the catch
                    ' commentary refer to him.
                    .Play.Player = .QB(.Poss)
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QBPass = True

                    .Play.ReturnYds = 0 - .Dice(3)
                    .Play.Complete = True
                    .Play.ThisPlay = 14
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 23
                    ' Since the yardage is never positive here, only the lower clamp can change
                    ' it. For example, at YardLine 2 a loss of 4 becomes 2, and the play ends at 0
                    ' as a safety.
                    If .YardLine + .Play.ReturnYds > 99 Then .Play.ReturnYds = 100 - .YardLine
                    If .YardLine + .Play.ReturnYds < 1 Then .Play.ReturnYds = 0 - .YardLine
                    .YardLine = .YardLine + .Play.ReturnYds

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds

                    If .YardLine >= 100 Then
                        If .Play.NeedXP Then
                            .Play.Good = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                        Else
                            .Play.PassTD = True
                            .Play.TD = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                        End If
                    ElseIf .YardLine < 1 Then
                        .Play.SAF = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                    End If

                    .Play.PlayType = 3

                    GetTackle(False)

                    If .Play.SAF Then
                        ShowComm("UP\Complete", "QBCatchYdsSAF", "", False, False)
                    Else
                        ShowComm("UP\Complete", "QBCatchYds", "", False, False)
                    End If

                    FinishPlay(False)

                ' Band 86 to 90 marks LateralInt and hands the play to Interception(True).
                Case 86 To 90
                    Temp = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralInt = 1
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Play.Player

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False
                    If .Play.ThisPlay = 4 Then
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    Else
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    End If

                    Interception(True)
                ' Band 91 to 94 always flags the defence with PenNo 24, with no college-overtime
                ' exception, and then records an incomplete pass.
                Case 91 To 94
                    'PI
                    Temp = True

                    .Play.NoPens = .Play.NoPens + 1
                    .Play.PenTeam = 1 - .Poss
                    .Play.PenNo = 24
                    .Play.FlagDown = True

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False
                    If .Play.ThisPlay = 4 Then
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    Else
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    End If
                    IncompletePass(False)
                ' Band 95 to 97 is a loss of 20 plus Dice(3), charged through GetSacker. For
                ' example, Dice(3) 4 at YardLine 30 ends at 6, while at YardLine 15 the 24 yards
                ' are clamped to 15, leaving YardLine 0 and a safety.
                Case 95 To 97
                    Temp = True
                    ShowComm("Snap\Snap", "Pass", "", False, False)
                    .Play.ReturnYds = -20 - .Dice(3)
                    If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
                    If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = 0 - .YardLine
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                    .YardLine = .YardLine + .Play.ReturnYds
                    If .YardLine >= 100 Then
                        If .Play.NeedXP Then
                            .Play.Good = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                        Else
                            .Play.TD = True
                            .Play.PassTD = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                        End If
                    ElseIf .YardLine < 1 Then
                        .Play.SAF = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                    End If
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                    .Play.PlayType = 2
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 5

                    GetSacker()

                    ShowComm("UP\Bobble", "QBBobble", "", False, False)

                    FinishPlay(False)
                ' Band 98 to 99: a receiver catches his own pass. The pass length is reset by
                ' field position exactly as in the audible, and the gain then depends on the
                ' receiver's LGR.
                Case 98 To 99
                    'REC CATCH OWN PASS
                    ShowComm("Snap\Snap", "Pass", "", False, False)

                    Select Case .YardLine
                        Case Is > 90
                            .Play.PassLength = 4
                            .Play.PlayNumber = 7
                        Case Is > 80
                            .Play.PassLength = 3
                            .Play.PlayNumber = 8
                        Case Is > 70
                            .Play.PassLength = 2
                            .Play.PlayNumber = 9
                        Case Else
                            .Play.PassLength = 1
                            .Play.PlayNumber = 10
                    End Select
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber

                    If .Play.ThisPlay = 4 Then
                        int = .Players(.Poss).Players(.Play.Player).Rec.LGR
                    Else
                        int = .Players(.Poss).Players(.Play.Player).Rec.LGR
                    End If

                    ' With LGR of 2 or more, the ball first goes all the way to the goal line and
                    ' the touchdown commentary runs.
                    If int >= 2 Then
                        .Play.ReturnYds = 100 - .YardLine
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                        .Play.Complete = True
                        GetPassCatch()
                        .YardLine = .YardLine + .Play.ReturnYds
                        If .YardLine >= 100 Then
                            .Play.TD = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                            .Play.PassTD = True
                        End If
                        CommComplete(False)

                        ' An odd Dice(2) then undoes the touchdown. The play restarts from
                        ' OriginalYardLine with a gain of 10 plus three times Dice(2), raised to
                        ' at least PassCatch and capped at 100 minus the yard line. If that falls
                        ' short of 100, the touchdown flags are cleared and the play is marked out
                        ' of bounds. For example, from 40 with Dice(2) 3 and PassCatch 25, the
                        ' gain is 25 and the play ends at 65.
                        If .Dice(2) Mod 2 = 1 Then
                            .YardLine = .Play.OriginalYardLine
                            .Play.ReturnYds = 10 + (.Dice(2) * 3)
                            If .Play.ReturnYds < .PassCatch Then .Play.ReturnYds = .PassCatch
                            If .Play.ReturnYds + .YardLine > 99 Then .Play.ReturnYds = 100 - .YardLine
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                            .YardLine = .YardLine + .Play.ReturnYds
                            If .YardLine < 100 Then
                                ShowComm("UP\StepOB", "WRStepOB", "", False, False)
                                .Play.TD = False
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = False
                                .Play.PassTD = False
                                .Play.OB = True
                            End If
                        End If
                    Else
                        ' With LGR below 2, the gain is 10 plus four times Dice(2), with the usual
                        ' clamps.
                        .Play.ReturnYds = 10 + (.Dice(2) * 4)
                        If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
                        If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = 0 - .YardLine
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds

                        .Play.Complete = True
                        GetPassCatch()

                        .YardLine = .YardLine + .Play.ReturnYds
                        If .YardLine >= 100 Then
                            .Play.TD = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                            .Play.PassTD = True
                        End If

                        GetTackle(False)
                        CommComplete(False)
                    End If

                    .Play.PlayType = 3
                    .Play.Complete = True

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 2

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False
                    If .Play.ThisPlay = 4 Then
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    Else
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    End If


                    Temp = True
                    FinishPlay(False)
                ' Band 100 applies only when the yard line is below 85; otherwise nothing happens
                ' and the function returns False. The ball is first carried to the goal line, the
                ' catch and touchdown commentary runs, and then the touchdown is taken back.
                Case 100
                    If .YardLine < 85 Then
                        ShowComm("Snap\Snap", "Pass", "", False, False)

                        Temp = True
                        .Play.Complete = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 2
                        .Play.ReturnYds = 100 - .YardLine

                        GetPassCatch()
                        ' PassCatch is capped against the yard line before YardLine is set to 100.
                        ' For example, at YardLine 50 a PassCatch of 50 becomes 40.
                        If .PassCatch + .YardLine > 95 Then .PassCatch = 90 - .YardLine

                        .YardLine = 100
                        .Play.Slapped = True
                        .Play.TD = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                        .Play.PassTD = True

                        GetTackle(False)

                        CommComplete(False)
                        ' This IRN call runs only while glInternet.Connected is set.
                        If glInternet.Connected Then IRN("UP Slapped TB")

                        ' The gain is recomputed so the ball ends one yard short of the goal line:
                        ' from OriginalYardLine 40 the gain is 59 and YardLine becomes 99. The
                        ' touchdown flags are then cleared.
                        .Play.ReturnYds = 100 - .Play.OriginalYardLine - 1
                        .YardLine = .Play.OriginalYardLine + .Play.ReturnYds
                        .Play.TD = False
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = False
                        .Play.PassTD = False

                        'CATCH
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False
                        If .Play.ThisPlay = 4 Then
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                        Else
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                        End If

                        ' An even Dice(2) is a touchback: possession changes first, so the reset
                        ' YardLine of 20 belongs to the new team, with FumbleYds -19 and
                        ' FumbleSpot 80 recorded. An odd Dice(2) leaves a live fumble to FumbleIt.
                        If .Dice(2) Mod 2 = 0 Then
                            ShowComm("UP\Slapped", "SlappedTB", "", False, False)
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.Player).UID
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds = -19
                            .Play.FumbleYdsByOrig = -19
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Slapped = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleTeam = .Poss
                            ChangePossession(False, True)
                            .YardLine = 20
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleSpot = 80
                            .Play.TB = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TB = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleLost = True
                        Else
                            ShowComm("UP\Slapped", "SlappedFumble", "", False, False)
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.Player).UID
                            .Play.NoShowFumble = True
                            FumbleIt(False, False, True, True, False, False, False)
                        End If

                        'FUMBLE AGAINST QB
                        .Play.PlayType = 3

                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds

                        FinishPlay(False)
                    End If

            End Select

        End With

' Shared exit, which the no-player path in the 6 to 10 band also jumps to, so Temp is returned
' unchanged from that point.
TenthLine:
        Return Temp
    End Function

    ''' <summary>
    ''' Picks one offensive player at random, weighted so that healthier players and starters are
    ''' more likely. The choice is written to .Play.Player and to the play-by-play Player UID.
    ''' </summary>
    Public Sub GetUPOL()
        Dim i As Integer, TempR(80, 2) As Integer, iRoll As Integer, iAvail As Integer, iOL As Integer, iCount As Integer

        With glGame(glGlobal.RTSGame)
            ' The reset to 0 is the signal fUPPass tests for. With no eligible candidates the
            ' selection loop runs zero times and Player stays 0.
            .Play.Player = 0


            ' Player indices 1 through Count - 1 are scanned, and only uninjured players with
            ' Def.OffPos above 0 enter the table. TempR has rows up to 80 for them.
            For i = 1 To .Players(.Poss).Players.Count - 1
                With .Players(.Poss).Players(i)
                    If .Def.OffPos > 0 Then
                        If Not .InjNew_Inj Then
                            iOL = iOL + 1
                            TempR(iOL, 1) = i
                            ' The weight is 16 minus InjRat, plus 50 times Def.Starter(0). iCount
                            ' accumulates the total. For example, InjRat 1 with Starter(0) 0
                            ' weighs 15, while InjRat 0 with Starter(0) 1 weighs 66.
                            TempR(iOL, 2) = (16 - .InjRat) + (50 * .Def.Starter(0))
                            iCount = iCount + TempR(iOL, 2)
                        End If
                    End If
                End With
            Next

            IRN("UP OL Player")

            ' This is a cumulative draw. With the two example weights, iCount is 81, so a roll of
            ' 1 to 15 picks the first player and 16 to 81 picks the second; the first running
            ' total to reach the roll wins.
            iRoll = FRand(iCount, 1)
            For i = 1 To iOL
                iAvail = iAvail + TempR(i, 2)
                If iRoll <= iAvail Then
                    .Play.Player = TempR(i, 1)
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(TempR(i, 1)).UID
                    Exit For
                End If
            Next
        End With
    End Sub
End Module
