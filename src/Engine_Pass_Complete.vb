''' <summary>
''' Resolves a completed pass for the current game, `glGame(glGlobal.RTSGame)`. `CompletePass` first
''' settles a pending defensive interference flag. It then takes the completion dice and applies
''' many rating, defence and situation modifiers to pick a row of `glTables.PComp`, and reads the
''' yardage and note for the pass length from that row. Next it clamps the gain to the field, sets
''' the catch spot through `GetPassCatch` and `SetPassCatch`, and moves the ball. Finally it scores
''' a TD, conversion or safety, checks fumbles, tracks the repeated-target counter and injuries, and
''' ends with `FinishPlay`. `fGetAddnLG` is a separate weighted roll.
''' </summary>
Module Engine_Pass_Complete
    Public Sub CompletePass(ByVal sKeyed As Boolean, ByVal sPAAdj As Integer, ByVal sPRRDB As Integer, Optional ByVal sWrongDC As Boolean = False)
        '################################## 
        'Do Complete Pass                  #
        '##################################
        Dim sLGCAdj As Integer
        Dim sLineCAdj As Integer
        Dim sSLG As Integer
        Dim sLine As Integer
        Dim sYdsPM As Integer
        Dim sYDS(1) As Integer
        Dim sTYPM As Integer
        Dim sAdjPRR As Integer
        Dim sRatingAdj As Single
        Dim sRawCalc As Single
        Dim sAnyRollLine As Boolean
        Dim sAdjToTotal As Integer
        Dim sAnyNonDefNote As Boolean
        Dim sLimNeeded As Boolean
        Dim sAdjLimit As Integer
        Dim sSAdded As Integer
        Dim a1 As Integer
        Dim a2 As Integer
        Dim a3 As Integer
        Dim x As String
        Dim r As Integer
        Dim sAnyAdj As Boolean
        Dim sZero As Boolean
        Dim sWhichDC As Integer
        Dim sMult4 As Boolean
        Dim sMult5 As Boolean
        Dim sMult8 As Boolean
        Dim sRollBonus As Integer
        Dim sChanceAdj As Integer
        Dim temp As String, F As String, N As String
        Dim sCAdj As Integer
        Dim cRoll As Integer
        Dim i As Integer
        Dim sDoubDS As Integer
        Dim sTDRoll As Integer
        Dim sTDLimit As Integer
        Dim sInjRoll As Integer

        With glGame(glGlobal.RTSGame)
            sPRRDB = 0
            ' Divisor for the injury range used near the end; it becomes 2 when the receiver is
            ' fatigued, halving the range passed to `fRand` there.
            sCAdj = 1
            .Table = 1

            'Inside The 10?
            sLineCAdj = .ToGo
            sSLG = .Play.PassLength
            If .ToGo <= 10 And .Play.PassLength > 2 Then
                sLimNeeded = True
                sAdjLimit = 25
            End If

            If .Play.OriginalYardLine > 89 Or sKeyed Then sLimNeeded = False

            'TE Play Action?
            If .Defense.DDefense = 12 Then
                If .Play.PassLength < 4 Then
                    If .PlayAction = True Then
                        sMult8 = True
                    End If
                End If
            End If

            .Play.Complete = True

            'Blitz Team?
            If .Defense.DDefense = 8 Or .Defense.DDefense = 9 Or .Defense.DDefense = 10 Then
                sMult5 = True
                'BFG Option or Very Long
                If .Play.PassLength = 5 Then
                    If .Play.PlayNumber = 4 Then
                        sMult4 = True
                    End If
                End If
            End If

            ' Penalty 5 survives only when the roll is 20 or less; otherwise every penalty field
            ' is cleared. A surviving flag becomes 11 on a 1-in-4 roll, else 12. `Facemask15`
            ' forces 12, and `Y50` on the offence overrides both with 15.
            If .Play.PenNo = 5 Then
                IRN("Def PI to FM or ignore")
                cRoll = fRand(100, 1)
                If cRoll > 20 Then
                    .Play.PenNo = 0
                    .Play.FlagDown = False
                    .Play.PenLength = 0
                    .Play.PenReturn = 0
                    .Play.PenTeam = 0
                Else
                    IRN("Def PI on Pass")
                    cRoll = fRand(4, 1)
                    If cRoll = 1 Then
                        .Play.PenNo = 11
                    Else
                        .Play.PenNo = 12
                    End If

                    If glSeasonRules.Facemask15 = True Then
                        .Play.PenNo = 12
                    End If

                    If .Teams(.Poss).Y50 = True Then
                        .Play.PenNo = 15
                    End If
                End If
            End If

            ' Only plays numbered above 5 under `sHurry` with an outside defence get this: a
            ' matching outside offence gives +1 line (OvO) later, and any other offence gives -1
            ' (IvO).
            If .Play.PlayNumber > 5 Then
                If .sHurry(.Poss) = True Then
                    'Improve Throw Option
                    If .Defense.Outside = True Then
                        If .Outside = True Then
                            sChanceAdj = 1
                        Else
                            sChanceAdj = -1
                        End If
                    End If
                End If
            End If

            'LPD
            'Get Factor
            sRawCalc = .Teams(1 - .Poss).Ratings.LPD
            If sRawCalc < 0 Then
                sRollBonus = Math.Abs(sRawCalc) * glOptions.LPDDiceModGood
            Else
                sRollBonus = Math.Abs(sRawCalc) * glOptions.LPDDiceModBad
            End If

            ' For a Hail Mary the whole line calculation is skipped, so `.Play.ReturnYds` keeps
            ' the value it had on entry.
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = False Then
                sLGCAdj = .Players(.Poss).Players(.Play.Player).Rec.LGR
                ' A fatigued receiver has his LG value halved, rounding up, with a floor of 2. For
                ' example, 5 becomes Int(6/2)=3 and 3 becomes 2. Values of 2 or less are left
                ' alone.
                If fIsFatigued(.Poss, .Play.Player) = True Then
                    sCAdj = 2
                    If sLGCAdj > 2 Then
                        sLGCAdj = Int((sLGCAdj + 1) / 2)
                        If sLGCAdj < 2 Then sLGCAdj = 2
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & "LG / 2 (FAT). "
                    End If
                End If
                sYdsPM = .Players(.Poss).Players(.Play.Player).Rec.YDSPM
                'To / From?
                If .Players(.Poss).Players(.Play.Player).PickedRec = True Then
                    If sYdsPM > 1 And .Play.PassLength = 2 Then
                        If .Players(.Poss).Players(.Play.Player).Rec.Yds(0) < 4 Then
                            sYdsPM = 1
                        End If
                    End If
                End If
                ' Levels 1 to 3 are replaced by their configured option values. Any other value,
                ' including 0 and negatives, passes through unchanged.
                If sYdsPM = 1 Then
                    sYdsPM = glOptions.PassP
                ElseIf sYdsPM = 2 Then
                    sYdsPM = glOptions.PassPP
                ElseIf sYdsPM = 3 Then
                    sYdsPM = glOptions.PassPPP
                End If
                sYDS(0) = .Players(.Poss).Players(.Play.Player).Rec.Yds(0)
                sYDS(1) = .Players(.Poss).Players(.Play.Player).Rec.Yds(1)

                ' `OrigDR` keeps the unadjusted first die. `.Dice(1)` to `.Dice(3)` are working
                ' copies that `AdjLGSOS` and the LPD shifts may change; the comparison below flags
                ' any change.
                .TableRes.OrigDR = .Play.CompDice(1)
                .Dice(1) = .Play.CompDice(1)
                .Dice(2) = .Play.CompDice(2)
                .Dice(3) = .Play.CompDice(3)

                AdjLGSOS(2)

                If .Dice(1) <> .Play.CompDice(1) Then sAnyAdj = True
                'Adjust Roll by Factor
                If sRawCalc < 0 Then
                    If .Play.DefAdj <= 0 And sMult4 = False And sMult5 = False And sMult8 = False Then
                        If .Dice(1) < 51 Then
                            glGlobal.RollDiceTitle = "LPD(" & Format(sRollBonus) & ")+50"
                            RollDiceH()
                            ShowDice(glGlobal.RollDiceTitle, True)
                            If .DiceH <= sRollBonus Then
                                .Dice(1) = .Dice(1) + 50
                                sAnyAdj = True
                                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & "LPD +50 ¦ "
                            End If
                        End If
                    End If
                End If

                ' A positive rating can subtract 50 from a `Dice(1)` above 50. Unlike the +50
                ' case, the blitz or play-action flags permit it even when the defensive
                ' adjustment is negative.
                If sRawCalc > 0 Then
                    If .Play.DefAdj >= 0 Or sMult5 = True Or sMult8 = True Then
                        If .Dice(1) > 50 Then
                            glGlobal.RollDiceTitle = "LPD(" & Format(sRollBonus) & ")-50"
                            RollDiceH()
                            ShowDice(glGlobal.RollDiceTitle, True)
                            If .DiceH <= sRollBonus Then
                                .Dice(1) = .Dice(1) - 50
                                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & "LPD -50 ¦ "
                                sAnyAdj = True
                            End If
                        End If
                    End If
                End If

                ' A first die of 2 or 4 marks a possible out-of-bounds; it is copied to the play
                ' only if the ball ends in the field of play.
                If .Dice(1) = 2 Or .Dice(1) = 4 Then .Play.TempOB = True

                ' The asterisk in the dice title shows that `Dice(1)` differs from the raw
                ' completion die.
                If sAnyAdj = True Then
                    ShowDice("Comp *", False)
                Else
                    ShowDice("Comp", False)
                End If
                r = .Dice(1)

                'Play Adjust
                Select Case sSLG
                    Case 1
                        If sLGCAdj < 5 Then
                            If r < 45 Then
                                r = 45
                            End If
                            sSAdded = 9
                        End If

                    Case 2
                        If sLGCAdj = 2 Then
                            If r < 35 Then
                                r = 35
                            End If
                            sSAdded = 8

                        End If
                        If sLGCAdj = 3 Then
                            If r < 9 Then
                                r = 9
                            End If
                            sSAdded = 6

                        End If
                        If sLGCAdj = 4 Then
                            If r < 7 Then
                                r = 7
                            End If
                            sSAdded = 4

                        End If

                    Case 3
                        If sLGCAdj = 1 Then
                            If r < 35 Then
                                r = 35
                            End If
                            sSAdded = 8

                        End If
                        If sLGCAdj = 2 Then
                            If r < 9 Then
                                r = 9
                            End If
                            sSAdded = 6

                        End If
                        If sLGCAdj = 3 Then
                            If r < 7 Then
                                r = 7
                            End If
                            sSAdded = 4

                        End If
                        If sLGCAdj = 4 Then
                            If r < 5 Then
                                r = 5
                            End If
                            sSAdded = 2

                        End If

                    Case 4
                        If sLGCAdj = 1 Then
                            If r < 9 Then
                                r = 9
                            End If
                            sSAdded = 6

                        End If
                        If sLGCAdj = 2 Then
                            If r < 7 Then
                                r = 7
                            End If
                            sSAdded = 4

                        End If
                        If sLGCAdj = 3 Then
                            If r < 5 Then
                                r = 5
                            End If
                            sSAdded = 2

                        End If

                    Case 5
                        If sLGCAdj = 0 Then
                            If r < 35 Then
                                r = 35
                            End If
                            sSAdded = 8

                        End If
                        If sLGCAdj = 1 Then
                            If r < 8 Then
                                r = 8
                            End If
                            sSAdded = 5

                        End If
                        If sLGCAdj = 2 Then
                            If r < 6 Then
                                r = 6
                            End If
                            sSAdded = 3

                        End If
                End Select


                'LG Line

                For i = 1 To 11
                    If r <= Val(Left(glTables.PComp(i), 3)) Then
                        sLine = i
                        Exit For
                    End If
                Next i
                temp = "Line=" & Format(sLine)
                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & "Line=" & Format(sLine)

                sAnyRollLine = False


                ' Under a blitz the note is replaced by 100 plus the blitz effect, which the 101
                ' to 110 case turns into a fixed adjustment.
                sWhichDC = fGetDefNote()
                If sMult5 = True Then
                    .Play.DefAdj = 0
                    sWhichDC = 100 + fGetBlitzEffect(.Play.PlayNumber, .Defense.DDefense, .Play.Hurried, -1)
                End If

                'Defensive Note
                x = ""
                ' The incoming defensive adjustment is used in quarters. `sAdjToTotal` keeps it
                ' for the "(Def)" tag, and each note case below replaces it with a fixed value and
                ' zeroes `sAdjToTotal`, so only the "(xDef)" tag is shown.
                .Play.DefAdj = .Play.DefAdj / 4
                sAdjToTotal = .Play.DefAdj
                Select Case sWhichDC
                    Case 2
                        x = x & "Up 1 (E)"
                        .Play.DefAdj = 1
                        sAdjToTotal = 0
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -1 (xDef)"
                        sAnyNonDefNote = True

                    Case 5
                        x = x & "NC(H)"
                        .Play.DefAdj = 0
                        sAdjToTotal = 0
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " 0 (xDef)"
                        sAnyNonDefNote = True

                    Case 6
                        If sLine > 2 Then
                            GoTo SkipDef
                        End If
                        'Power
                        a1 = fAdjPRR(.Poss, .Play.Player)
                        If sKeyed = True And Not (sLine < 3 And a1 = 1) Then
                            If .Defense.TRP = True Then
                                a2 = 3
                            Else
                                If sPRRDB > 0 Then a1 = sPRRDB
                                a2 = Val(Mid("112234", a1, 1))
                                If .Play.PassLength < 3 Then a2 = a2 + 1
                            End If

                        End If


                        a3 = 0
                        If .Play.DefAdj < 0 Then
                            a3 = 25 * (a2 - .Play.DefAdj)
                            If glInternet.Connected = True Then
                                IRN("Down on 1")
                            End If
                            cRoll = fRand(100, 1)
                            If cRoll > a3 Then
                                .Play.DefAdj = 0
                                sAdjToTotal = 0
                                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " 0 (xxDef)"
                                sAnyNonDefNote = True
                            End If
                        End If

                    Case 7
                        x = x & "Up 2"
                        .Play.DefAdj = 2
                        sAdjToTotal = 0
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -2 (xDef)"
                        sAnyNonDefNote = True

                    Case 8
                        x = x & "Up 3"
                        .Play.DefAdj = 3
                        sAdjToTotal = 0
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -3 (xDef)"
                        sAnyNonDefNote = True

                    Case 9
                        If sLine > 6 Then
                            GoTo SkipDef
                        End If
                        .Play.DefAdj = 2
                        sAdjToTotal = 0
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -2 (xDef)"
                        sAnyNonDefNote = True

                    Case 10
                        x = x & "Up 4"
                        .Play.DefAdj = 4
                        sAdjToTotal = 0
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -4 (xDef)"
                        sAnyNonDefNote = True

                    Case 99
                        x = x & "DN 1"
                        .Play.DefAdj = -1
                        sAdjToTotal = 0
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " +1 (xDef)"
                        sAnyNonDefNote = True

                    ' Blitz codes carry the adjustment in their last digits; for example, 103 sets
                    ' DefAdj to 3, which lowers the line by 3.
                    Case 101 To 110
                        .Play.DefAdj = sWhichDC - 100
                        x = x & "Up " & Format(.Play.DefAdj)
                        sAdjToTotal = 0
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -" & Format(.Play.DefAdj) & " (xDef)"
                        sAnyNonDefNote = True
                End Select


SkipDef:
                ' Defences 6 and 7 on play numbers 4 to 6 cancel any defensive adjustment when the
                ' line is already below 6.
                If .Defense.DDefense = 7 Or .Defense.DDefense = 6 Then
                    Select Case .Play.PlayNumber
                        Case 4, 5, 6
                            If sLine < 6 Then
                                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " 0 (xDef)"
                                .Play.DefAdj = 0
                                sAdjToTotal = 0
                                sAnyNonDefNote = True
                            End If

                    End Select
                End If

                'DC Adj
                sLine = sLine - .Play.DefAdj
                If .Defense.D2DB = True Then
                    If .Defense.DDefense = 7 Or .Defense.DDefense = 16 Then
                        If .Play.PassLength < 4 Then
                            glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " +1 (2DBZN)"
                            sAnyNonDefNote = True
                            sLine = sLine + 1
                        End If
                    End If
                End If
                If .Defense.ShadowQB = True Then
                    If .Play.PassLength > 3 Then
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -1 (ShdQB)"
                        sAnyNonDefNote = True
                        sLine = sLine - 1
                    End If
                End If

                ' The plain defensive adjustment is already folded into `sLine` above; this block
                ' only labels it, showing its sign flipped to match the line change.
                If sAdjToTotal <> 0 Then 'Defensive Adjust
                    sAnyRollLine = True
                    If sAdjToTotal < 0 Then
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " +" & Format(0 - sAdjToTotal) & " (Def)"
                        sAnyNonDefNote = True
                    End If
                    If sAdjToTotal > 0 Then
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -" & Format(sAdjToTotal) & " (Def)"
                        sAnyNonDefNote = True
                    End If

                End If


                ' Red zone only. From the 90 on, `YPP_YL1` applies, and from 80 to 89, `YPP_YL2`.
                ' Negative ratings are rounded on their magnitude so both signs round alike. For
                ' example, YPP 3 at 50 percent gives Math.Round(1.5)=2, so the line drops 2.
                If .YardLine > 79 Then
                    If .YardLine > 89 Then
                        'YPP
                        If .Teams(1 - .Poss).Ratings.YPP > 0 Then
                            sRatingAdj = Math.Round(.Teams(1 - .Poss).Ratings.YPP * glOptions.YPP_YL1 / 100, 0)
                        Else
                            sRatingAdj = -Math.Round(-.Teams(1 - .Poss).Ratings.YPP * glOptions.YPP_YL1 / 100, 0)
                        End If

                    Else
                        If .Teams(1 - .Poss).Ratings.YPP > 0 Then
                            sRatingAdj = Math.Round(.Teams(1 - .Poss).Ratings.YPP * glOptions.YPP_YL2 / 100, 0)
                        Else
                            sRatingAdj = -Math.Round(-.Teams(1 - .Poss).Ratings.YPP * glOptions.YPP_YL2 / 100, 0)
                        End If

                    End If

                    If sRatingAdj >= 1 Then
                        sLine = sLine - sRatingAdj
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -" & Format(sRatingAdj) & " (RZ)"
                        sAnyNonDefNote = True
                    End If
                    If sRatingAdj <= -1 Then
                        sLine = sLine + (-sRatingAdj)
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " +" & Format(-sRatingAdj) & " (RZ)"
                        sAnyNonDefNote = True

                    End If


                End If

                ' A positive receiver modifier lowers the line when 6 minus the pass length equals
                ' `Yds(1)` or exceeds `Yds(0)`. A negative one raises it only on the equality. For
                ' example, pass length 2 gives 4.
                If sYdsPM > 0 Then
                    If 6 - sSLG = sYDS(1) Or 6 - sSLG > sYDS(0) Then
                        temp = temp & "-" & Format(sYdsPM) & " RY¦ "
                        sLine = sLine - sYdsPM
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -" & Format(sYdsPM) & " (RecY)"
                        sAnyNonDefNote = True
                        sAnyRollLine = True
                    End If
                End If
                If sYdsPM < 0 Then
                    If 6 - sSLG = sYDS(1) Then
                        temp = temp & "+" & Format(0 - sYdsPM) & " RY¦ "

                        sLine = sLine - sYdsPM
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " +" & Format(0 - sYdsPM) & " (RecY)"
                        sAnyNonDefNote = True
                        sAnyRollLine = True
                    End If
                End If

                ' The team modifier for the same yards index lowers the line when positive and
                ' raises it when negative.
                sTYPM = fGetYPM(6 - sSLG, .Poss)
                If sTYPM <> 0 Then
                    sAnyRollLine = True
                    sLine = sLine - sTYPM
                    If sTYPM > 0 Then
                        temp = temp & "-" & Format(sTYPM) & " TY¦ "
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -" & Format(sTYPM) & " (TmY)"
                        sAnyNonDefNote = True
                    Else
                        temp = temp & "+" & Format(0 - sTYPM) & " TY¦ "
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " +" & Format(0 - sTYPM) & " (TmY)"
                        sAnyNonDefNote = True

                    End If

                End If

                If .Defense.AGG = True Then
                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -2 (AGG)"
                    sLine = sLine - 2
                    sAnyNonDefNote = True

                End If
                If .TE3(.Poss) = True Then
                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " +1 (3TE)"
                    sLine = sLine + 1
                    sAnyNonDefNote = True
                End If

                If .Play.xTRP = 1 Then
                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -1 (xTRP)"
                    sLine = sLine - 1
                    sAnyNonDefNote = True
                End If

                If sChanceAdj = 1 Then
                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " +1 (OvO)"
                    sLine = sLine + 1
                    sAnyNonDefNote = True
                End If
                If sChanceAdj = -1 Then
                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -1 (IvO)"
                    sLine = sLine - 1
                    sAnyNonDefNote = True
                End If

                If .Play.ChooseOBP = True Then
                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " +1 (OB)"
                    sLine = sLine + 1
                    sAnyNonDefNote = True
                End If

                If .SwitchDC = True And .Play.SDCB = 0 Then
                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " +1 (SRDC)"
                    sLine = sLine + 1
                    sAnyNonDefNote = True
                End If

                ' Play action is also counted in quarters. For example, `sPAAdj` 8 lowers the line
                ' by 2, and -4 raises it by 1.
                If sPAAdj > 0 Then
                    temp = temp & "+2 PA¦ "
                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " " & Format((0 - sPAAdj) / 4) & " (P/A)"
                    sLine = sLine - (sPAAdj / 4)
                    sAnyNonDefNote = True
                End If
                If sPAAdj < 0 Then
                    temp = temp & "+2 PA¦ "
                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " +1 (P/A)"
                    sLine = sLine - (sPAAdj / 4)
                    sAnyNonDefNote = True
                End If

                ' On a keyed pass the receiver's rating picks a digit from "112234" to add; for
                ' example, rating 5 adds 3, and a pass length under 3 adds 1 more. TRP adds a flat
                ' 3 instead. The step is skipped when the line is already below 3 and the rating
                ' is 1.
                sAdjPRR = fAdjPRR(.Poss, .Play.Player)
                If (sKeyed = True Or sPRRDB > 0) Then
                    If sLine < 3 Then
                        If sAdjPRR = 1 Then

                            GoTo skipprr
                        End If
                    End If
                    If .Defense.TRP = True Then
                        sLine = sLine + 3
                        sAnyRollLine = True
                        temp = temp & "+3 TC¦ "
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " +3 (TC)"
                        sAnyNonDefNote = True

                    Else
                        If sPRRDB > 0 Then
                            sAdjPRR = sPRRDB
                        End If
                        a1 = Val(Mid("112234", sAdjPRR, 1))
                        sLine = sLine + a1
                        sAnyRollLine = True

                        If .Play.PassLength < 3 Then
                            sDoubDS = 1
                            sLine = sLine + 1
                        End If
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " +" & Format((Val(Mid("112234", sAdjPRR, 1))) + sDoubDS) & " (DC)"
                        sAnyNonDefNote = True
                    End If

                End If
skipprr:

                ' A wrong-coverage call costs a line only on pass lengths 1 and 2.
                If sWrongDC = True Then
                    If .Play.PassLength < 3 Then
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " -1 (xDC)"
                        sLine = sLine - 1

                    End If
                End If


                'Less Than 10 Yds
                If sLine < 6 Then
                    If sWhichDC = 3 Then
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " LIM"
                        sAnyRollLine = True
                        sAnyNonDefNote = True
                        x = x & "Note (F), gain limited to Line with No.12"
                        sLine = 6
                    End If
                End If

                ' The line is kept within 1 to 12. Falling below 1 sets `sZero`, which later gives
                ' the pass a roll for an automatic touchdown.
                If sLine < 1 Then

                    sLine = 1
                    sZero = True
                End If
                If sLine > 12 Then sLine = 12


                ' The floor from the play-adjust step is applied last, after every modifier, so no
                ' modifier can push the result under it.
                If sLine < sSAdded Then
                    temp = temp & " - LIM¦ "
                    sLine = sSAdded
                    If Right(glGlobal.DiceLines(4), 3) <> "LIM" Then
                        glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " LIM"
                        sAnyRollLine = True
                        sAnyNonDefNote = True
                    End If
                End If
                If sAnyNonDefNote = True Then
                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " = " & Format(sLine)
                End If
                If sAnyRollLine = True Then
                    temp = temp & "= " & Format(sLine)
                End If
                ' `FinalRating` and `FinalLine` record the pass length and row used, for display
                ' of the table result.
                .TableRes.FinalRating = .Play.PassLength
                .TableRes.FinalLine = sLine

                ' After the 3-character bound, each pass length owns 3 characters: 2 for yards and
                ' 1 for a note. For example, length 2 reads yards from positions 7-8 and the note
                ' from position 9.
                F = Mid(glTables.PComp(sLine), 4 + ((sSLG - 1) * 3), 2)
                N = Mid(glTables.PComp(sLine), 6 + ((sSLG - 1) * 3), 1)


                ' An "LG" entry means the receiver's LG value times 10, so LG 4 gains 40, and the
                ' fatigue halving above shortens it.
                If F = "LG" Then
                    .Play.ReturnYds = sLGCAdj * 10
                Else
                    .Play.ReturnYds = Val(F)
                End If
                SetRAdd(N, .Dice(3), .Dice(1))
            End If

            'PENS
            If glUserOpt.Test_PenDefHold = True Then
                .Play.ReturnYds = 20
            End If



            ' Going for the end zone with an unchanged pass length gives 100 yards, which the
            ' clamp below cuts to the goal line; `FinalLine` -1 marks that no table line applied.
            If .Play.GoForEZ = True Then
                If .Play.OldLength = .Play.PassLength Then
                    .Play.ReturnYds = 100
                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " EZ OVERRIDE"
                    .TableRes.FinalLine = -1
                End If
            End If

            ' A gain past the goal is cut to reach exactly 100; for example, from the 85 a 20-yard
            ' gain becomes 15. The automatic TD roll is reached only when the gain stops short.
            If .YardLine + .Play.ReturnYds > 99 Then
                .Play.ReturnYds = 100 - .YardLine
            ElseIf sZero = True Then
                glGlobal.RollDiceTitle = "Auto Pass TD"

                RollDiceH()
                ShowDice("TD?", True)
                sTDRoll = .DiceH

                ' The TD chance grows with shorter passes and larger LG. For example, length 1
                ' with LG 3 gives 40+30-40=30, while length 5 with LG 2 gives -20. When the roll
                ' fails, only length 5 re-rolls its yardage from LG plus the third die.
                sTDLimit = (5 - .Play.PassLength) * 10 + (sLGCAdj * 10) - 40
                If sTDRoll <= sTDLimit Then
                    .Play.ReturnYds = 100 - .YardLine
                Else
                    If .Play.PassLength = 5 Then
                        .Play.ReturnYds = (sLGCAdj * 10) + .Dice(3)
                    End If
                    If .YardLine + .Play.ReturnYds > 99 Then
                        .Play.ReturnYds = 100 - .YardLine
                    End If
                End If
            End If
            ' A loss behind the offence's own goal line is cut so the ball ends on 0, which the
            ' check below scores as a safety.
            If .YardLine + .Play.ReturnYds < 1 Then
                .Play.ReturnYds = -.YardLine
            End If

            ' The catch spot is set before `.YardLine` moves, so `SetPassCatch` measures from the
            ' line of scrimmage.
            GetPassCatch()

            .YardLine = .YardLine + .Play.ReturnYds
            ' Reaching 100 on a conversion attempt marks it good and credits the receiver;
            ' otherwise it is a passing TD. The excessive-celebration check runs only when no flag
            ' is down.
            If .YardLine >= 100 Then
                If .Play.NeedXP = True Then
                    .Play.Good = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PT2Player = .Players(.Poss).Players(.Play.Player).UID
                Else
                    .Play.TD = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                    .Play.PassTD = True
                    If .Play.FlagDown = False Then
                        CheckExcessive()
                    End If
                End If

            ElseIf .YardLine < 1 Then
                .Play.SAF = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
            Else
                .Play.OB = .Play.TempOB
                .Play.PlayOB = .Play.TempOB
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = .Play.TempOB
            End If
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 2
            GetTackle(False)
            ' A true fumble needs a non-Hail-Mary play in the field of play, with no conversion
            ' attempt, a second die of 0 and a first die ending in 1 to 5. For example, 23
            ' qualifies but 27 and 30 do not.
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = False Then
                If .Play.TD = False And .Play.SAF = False Then
                    If .Play.OB = False Then
                        If .Play.NeedXP = False Then
                            If .Dice(2) = 0 Then
                                If .Dice(1) Mod 10 > 0 And .Dice(1) Mod 10 < 6 Then

                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.Player).UID
                                    FumbleIt(False, False, False, False, False, False, False)
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' When no fumble is recorded, the same dice test (which also allows second die 9 under
            ' AGG) gives a 1-in-`DummyFumbleNo` chance of a dummy fumble. Every other case gets
            ' the normal completion commentary.
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble = False Then
                If .Play.TD = False And .Play.SAF = False And .Play.NeedXP = False And .Play.OB = False And (.Dice(2) = 0 Or (.Dice(2) = 9 And .Defense.AGG)) And (.Dice(1) Mod 10 > 0 And .Dice(1) Mod 10 < 6) Then
                    IRN("DummyFumble-Complete")
                    If fRand(glOptions.DummyFumbleNo, 1) = 1 Then
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.Player).UID
                        DummyFumbleNo()

                    Else
                        CommComplete(False)

                    End If

                Else
                    CommComplete(False)
                End If
            End If

            .Play.PlayType = 3


            'LMS CODE
            If .Teams(.Poss).AIOff = False Then
                Select Case .Play.ThisPlay
                    Case 4
                        If .Play.Player = .LastManStanding Then
                            If .LastManStandingPos = 2 Then
                                .LastManTired = .LastManTired + 1
                            Else
                                .LastManStandingPos = 2
                                .LastManTired = 1
                                .LastManStanding = .Play.Player
                            End If
                        Else
                            .LastManStandingPos = 2
                            .LastManTired = 1
                            .LastManStanding = .Play.Player

                        End If
                    Case 3
                        If .Play.Player = .LastManStanding Then
                            If .LastManStandingPos = 3 Then
                                .LastManTired = .LastManTired + 1
                            Else
                                .LastManStandingPos = 3
                                .LastManTired = 1
                                .LastManStanding = .Play.Player
                            End If
                        Else
                            .LastManStandingPos = 3
                            .LastManTired = 1
                            .LastManStanding = .Play.Player

                        End If
                End Select
            End If


            If .Play.FlagDown = False And .Play.PlayType <> 13 Then

                ' Injury checks run only when no injury is recorded yet and the play was not a TD.
                ' A receiver or back on play types 3 and 4 is checked first, with the range halved
                ' when fatigued. Otherwise the quarterback gets a check that also needs a 1-in-4
                ' roll. A `TONotInj` roll of 1 shows "not injured" commentary instead.
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then

                    IRN("Comp Show Inj")
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 And .Play.TD = False And fTOInj() = True Then
                        If fRand(glOptions.NotInjured / sCAdj, 1) = 1 And (.Play.ThisPlay = 3 Or .Play.ThisPlay = 4) Then
                            IRN("Comp Show Inj1")
                            If fRand(glOptions.TONotInj, 1) <> 1 Then
                                If .Play.ThisPlay = 3 Then
                                    WRInjury(False)
                                Else
                                    RBInjury(False)
                                End If
                            Else

                                If .Play.ThisPlay = 3 Then
                                    ShowComm("UP\Injury", "NotInjWR", "", False, False)
                                Else
                                    ShowComm("UP\Injury", "NotInjRB", "", False, False)
                                End If

                            End If
                        Else
                            IRN("Comp Show Inj")
                            If fRand(glOptions.NotInjured, 1) = 1 Then

                                IRN("Comp Show Inj Frand(4)")
                                sInjRoll = fRand(4, 1)
                                IRN("Comp Show Inj1")

                                If fRand(glOptions.TONotInj, 1) <> 1 And sInjRoll = 1 Then
                                    QBInjury(True, False)
                                Else
                                    ShowComm("UP\Injury", "NotInjQB", "", False, False)
                                End If
                            End If
                        End If

                        ' Forced-injury checks then run for the receiver, the original quarterback
                        ' and everyone else, each only while no injury has been recorded.
                        If .Players(.OldPoss).Players(.Play.Player).MustBeInjured > 0 Or glUserOpt.TestInjury = True Then CheckMust(.Play.Player, 3)

                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then
                            If .Play.VeryOriginalQB > 0 And .Play.QBInj = 0 Then

                                If .Players(.OldPoss).Players(.QB(.OldPoss)).MustBeInjured > 0 Then
                                    CheckMust(.OldPoss, 1)
                                End If

                            End If
                        End If
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then
                            CheckMustAll(3, .Play.Player)
                        End If
                    End If

                End If
                ' `FinishPlay` is reached only when no penalty flag is down.
                FinishPlay(False)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Sets the spot where the ball is caught: a base depth per pass length plus the third die
    ''' (halved on lengths 4 and 5). `SetPassCatch` then pulls it back toward the gained yardage.
    ''' </summary>
    Sub GetPassCatch()
        With glGame(glGlobal.RTSGame)

            Select Case .Play.PassLength
                ' Short lengths start deep past the line, and longer lengths start shallower. For
                ' example, length 1 with a third die of 5 catches at 33 before clamping, and
                ' length 2 at 18.
                Case 1
                    .PassCatch = 28 + .Dice(3)

                Case 2
                    .PassCatch = 13 + .Dice(3)

                Case 3
                    .PassCatch = 8 + .Dice(3)

                Case 4
                    .PassCatch = 3 + .Dice(3) / 2


                Case 5
                    ' Length 5 on play number 4 catches behind the line, at -6 plus a 1-to-4 roll.
                    If .Play.PlayNumber = 4 Then
                        IRN("Get Pass Catch")
                        .PassCatch = -6 + (fRand(4, 1))
                    Else

                        IRN("Get Pass Catch")
                        .PassCatch = -2 + .Dice(3) / 2
                    End If

            End Select

            ' A Hail Mary is caught at the goal line, measured from the original yard line, with a
            ' 1-in-4 chance of coming up to 5 yards short.
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = True Then
                .PassCatch = 100 - .Play.OriginalYardLine
                IRN("Pass Catch HM1")
                If fRand(4, 1) = 1 Then
                    IRN("Pass Catch HM2")
                    .PassCatch = .PassCatch - (fRand(5, 1))

                End If
            End If


            SetPassCatch()
        End With
    End Sub



    ''' <summary>
    ''' Returns a weighted value from 1 to `sLG` in which larger results are rarer. With `sLG` 3 the
    ''' range is 1+2+3=6: a roll of 1 returns 3, 2-3 returns 2, and 4-6 returns 1. If `sLG` is 0 or
    ''' less, neither loop runs and 0 is returned.
    ''' </summary>
    Function fGetAddnLG(ByVal sLG As Integer) As Integer
        fGetAddnLG = 0
        With glGame(glGlobal.RTSGame)
            Dim sRollL As Integer
            Dim i As Integer
            Dim u As Integer
            Dim sPL As Integer

            For i = 1 To sLG
                sRollL = sRollL + i
            Next i

            sPL = fRand(sRollL, 1)

            u = 0
            For i = 1 To sLG
                u = u + i
                If sPL <= u Then

                    fGetAddnLG = (sLG + 1) - i
                    Exit For
                End If
            Next i

        End With

    End Function

    ''' <summary>
    ''' Keeps the catch spot consistent with the gain: it does nothing on an incompletion and forces
    ''' the spot onto the gain in override cases.
    ''' </summary>
    Sub SetPassCatch()

        With glGame(glGlobal.RTSGame)
            If .Play.Complete = False Then
                Exit Sub
            End If
            ' End-zone overrides, Hail Marys and losses all put the catch exactly at the final
            ' gain, so the after-catch yardage is 0.
            If .Play.GoForEZ = True Then
                If .Play.OldLength = .Play.PassLength Then
                    .PassCatch = .Play.ReturnYds
                End If
            End If
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = True Then
                .PassCatch = .Play.ReturnYds
            End If
            'PEN
            If .Play.ReturnYds < 0 Then
                .PassCatch = .Play.ReturnYds
            End If
            IRN("Set Pass Catch")
            ' A catch beyond the gain is pulled back to the gain unless the roll is 1, so a spot
            ' past the gain is kept on roughly one roll in three.
            If .PassCatch > .Play.ReturnYds And fRand(3, 1) <> 1 Then '= Means defense acts itself.. rarely
                .PassCatch = .Play.ReturnYds
            End If
            ' No catch is left more than 2 yards past the gain; for example, a 9-yard catch on a
            ' 6-yard gain becomes 6.
            If .PassCatch > (.Play.ReturnYds + 2) Then
                .PassCatch = .Play.ReturnYds
            End If
            If .PassCatch > (.Play.ReturnYds + 2) Then
                .PassCatch = .Play.ReturnYds
            End If

            ' `.YardLine` is still the pre-play spot here, so a catch past the goal line falls
            ' back to the gain.
            If (.YardLine + .PassCatch) > 99 Then
                .PassCatch = .Play.ReturnYds
            End If

        End With

    End Sub
End Module
