''' <summary>
''' Resolves one simulated pass play. Every routine reads and writes the shared game record
''' glGame(glGlobal.RTSGame), with play-by-play data in glGA, and builds the dice readout as text:
''' glGlobal.DiceLines(1) gets hurry and sack, (2) interception, (3) completion and (4) notes.
''' PassTheBallNew drives the play in a fixed order: it rolls the completion dice, calls
''' GetPassOutside (which reads those dice), rolls the pass dice, reads the defense, checks hurry
''' through fGetHurryAdj_V7, then sack or scramble, then an optional secondary receiver, then
''' penalties. It then builds an interception number and a completion number and passes the result
''' to Interception, CompletePass or IncompletePass. fAdjPRR, fGetPassKey and FGetRZOpt supply the
''' coverage, key and red-zone terms used along the way.
''' </summary>
Module Engine_Pass
    ''' <summary>
    ''' Returns the receiver's PRR adjusted by how far the value in stat slot Data(78) exceeds the
    ''' receiver's CPG, capped at 6. For example, with PRR 3, CPG 1 and Data(78) 2, the difference
    ''' is 1, so the rating becomes 3 + (1 + 1) * 2 = 7 and is then capped to 6.
    ''' </summary>
    Function fAdjPRR(sTeam As Integer, sPlayer As Integer) As Integer
        Dim rating As Integer
        Dim lep As Integer
        Dim pd_penalty As Integer
        Dim rzcg As Integer

        With glGame(glGlobal.RTSGame).Players(sTeam).Players(sPlayer)
            rating = .Rec.PRR
            ' With StatID 0 no stat record is read and lep stays 0, so the difference becomes
            ' -CPG. That leaves the rating unchanged unless CPG is also 0, in which case it gains
            ' 1.
            If .StatID > 0 Then
                lep = glGA(glGlobal.RTSGame).GAStats(.StatID).Data(78)
            End If
            ' A negative difference means Data(78) is below CPG. That case falls into the empty
            ' Case below and leaves the rating untouched.
            pd_penalty = lep - .Rec.CPG

            rzcg = .Rec.CPG

            Select Case pd_penalty

                Case Is < 0

                Case Else

                    ' CPG 1 doubles the step: a difference of 0 adds 2. CPG 2 with a difference of
                    ' 2 adds (2 + 1) * 2 - 1 = 5. CPG 2 with a difference of 0 falls to the Else
                    ' and adds 1, as does any other CPG.
                    If rzcg = 1 Then
                        rating = rating + (pd_penalty + 1) * 2
                    ElseIf rzcg = 2 And pd_penalty > 0 Then
                        rating = rating + (pd_penalty + 1) * 2 - 1
                    Else
                        rating = rating + pd_penalty + 1
                    End If

            End Select

            ' Only an upper bound is applied. Callers map 1 to 6 to coverage penalties, and a
            ' rating outside that range matches none of their cases.
            If rating > 6 Then rating = 6
        End With

        fAdjPRR = rating
    End Function

    ''' <summary>
    ''' Looks up the defensive note table by the current defense code and play number. Both serve
    ''' directly as array indexes, with no range check here.
    ''' </summary>
    Function fGetDefNote()
        With glGame(glGlobal.RTSGame)
            fGetDefNote = glDefNotes(.Defense.DDefense, .Play.PlayNumber)
        End With
    End Function

    ''' <summary>
    ''' Sums the modifier added to the passer's hurry rating and appends each term to DiceLines(1).
    ''' sHurryAdj is only ever set to True, never cleared, so the caller must pass it in as False.
    ''' Blitz terms also store their value in .BlitzAdj, which PassTheBallNew uses to tell whether
    ''' the blitz alone caused a hurry.
    ''' </summary>
    Function fGetHurryAdj_V7(ByRef sHurryAdj As Boolean, sSwitch_V7 As Integer) As Integer
        Dim adj As Integer

        With glGame(glGlobal.RTSGame)

            adj = 0

            'Short Pass on Pass Play

            If .Play.PassLength = 5 And (.Defense.DDefense < 8 Or .Defense.DDefense > 10) Then
                ' Pass length 5 against any defense outside codes 8 to 10 adds 10. Codes 8 to 10
                ' get their own blitz terms instead.
                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +10 (SP)"
                sHurryAdj = True
                adj = adj + 10
            End If

            'Prevent Defense

            If .Defense.DDefense = 11 Then
                ' Code 11 adds 5. This can stack with the length-5 term above, for a total of +15.
                adj = adj + 5
                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +5 (Prv)"
                sHurryAdj = True
            End If

            'Zone/Man Blitz

            If (.Defense.DDefense = 8 Or .Defense.DDefense = 9) And .Play.PassLength = 2 Then
                ' For codes 8 and 9, exactly one of the four length checks here and below can
                ' match, so .BlitzAdj is written once. Length 5 against 8 or 9 matches none and
                ' gets no term at all.
                adj = adj - 15
                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -15 (BLZ)"
                sHurryAdj = True
                .BlitzAdj = -15
            End If

            If (.Defense.DDefense = 8 Or .Defense.DDefense = 9) And .Play.PassLength = 1 Then
                adj = adj - 20
                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -20 (BLZ)"
                sHurryAdj = True
                .BlitzAdj = -20
            End If

            If (.Defense.DDefense = 8 Or .Defense.DDefense = 9) And .Play.PassLength = 3 Then
                adj = adj - 10
                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -10 (BLZ)"
                sHurryAdj = True
                .BlitzAdj = -10
            End If

            If (.Defense.DDefense = 8 Or .Defense.DDefense = 9) And .Play.PassLength = 4 Then
                adj = adj - 5
                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -5 (BLZ)"
                sHurryAdj = True
                .BlitzAdj = -5
            End If

            ' Code 10 covers every pass length. Length 3, and any value not named, falls to the
            ' Else for -20. For example, length 1 gives -30 and sets BlitzAdj to -30.
            If .Defense.DDefense = 10 Then
                If .Play.PassLength = 5 Then
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -10 (BLZ)"
                    sHurryAdj = True
                    adj = adj - 10
                    .BlitzAdj = -10
                ElseIf .Play.PassLength = 4 Then
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -15 (BLZ)"
                    sHurryAdj = True
                    adj = adj - 15
                    .BlitzAdj = -15
                ElseIf .Play.PassLength = 2 Then
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -25 (BLZ)"
                    sHurryAdj = True
                    adj = adj - 25
                    .BlitzAdj = -25
                ElseIf .Play.PassLength = 1 Then
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -30 (BLZ)"
                    sHurryAdj = True
                    adj = adj - 30
                    .BlitzAdj = -30
                Else
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -20 (BLZ)"
                    sHurryAdj = True
                    .BlitzAdj = -20
                    adj = adj - 20
                End If

            End If

            'Play Action

            If .PlayAction Then
                ' Play action against codes below 3, or 13 and 14, adds the Hur_PA_RD option. Code
                ' 3 with a run key adds Hurr_PA_APRK instead. The two sets of codes do not
                ' overlap, so at most one of these applies.
                If .Defense.DDefense < 3 Or .Defense.DDefense = 13 Or .Defense.DDefense = 14 Then
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +" & Format$(glOptions.Hur_PA_RD, "") & " (PA/RD)"
                    sHurryAdj = True
                    adj = adj + glOptions.Hur_PA_RD
                End If

                If .Defense.DDefense = 3 And .Defense.RunKey > 0 Then
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +" & Format$(glOptions.Hurr_PA_APRK, "") & " (PA/APRK)"
                    sHurryAdj = True
                    adj = adj + glOptions.Hurr_PA_APRK
                End If
            Else
                ' Without play action the same run-defense codes add Hurr_Pass_RD. Code 3 gets
                ' nothing here.
                If .Defense.DDefense < 3 Or .Defense.DDefense = 13 Or .Defense.DDefense = 14 Then
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +" & Format$(glOptions.Hurr_Pass_RD, "") & " (RunD)"
                    sHurryAdj = True
                    adj = adj + glOptions.Hurr_Pass_RD
                End If
            End If

            ' A positive switch result costs 5 only when no SDCB assignment is on the play.
            If sSwitch_V7 > 0 And .Play.SDCB = 0 Then
                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -5 (Switch)"
                sHurryAdj = True
                adj = adj - 5
            End If

        End With

        ' Worked case: code 9, length 1, no play action, switch result 2, SDCB 0. The sum is -20 -
        ' 5 = -25, and BlitzAdj is -20.
        fGetHurryAdj_V7 = adj
    End Function


    ''' <summary>
    ''' True only when ThisPlay is 3 and the current target sits in either DC slot. Any other
    ''' ThisPlay returns False.
    ''' </summary>
    Function fIsDoubled() As Boolean
        fIsDoubled = False
        With glGame(glGlobal.RTSGame)
            If .Play.ThisPlay = 3 Then
                If .Defense.DC(1) = .Play.Player Then fIsDoubled = True
                If .Defense.DC(2) = .Play.Player Then fIsDoubled = True
            End If
        End With
    End Function

    ''' <summary>
    ''' For ThisPlay 4 the target is checked against the PassKey slot. For every other ThisPlay it
    ''' is checked against the two DC slots.
    ''' </summary>
    Function fGetPassKey() As Boolean
        fGetPassKey = False
        With glGame(glGlobal.RTSGame)
            If .Play.ThisPlay = 4 Then
                If .Defense.PassKey = .Play.Player Then fGetPassKey = True
            Else
                If .Defense.DC(1) = .Play.Player Then fGetPassKey = True
                If .Defense.DC(2) = .Play.Player Then fGetPassKey = True
            End If
        End With
    End Function

    ''' <summary>
    ''' Returns the season red-zone option. When the yard line is under 90 and a divisor is set, the
    ''' option is divided by it. The quotient is converted back to Integer, so an RZ of 5 with
    ''' divisor 2 gives 2.5, which rounds to even and returns 2. A divisor of 0 skips the division
    ''' entirely.
    ''' </summary>
    Function FGetRZOpt(YL As Integer) As Integer
        FGetRZOpt = glSeasonOpt.RZ
        If YL < 90 And glOptions.RZDivisor > 0 Then
            FGetRZOpt = FGetRZOpt / glOptions.RZDivisor
        End If
    End Function

    ''' <summary>
    ''' Resolves one pass from snap to result. Each early Exit Sub (the UP_Pass path, the end-zone
    ''' throw-away, or a no-play penalty) leaves the play finished. The locals are saved copies of
    ''' the starting state, dice, and the running totals for sack, interception and completion.
    ''' </summary>
    Sub PassTheBallNew()
        Dim prrAdj As Integer
        Dim penaltyCheck As Boolean
        Dim xdcBonus As Boolean
        Dim prr As Integer
        Dim sacked As Boolean
        Dim scrambled As Boolean
        Dim compRating As Single
        Dim grounding As Boolean
        Dim paAdj As Integer
        Dim hurryShown As Boolean
        Dim intChanged As Boolean
        Dim compChanged As Boolean
        Dim sackChanged As Single
        Dim outsideAdj As Integer
        Dim coverAdj As Integer
        Dim blitzHurry As Boolean
        Dim isBlitz As Boolean
        Dim blitzEffect As Integer
        Dim sameRecBlitz As Boolean
        Dim defTotal As Integer
        Dim intoDC As Boolean
        Dim keyedDC As Boolean
        Dim sameRecHurry As Boolean
        Dim keyedTRP As Boolean

        Dim i As Integer
        Dim passKey As Boolean
        Dim redPlayAdj As Integer
        Dim yppAdj As Single
        Dim sackBase As Single
        Dim origPlayer As Integer
        Dim hurryNum As Integer
        Dim intNum As Single
        Dim recPCR As Single
        Dim rzAdj As Single
        Dim origThisPlay As Integer
        Dim origLength As Integer
        Dim firstDice As Integer
        Dim int100 As Boolean
        Dim intDC As Integer
        Dim hurryAdj As Integer
        Dim tempAdj As Single
        Dim switchRes As Integer
        Dim sackDisplay As Single
        Dim fatigueFactor As Integer
        Dim defSack As Integer
        Dim dice1 As Integer
        Dim weatherAdj As Single
        Dim paExtra As Integer
        Dim secRolled As Boolean
        Dim dice2 As Integer
        Dim origPlayNumber As Integer
        Dim dice3 As Integer
        Dim lpaAdj As Integer
        Dim isSack As Boolean
        Dim int100Chance As Integer
        Dim icRoll As Integer
        Dim recName As String
        Dim cgf As Single
        Dim ypp As Single
        Dim defPC As Single
        Dim intCGF As Integer
        Dim switchCopy As Integer
        Dim startThisPlay As Integer
        Dim startPlayType As Integer
        Dim startPlayer As Integer
        Dim noXDC As Boolean
        Dim intDivisor As Integer = 1

        With glGame(glGlobal.RTSGame)

            ' The passer is fixed here, and every hurry, sack, scramble, interception and
            ' completion rating below reads from this reference.
            Dim qb As c_PlayerStats = .Players(.Poss).Players(.QB(.Poss))

            ' The starting play type, target and ThisPlay are kept so the code can later tell
            ' whether a secondary-receiver step changed the target. The xDC bonus depends on this.
            startPlayType = .Play.PlayType
            startPlayer = .Play.Player
            startThisPlay = .Play.ThisPlay
            fatigueFactor = 1
            ' Cleared so the blitz-hurry test compares against this play's blitz term only.
            .BlitzAdj = 0
            .TableRes.OrigRat = .Play.PassLength

            ' A sack happens later when dice1 reaches sackBase, so a larger sackBase means fewer
            ' sacks. The displayed figure is 101 - sackBase. For example, QB sack 90 and defense
            ' sack 5 give sackBase 85, displayed as 16.
            defSack = .Teams(1 - .Poss).Ratings.Sack
            sackBase = qb.QB.Sack - defSack
            sackDisplay = 101 - sackBase

            IRN("RK Dice")
            ' RKDice supplies the units digit of the two-digit hurry roll, which is dice2 * 10 +
            ' RKDice.
            .Play.RKDice = fRand(10, 1) - 1

            ' These are restored if a secondary-receiver step picks the same receiver, because
            ' that step may have rewritten the pass length and play number.
            origPlayer = .Play.Player
            origThisPlay = .Play.ThisPlay
            origPlayNumber = .Play.PlayNumber
            origLength = .Play.PassLength

            .Play.OldLength = .Play.PassLength


            ShowDD()

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = qb.UID

            rzAdj = 0
            If .YardLine > 79 Then
                rzAdj = qb.QB.RZP + FGetRZOpt(.YardLine)
                If .Teams(1 - .Poss).Ratings.YPP < 0 Then
                    yppAdj = -Math.Round(-.Teams(1 - .Poss).Ratings.YPP / 10, 0)
                Else
                    yppAdj = Math.Round(.Teams(1 - .Poss).Ratings.YPP / 10, 0)
                End If
                yppAdj = 0
            End If


            ' The defense's YPP term and the offense's CGF term are fetched now and applied to the
            ' completion rating near the end.
            ypp = fGetYPP(1 - .Poss, 1)
            cgf = fGetCGF(.Poss, 1)

            glGlobal.RollDiceTitle = "Comp Dice"
            ' The first roll is stored as the completion dice before GetPassOutside runs, because
            ' that routine reads CompDice(1).
            RollDice()
            .Play.CompDice(1) = .Dice(1)
            .Play.CompDice(2) = .Dice(2)
            .Play.CompDice(3) = .Dice(3)

            GetPassOutside()

            glGlobal.RollDiceTitle = "Pass"
            ' The second roll drives the play. dice1 decides snap events, scramble, sack,
            ' interception and completion. dice2 decides hurry and the penalty check, and dice1
            ' with dice3 decide the switch. firstDice keeps the original dice1 for
            ' GetSecondaryReceiver0.
            RollDice()
            ShowDice("Pass", False)
            dice1 = .Dice(1)
            dice2 = .Dice(2)
            dice3 = .Dice(3)
            firstDice = .Dice(1)

            GetDefense()

            ' The SDCB assignment is cleared when the global option is off, when the season
            ' override is set, or against codes 7, 16 and 11.
            If glGlobalOpt.SDCB = False Or glSeasonOpt.OverRideSDCB_OFF Or .Defense.DDefense = 7 Or .Defense.DDefense = 16 Or .Defense.DDefense = 11 Then ClearSDCB()

            ' A keyed target on ThisPlay 3 marks keyedDC, which drives the IntoDC commentary, and
            ' computes prrAdj, which is handed to CompletePass.
            If fGetPassKey() = True And .Play.ThisPlay = 3 Then
                keyedDC = True

                prrAdj = fAdjPRR(.Poss, .Play.Player)

                If .Defense.TRP = True Then keyedTRP = True
            End If

            If keyedDC = True Then

                If .Defense.DC(1) = 0 Then keyedDC = True

            End If

            ' Codes 8 to 10 are blitzes. For these, blitzEffect replaces DefAdj in both the
            ' interception and completion terms.
            Select Case .Defense.DDefense
                Case 8, 9, 10
                    isBlitz = True
                Case Else
            End Select

            ' Play action needs a play number of 7 or more and a nonzero first formation entry.
            ' Otherwise it is switched off for this play.
            If .Play.PlayNumber < 7 Then .PlayAction = False

            If .Formation(.Poss, 1) = 0 Then .PlayAction = False

            ' Keeps a rolling history of the last five pass lengths. For example, "12345" followed
            ' by length 3 becomes "23453".
            .Teams(.Poss).Last5Pass = Right$(.Teams(.Poss).Last5Pass, 4) & Format$(.Play.PassLength, "")

            'Play Action

            If .PlayAction = True Then

                ' A positive paAdj is added to sackBase, making sacks less likely, and later to
                ' the completion rating. Codes 3 and 5 without a run key leave it at 0.
                Select Case .Defense.DDefense
                    Case 1, 2, 12, 13, 14
                        paAdj = glOptions.PARun
                    Case 3, 5
                        If .Defense.RunKey > 0 Then paAdj = glOptions.PAAP
                    Case Else
                        paAdj = glOptions.PAWrong
                End Select

            End If

            ' The outside guess only counts from play number 6 upward, against the listed codes,
            ' when the defense called Outside. A pass thrown outside gets -4 (OvO); a pass not
            ' thrown outside gets +4 (IvO). This value then shifts the sack, interception and
            ' completion terms.
            If .Play.PlayNumber > 5 Then


                Select Case .Defense.DDefense
                    Case 3, 4, 5, 6, 7, 11, 15, 16
                        If .Defense.Outside Then
                            If .Play.PassOutside Then
                                outsideAdj = -4
                            Else
                                outsideAdj = 4
                            End If

                        End If
                End Select
            End If

            ' These codes cannot carry an Outside call, so the flag is cleared after the guess has
            ' been scored.
            Select Case .Defense.DDefense
                Case 1, 2, 8, 9, 10, 12, 13, 14
                    .Defense.Outside = False

            End Select

            CommDefense()


            ' intoDC starts True for ThisPlay 3 when any DC or PassKey slot is filled. It then
            ' drops if the target is itself a DC slot, or if a two-DB setup leaves the key slots
            ' empty on a non-8/9 defense.
            If .Play.ThisPlay = 3 Then intoDC = True
            If .Defense.DC(1) = 0 And .Defense.DC(2) = 0 And .Defense.PassKey = 0 Then intoDC = False


            If .Play.ThisPlay = 3 Then

                If .Defense.DC(1) = .Play.Player Then intoDC = False
                If .Defense.DC(2) = .Play.Player Then intoDC = False
                If .Defense.DDefense <> 8 And .Defense.DDefense <> 9 Then
                    If .Defense.DC(2) = 0 And .Defense.PassKey = 0 Then
                        If .Defense.TRP = False And .Defense.D2DB = True Then intoDC = False
                    End If
                    If .Defense.DC(1) = 0 And .Defense.DC(2) = 0 And .Defense.D2DB = True Then intoDC = False
                End If
            End If


            ' Snap events are skipped only in college overtime. They need no delay, dice2 and
            ' dice3 both 0, and an odd dice1 ending in 1 or 9. If fUPPass returns True, it has
            ' resolved the whole play.
            If glUserOpt.College = False Or glGA(glGlobal.RTSGame).OT = False Then
                If .Delay = False Then
                    If dice2 = 0 And dice3 = 0 And dice1 Mod 2 = 1 Then


                        If dice1 Mod 10 = 1 Or dice1 Mod 10 = 9 Then

                            If UP_Pass.fUPPass() Then Exit Sub

                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = False
                            If .Play.QBInj = 1 Then

                                ' When QBInj is 1, an even third die adds defensive penalty 9 to
                                ' the play.
                                If .Dice(3) Mod 2 = 0 Then
                                    .Play.NoPens = .Play.NoPens + 1
                                    .Play.PenTeam = 1 - .Poss
                                    .Play.PenNo = 9
                                    .Play.FlagDown = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' A delay ends the play as a penalty. All of the pass resolution below sits in the
            ' Else branch and is skipped.
            If .Delay = True Then
                .Play.PlayType = 3

                ShowComm("Snap\Snap", "Delay", "", False, False)


                GetPenalty(2)
            Else

                If .PlayAction = False Then
                    ShowComm("Snap\Snap", "Pass", "", False, False)
                Else
                    ShowComm("Snap\Snap", "PlayAction", "", False, False)
                End If

                .Play.ReturnYds = 0
                ' Any of the test switches forces a penalty check. Otherwise one happens only when
                ' dice2 is 1 and dice1's last digit is at most PenCheck.
                If glUserOpt.Test_PenPass = True Or glUserOpt.Test_PenDelay = True Or glUserOpt.Test_PenDefHold = True Or glUserOpt.Test_PenIllPass = True Or (dice2 = 1 And dice1 Mod 10 <= .PenCheck) Then penaltyCheck = True

                ' By its later uses, the switch result is 1 for the secondary-receiver reroll path
                ' and 2 or 3 for DC switches. It is overwritten to 4 when a hurry sends the pass
                ' to a different receiver.
                switchRes = fDoesHeSwitch(dice1, dice3)
                switchCopy = switchRes

                If glUserOpt.DRComm = True Then
                    If dice3 = 9 And .Play.PlayNumber <> 4 Then
                        ShowDiceComm("Pass", True)

                    Else
                        ShowDiceComm("Pass", False)
                    End If
                End If

                glGlobal.DiceLines(1) = "Hurry: " & Format$(qb.QB.HUR, "")
                hurryAdj = fGetHurryAdj_V7(hurryShown, switchRes)
                ' The hurry number is the passer's HUR plus the summed modifiers. The total is
                ' shown only if some modifier applied.
                hurryNum = qb.QB.HUR + hurryAdj
                If hurryShown = True Then glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " = " & Format$(hurryNum, "")
                glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " Sack: " & Format$(Int(sackDisplay), "")
                If 101 - sackBase <> sackDisplay Then
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +" & Format$(-glOptions.DCSack, "") & " (DC)"
                    sackChanged = -1
                End If

                ' Every sack modifier below moves sackBase. Adding makes a sack harder to reach
                ' and shows as a minus on the displayed figure; subtracting does the reverse.
                If .Defense.DDefense = 11 Or .Defense.DDefense = 14 Then
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -4 (ORn/Pv)"
                    sackChanged = -1
                    sackBase = sackBase + 4
                End If

                If outsideAdj = 4 Then
                    sackBase = sackBase + 4
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -4 (IvO)"
                    sackChanged = -1
                End If

                If outsideAdj = -4 Then
                    sackBase = sackBase - 4
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +4 (OvO)"
                    sackChanged = -1
                End If

                paExtra = 0

                ' Long and medium-long passes stretch the play-action effect by PAL or PAML in the
                ' same direction. For example, paAdj 3 with PAL 2 on length 1 raises sackBase by
                ' 5, shown as "-5 (P/A)".
                If .Play.PassLength = 1 Then
                    If paAdj > 0 Then paExtra = glOptions.PAL
                    If paAdj < 0 Then paExtra = -glOptions.PAL
                End If

                If .Play.PassLength = 2 Then
                    If paAdj > 0 Then paExtra = glOptions.PAML
                    If paAdj < 0 Then paExtra = -glOptions.PAML
                End If


                If paAdj > 0 Then
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -" & Format$(paAdj + paExtra, "") & " (P/A)"
                    sackChanged = -1
                End If
                If paAdj < 0 Then
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +" & Format$(-paAdj - paExtra, "") & " (P/A)"
                    sackChanged = -1
                End If

                sackBase = sackBase + paAdj + paExtra

                ' Pass-rush and zone codes 4, 6, 7, 15 and 16 lower sackBase by 4.
                If .Defense.DDefense = 4 Or .Defense.DDefense = 7 Or .Defense.DDefense = 6 Or .Defense.DDefense = 15 Or .Defense.DDefense = 16 Then
                    sackBase = sackBase - 4
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +4 (PS/Z)"
                    sackChanged = -1
                End If

                If .Defense.DDefense = 12 Then
                    sackBase = sackBase - 4
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +4 (RunBlz)"
                    sackChanged = -1
                End If

                If .Formation(.Poss, 3) = 5 Then
                    sackBase = sackBase - 4
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " +4 (5WR)"
                    sackChanged = -1
                End If

                ' A screen moves sackBase halfway toward 100. For example, 80 becomes 90. With 85
                ' the half is 7.5, which CInt rounds to even as 8, giving 93.
                If .Play.PlayNumber = 4 Then

                    Dim screenAdj As Integer = CInt((100 - sackBase) / 2)

                    sackBase = sackBase + screenAdj

                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " -" & screenAdj & " (Screen)"
                    sackChanged = -1

                End If

                tempAdj = 0

                passKey = fGetPassKey()

                ' sackBase becomes a whole number before it is compared with dice1, and the final
                ' figure is printed only if some modifier changed it.
                sackBase = fRoundMe0(sackBase)

                If sackChanged <> 0 Then
                    glGlobal.DiceLines(1) = glGlobal.DiceLines(1) & " = " & Format$(Int(101 - sackBase), "")
                End If

                ' The play is hurried when the two-digit roll reaches hurryNum. It counts as a
                ' blitz hurry when the roll is also below hurryNum - BlitzAdj, the value without
                ' the blitz term. For example, hurryNum 60 with BlitzAdj -15 gives 75, so a roll
                ' of 65 is a blitz hurry.
                If dice2 * 10 + .Play.RKDice >= hurryNum Then
                    If (dice2 * 10 + .Play.RKDice) < (hurryNum - .BlitzAdj) Then blitzHurry = True
                    .Play.Hurried = True
                    .Play.Hurry = True
                    If blitzHurry = True Then
                        ShowComm("Pass\Hurry", "HurryBlitz", "", False, False)
                    Else
                        ShowComm("Pass\Hurry", "Hurry", "", False, False)
                    End If


                    ' A hurried end-zone throw with dice1 over 50 is written to play-by-play and
                    ' ends at once as an incompletion.
                    If .Play.GoForEZ Then

                        If dice1 > 50 Then

                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = qb.UID
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = (.Play.ThisPlay = 4)
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID

                            IncompletePass(True)
                            Exit Sub
                        End If
                    End If

                    isSack = False

                    If dice1 >= sackBase Then isSack = True
                    ' The scramble test comes first, so a dice1 at or below SCR scrambles even
                    ' when it would also reach sackBase.
                    If dice1 <= qb.QB.SCR Then

                        Scramble(penaltyCheck)

                        scrambled = True

                    Else
                        If isSack = True Then
                            Sack(penaltyCheck)
                            sacked = True

                        Else

                            ' A hurried pass with neither sack nor scramble rerolls all three dice
                            ' and picks a secondary receiver. The new dice1 decides the
                            ' interception and completion that follow.
                            glGlobal.RollDiceTitle = "SecR"
                            RollDice()
                            ShowDice("SecR", False)
                            dice1 = .Dice(1)
                            dice2 = .Dice(2)
                            dice3 = .Dice(3)


                            secRolled = True

                            GetSecondaryReceiverNew(True)


                            ' If the same receiver comes back, the saved length and play number
                            ' are restored. Any other receiver forces switch result 4, replacing
                            ' whatever fDoesHeSwitch returned.
                            If .Play.Player = origPlayer And .Play.ThisPlay = origThisPlay Then
                                .Play.PassLength = origLength
                                .Play.PlayNumber = origPlayNumber
                                sameRecHurry = True
                            Else
                                switchRes = 4
                            End If

                            IRN("Pass IG")

                            If fRand(glOptions.IG, 1) = 1 Then
                                If .Play.NeedXP = False And .Down < 4 Then
                                    If Not (glUserOpt.College And .YardLine < 22) Then
                                        grounding = True
                                        penaltyCheck = False
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If

                ' Cleared before fSwitchForDC can set it again. It is read by the SRDC
                ' interception term.
                .SwitchDC = False

                If sacked = False And scrambled = False Then
                    ' A DC switch (2 or 3) is cancelled unless fSwitchForDC approves it.
                    If switchRes = 2 Or switchRes = 3 Then

                        If fSwitchForDC() = False Then switchRes = 0
                    End If
                    If switchRes = 1 Then

                        ' Switch result 1 picks the receiver from the first roll, then rerolls.
                        ' Landing on the same receiver cancels the switch, and on a blitz it sets
                        ' sameRecBlitz for the commentary below.
                        GetSecondaryReceiver0(firstDice)

                        glGlobal.RollDiceTitle = "SecR (9)"
                        secRolled = True
                        RollDice()
                        ShowDice("SecR", False)

                        dice1 = .Dice(1)
                        dice2 = .Dice(2)
                        dice3 = .Dice(3)


                        If .Play.Player = origPlayer And .Play.ThisPlay = origThisPlay Then
                            .Play.PassLength = origLength
                            .Play.PlayNumber = origPlayNumber
                            If isBlitz = True Then sameRecBlitz = True

                            switchRes = 0

                        End If
                    End If

                    ' DefAdj is computed for every play, but blitzEffect exists only on blitzes
                    ' and replaces DefAdj in both rating sums.
                    .Play.DefAdj = fGetDefEffect(.Play.PlayNumber, .Defense.DDefense, False)
                    If isBlitz = True Then blitzEffect = fGetBlitzEffect(.Play.PlayNumber, .Defense.DDefense, .Play.Hurried, 0)

                    If .YardLine > 79 Then

                        If .Play.ThisPlay = 3 Then

                            If .Players(.Poss).Players(.Play.Player).Rec.RZRat > 0 Then rzAdj = rzAdj + 2
                            If .Players(.Poss).Players(.Play.Player).Rec.RZPlus = 1 Then rzAdj = rzAdj + 2
                            If .Players(.Poss).Players(.Play.Player).Rec.RZPlus = 2 Then rzAdj = rzAdj + 4

                        End If
                    Else
                        rzAdj = 0
                    End If

                    ' Play-by-play is written only after the receiver is final, so
                    ' secondary-receiver changes are captured.
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                    If .Play.ThisPlay = 4 Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = True


                    ' A penalty that wipes out the play sets PlayType 1 and stops before any
                    ' rating is built.
                    If penaltyCheck = True Then GetPenalty(2)
                    If .Play.NoPlay = True Then
                        .Play.PlayType = 1
                        Exit Sub
                    End If

                    'IllegalContact
                    If .Play.PassLength < 4 Then
                        ' Passes shorter than length 4 against codes 5, below 3, or 13 and 14 get
                        ' an illegal contact roll against the option. It flags penalty 28 on the
                        ' defense but leaves the play live, so resolution continues.
                        If .Defense.DDefense = 5 Or .Defense.DDefense < 3 Or .Defense.DDefense = 13 Or .Defense.DDefense = 14 Then

                            IRN("Illegal Contact Pen")

                            icRoll = fRand(100, 1)
                            If icRoll <= glOptions.IllegalContact Then

                                .Play.FlagDown = True
                                .Play.PenTeam = 1 - .Poss

                                .Play.NoPens = .Play.NoPens + 1
                                .Play.PenNo = 28

                                .Play.NoPlay = False
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).NoPlay1 = False
                                .Play.NewFlagWhen = 2

                            End If
                        End If
                    End If

                    ' Commentary only. The receiver named is always the original target, taken
                    ' from origPlayer.
                    Select Case switchRes

                        Case 0

                            If keyedDC = True And .Play.SDCB = 0 Then
                                ShowComm("Pass\Shift", "IntoDC", "", False, False)

                                If startPlayer <> .Play.Player Or startThisPlay <> .Play.ThisPlay Then
                                    switchCopy = switchCopy
                                End If
                            ElseIf keyedTRP = True And .Play.SDCB = 0 Then
                                ShowComm("Pass\Shift", "IntoTDC", "", False, False)

                                If startPlayer <> .Play.Player Or startThisPlay <> .Play.ThisPlay Then
                                    switchCopy = switchCopy
                                End If
                            ElseIf sameRecBlitz = True Then


                                If origThisPlay = 4 Then
                                    recName = Trim$(.Players(.Poss).Players(origPlayer).sName)
                                Else
                                    recName = Trim$(.Players(.Poss).Players(origPlayer).sName)
                                End If


                                ShowComm("Pass\Shift", "XShiftSCBlitz", recName, False, False)

                            End If

                        Case 1
                            recName = Trim$(.Players(.Poss).Players(origPlayer).sName)

                            If isBlitz = True Then
                                ShowComm("Pass\Shift", "ShiftSCBlitz", recName, False, False)
                            Else
                                ShowComm("Pass\Shift", "ShiftSC", recName, False, False)
                            End If
                        Case 2
                            recName = Trim$(.Players(.Poss).Players(origPlayer).sName)

                            If .Play.SDCB > 0 Then
                                ShowComm("Pass\Shift", "ShiftSDCB", recName, False, False)
                            Else
                                ShowComm("Pass\Shift", "Shift", recName, False, False)
                            End If

                        Case 3
                            recName = Trim$(.Players(.Poss).Players(origPlayer).sName)
                            ShowComm("Pass\Shift", "ShiftTC", recName, False, False)
                        Case 4

                            If sameRecHurry = False Then
                                ShowComm("Pass\Hurry", "HurryShift", "", False, False)
                                If startPlayer = .Play.Player And startThisPlay = .Play.ThisPlay Then
                                    switchCopy = switchCopy
                                End If
                            End If

                    End Select


                    ' Any positive switch result also shows the dice commentary for the secondary
                    ' roll.
                    If switchRes > 0 Then
                        If glUserOpt.DRComm = True Then

                            ShowDiceComm("SecR", False)

                        End If
                    End If

                    ' An interception happens when dice1 reaches intNum, so every subtraction
                    ' below makes an interception more likely. The base is the passer's rating
                    ' minus the defense's.
                    intNum = qb.QB.Intercept

                    intNum = intNum - .Teams(1 - .Poss).Ratings.Intercept


                    glGlobal.DiceLines(2) = "Int: " & Format$(Math.Round(intNum, 1), "")

                    passKey = fGetPassKey()

                    ' A quarter of blitzEffect, or of DefAdj otherwise, goes to intNum, with
                    ' intDivisor left at 1. For example, blitzEffect -8 lowers intNum by 2.
                    If isBlitz = True Then
                        If blitzEffect <> 0 Then
                            If blitzEffect / 4 / intDivisor > 0 Then
                                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +" & Format$(blitzEffect / 4, "") & " (Def)"
                                intChanged = True
                            ElseIf blitzEffect / 4 / intDivisor < 0 Then
                                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " " & Format$(blitzEffect / 4, "") & " (Def)"
                                intChanged = True
                            End If

                            intNum = CSng(intNum + blitzEffect / 4 / intDivisor)
                        End If
                    Else
                        If .Play.DefAdj <> 0 Then

                            If .Play.DefAdj / 4 / intDivisor > 0 Then
                                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +" & Format$(.Play.DefAdj / 4 / intDivisor, "") & " (Def)"
                                intChanged = True
                            ElseIf .Play.DefAdj / 4 / intDivisor < 0 Then
                                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " " & Format$(.Play.DefAdj / 4 / intDivisor, "") & " (Def)"
                                intChanged = True
                            End If

                        End If

                        intNum = CSng(intNum + .Play.DefAdj / 4 / intDivisor)
                    End If

                    ' The DC penalty depends on pass length and comes from the options table.
                    intDC = glOptions.IntDC(.Play.PassLength)

                    If passKey = True Then
                        ' On ThisPlay 4 the target is the PassKey player. A PRR of 1 softens a DC
                        ' penalty of 2 down to 1.
                        If .Play.ThisPlay = 4 Then
                            prr = fAdjPRR(.Poss, .Play.Player)
                            If prr = 1 And intDC = 2 Then intDC = 1

                            intNum = intNum - intDC
                            glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " -" & Format$(intDC, "") & " (DC)"
                            intChanged = True
                        Else
                            ' On other plays the keyed receiver was thrown to directly, so intoDC
                            ' is cleared. Triple coverage doubles the penalty with no PRR
                            ' softening. The prr set here is reused by the keyed coverage table in
                            ' the completion rating.
                            intoDC = False
                            prr = fAdjPRR(.Poss, .Play.Player)

                            If .Defense.TRP Then
                                intNum = intNum - intDC * 2
                                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " -" & Format$(intDC * 2, "") & " (TC)"
                                intChanged = True
                            Else
                                If prr = 1 And intDC = 2 Then intDC = 1

                                intNum = intNum - intDC
                                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " -" & Format$(intDC, "") & " (DC)"
                                intChanged = True
                            End If
                        End If
                    End If

                    ' Aggressive defense costs 4 on interception here and adds 8 to completion
                    ' later.
                    If .Defense.AGG = True Then
                        intNum = intNum - 4
                        glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " -4 (AGG)"
                        intChanged = True
                    End If

                    If .TE3(.Poss) = True Then
                        intNum = intNum - 1
                        glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " -1 (3TE)"
                        intChanged = True
                    End If

                    If outsideAdj = 4 Then
                        intNum = intNum + 1
                        glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +1 (IvO)"
                        intChanged = True
                    End If

                    If outsideAdj = -4 Then
                        intNum = intNum - 1
                        glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " -1 (OvO)"
                        intChanged = True
                    End If

                    If .SwitchDC = True And .Play.SDCB = 0 Then
                        intNum = intNum - 1
                        glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " -1 (SRDC)"
                        intChanged = True
                    End If

                    ' The per-length option is added for lengths 1 to 5. A screen thrown to
                    ' ThisPlay 4 adds IntS + 1, and that total is shown only when IntS is
                    ' positive.
                    Select Case .Play.PassLength
                        Case 1
                            If glOptions.IntL > 0 Then
                                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +" & Format$(glOptions.IntL, "") & " (L)"
                                intChanged = True
                            ElseIf glOptions.IntL < 0 Then
                                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " " & Format$(glOptions.IntL, "") & " (L)"
                                intChanged = True
                            End If
                            intNum = intNum + glOptions.IntL
                        Case 2
                            If glOptions.IntML > 0 Then
                                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +" & Format$(glOptions.IntML, "") & " (ML)"
                                intChanged = True
                            ElseIf glOptions.IntML < 0 Then
                                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " " & Format$(glOptions.IntML, "") & " (ML)"
                                intChanged = True
                            End If
                            intNum = intNum + glOptions.IntML
                        Case 3
                            If glOptions.IntM > 0 Then
                                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +" & Format$(glOptions.IntM, "") & " (M)"
                                intChanged = True
                            ElseIf glOptions.IntM < 0 Then
                                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " " & Format$(glOptions.IntM, "") & " (M)"
                                intChanged = True
                            End If
                            intNum = intNum + glOptions.IntM
                        Case 4
                            If glOptions.IntMS > 0 Then

                                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +" & Format$(glOptions.IntMS, "") & " (MS)"
                                intChanged = True
                            ElseIf glOptions.IntMS < 0 Then
                                glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " " & Format$(glOptions.IntMS, "") & " (MS)"
                                intChanged = True
                            End If
                            intNum = intNum + glOptions.IntMS
                        Case 5
                            If .Play.PlayNumber = 4 And .Play.ThisPlay = 4 Then
                                If glOptions.IntS > 0 Then
                                    glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +" & Format$(glOptions.IntS + 1, "") & " (SC)"
                                    intChanged = True
                                End If
                                intNum = intNum + glOptions.IntS + 1
                            Else
                                If glOptions.IntS > 0 Then
                                    glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +" & Format$(glOptions.IntS, "") & " (S)"
                                    intChanged = True
                                ElseIf glOptions.IntS < 0 Then
                                    glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " " & Format$(glOptions.IntS, "") & " (S)"
                                    intChanged = True
                                End If
                                intNum = intNum + glOptions.IntS
                            End If

                    End Select


                    ' Weather slot (5, 0) is subtracted, so a negative weather value makes
                    ' interceptions less likely.
                    If glSeasonOpt.Weather = True And .Weather(5, 0) <> 0 Then
                        If .Weather(5, 0) < 0 Then
                            glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +" & Format$(-.Weather(5, 0), "") & " (W)"
                        Else
                            glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " " & Format$(-.Weather(5, 0), "") & " (W)"
                        End If
                        intChanged = True
                        intNum = intNum - .Weather(5, 0)
                    End If

                    intCGF = fGetINTCGF(.Poss)

                    If intCGF <> 0 Then
                        If intCGF > 0 Then
                            glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " +" & Format$(intCGF, "") & " (CGF)"
                        Else
                            glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " " & Format$(intCGF, "") & " (CGF)"
                        End If
                        intChanged = True
                        intNum = intNum + intCGF
                    End If

                    intNum = fAdjustDecimal(intNum)

                    If intChanged Then
                        glGlobal.DiceLines(2) = glGlobal.DiceLines(2) & " = " & Format$(intNum, "")
                    End If

                    ' The INT100 path is entered only when intNum exceeds 100 and dice1 is exactly
                    ' 100. An intNum of exactly 101 gives 50, exactly 102 gives 25, and anything
                    ' else, including a fraction such as 101.5, gives 5. Screens scale this to
                    ' two-fifths: 50, 25 and 5 become 20, 10 and 2.
                    int100Chance = 50
                    If .Play.PlayNumber = 4 Then int100Chance = 20

                    Dim intAllowed As Boolean

                    int100 = False
                    If intNum > 100 And dice1 = 100 Then
                        Select Case intNum
                            Case 101
                                int100Chance = 50
                            Case 102
                                int100Chance = 25
                            Case Else
                                int100Chance = 5
                        End Select

                        If .Play.PlayNumber = 4 Then

                            int100Chance = (int100Chance / 5) * 2

                        End If

                        glGlobal.RollDiceTitle = "INT100(" & Format$(int100Chance, "") & ")"

                        RollDiceH()
                        ShowDice(glGlobal.RollDiceTitle, True)

                        If .DiceH <= int100Chance Then
                            int100 = True
                            Debug.Print("INT100")
                        End If
                    End If

                    intAllowed = True

                    ' On a try, an interception is allowed only for college games with the XPTD
                    ' rule, or non-college games with Pat2015.
                    If .Play.NeedXP Then

                        intAllowed = (glUserOpt.College And glSeasonRules.XPTD) Or (glUserOpt.College = False And glSeasonRules.Pat2015)

                    End If

                    If (dice1 >= intNum Or int100 = True) And intAllowed = True Then

                        If .Play.NeedXP = True Then .Play.Pt2Def = 3

                        ' An interception overrides a rolled grounding, and every penalty field on
                        ' the play is cleared with it.
                        If grounding = True Then
                            .Play.PenTeam = 0
                            .Play.NoPens = 0
                            .Play.FlagDown = False
                            .Play.PenNo = 0
                        End If

                        ' Before Interception runs, penalty 15 becomes 5 and 16 becomes 4.
                        Select Case .Play.PenNo
                            Case 15
                                .Play.PenNo = 5

                            Case 16
                                .Play.PenNo = 4
                        End Select


                        Interception(False)


                    Else

                        For i = 1 To 20
                            .Analyst.An_Pass(i) = 0
                        Next


                        ' The base completion comes from a QB PC column chosen by play number: 3
                        ' to 6 use column 5, down to 10 using column 1. Any other play number
                        ' leaves the rating at its starting 0.
                        Select Case .Play.PlayNumber
                            Case 3, 4, 5, 6
                                compRating = qb.QB.PC(5)
                            Case 7
                                compRating = qb.QB.PC(4)
                            Case 8
                                compRating = qb.QB.PC(3)
                            Case 9
                                compRating = qb.QB.PC(2)
                            Case 10
                                compRating = qb.QB.PC(1)

                            Case Else
                                compRating = compRating

                        End Select

                        .Analyst.An_Pass(0) = dice1
                        ' Analyst slot 1 holds the passer's value against the team's average for
                        ' this length. Slot 2 collects defensive terms and slot 3 receiver terms.
                        .Analyst.An_Pass(1) = compRating - .Teams(.Poss).AvgQB(.Play.PassLength)

                        ' The defense's PC is rounded to one decimal. Long and medium-long passes
                        ' also add the defense's LPD or MLPD.
                        defPC = fRoundMe1(.Teams(1 - .Poss).Ratings.PC)
                        compRating = compRating + defPC
                        .Analyst.An_Pass(2) = defPC

                        If .Play.PassLength = 1 Then

                            compRating = compRating + .Teams(1 - .Poss).Ratings.LPD
                            defTotal = defTotal + .Teams(1 - .Poss).Ratings.LPD
                            .Analyst.An_Pass(2) = .Analyst.An_Pass(2) + .Teams(1 - .Poss).Ratings.LPD

                        End If

                        If .Play.PassLength = 2 Then

                            compRating = compRating + .Teams(1 - .Poss).Ratings.MLPD
                            defTotal = defTotal + .Teams(1 - .Poss).Ratings.MLPD
                            .Analyst.An_Pass(2) = .Analyst.An_Pass(2) + .Teams(1 - .Poss).Ratings.MLPD

                        End If


                        ' Play numbers above 8 use the receiver's long rating (PCRL), and all
                        ' others use the short one (PCRS).
                        If .Play.PlayNumber > 8 Then
                            recPCR = .Players(.Poss).Players(.Play.Player).Rec.PCRL
                        Else
                            recPCR = .Players(.Poss).Players(.Play.Player).Rec.PCRS
                        End If

                        .Analyst.An_Pass(3) = recPCR
                        compRating = compRating + recPCR

                        glGlobal.DiceLines(3) = "Comp: " & Format$(fRoundMe1(compRating), "#0.0")

                        ' Unlike the interception sum, the full blitzEffect or DefAdj is applied
                        ' here, not a quarter of it.
                        If isBlitz = True Then
                            If blitzEffect <> 0 Then
                                If blitzEffect > 0 Then
                                    glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " +" & Format$(blitzEffect, "") & " (Def)"
                                    compChanged = True
                                Else
                                    glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " " & Format$(blitzEffect, "") & " (Def)"
                                    compChanged = True
                                End If
                                compRating = compRating + blitzEffect
                                defTotal = defTotal + blitzEffect
                                .Analyst.An_Pass(2) = .Analyst.An_Pass(2) + blitzEffect
                            End If
                        Else
                            If .Play.DefAdj <> 0 Then

                                If .Play.DefAdj > 0 Then
                                    glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " +" & Format$(.Play.DefAdj, "") & " (Def)"
                                    compChanged = True
                                Else
                                    glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " " & Format$(.Play.DefAdj, "") & " (Def)"
                                    compChanged = True
                                End If
                                compRating = compRating + .Play.DefAdj
                                defTotal = defTotal + .Play.DefAdj
                                .Analyst.An_Pass(2) = .Analyst.An_Pass(2) + .Play.DefAdj
                            End If
                        End If

                        ' The 2TE penalty applies only when Y50 is not set, formation slot 2 is 2
                        ' and slot 3 is under 2.
                        If .Teams(.Poss).Y50 = False Then

                            If .Formation(.Poss, 2) = 2 And .Formation(.Poss, 3) < 2 Then

                                compRating = compRating - 4
                                glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " -4 (2TE)"

                                .Analyst.An_Pass(3) = .Analyst.An_Pass(3) - 4
                                compChanged = True
                            End If
                        End If

                        ' Allowance = (CPG + 1) * 2 - 2 * Intended(1) - Intended(2). At 0 or below
                        ' the penalty is 4 * |allowance - 1|. For example, CPG 1 with Intended 2
                        ' and 1 gives -1, so the penalty is -8. An allowance of exactly 0 gives
                        ' -4.
                        lpaAdj = (.Players(.Poss).Players(.Play.Player).Rec.CPG + 1) * 2
                        lpaAdj = lpaAdj - (.Players(.Poss).Players(.Play.Player).Intended(1) * 2)
                        lpaAdj = lpaAdj - .Players(.Poss).Players(.Play.Player).Intended(2)

                        If lpaAdj <= 0 Then
                            compRating = compRating - (4 * Math.Abs(lpaAdj - 1))
                            lpaAdj = -4 * Math.Abs(lpaAdj - 1)

                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " " & Format$(lpaAdj, "") & " (LPA)"
                            .Analyst.An_Pass(3) = .Analyst.An_Pass(3) + lpaAdj
                            compChanged = True
                        End If


                        ' The +1 applies when fOverrideHFA is False or the scheduled game is at a
                        ' neutral site. It is counted with the passer terms in analyst slot 1.
                        If fOverrideHFA() = False Or glScheduleDB(glGA(glGlobal.RTSGame).ID).Neutral = True Then

                            compRating = compRating + 1
                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " +1 (N)"

                            .Analyst.An_Pass(1) = .Analyst.An_Pass(1) + 1
                            compChanged = True

                        End If

                        ' A fatigued receiver costs 8. Otherwise each RedPlays counts 2, capped at
                        ' 8, so 5 red plays still cost 8.
                        If fIsFatigued(.Poss, .Play.Player) = True Then

                            fatigueFactor = 2

                            compRating = compRating - 8
                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " -8 (FAT)"

                            .Analyst.An_Pass(3) = .Analyst.An_Pass(3) - 8
                        Else
                            redPlayAdj = .Players(.Poss).Players(.Play.Player).RedPlays * 2

                            If redPlayAdj > 8 Then redPlayAdj = 8
                            If redPlayAdj > 0 Then

                                compRating = compRating - redPlayAdj
                                glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " -" & Format$(redPlayAdj, "") & " (FAT)"

                                .Analyst.An_Pass(3) = .Analyst.An_Pass(3) - redPlayAdj
                            End If
                        End If

                        ' intoDC is re-tested here. It needs a receiver PRR below 4 or triple
                        ' coverage, is lost when the receiver is keyed, and is lost on ThisPlay 3
                        ' when fSDCBCovered is True.
                        If intoDC = True Then
                            intoDC = False

                            prr = fAdjPRR(.Poss, .Play.Player)
                            If prr < 4 Or .Defense.TRP = True Then intoDC = True
                            If passKey = True Then intoDC = False

                            ' The bonus is withheld (noXDC) unless the play type and target are
                            ' still the ones saved at the start, which rules out a switched
                            ' receiver.
                            noXDC = True
                            If startPlayType = .Play.PlayType Then
                                If startPlayer = .Play.Player Then noXDC = False
                            End If

                            If intoDC = True And .Play.ThisPlay = 3 Then
                                If fSDCBCovered() = True Then intoDC = False
                            End If

                            If intoDC = True And noXDC = False Then

                                intoDC = True
                                ' Triple coverage gives +12 on lengths 1 and 2, or +8 otherwise,
                                ' and marks xTRP. Plain DC gives +4 on lengths 1 and 2 only.
                                ' xdcBonus is still set on longer passes, and it is passed to
                                ' CompletePass.
                                If .Defense.TRP Then
                                    If .Play.PassLength < 3 Then
                                        .Play.xTRP = 1
                                        compRating = compRating + 12
                                        glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " +12 (xTRP)"

                                        .Analyst.An_Pass(2) = .Analyst.An_Pass(2) + 12
                                    Else
                                        .Play.xTRP = 1
                                        compRating = compRating + 8
                                        glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " +8 (xTRP)"

                                        .Analyst.An_Pass(2) = .Analyst.An_Pass(2) + 8
                                    End If
                                Else
                                    If .Play.PassLength < 3 Then
                                        compRating = compRating + 4
                                        glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " +4 (xDC)"

                                        .Analyst.An_Pass(2) = .Analyst.An_Pass(2) + 4
                                    End If
                                End If

                                xdcBonus = True
                                compChanged = True
                            Else

                                intoDC = False
                            End If


                            If noXDC = True Then

                                If glGlobal.DiceLines(4) = "" Then glGlobal.DiceLines(4) = "Note(s):"
                                glGlobal.DiceLines(4) = glGlobal.DiceLines(4) & " No xDC Bonus (SR)"
                            End If
                        End If

                        ' Each switch result has its own completion cost: 2 or 3 pay SR_DCSwitch
                        ' unless SDCB is set, 1 pays SR_0Switch, and 4 pays SR_HurSwitch.
                        If (switchRes = 2 Or switchRes = 3) And glOptions.SR_DCSwitch <> 0 And .Play.SDCB = 0 Then
                            compChanged = True
                            compRating = compRating - glOptions.SR_DCSwitch

                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & "-" & Format$(glOptions.SR_DCSwitch, "") & " (SRDC)"
                            .Analyst.An_Pass(2) = .Analyst.An_Pass(2) - glOptions.SR_DCSwitch
                        End If

                        If switchRes = 1 And glOptions.SR_0Switch <> 0 Then
                            compChanged = True
                            compRating = compRating - glOptions.SR_0Switch

                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & "-" & Format$(glOptions.SR_0Switch, "") & " (SR)"
                            .Analyst.An_Pass(2) = .Analyst.An_Pass(2) - glOptions.SR_0Switch
                        End If

                        If switchRes = 4 And glOptions.SR_HurSwitch <> 0 Then
                            compChanged = True
                            compRating = compRating - glOptions.SR_HurSwitch

                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & "-" & Format$(glOptions.SR_HurSwitch, "") & " (SR)"
                            .Analyst.An_Pass(2) = .Analyst.An_Pass(2) - glOptions.SR_HurSwitch
                        End If


                        If .TE3(.Poss) Then
                            compRating = compRating - 4
                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " -4 (3TE)"

                            compChanged = True

                            defTotal = defTotal - 4
                            .Analyst.An_Pass(2) = .Analyst.An_Pass(2) - 4
                        End If

                        ' A shadowed QB helps completions only on lengths 4 and 5.
                        If .Defense.ShadowQB = True Then
                            If .Play.PassLength > 3 Then

                                compRating = compRating + 4
                                glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " +4 (ShdQB)"

                                compChanged = True
                                defTotal = defTotal + 4
                                .Analyst.An_Pass(2) = .Analyst.An_Pass(2) + 4
                            End If
                        End If

                        If .Defense.AGG = True Then
                            compRating = compRating + 8
                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " +8 (AGG)"
                            compChanged = True
                            defTotal = defTotal + 8
                            .Analyst.An_Pass(2) = .Analyst.An_Pass(2) + 8
                        End If

                        ' Keyed receivers use the PRR table, where 1 to 6 give -4 to -40; a PRR
                        ' outside 1 to 6 leaves coverAdj at 0. Triple coverage fixes it at -40.
                        ' Otherwise fCovered2 doubles it and then fCovered1 multiplies by 1.5,
                        ' each capped at -40. For example, PRR 2 gives -8, then -16, then -24.
                        If passKey = True Then
                            Select Case prr
                                Case 1
                                    coverAdj = -4
                                Case 2
                                    coverAdj = -8

                                Case 3
                                    coverAdj = -16

                                Case 4
                                    coverAdj = -24

                                Case 5
                                    coverAdj = -32

                                Case 6
                                    coverAdj = -40
                            End Select

                            If .Defense.TRP = True Then
                                coverAdj = -40
                            Else


                                If fCovered2(.Play.Player) = True Then
                                    coverAdj = coverAdj * 2
                                    If coverAdj < -40 Then coverAdj = -40
                                End If

                                If fCovered1(.Play.Player) = True Then
                                    coverAdj = coverAdj * 1.5
                                    If coverAdj < -40 Then coverAdj = -40
                                End If
                            End If

                            ' DConMLL is subtracted after the -40 cap, so lengths 1 and 2 can end
                            ' up below -40.
                            Select Case .Play.PassLength
                                Case 1, 2
                                    coverAdj = coverAdj - glOptions.DConMLL
                            End Select

                            compRating = compRating + coverAdj
                            defTotal = defTotal + coverAdj
                            .Analyst.An_Pass(2) = .Analyst.An_Pass(2) + coverAdj
                            If fCovered2(.Play.Player) Then
                                If .Defense.TRP Then
                                    glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " " & Format$(coverAdj, "") & " (TC)"
                                Else
                                    glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " " & Format$(coverAdj, "") & " (DC+CB**)"
                                End If
                            ElseIf fCovered1(.Play.Player) Then
                                If .Defense.TRP Then
                                    glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " " & Format$(coverAdj, "") & " (TC)"
                                Else
                                    glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " " & Format$(coverAdj, "") & " (DC+CB*)"
                                End If
                            Else
                                If .Defense.TRP Then
                                    glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " " & Format$(coverAdj, "") & " (TC)"
                                Else
                                    glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " " & Format$(coverAdj, "") & " (DC)"
                                End If
                            End If
                            compChanged = True
                        Else

                            ' An unkeyed ThisPlay 3 target still pays for coverage. fCovered2 uses
                            ' the full PRR table and fCovered1 the half table, and if both return
                            ' True the two penalties stack.
                            If .Play.ThisPlay = 3 Then
                                If fCovered2(.Play.Player) Then

                                    prr = fAdjPRR(.Poss, .Play.Player)

                                    Select Case prr
                                        Case 1
                                            coverAdj = -4
                                        Case 2
                                            coverAdj = -8

                                        Case 3
                                            coverAdj = -16

                                        Case 4
                                            coverAdj = -24

                                        Case 5
                                            coverAdj = -32

                                        Case 6
                                            coverAdj = -40
                                    End Select

                                    If .Defense.TRP Then coverAdj = -40

                                    compRating = compRating + coverAdj
                                    defTotal = defTotal + coverAdj
                                    .Analyst.An_Pass(2) = .Analyst.An_Pass(2) + coverAdj
                                    glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " " & Format$(coverAdj, "") & " (CB**)"
                                    compChanged = True
                                End If

                                If fCovered1(.Play.Player) Then
                                    prr = fAdjPRR(.Poss, .Play.Player)

                                    Select Case prr
                                        Case 1
                                            coverAdj = -2
                                        Case 2
                                            coverAdj = -4

                                        Case 3
                                            coverAdj = -8

                                        Case 4
                                            coverAdj = -12

                                        Case 5
                                            coverAdj = -16

                                        Case 6
                                            coverAdj = -20
                                    End Select

                                    If .Defense.TRP Then coverAdj = -20

                                    compRating = compRating + coverAdj
                                    defTotal = defTotal + coverAdj
                                    .Analyst.An_Pass(2) = .Analyst.An_Pass(2) + coverAdj
                                    glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " " & Format$(coverAdj, "") & " (CB*)"
                                    compChanged = True
                                End If
                            End If
                        End If


                        ' Two-DB zone codes 7 and 16 cost 4 on lengths 1 to 3.
                        If .Defense.D2DB = True Then
                            If .Defense.DDefense = 7 Or .Defense.DDefense = 16 Then
                                If .Play.PassLength < 4 Then

                                    compRating = compRating - 4
                                    glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " -4 (2DBZn)"

                                    .Analyst.An_Pass(2) = .Analyst.An_Pass(2) - 4
                                    compChanged = True
                                End If
                            End If
                        End If

                        ' The red-zone term is rounded to one decimal and shown together with the
                        ' defense's YPP under the RZ label. The CGF term is subtracted next.
                        tempAdj = fRoundMe1(rzAdj) + ypp

                        compRating = compRating + tempAdj
                        defTotal = defTotal + tempAdj
                        .Analyst.An_Pass(2) = .Analyst.An_Pass(2) + tempAdj

                        If tempAdj < 0 Then
                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " -" & Format$(-tempAdj, "#0.0") & " (RZ)"
                            compChanged = True
                        ElseIf tempAdj > 0 Then
                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " +" & Format$(tempAdj, "#0.0") & " (RZ)"
                            compChanged = True
                        End If


                        tempAdj = -cgf
                        compRating = compRating + tempAdj
                        defTotal = defTotal + tempAdj
                        If tempAdj < 0 Then
                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " -" & Format$(-tempAdj, "#0.0") & " (CGF)"
                            compChanged = True

                        ElseIf tempAdj > 0 Then
                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " +" & Format$(tempAdj, "#0.0") & " (CGF)"
                            compChanged = True
                        End If

                        ' paExtra is rebuilt exactly as for the sack step. paAdj keeps the
                        ' stretched value, and that value is passed to CompletePass.
                        paExtra = 0
                        If .Play.PassLength = 1 Then
                            If paAdj > 0 Then paExtra = glOptions.PAL
                            If paAdj < 0 Then paExtra = -glOptions.PAL
                        End If

                        If .Play.PassLength = 2 Then
                            If paAdj > 0 Then paExtra = glOptions.PAML
                            If paAdj < 0 Then paExtra = -glOptions.PAML
                        End If

                        paAdj = paAdj + paExtra

                        .Analyst.An_Pass(2) = .Analyst.An_Pass(2) + paAdj
                        If paAdj > 0 Then
                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " +" & Format$(paAdj, "") & " (P/A)"
                            compRating = compRating + paAdj
                            compChanged = True
                        End If
                        If paAdj < 0 Then
                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " " & Format$(paAdj, "") & " (P/A)"

                            compRating = compRating + paAdj
                            compChanged = True
                        End If

                        .Analyst.An_Pass(2) = .Analyst.An_Pass(2) + outsideAdj
                        If outsideAdj = 4 Then
                            compRating = compRating + 4
                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " +4 (IvO)"
                            compChanged = True
                        End If
                        If outsideAdj = -4 Then
                            compRating = compRating - 4
                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " -4 (OvO)"
                            compChanged = True
                        End If

                        ' An end-zone throw gains 10 against blitz codes 8 to 10 and loses 10
                        ' against any other code.
                        If .Play.GoForEZ = True Then


                            If .Defense.DDefense > 7 And .Defense.DDefense < 11 Then
                                compRating = compRating + 10
                                .Analyst.An_Pass(2) = .Analyst.An_Pass(2) + 10
                                glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " +10 (EZBlz)"
                                compChanged = True
                            Else

                                compRating = compRating - 10
                                .Analyst.An_Pass(2) = .Analyst.An_Pass(2) - 10
                                glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " -10 (EZ)"
                                compChanged = True
                            End If
                        End If


                        ' Weather row 2 applies to all passes, with row 4 added for length 1 and
                        ' row 3 for length 2. Columns 1 to 3 of the same rows fill analyst slots
                        ' 12 to 14.
                        If glSeasonOpt.Weather = True And .Weather(2, 0) <> 0 Then

                            weatherAdj = .Weather(2, 0)
                            .Analyst.An_Pass(12) = .Weather(2, 1)
                            .Analyst.An_Pass(13) = .Weather(2, 2)
                            .Analyst.An_Pass(14) = .Weather(2, 3)

                            If .Play.PassLength = 1 Then
                                weatherAdj = weatherAdj + .Weather(4, 0)
                                .Analyst.An_Pass(12) = .Analyst.An_Pass(12) + .Weather(4, 1)
                                .Analyst.An_Pass(13) = .Analyst.An_Pass(13) + .Weather(4, 2)
                                .Analyst.An_Pass(14) = .Analyst.An_Pass(14) + .Weather(4, 3)
                            End If

                            If .Play.PassLength = 2 Then
                                weatherAdj = weatherAdj + .Weather(3, 0)
                                .Analyst.An_Pass(12) = .Analyst.An_Pass(12) + .Weather(3, 1)
                                .Analyst.An_Pass(13) = .Analyst.An_Pass(13) + .Weather(3, 2)
                                .Analyst.An_Pass(14) = .Analyst.An_Pass(14) + .Weather(3, 3)
                            End If

                            If weatherAdj > 0 Then
                                glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " +" & Format$(weatherAdj, "") & " (W)"
                            Else
                                glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " " & Format$(weatherAdj, "") & " (W)"
                            End If
                            compChanged = True
                            compRating = compRating + weatherAdj
                        End If

                        ' The final rating is a whole number. dice1 at or below it completes the
                        ' pass.
                        compRating = fRoundMe0(compRating)

                        If compChanged = True Then
                            glGlobal.DiceLines(3) = glGlobal.DiceLines(3) & " = " & Format$(compRating, "")
                        End If

                        For i = 1 To 14
                            .Analyst.An_Pass(20) = .Analyst.An_Pass(20) + .Analyst.An_Pass(i)
                        Next


                        ' Analyst slot 20 holds the final completion rating, and slot 15 holds
                        ' intNum - 2.
                        .Analyst.An_Pass(20) = compRating
                        .Analyst.An_Pass(15) = (intNum - 2)

                        If dice1 <= compRating Then
                            WhyComplete(compRating)
                            CompletePass(passKey, paAdj, prrAdj, xdcBonus)
                        Else
                            WhyIncomplete(compRating)
                            ' A rolled grounding becomes penalty 10 on the offense, and only when
                            ' the pass is incomplete.
                            If grounding = True Then
                                .Play.PenTeam = .Poss
                                .Play.NoPens = .Play.NoPens + 1
                                .Play.FlagDown = True
                                .Play.PenNo = 10
                            End If

                            IncompletePass(False)

                        End If

                    End If

                End If
            End If

        End With

    End Sub


    ''' <summary>
    ''' Decides from the last digit of CompDice(1), the hurry-up flags and field position whether
    ''' the pass goes to the sideline (PassOutside) and whether the receiver may step out of bounds
    ''' (TempOB, with ChooseOBP before fourth down). It then records the outcome in a five-flag
    ''' history. It must run after CompDice has been filled.
    ''' </summary>
    Sub GetPassOutside()
        With glGame(glGlobal.RTSGame)
            Dim gpo As Boolean

            ' A last digit of 7 or 9 allows going out of bounds in any situation. gpo also raises
            ' the chance of an outside pass below.
            If ((.Play.CompDice(1) Mod 10 = 7) Or (.Play.CompDice(1) Mod 10 = 9)) Then
                .Play.TempOB = True
                gpo = True
            End If

            'Pass Out of Bounds

            If .Play.NeedXP = False Then
                ' In hurry-up, digits 1 and 3 allow going out of bounds, and digit 5 does too
                ' unless NQHurry is set. ChooseOBP is offered only before fourth down. None of
                ' this applies on a try.
                If .Hurry(.Poss) Then
                    If .NQHurry(.Poss) Then
                        If (.Play.CompDice(1) Mod 10 = 1) Or (.Play.CompDice(1) Mod 10 = 3) Then
                            .Play.TempOB = True
                            .Play.ChooseOBP = .Down < 4
                            gpo = True
                        End If
                    Else
                        If (.Play.CompDice(1) Mod 10 = 1) Or (.Play.CompDice(1) Mod 10 = 3) Or (.Play.CompDice(1) Mod 10 = 5) Then
                            .Play.TempOB = True
                            .Play.ChooseOBP = .Down < 4
                            gpo = True
                        End If
                    End If
                End If

                If .sHurry(.Poss) = True Then
                    ' In sHurry mode with Outside set, the pass is always outside. Digits 4, 6 and
                    ' 8 also allow going out of bounds, but only if the play was not hurried.
                    If .Outside Then
                        .Play.PassOutside = True
                        If (.Play.CompDice(1) Mod 10 = 4) Or (.Play.CompDice(1) Mod 10 = 6) Or (.Play.CompDice(1) Mod 10 = 8) Then
                            If .Play.Hurried = False Then
                                .Play.TempOB = True
                                .Play.ChooseOBP = .Down < 4
                            End If
                        End If
                    Else
                        ' In sHurry mode without Outside, gpo is dropped and every out-of-bounds
                        ' option is cleared except on digit 9. This undoes a digit-7 result from
                        ' above.
                        gpo = False

                        If (.Play.CompDice(1) Mod 10 = 9) = False Then
                            .Play.TempOB = False
                            .Play.ChooseOBP = False
                        End If
                    End If
                End If

            End If

            ' The empty branch leaves sHurry without Outside untouched. Otherwise a gpo play rolls
            ' against 90 for an outside pass, and any other play rolls against 5.
            If .sHurry(.Poss) = True And .Outside = False Then
            Else
                If gpo = True Then
                    IRN("Pass Outside 2")
                    If fRand(100, 1) <= 90 Then .Play.PassOutside = True
                Else
                    If .sHurry(.Poss) = True And .Outside = False Then
                    Else
                        IRN("Pass Outside 3")
                        If fRand(100, 0) <= 5 Then .Play.PassOutside = True
                    End If
                End If
            End If


            ' With Outside not set and the yard line past 96, all three flags are cleared.
            If .Outside = False And .YardLine > 96 Then

                .Play.PassOutside = False
                .Play.TempOB = False
                .Play.ChooseOBP = False

            End If

            ' End-zone throws are never outside and never allow out of bounds.
            If .Play.GoForEZ = True Then

                .Play.PassOutside = False
                .Play.TempOB = False
                .Play.ChooseOBP = False

            End If

            ' NeedThrowOB forces an outside pass after the clears above, but it does not restore
            ' TempOB or ChooseOBP.
            If .NeedThrowOB Then

                .Play.PassOutside = True

            End If


            ' Keeps the last five outside flags as "1" or "0". For example, "01100" followed by an
            ' outside pass becomes "11001".
            If .Play.PassOutside = True Then


                .Teams(.Poss).Last5OUTOff = Right$(.Teams(.Poss).Last5OUTOff, 4) & "1"
            Else


                .Teams(.Poss).Last5OUTOff = Right$(.Teams(.Poss).Last5OUTOff, 4) & "0"
            End If

        End With
    End Sub

End Module
