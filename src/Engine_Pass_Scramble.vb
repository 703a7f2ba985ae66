Module Engine_Pass_Scramble
    Public Sub Scramble(ByVal sPen As Boolean)

        'This is the scramble play...
        Dim dx As Integer
        Dim bFum As Boolean
        Dim bTackle As Boolean
        Dim dver As String = ""
        Dim bLGRAdj As Integer
        Dim bHasKey As Boolean
        Dim bYR As Integer
        Dim bYds As Integer
        Dim sYds As String
        Dim bS As Integer
        Dim bS2 As Integer
        Dim bHasAdjusted As Boolean
        Dim sg As Integer
        Dim bFatigue As Integer
        Dim kk As Integer

        With glGame(glGlobal.RTSGame)

            'Make sure ChoosOBP for temp,
            .Play.ChooseOBP = False

            'First, let's get the rating...

            'Scrambles are medium-short runs, -1 from FinalRating
            dx = fRoundMe0(.Players(.Poss).Players(.QB(.Poss)).QBRB.Runs - 1)

            'Don't let the dx go below 0...
            If dx < 0 Then dx = 0

            'Add Dice and dx
            glGlobal.DiceLines(2) = "Rat: " + Format(dx + 1, "")

            ' OrigRat keeps the rating before the Hail Mary and defence changes. dx is 0-based and
            ' is shown 1-based.
            .TableRes.OrigRat = dx + 1

            'Is there a Hail Mary?
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary Then
                'Add 2 and set to max of 11
                dx = dx + 2
                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) + " +2 (HM)"
                bHasAdjusted = True
            End If

            'Def Effect
            'Simplified 10/12/07...
            'If D is between -7.49 and -2.5 its -1
            'If D is less than -7.49 its -2
            'If D is between 2.5 and 7.49 it is +1
            'If D is larger than 7.49 its +2
            Dim floatI As Single = .Teams(1 - .Poss).Ratings.RunDef
            ' RunDef -3 gives -1 and -8 gives -2. Anything strictly between -2.5 and 2.5 leaves dx
            ' unchanged.
            If floatI <= -2.5 AndAlso floatI >= -7.49 Then
                dx = dx - 1
                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) + " -1 (Def)"
                bHasAdjusted = True
            ElseIf floatI < -7.49 Then
                dx = dx - 2
                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) + " -2 (Def)"
                bHasAdjusted = True
            ElseIf floatI >= 2.5 AndAlso floatI <= 7.49 Then
                dx = dx + 1
                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) + " +1 (Def)"
                bHasAdjusted = True
            ElseIf floatI > 7.49 Then
                dx = dx + 2
                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) + " +2 (Def)"
                bHasAdjusted = True
            End If


            'Dont let dx go below 0...
            If dx < 0 Then dx = 0
            ' This keeps dx a valid column index from 0 to 11, so the shown rating stays between 1
            ' and 12.
            If dx > 11 Then dx = 11

            'Add Dice and dx
            If bHasAdjusted Then
                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) + " = " + Format(dx + 1, "")
            End If

            .TableRes.FinalRating = dx + 1


            'Put this at the top of the dice panel...
            glGlobal.RollDiceTitle = "Scramble"

            RollDice()

            'Play the Dice Roll first...
            ShowDice("Scramble", False)

            'The Yard Routine Roll is the first dice roll
            bYR = .Dice(1)
            bYds = .Dice(2)
            bS = .Dice(3)

            'Record the PBP Play...6 is Scramble...

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.QB(.Poss)).UID
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 6
            .Play.PlayType = 10


            'Next, let's see if there was a penalty...

            'Or, is this a forced penalty?
            If glUserOpt.Test_PenRun Or glUserOpt.Test_PenDefHold Or bYds = 1 And (bYR Mod 10) <= .PenCheck Then
                'This could be a penalty!
                GetPenalty(8)
            End If

            'See if the scramble was called back for Off penalty...
            If .Play.NoPlay Then
                ' An offensive penalty ends the play here, before yardage, fumbles, injuries and
                ' FinishPlay.
                Exit Sub
            End If


            'Now, let's get the communication...
            '18. Run\Scramble

            ShowComm("Run\Scramble", "Scramble", "", False, False)


            'First, let's get the result row (1-11) based on the YR...

            bS2 = 1
            'Now, looking for the line...
            Do
                ' The first three characters of each row are the highest YR for that row, and the
                ' first row whose bound is at least bYR wins. If no row matches, sg keeps its
                ' initial 0.
                If bYR <= Val(Left(glTables.Scramble(bS2), 3)) Then
                    sg = bS2
                    Exit Do
                End If
                bS2 = bS2 + 1
            Loop While bS2 <= 11

            'Next, if there is a Shadow QB, we can add 3 (for up to +3 YR or less)...
            If .Defense.ShadowQB Then

                'we need to compute the success percentage immediately...

                bFatigue = 90

                'maximum success degree rating
                If bFatigue > 100 Then bFatigue = 100

                'Succeed or not?
                IRN("Scramble-ShadowTgt")

                kk = fRand(100, 1)

                ' bFatigue is fixed at 90, so the shadow succeeds on 90 of 100 rolls and the
                ' failure line reads 10%.
                If kk <= bFatigue Then
                    'Success!
                    glGlobal.DiceLines(3) = "+3 (ShdQB)"
                    sg = sg + 3

                    'Don't let this go over 11
                    If sg > 11 Then sg = 11

                Else
                    'Failed
                    .Play.ShadowFail = True
                    glGlobal.DiceLines(3) = "Shadow Ineffective (" + Format(100 - bFatigue, "") + "%)"
                End If
            End If

            'Now, let's see if there is a Long Gain modifier based on the result row...

            If sg < 6 Then

                'Get the LGR Adj first
                'Load temp No
                dx = .Players(.Poss).Players(.QB(.Poss)).RB.LGR

                'Make sure we do a HM mod (lets face it, scrambles and HMs do work together
                'HM = +2
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary Then
                    dx = dx + 2
                    If dx > 9 Then dx = 9
                End If

                'No fatigue is considered

                'Get Def Adj Step 1-12-05
                bLGRAdj = fgetLGRAdj()
                If bLGRAdj <> 0 Then
                    glGlobal.DiceLines(4) = "Notes: LG Def Adj = " + Format(bLGRAdj, "")
                    glGlobal.DiceLines(4) = glGlobal.DiceLines(4) + ", LGR = " + Format(dx, "")
                Else
                    glGlobal.DiceLines(4) = "LGR = " + Format(dx, "")
                End If

                ' On long-gain rows dx becomes the LGR and also picks the table column below. On
                ' rows 6 and up dx stays the 0-11 scramble rating.
                .TableRes.FinalRating = dx

                dver = dver + "Long Gain - Rating=" + Format(dx, "")

            End If


            'Are we to adjust the line?
            If bLGRAdj Then

                ' bLGRAdj is only set on rows below 6, so rows 6-11 are never shifted. For
                ' example, row 2 with an adjustment of 3 gives -1, which is clamped to 1.
                sg = sg - bLGRAdj
                'Keep the adjusted line between 1 and 5...

                If sg < 1 Then sg = 1
                If sg > 5 Then sg = 5
            End If

            'Now, let's get the yards...
            .Table = 6

            ' Each table row holds a 3-character bound, then one 3-character column per rating:
            ' two yard digits at 4 + dx*3 and a code at 6 + dx*3. For dx = 2 the yards are
            ' characters 10-11 and the code is character 12.
            .Play.ReturnYds = Val(Mid(glTables.Scramble(sg), 4 + (dx * 3), 2))

            'Now, let's get the P value...
            sYds = Mid(glTables.Scramble(sg), 6 + (dx * 3), 1)

            Call SetRAdd(sYds, bS, bYR)

            .TableRes.FinalLine = sg

            'Is this player the Key?
            If .Defense.RunKey = .Play.Player Then
                bHasKey = True
            Else
                bHasKey = False
            End If


            If bHasKey Then
                'Need to check for a trap at the key...
                'Get the WH rating

                bFatigue = fAdjWH(.Players(.Poss).Players(.QB(.Poss)).RB.WH, .Poss, True)
                If .Defense.DDefense = 3 Then
                    'pure run coverage...helps spped guys get trapped
                    If (bYR Mod 10) < 6 And (bYR Mod 10) >= (6 - bFatigue) And .Play.ReturnYds > 0 Then
                        .Play.ReturnYds = 1
                    End If
                Else
                    'resst of the defenses...
                    If (bYR Mod 10) < 6 And (bYR Mod 10) >= (5 - bFatigue) And .Play.ReturnYds > 0 Then
                        .Play.ReturnYds = 1
                    End If
                End If

            End If

            'Here, we make sure we don't go past the End Zone...

            If (.Play.ReturnYds + .YardLine) > 100 Then .Play.ReturnYds = 100 - .YardLine

            ' Clamping a loss to the goal line leaves YardLine at 0, which the safety test below
            ' catches. At the 3, for example, a 5-yard loss becomes 3.
            If (.Play.ReturnYds + .YardLine) < 1 Then .Play.ReturnYds = 0 - .YardLine
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds

            'Yes yards!
            .YardLine = .YardLine + .Play.ReturnYds

            'New policy...Don't let run go BEYOND the End Zone
            If Not (.YardLine < 100) Then

                ' A conversion attempt that reaches the end zone counts as Good, not as a
                ' touchdown.
                If .Play.NeedXP Then
                    .Play.Good = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True

                Else
                    .Play.TD = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True

                    .Play.RushTD = True

                    If Not .Play.FlagDown Then
                        'Check for excessive taunting/celebration
                        CheckExcessive()
                    End If

                End If

            ElseIf .YardLine < 1 Then

                .Play.SAF = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True

            ElseIf bYR = 4 Or (bYR Mod 10) = 5 Or (bYR Mod 10) = 7 Or (bYR Mod 10) = 9 And Not bFum Then
                ' By operator precedence, the trailing And Not bFum applies only to the
                ' last-digit-9 test. Because this is an ElseIf, out of bounds is never set on a
                ' touchdown or a safety.
                .Play.OB = True
                .Play.PlayOB = True

                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
            End If

            GetTackle(.Defense.ShadowQB)

            ' bFum has not been assigned at this point, so it is False and the fumble path below
            ' opens only when bYds is 0.
            bTackle = bFum

            If bYds = 0 Then
                bTackle = True
            End If

            If Not .Play.TD And Not .Play.NeedXP And Not .Play.SAF And Not .Play.OB And bTackle Then
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.QB(.Poss)).UID
                FumbleIt(False, bFum, False, False, False, False, False)
            End If

            If Not glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble Then

                If Not .Play.TD And Not .Play.SAF And Not .Play.NeedXP And Not .Play.OB And bTackle Then

                    'Get Scramble Dummy Fumble options here...
                    IRN("Scramble-DummyFumble")

                    'Possible Dummy Fumble...
                    If fRand(glOptions.DummyFumbleNo, 1) = 1 Then
                        ' This is one chance in DummyFumbleNo; a value of 50 gives 2%.
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.QB(.Poss)).UID
                        DummyFumbleNo()
                    Else
                        CommRun(False, True, False)
                    End If


                Else
                    CommRun(False, True, False)

                End If

            End If



            .Play.PlayType = 10

            'Check if there is an injury somewhere...

            If Not .Play.FlagDown Then

                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then
                    'Do we have a Must Be Injured going?
                    If .Play.VeryOriginalQB > 0 And .Play.QBInj = 0 Then
                        'He hasn't been injured yet, he must be...b/c there was not an injury on the play
                        If .Players(.OldPoss).Players(.QB(.OldPoss)).MustBeInjured > 0 Then
                            ' This is checked against OldPoss rather than Poss, and only when
                            ' nothing else caused an injury on the play.
                            CheckMust(.OldPoss, 1)
                        End If

                    End If
                End If


                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InjuryType = 0 Then
                    CheckMustAll(0, .Play.Player)
                End If

            End If

            'Finish play after penatly
            If Not .Play.FlagDown Then

                'Now let's finish off the play
                FinishPlay(False)

            End If

        End With

    End Sub

End Module
