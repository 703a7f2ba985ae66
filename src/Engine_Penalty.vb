' Picks, announces and enforces penalties for the game at glGlobal.RTSGame. CheckExcessive and
' GetPenalty decide whether a flag falls, which side fouled and which penalty number applies, and
' store the result on .Play. ShowPenalty later clears the shared m-flags and sends that number to
' one Penalty_* handler, which writes commentary, a signed PenLength and the flags; ShowPenalty
' then words the enforcement from those flags. It either records and runs AssessPenalty at once or
' draws a yellow spot line and leaves the decision for later. AssessPenalty resets or keeps the
' play by number, then AddPen moves YardLine, with positive lengths toward 100 and negative toward
' 0, and AddPenStats closes the play.
#Region "Imports"

Imports System.Math
#End Region


Module Engine_Penalty

    ''' <summary>
    ''' Set by a handler when the penalty is to be enforced inside ShowPenalty. ShowPenalty then
    ''' calls AddtoPlaybyPlay and AssessPenalty and clears ShowingPenalty; left False, a watched
    ''' game gets the spot line instead. A DefDecline that survives ShowPenalty's test forces it
    ''' back to False.
    ''' </summary>
    Public mAss As Boolean
    ''' <summary>
    ''' Set together with an AddPenKO call, which carries the yards to the next kick. ShowPenalty
    ''' then shows the OnKO, OnXP or OnKOOT line, clears mFD and draws no spot line.
    ''' </summary>
    Public mKO As Boolean
    ''' <summary>
    ''' Marks enforcement from OriginalYardLine: fGetHD measures from there (case 2), and the
    ''' LengthLOS line is used when no kick or half-distance wording applies.
    ''' </summary>
    Public mLOS As Boolean
    ''' <summary>
    ''' Set only when Penalty_Holding_Off took its spot from GetHoldingSpot; fGetHD then measures
    ''' from OriginalYardLine plus SOF (case 4).
    ''' </summary>
    Public mSOFH As Boolean
    ''' <summary>
    ''' Makes ShowPenalty add the LOD line with its film colour after the spot line.
    ''' </summary>
    Public mLOD As Boolean
    ''' <summary>
    ''' Set by ShowPenalty for a Good kick on ThisPlay 8 outside college under the XPKO rule; the
    ''' Def offside and Def holding handlers then send 5 yards to the kick through AddPenKO.
    ''' </summary>
    Public mGoodXP As Boolean
    ''' <summary>
    ''' Asks ShowPenalty for the FD line. It is ignored when NeedXP is set, is cleared whenever mKO
    ''' is set, and its absence is one condition for the FDM line.
    ''' </summary>
    Public mFD As Boolean
    ''' <summary>
    ''' Marks enforcement from YardLine, where the play ended: it selects the HDEOP and LengthEOP
    ''' wording, blocks the FDM and Before* lines' sibling checks, and makes a watched, unassessed
    ''' penalty draw its spot line at YardLine.
    ''' </summary>
    Public mEOP As Boolean
    ''' <summary>
    ''' Set by the return branches of Penalty_Holding_Off and Penalty_Clipping so the length is
    ''' announced with LengthSOF ahead of the other length lines.
    ''' </summary>
    Public mRet As Boolean
    ''' <summary>
    ''' Asks ShowPenalty to name the enforcement spot with the RetSpot line, built from SOF; ignored
    ''' while HoldSaf is set.
    ''' </summary>
    Public mShowRetSpot As Boolean

    ''' <summary>
    ''' Throws penalty 27, which ShowPenalty sends to Penalty_Excessive, but only when TD is set,
    ''' BaseYear is after 1999, college rules or the test option are on, OT is False and the current
    ''' row's UP is False. Outside the test option only an fRand(Excessive, 1) result of exactly 1
    ''' throws it, so a larger glOptions.Excessive makes it rarer. NoPens is incremented rather than
    ''' set, and PenTeam is the side in possession.
    ''' </summary>
    Public Sub CheckExcessive()

        #Region "Variables"
        Dim i As Integer

        #End Region

        With glGame(glGlobal.RTSGame)
            If glSeasonRules.BaseYear > 1999 Then
                If glUserOpt.College Or glUserOpt.Test_PenExcessive = True Then
                    If glGA(glGlobal.RTSGame).OT = False Then
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = False Then
                            IRN("CheckExcessive")
                            ' The IRN call with a label comes right before the draw, the pairing
                            ' used before most fRand calls in this module; keep it when moving or
                            ' adding draws.
                            i = fRand(CUInt(glOptions.Excessive), 1)
                            If i = 1 Or glUserOpt.Test_PenExcessive = True Then
                                If .Play.TD = True Then
                                    .Play.FlagDown = True
                                    .Play.PenTeam = .Poss
                                    .Play.NoPens += 1
                                    .Play.PenNo = 27
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Decides, for situation sNo, which side fouled and which penalty number applies, leaving
    ''' PenTeam, PenNo, FlagDown, NoPens, the NoPlay flags and the flag timing on .Play for
    ''' ShowPenalty. sNo chooses both the two-character slice of glOptions.PenCheck and the table
    ''' column. The number then passes a fixed chain of rewrites, so block order decides which
    ''' rewrite wins; test options sit late so they beat the dice, and a final PenNo of 0 withdraws
    ''' the flag.
    ''' </summary>
    Public Sub GetPenalty(ByVal sNo As Integer)

        #Region "Variables"
        Dim i As Integer
        Dim v As Integer
        Dim k As Boolean

        #End Region

        ' A college OT play with NeedXP set returns before anything is touched, so no flag is
        ' possible there.
        With glGame(glGlobal.RTSGame)
            If glUserOpt.College = True Then
                If glGA(glGlobal.RTSGame).OT = True Then
                    If .Play.NeedXP = True Then Exit Sub
                End If
            End If
            ' Delay skips both dice rolls: number 21 on the side in possession, dead-ball on both
            ' .Play and the current row. NoPens is assigned 1 rather than incremented.
            ' NewFlagThrown -1 stops ShowPenalty from showing the flag a second time.
            If .Delay = True Then
                .Play.PenNo = 21
                .Play.FlagDown = True
                .Play.NoPens = 1
                .Play.PenTeam = .Poss
                .Play.NoPlay = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).NoPlay1 = True
                If .AutoPlay = False Or .Viewing = True Then
                    .Play.NewFlagWhen = 1
                    ShowComm("penalty\Flag", "Flag")
                End If
                .Play.NewFlagThrown = -1
            Else
                ' Situation 8 is rolled exactly as situation 1 (same PenCheck slice and table
                ' column); k remembers it so that after the withdrawal check numbers 1 and 2
                ' become 3 and 4 and 21 becomes 7.
                If sNo = 8 Then
                    sNo = 1
                    k = True
                End If
                ' Only one flag per play comes from this branch: an earlier one, including
                ' CheckExcessive's, ends the call before any dice are rolled.
                If .Play.NoPens <> 0 Then Exit Sub
                .Play.NoPens += 1
                ' i becomes the threshold that Dice(1) is compared with: the possessing side's Pen
                ' rating minus the other side's, doubled except in situation 5. Example: ratings 6
                ' and 4 give 2, doubled to 4.
                i = .Teams(.Poss).Ratings.Pen - .Teams(1 - .Poss).Ratings.Pen
                If sNo <> 5 Then i *= 2
                glGlobal.RollDiceTitle = "Pen"
                RollDice()
                ' Mid reads two characters starting at 1 + (sNo - 1) * 2, so PenCheck holds one
                ' two-character field per situation in order; sNo 3 reads characters 5 and 6.
                ' Continuing the example, a field of 45 makes i 49. Val of a blank or non-numeric
                ' slice adds 0.
                i += Val(Mid(glOptions.PenCheck, 1 + ((sNo - 1) * 2), 2))
                ' College lowers the threshold by 5 except in situations 3 and 6; situation 4
                ' loses another 5 just below, so the example's 49 would fall to 39 for a college
                ' sNo 4.
                If glUserOpt.College = True Then
                    If sNo <> 6 And sNo <> 3 Then
                        i -= 5
                    End If
                End If

                If sNo = 4 And glUserOpt.College = True Then
                    i -= 5
                End If

                ' The clamp keeps the threshold between 10 and 90, so neither side is certain to
                ' be flagged. The fixed 20 for situation 4 with PuntReturn 2 is applied after the
                ' clamp, so it is not subject to it.
                If i < 10 Then i = 10
                If i > 90 Then i = 90
                If sNo = 4 And .Play.PuntReturn = 2 Then i = 20
                ' Dice(1) at or below i puts the foul on the side in possession, anything higher
                ' on the other side; situation 6 then overrides this to the side in possession.
                If .Dice(1) <= i Then
                    .Play.PenTeam = .Poss
                Else
                    .Play.PenTeam = 1 - .Poss
                End If

                If sNo = 6 Then .Play.PenTeam = .Poss
                .Play.FlagDown = True
                glGlobal.RollDiceTitle = "Pen Type"
                ' The second roll picks the number: the first row from 1 upward whose column 0 is
                ' at or above Dice(1) supplies its column sNo, so column 0 acts as cumulative
                ' bands only when it rises row by row. If no row qualifies, PenNo keeps the value
                ' it already held.
                RollDice()
                If .Play.PenTeam = .Poss Then
                    For v = 1 To glTables.OffPen.Count - 1
                        If .Dice(1) <= glTables.OffPen(v).Data(0) Then
                            .Play.PenNo = glTables.OffPen(v).Data(sNo)
                            Exit For
                        End If
                    Next
                Else
                    For v = 1 To glTables.OffPen.Count - 1
                        If .Dice(1) <= glTables.DefPen(v).Data(0) Then
                            .Play.PenNo = glTables.DefPen(v).Data(sNo)
                            Exit For
                        End If
                    Next
                End If

                'College adjusts
                If sNo = 2 And .Play.PenTeam = 1 - .Poss And glUserOpt.College = True Then
                    IRN("Pen 2 to 5")
                    If fRand(100, 1) <= 10 Then .Play.PenNo = 5
                End If

                ' At every level, a number 3 charged to the side not in possession in situation 1
                ' becomes 1 when fRand(100, 1) is 40 or less.
                If sNo = 1 And .Play.PenTeam = 1 - .Poss Then
                    IRN("Pen 3 to 1")
                    If .Play.PenNo = 3 And fRand(100, 1) <= 40 Then .Play.PenNo = 1
                End If

                ' With NeedXP set, numbers 9, 11 and 12 all become 15.
                If .Play.NeedXP = True Then
                    If .Play.PenNo = 9 Or .Play.PenNo = 11 Then .Play.PenNo = 15
                    If .Play.PenNo = 12 Then .Play.PenNo = 15
                End If

                ' In situations 1 and 2 a number 4 becomes 2 when YardLine is under 5; the next
                ' block can still turn that 2 back into 4 when its draw is 5 or less.
                If sNo < 3 Then If .Play.PenNo = 4 Then If .YardLine < 5 Then .Play.PenNo = 2

                If (.Play.PenNo = 2 And sNo < 3) Then
                    IRN("Pen 2 to 4")
                    If fRand(100, 1) <= 5 Then .Play.PenNo = 4
                End If

                ' Number 8 becomes 6 when fRand(2, 1) returns 1.
                If .Play.PenNo = 8 Then
                    IRN("Pen 8 to 6")
                    If fRand(2, 1) = 1 Then .Play.PenNo = 6
                End If

                ' When the current row's Play is 12, numbers 3, 4, 17 and 19 become 0, which the
                ' withdrawal check further down turns into no flag.
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 12 Then
                    Select Case .Play.PenNo
                        Case 3, 4, 17, 19
                            .Play.PenNo = 0
                    End Select
                End If

                'Handle safety foul
                If sNo = 6 Then
                    .Play.PenTeam = .Poss
                    .Play.PenNo = 2
                End If

                ' Under Facemask15 number 11 does not survive: from BaseYear 2008 on it is
                ' withdrawn (0), before that it becomes 12.
                If glSeasonRules.Facemask15 = True Then
                    If .Play.PenNo = 11 Then
                        If glSeasonRules.BaseYear > 2007 Then
                            .Play.PenNo = 0
                        Else
                            .Play.PenNo = 12
                        End If
                    End If
                End If


                'Different types of penalties
                If glUserOpt.Test_PenDefHold = True Then
                    .Play.PenTeam = 1 - .Poss
                    .Play.PenNo = 3
                    .Play.NoPlay = False
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).NoPlay1 = False
                End If

                If glUserOpt.Test_PenIllPass = True And sNo = 2 Then
                    .Play.PenTeam = .Poss
                    .Play.PenNo = 20
                    .Play.NoPlay = False
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).NoPlay1 = False
                End If

                If glUserOpt.Test_PenFalseStart = True Then
                    .Play.PenTeam = .Poss
                    .Play.PenNo = 2
                    .Play.NoPlay = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).NoPlay1 = True
                End If

                If glUserOpt.Test_PenEncroachment = True Then
                    .Play.PenTeam = 1 - .Poss
                    .Play.PenNo = 1
                    .Play.NoPlay = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).NoPlay1 = True
                End If

                ' A 0 withdraws the flag: NoPens goes back down, PenTeam is reset and FlagDown
                ' cleared, and the jump skips every later rewrite, NoPlay rule and flag timing, so
                ' HoldingPen stays untouched.
                If .Play.PenNo = 0 Then
                    .Play.PenTeam = 0
                    .Play.NoPens -= 1
                    .Play.FlagDown = False
                    GoTo PenWasDoAway
                End If

                ' The k shift runs after the withdrawal check, so a withdrawn flag is never
                ' revived as 2. Example: a situation 8 roll that ended as 1 leaves as 3, and one
                ' that ended as 21 leaves as 7.
                If k = True Then
                    If .Play.PenNo < 3 Then .Play.PenNo += 2
                    If .Play.PenNo = 21 Then .Play.PenNo = 7
                End If
                ' Number 10 becomes 19 when YardLine is under 19 or on fourth down.
                If .Play.PenNo = 10 And (.YardLine < 19 Or .Down = 4) Then
                    .Play.PenNo = 19
                End If
                'Catch 10 seconds
                If .Play.PenNo = 21 Then
                    If fGetHurryDef() = True Then
                        IRN("Pen21 to")
                        If fRand(2, 1) = 1 Then
                            .Play.PenNo = 2
                        Else
                            .Play.PenNo = 7
                        End If
                    End If
                End If

                If glUserOpt.Test_PenDelay = True Then
                    .Play.PenTeam = .Poss
                    .Play.PenNo = 21
                    .Play.NoPlay = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).NoPlay1 = True
                End If

                ' College only: with PassLength 5, number 5 becomes 3 and number 6 becomes 4.
                If glUserOpt.College = True Then
                    If .Play.PenNo = 5 And .Play.PassLength = 5 Then
                        .Play.PenNo = 3
                    End If

                    If .Play.PenNo = 6 And .Play.PassLength = 5 Then
                        .Play.PenNo = 4
                    End If
                End If

                ' When the row's Play is 18 or 39, numbers 13 and 14 become 3.
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 18 Or glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 39 Then
                    If .Play.PenNo = 13 Or .Play.PenNo = 14 Then
                        .Play.PenNo = 3
                    End If
                End If
                ' When the side in possession has Y50 set, numbers 11 and 12 become 15.
                If .Teams(.Poss).Y50 = True Then
                    If .Play.PenNo = 12 Or .Play.PenNo = 11 Then .Play.PenNo = 15
                End If

                ' Number 1 is made dead-ball only when Dice(3) from the type roll is under 5, and
                ' never on ThisPlay 8 or when the encroachment test option already set it.
                If .Play.PenNo = 1 And .Play.ThisPlay <> 8 And glUserOpt.Test_PenEncroachment = False Then
                    If .Dice(3) < 5 Then
                        .Play.NoPlay = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).NoPlay1 = True
                    End If
                End If

                ' Number 2 is always dead-ball. Each dead-ball rule sets NoPlay on .Play and
                ' NoPlay1 on the current row together; keep the pair in step.
                If .Play.PenNo = 2 Then
                    .Play.NoPlay = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).NoPlay1 = True
                End If


                ' Number 7 is dead-ball in college and, otherwise, only from BaseYear 1988 on.
                If .Play.PenNo = 7 Then
                    If glUserOpt.College = True Then
                        .Play.NoPlay = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).NoPlay1 = True
                    Else
                        If glSeasonRules.BaseYear >= 1988 Then
                            .Play.NoPlay = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).NoPlay1 = True
                        End If
                    End If
                End If

                If .Play.PenNo = 21 Then
                    .Play.NoPlay = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).NoPlay1 = True
                End If

                ' Situation 6 is dead-ball unless KOPen is set, in which case both NoPlay flags
                ' are explicitly cleared.
                If sNo = 6 Then
                    If .Play.KOPen = False Then
                        .Play.NoPlay = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).NoPlay1 = True
                    Else
                        .Play.NoPlay = False
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).NoPlay1 = False
                    End If
                End If

                ' Situation 3 marks the flag as a return foul, which the handlers test as
                ' PenReturn not equal to NoYes.No, and on half the draws sets ReturnPenHalf, which
                ' the return branches of Penalty_Holding_Off and Penalty_Clipping read on punt
                ' returns.
                If sNo = 3 Then
                    .Play.PenReturn = -1
                    IRN("PenReturnHalf")
                    If fRand(2, 1) = 1 Then .Play.ReturnPenHalf = True
                End If

                ' Number 19 is always charged to the side in possession.
                If .Play.PenNo = 19 Then .Play.PenTeam = .Poss

                ' Number 25 is moved to the side in possession and rewritten as 2, so it never
                ' leaves this branch as 25.
                If .Play.PenNo = 25 Then
                    .Play.PenTeam = .Poss
                    .Play.PenNo = 2
                End If

                ' NewFlagWhen 1 shows the flag right below; other values leave it to ShowPenalty,
                ' which shows it while NewFlagThrown is still 0. Numbers 4 and 17 with PlayType 11
                ' show at once unless ReturnPenHalf is set. Unlisted numbers, such as 27 and 28,
                ' keep whatever NewFlagWhen already held.
                Select Case .Play.PenNo
                    Case 1, 2, 7, 21
                        .Play.NewFlagWhen = 1
                    Case 4, 17
                        .Play.NewFlagWhen = 2
                        If .Play.PlayType = 11 Then
                            If .Play.ReturnPenHalf = True Then
                                .Play.NewFlagWhen = 2
                            Else
                                .Play.NewFlagWhen = 1
                            End If
                        End If
                    Case 3, 8, 11, 12, 18, 19, 20, 26
                        .Play.NewFlagWhen = 2
                    Case 5, 6, 9, 10, 13, 14, 15, 16, 22, 23, 24, 25
                        .Play.NewFlagWhen = 3
                End Select
                ' The flag appears only when the game is watched, but NewFlagThrown is set to -1
                ' either way, which stops ShowPenalty from showing it later.
                If .Play.NewFlagWhen = 1 Then
                    If .AutoPlay = False Or .Viewing = True Then ShowComm("penalty\Flag", "Flag")
                    .Play.NewFlagThrown = -1
                End If

                ' HoldingPen is set only for a 3 or 4 that survived every rewrite above.
                If .Play.PenNo = 3 Or .Play.PenNo = 4 Then .Play.HoldingPen = True

PenWasDoAway:

            End If

        End With
    End Sub

    ''' <summary>
    ''' Chooses SOF, the offset from OriginalYardLine where Penalty_Holding_Off marks its non-return
    ''' foul. AssessPenalty case 4 later keeps the play up to that spot when SOF is positive and
    ''' replays the down otherwise.
    ''' </summary>
    Public Sub GetHoldingSpot()

        #Region "Variables"
        Dim x As Integer

        #End Region

        IRN("HoldingSpot")

        With glGame(glGlobal.RTSGame)
            ' For PlayType 1, 10, 13 and 14 the cases split a 1 to 100 draw 40/40/10/5/5: one yard
            ' back, the original spot, one or two yards on, or up to half of ReturnYds in the
            ' play's direction.
            Select Case .Play.PlayType
                Case 1, 10, 13, 14
                    x = fRand(100, 1)
                    Select Case x
                        Case 1 To 40
                            .Play.SOF = -1
                        Case 41 To 80
                            .Play.SOF = 0
                        Case 81 To 90
                            .Play.SOF = 1
                        Case 91 To 95
                            .Play.SOF = 2
                        Case 96 To 100
                            ' Half the yards goes through CUInt, which rounds halves to even:
                            ' ReturnYds 7 allows up to 4 (3.5 rounds to 4), and ReturnYds -4 gives
                            ' -1 or -2.
                            IRN("HoldingSpot-SOF")
                            If .Play.ReturnYds < 1 Then
                                .Play.SOF = -fRand(CUInt(((0 - .Play.ReturnYds) / 2)), 1)
                            Else
                                .Play.SOF = fRand(CUInt(.Play.ReturnYds / 2), 1)
                            End If
                    End Select
                    ' SOF is capped at ReturnYds, so after a 4-yard loss a draw of 0 or more still
                    ' becomes -4; when YardLine plus SOF plus ReturnYds reaches 100, SOF falls
                    ' back to 0.
                    If .Play.SOF > .Play.ReturnYds Then .Play.SOF = .Play.ReturnYds
                    If (.YardLine + .Play.SOF + .Play.ReturnYds) >= 100 Then .Play.SOF = 0
                Case Else
                    ' Other play types get a spot 0 to 5 back: an fRand(6, 1) of 1 gives 0 and of
                    ' 6 gives -5.
                    .Play.SOF = -fRand(6, 1) + 1
            End Select
            'Limit for AP
            If glSeasonRules.HoldingLOS = True Or Not glUserOpt.College Then
                If .Play.SOF < 0 Then .Play.SOF = 0
            End If

        End With
    End Sub

    ''' <summary>
    ''' Records a penalty whose yards are applied on the next kick: team, number and length go into
    ''' the current PBPNo row with PenKO set, the yards go into KickMod, the flag comes down on the
    ''' row and on .Play, and FinishPlay runs. Counters 19 and 20 of GATeam grow by one and by the
    ''' absolute yards only when sYards is non-zero. Callers set mKO alongside so ShowPenalty uses
    ''' the kick wording.
    ''' </summary>
    Public Sub AddPenKO(ByVal sYards As Integer)

        #Region "Variables"
        Dim mTeam As Integer

        #End Region

        With glGame(glGlobal.RTSGame)
            mTeam = .Play.PenTeam
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PenTeam = mTeam
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PenNo = .Play.PenNo
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PenLength = sYards
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PenKO = True

            .KickMod = sYards
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Flag = False
            .Play.FlagDown = False

            If sYards <> 0 Then
                glGA(glGlobal.RTSGame).GATeam(19, mTeam) += 1
                glGA(glGlobal.RTSGame).GATeam(20, mTeam) += Math.Abs(sYards)
            End If
            FinishPlay()
        End With
    End Sub

    ''' <summary>
    ''' Announces number 1. On a kickoff it is always assessed at once with the penalized and RepKO
    ''' lines. Otherwise fRand(100, 2) picks the wording: a dead-ball flag gets variant A unless the
    ''' draw is 99 or more from BaseYear 1994, when it gets C, and a live one gets B. Only the
    ''' dead-ball case is assessed at once; a live one with the clock running sets DefDecline for
    ''' ShowPenalty to test.
    ''' </summary>
    Public Sub Penalty_Offsides_Def()
        With glGame(glGlobal.RTSGame)
            If .Play.PlayType = PlayTypes.KickOff Then
                mAss = True
                SetFilmColor(FilmSpots.Stupid)
                ShowComm("Penalty\Penalty", "EncroachmentKO")
                .Play.SpeechNo = SpeechNos.Encroachment
                .Play.SpeechPen = SpeechPens.penalized
                ShowComm("Penalty\Penalty", "Ret")
                ShowComm("Penalty\Penalty", "RepKO")

            Else
                Dim x As Integer = fRand(100, 2)
                If .Play.NoPlay = True Then
                    If x < 99 Or glSeasonRules.BaseYear < 1994 Then
                        SetFilmColor(FilmSpots.Stupid)
                        ShowComm("Penalty\Penalty", "EncroachmentA")
                        .Play.SpeechNo = SpeechNos.Encroachment
                    Else
                        SetFilmColor(FilmSpots.Stupid)
                        ShowComm("Penalty\Penalty", "EncroachmentC")
                        .Play.SpeechNo = SpeechNos.EncroachmentC
                    End If
                Else
                    SetFilmColor(FilmSpots.Stupid)
                    ShowComm("Penalty\Penalty", "EncroachmentB")
                    .Play.SpeechNo = SpeechNos.EncroachmentB
                End If
                .Play.SpeechPen = SpeechPens.Def
                ShowComm("Penalty\Penalty", "Def")
                If .Play.NoPlay = True Then mAss = True
                If .ClockStopped = False Then .Play.DefDecline = True
                ' With mGoodXP the 5 yards go to the kick through AddPenKO; PenLength and mLOS are
                ' still set below, but mKO makes ShowPenalty use the kick wording.
                If mGoodXP = True Then
                    .Play.PenLength = 5
                    mKO = True
                    AddPenKO(5)
                End If
            End If
            ' Every path ends with +5 from OriginalYardLine.
            .Play.PenLength = 5
            mLOS = True
        End With
    End Sub

    ''' <summary>
    ''' Announces number 2 as -5 from OriginalYardLine, always assessed at once. Outside kickoffs
    ''' fRand(46, 2) chooses the wording: under 41 gives variant A, 41, 42 and 43 give B, C and D,
    ''' and anything higher gives E with the plain Offsides speech.
    ''' </summary>
    Public Sub Penalty_Offsides_Off()
        With glGame(glGlobal.RTSGame)
            If .Play.PlayType = PlayTypes.KickOff Then
                SetFilmColor(FilmSpots.TurnoverNormal)
                ShowComm("Penalty\Penalty", "OffsideKO")
                .Play.SpeechPen = SpeechPens.Kick
                .Play.SpeechNo = SpeechNos.Offsides
                ShowComm("Penalty\Penalty", "Kick")
                ShowComm("Penalty\Penalty", "RepKO")
            Else
                Select Case fRand(46, 2)
                    Case Is < 41
                        SetFilmColor(FilmSpots.TurnoverNormal)
                        ShowComm("Penalty\Penalty", "OffsideA")
                        .Play.SpeechNo = SpeechNos.OffsidesA
                    Case 41
                        SetFilmColor(FilmSpots.TurnoverNormal)
                        ShowComm("Penalty\Penalty", "OffsideB")
                        .Play.SpeechNo = SpeechNos.OffsidesB
                    Case 42
                        SetFilmColor(FilmSpots.TurnoverNormal)
                        ShowComm("Penalty\Penalty", "OffsideC")
                        .Play.SpeechNo = SpeechNos.OffsidesC
                    Case 43
                        SetFilmColor(FilmSpots.TurnoverNormal)
                        ShowComm("Penalty\Penalty", "OffsideD")
                        .Play.SpeechNo = SpeechNos.OffsidesD
                    Case Else
                        SetFilmColor(FilmSpots.TurnoverNormal)
                        ShowComm("Penalty\Penalty", "OffsideE")
                        .Play.SpeechNo = SpeechNos.Offsides
                End Select
                .Play.SpeechPen = SpeechPens.Off
                ShowComm("Penalty\Penalty", "Off")
            End If
            .Play.PenLength = -5
            mAss = True
            mLOS = True
        End With
    End Sub

    ''' <summary>
    ''' Announces number 3; an fRand(4, 1) of 4 picks the B wording and film colour, lower draws the
    ''' A pair. The row's Play value picks mLOS for the listed values and mEOP for the rest. College
    ''' gets 10 yards with mFD cleared; otherwise it is 5 yards with mFD set. mAss is never set, so
    ''' ShowPenalty leaves enforcement for later.
    ''' </summary>
    Public Sub Penalty_Holding_Def()
        With glGame(glGlobal.RTSGame)
            IRN("Which Hold def")
            Dim i As Integer = fRand(4, 1)
            Dim u As String = ""
            Dim g As Integer = 0
            If i < 4 Then
                .Play.SpeechNo = SpeechNos.Holding
                u = "HoldingA"
                g = FilmSpots.Holding
            Else
                .Play.SpeechNo = SpeechNos.HoldingB
                u = "HoldingB"
                g = FilmSpots.HoldingB
            End If
            .Play.SpeechPen = SpeechPens.Def

            If glUserOpt.College = True Then
                Select Case glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play
                    Case 2, 3, 4, 9, 18, 23, 24, 26, 39
                        SetFilmColor(g)
                        ShowComm("Penalty\Penalty", u)
                        ShowComm("Penalty\Penalty", "Def")
                        .Play.PenLength = 10
                        mLOS = True
                        mFD = False
                    Case Else
                        SetFilmColor(g)
                        ShowComm("Penalty\Penalty", u)
                        ShowComm("Penalty\Penalty", "Def")
                        .Play.PenLength = 10
                        mEOP = True
                        mFD = False
                End Select
            Else
                SetFilmColor(g)
                ShowComm("Penalty\Penalty", u)
                ShowComm("Penalty\Penalty", "Def")
                .Play.PenLength = 5
                Select Case glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play
                    Case 2, 3, 4, 9, 18, 23, 24, 26, 39
                        mLOS = True
                    Case Else
                        mEOP = True
                End Select
                mFD = True
                ' A running clock sets DefDecline; with mGoodXP the 5 yards go to the kick instead
                ' and the handler returns early.
                If .ClockStopped = False Then .Play.DefDecline = True
                If mGoodXP = True Then
                    mKO = True
                    AddPenKO(5)
                    Exit Sub
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Announces number 4 as -10 under Holding10, otherwise -15. On a return SOF runs back from
    ''' YardLine to sWhereRetStart, the start of the return that ShowPenalty computed as FormerSpot;
    ''' otherwise GetHoldingSpot supplies it, except on ThisPlay 5 and 7, which use
    ''' OriginalYardLine. With HoldSaf set, SAF is marked on .Play and the row and the flag is
    ''' assessed at once.
    ''' </summary>
    Public Sub Penalty_Holding_Off(ByVal sWhereRetStart As Integer)
        With glGame(glGlobal.RTSGame)
            IRN("Which Hold Off")
            Dim i As Integer = fRand(4, 1)
            Dim u As String = ""
            Dim g As Integer
            If i < 4 Then
                .Play.SpeechNo = SpeechNos.Holding
                u = "HoldingA"
                g = FilmSpots.Holding
            Else
                .Play.SpeechNo = SpeechNos.HoldingB
                u = "HoldingB"
                g = FilmSpots.HoldingB
            End If

            If .Play.PenReturn <> NoYes.No Then
                .Play.SpeechPen = SpeechPens.penalized
                SetFilmColor(g)
                ShowComm("Penalty\Penalty", u, "on the return")
                ShowComm("Penalty\Penalty", "Ret")
                If .Play.PlayType = PlayTypes.PuntReturn Then
                    If .Play.ReturnPenHalf = False Then
                        ' SOF is the yards back from YardLine to the return's start; when half the
                        ' return counts, Int of half ReturnYds is added back. Example: YardLine
                        ' 40, start 25 and ReturnYds 15 give -15, and with the half -15 + 7 = -8.
                        ' Non-punt plays always take the half.
                        .Play.SOF = -(.YardLine - sWhereRetStart)
                    Else
                        .Play.SOF = -(.YardLine - sWhereRetStart) + Int(.Play.ReturnYds / 2)
                    End If
                Else
                    .Play.SOF = -(.YardLine - sWhereRetStart) + Int(.Play.ReturnYds / 2)
                End If
                mRet = True
                mShowRetSpot = True
            Else
                .Play.SpeechPen = SpeechPens.Off
                SetFilmColor(g)
                ShowComm("Penalty\Penalty", u)
                ShowComm("Penalty\Penalty", "Off")
                ' KOPen is cleared so AssessPenalty takes its numbered case 4 path rather than the
                ' KOPen path.
                .Play.KOPen = False
                If .Play.ThisPlay <> 5 And .Play.ThisPlay <> 7 Then
                    GetHoldingSpot()
                    mShowRetSpot = True
                    mSOFH = True
                Else
                    mLOS = True
                End If
            End If

            If glSeasonRules.Holding10 = True Then
                .Play.PenLength = -10
            Else
                .Play.PenLength = -15
            End If

            If .Play.HoldSaf = True Then
                .Play.SAF = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                ShowComm("Penalty\Penalty", "HoldSafety")
                mAss = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Announces number 5 with PenLength starting as PassCatch. ShowPenalty, fGetHD and AddPen all
    ''' leave number 5 out of half-distance, so the limits set here are final, and the spot named in
    ''' the commentary is OriginalYardLine plus the final length. mAss is never set.
    ''' </summary>
    Public Sub Penalty_PI_Def()

        #Region "Variables"
        Dim i As Boolean

        #End Region

        With glGame(glGlobal.RTSGame)
            .Play.PenLength = .PassCatch
            If glUserOpt.College = True Then
                If .Play.PenLength < 0 Then .Play.PenLength = 0
            End If
            ' With Complete set the length cannot exceed ReturnYds; with HailMary set on the row
            ' it is replaced by 45 plus Dice(3).
            If .Play.Complete = True Then
                If .Play.PenLength > .Play.ReturnYds Then .Play.PenLength = .Play.ReturnYds
            End If
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = True Then
                .Play.PenLength = 45 + .Dice(3)
            End If
            SetFilmColor(FilmSpots.Illegal)
            ShowComm("Penalty\Penalty", "PI")
            .Play.SpeechPen = SpeechPens.Def
            .Play.SpeechNo = SpeechNos.PI
            ShowComm("Penalty\Penalty", "Def")
            ' Under PI15 the length is capped at 15 and i records that the cap applied, choosing
            ' the PISpot15 line below.
            If glSeasonRules.PI15 = True Then
                If .Play.PenLength > 15 Then
                    .Play.PenLength = 15
                    i = True
                End If
            End If
            ' A spot past the goal end is pulled back: college to 98, or 99 when OriginalYardLine
            ' is already past 97; otherwise to 99. Example: OriginalYardLine 70 with PassCatch 35
            ' ends at 29 yards (spot 99), or 28 (spot 98) in college. A spot below 1 makes the
            ' length 0.
            If glUserOpt.College = True Then
                If (.Play.PenLength + .Play.OriginalYardLine) > 98 Then
                    If .Play.OriginalYardLine > 97 Then
                        .Play.PenLength = 99 - .Play.OriginalYardLine
                    Else
                        .Play.PenLength = 98 - .Play.OriginalYardLine
                    End If
                    ShowComm("Penalty\Penalty", "PIEZC")
                Else
                    If (.Play.PenLength + .Play.OriginalYardLine) < 1 Then _
                     .Play.PenLength = 0
                    If i = True Then
                        ShowComm("Penalty\Penalty", "PISpot15", fGetPIYLF(.Play.OriginalYardLine + .Play.PenLength))
                    Else
                        ShowComm("Penalty\Penalty", "PISpot", fGetPIYLF(.Play.OriginalYardLine + .Play.PenLength))
                    End If
                End If
            Else
                If (.Play.PenLength + .Play.OriginalYardLine) > 99 Then
                    .Play.PenLength = 99 - .Play.OriginalYardLine
                    ShowComm("Penalty\Penalty", "PIEZ")
                Else
                    If (.Play.PenLength + .Play.OriginalYardLine) < 1 Then _
                     .Play.PenLength = 0
                    If i = True Then
                        ShowComm("Penalty\Penalty", "PISpot15", fGetPIYLF(.Play.OriginalYardLine + .Play.PenLength))
                    Else
                        ShowComm("Penalty\Penalty", "PISpot", fGetPIYLF(.Play.OriginalYardLine + .Play.PenLength))
                    End If
                End If
            End If
            ' mFD is always set, and a running clock sets DefDecline.
            mFD = True
            If .ClockStopped = False Then .Play.DefDecline = True
        End With

    End Sub

    ''' <summary>
    ''' Announces number 6: -10 only under Holding10 outside college, otherwise -15, from
    ''' OriginalYardLine and left for a later decision.
    ''' </summary>
    Public Sub Penalty_PI_Off()
        With glGame(glGlobal.RTSGame)
            SetFilmColor(FilmSpots.Illegal)
            ShowComm("Penalty\Penalty", "PI")
            .Play.SpeechPen = SpeechPens.Off
            .Play.SpeechNo = SpeechNos.PIOff
            ShowComm("Penalty\Penalty", "Off")
            If glSeasonRules.Holding10 = True And glUserOpt.College = False Then
                .Play.PenLength = -10
            Else
                .Play.PenLength = -15
            End If
            mLOS = True
        End With

    End Sub

    ''' <summary>
    ''' Announces number 7. PenTeam compared with OriginalPoss picks the wording and the sign: the
    ''' original possessor loses 5 (-5), the other side gives up 5 (+5). It is assessed at once
    ''' exactly when NoPlay is set, and only the non-kickoff +5 case sets DefDecline.
    ''' </summary>
    Public Sub Penalty_12men()
        With glGame(glGlobal.RTSGame)
            SetFilmColor(FilmSpots.TwelveMen)
            ShowComm("Penalty\Penalty", "12Men")
            .Play.SpeechNo = SpeechNos.TwelveMen
            If .Play.PlayType = PlayTypes.KickOff Then
                If .Play.PenTeam = .Play.OriginalPoss Then
                    .Play.SpeechPen = SpeechPens.Kick
                    ShowComm("Penalty\Penalty", "Kick")
                    .Play.PenLength = -5
                Else
                    .Play.SpeechPen = SpeechPens.penalized
                    ShowComm("Penalty\Penalty", "Ret")
                    .Play.PenLength = 5
                End If
                mAss = .Play.NoPlay
                ShowComm("Penalty\Penalty", "RepKO")
            Else
                If .Play.PenTeam = .Play.OriginalPoss Then
                    ShowComm("Penalty\Penalty", "Off")
                    .Play.SpeechPen = SpeechPens.Off
                    .Play.PenLength = -5
                Else
                    ShowComm("Penalty\Penalty", "Def")
                    .Play.SpeechPen = SpeechPens.Def
                    .Play.PenLength = 5
                    If .ClockStopped = False Then .Play.DefDecline = True
                End If
                mAss = .Play.NoPlay
            End If
            mLOS = True
        End With
    End Sub

    ''' <summary>
    ''' Announces number 8 as -5 from OriginalYardLine, left for a later decision.
    ''' </summary>
    Public Sub Penalty_IllegalRec()
        With glGame(glGlobal.RTSGame)
            SetFilmColor(FilmSpots.HoldSaf)
            ShowComm("Penalty\Penalty", "Illegal Rec")
            .Play.SpeechPen = SpeechPens.Off
            .Play.SpeechNo = SpeechNos.IllegalRec
            ShowComm("Penalty\Penalty", "Off")
            .Play.PenLength = -5
            mLOS = True
        End With
    End Sub

    ''' <summary>
    ''' Announces number 10 and always assesses it at once. Number 10 is exempt from half-distance
    ''' in ShowPenalty, fGetHD and AddPen, so the length and the SAF test here decide the outcome.
    ''' </summary>
    Public Sub Penalty_IG()
        With glGame(glGlobal.RTSGame)
            If glUserOpt.College = True Then
                ' College: 7 plus Dice(3) back, 5 more under IG5Yards, with SOF equal to the
                ' length so the spot and the later sack yards agree. Example: Dice(3) 4 with
                ' IG5Yards gives -16, and from OriginalYardLine 12 the spot is below 1, so SAF is
                ' set.
                .Play.PenLength = 7 + .Dice(3)
                .Play.PenLength = -.Play.PenLength
                If glSeasonRules.IG5Yards = True Then .Play.PenLength -= 5
                .Play.SOF = .Play.PenLength
                SetFilmColor(FilmSpots.IG)
                ShowComm("Penalty\Penalty", "Intentional Grounding")
                .Play.SpeechPen = SpeechPens.Off
                .Play.SpeechNo = SpeechNos.Sack
                ShowComm("Penalty\Penalty", "Off")

                'Safety
                If (.Play.OriginalYardLine + .Play.PenLength) < 1 Then
                    .Play.SAF = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                Else
                    ShowComm("Penalty\Penalty", "PISpot", fGetPIYLF(.Play.OriginalYardLine + .Play.SOF))
                End If
                ShowComm("Penalty\Penalty", "IGLength", Format(-.Play.SOF, ""))
                If .Play.SAF = True Then
                    ShowComm("Penalty\Penalty", "IGSafety")
                Else
                    mLOD = True
                End If
                mAss = True
            Else
                ' Otherwise the length is 7 plus Dice(3), at least 10 and at most
                ' OriginalYardLine; reaching OriginalYardLine puts the spot at 0 and sets SAF. So
                ' any OriginalYardLine of 10 or less always ends in SAF; from 8 a length of 12 is
                ' cut to 8.
                .Play.PenLength = 7 + .Dice(3)
                If .Play.PenLength < 10 Then .Play.PenLength = 10
                If .Play.PenLength >= .Play.OriginalYardLine Then _
                    .Play.PenLength = .Play.OriginalYardLine

                If (.Play.OriginalYardLine - .Play.PenLength) < 1 Then
                    .Play.SAF = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                End If
                .Play.PenLength = -.Play.PenLength

                SetFilmColor(FilmSpots.IG)
                ShowComm("Penalty\Penalty", "Intentional Grounding")
                .Play.SpeechPen = SpeechPens.Off
                .Play.SpeechNo = SpeechNos.Sack
                ShowComm("Penalty\Penalty", "Off")
                If .Play.SAF = True Then
                    ShowComm("Penalty\Penalty", "IGSafety")
                Else
                    mLOD = True
                    mLOS = True
                End If
                mAss = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Announces number 9 for 15 yards: mEOP when the play gained yards without COP, mLOS
    ''' otherwise. With TD or Good set and Poss equal to OldPoss the 15 go to the kick instead and
    ''' mLOS is cleared, though mEOP stays as set.
    ''' </summary>
    Public Sub Penalty_RoughingPasser()
        With glGame(glGlobal.RTSGame)
            SetFilmColor(FilmSpots.RoughPasser)
            ShowComm("Penalty\Penalty", "Roughing Passer")
            .Play.SpeechPen = SpeechPens.Def
            .Play.SpeechNo = SpeechNos.RoughPasser
            ShowComm("Penalty\Penalty", "Def")
            If .Play.ReturnYds > 0 And .Play.COP = False Then mEOP = True Else mLOS = True
            If (.Play.TD = True Or .Play.Good = True) And .Poss = .OldPoss Then
                mKO = True
                mLOS = False
                AddPenKO(15)
            Else
                .Play.PenLength = 15
            End If
        End With
    End Sub
    
    ''' <summary>
    ''' Announces number 11 for 5 yards. On a return the row's Play 4 picks the OffO wording, others
    ''' the Kick wording, with mEOP. Otherwise mEOP or mLOS follows gain and COP as in
    ''' Penalty_RoughingPasser, with mFD only under Facemask1. With TD, FG or Good set the 5 go to
    ''' the kick.
    ''' </summary>
    Public Sub Penalty_FaceMask()
        With glGame(glGlobal.RTSGame)
            If .Play.PenReturn <> NoYes.No Then
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 4 Then
                    SetFilmColor(FilmSpots.Facemask)
                    ShowComm("Penalty\Penalty", "Face mask", "on the return")
                    .Play.SpeechPen = SpeechPens.penalized
                    .Play.SpeechNo = SpeechNos.Facemask
                    ShowComm("Penalty\Penalty", "OffO")
                Else
                    SetFilmColor(FilmSpots.Facemask)
                    ShowComm("Penalty\Penalty", "Face mask", "on the return")
                    .Play.SpeechPen = SpeechPens.Kick
                    .Play.SpeechNo = SpeechNos.Facemask
                    ShowComm("Penalty\Penalty", "Kick")
                End If
                mEOP = True
            Else
                SetFilmColor(FilmSpots.Facemask)
                ShowComm("Penalty\Penalty", "Face mask")
                ShowComm("Penalty\Penalty", "Def")
                .Play.SpeechPen = SpeechPens.Def
                .Play.SpeechNo = SpeechNos.Facemask
                If .Play.ReturnYds > 0 And .Play.COP = False Then
                    mEOP = True
                    If glSeasonRules.Facemask1 = True Then mFD = True
                Else
                    mLOS = True
                    If glSeasonRules.Facemask1 = True Then mFD = True
                End If
            End If
            If .Play.TD = True Or .Play.FG = True Or .Play.Good = True Then
                mKO = True
                AddPenKO(5)
            Else
                .Play.PenLength = 5
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same structure as Penalty_FaceMask for number 12, but 15 yards, and mFD is always set
    ''' outside returns.
    ''' </summary>
    Public Sub Penalty_FacemaskFlagrant()
        With glGame(glGlobal.RTSGame)
            If .Play.PenReturn <> NoYes.No Then

                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 4 Then
                    SetFilmColor(FilmSpots.Facemask)
                    ShowComm("Penalty\Penalty", "Flagrant Face mask", "on the return")
                    .Play.SpeechPen = SpeechPens.Def
                    .Play.SpeechNo = SpeechNos.FacemaskFlag
                    ShowComm("Penalty\Penalty", "OffO")
                Else
                    SetFilmColor(FilmSpots.Facemask)
                    ShowComm("Penalty\Penalty", "Flagrant Face mask", "on the return")
                    .Play.SpeechPen = SpeechPens.Kick
                    .Play.SpeechNo = SpeechNos.FacemaskFlag
                    ShowComm("Penalty\Penalty", "Kick")
                End If
                mEOP = True
            Else
                SetFilmColor(FilmSpots.Facemask)
                ShowComm("Penalty\Penalty", "Flagrant Face mask")
                .Play.SpeechPen = SpeechPens.Def
                .Play.SpeechNo = SpeechNos.FacemaskFlag
                ShowComm("Penalty\Penalty", "Def")
                If .Play.ReturnYds > 0 And .Play.COP = False Then
                    mEOP = True
                    mFD = True
                Else
                    mLOS = True
                    mFD = True
                End If
            End If
            If .Play.TD = True Or .Play.FG = True Or .Play.Good = True Then
                mKO = True
                AddPenKO(15)
            Else
                .Play.PenLength = 15
            End If
        End With
        
    End Sub
    
    ''' <summary>
    ''' Announces number 13 for 5 yards from OriginalYardLine; mFD only under RunningK1, and with
    ''' NeedXP set the 5 also go to the kick.
    ''' </summary>
    Public Sub Penalty_RunningK()
        With glGame(glGlobal.RTSGame)
            SetFilmColor(FilmSpots.RoughPasser)
            ShowComm("Penalty\Penalty", "Running Into Kicker")
            .Play.SpeechPen = SpeechPens.Def
            .Play.SpeechNo = SpeechNos.RunningK
            ShowComm("Penalty\Penalty", "Def")
            .Play.PenLength = 5
            mLOS = True
            If .Play.ThisPlay = 7 Then .Play.SpeechPen = .Play.SpeechPen
            If glSeasonRules.RunningK1 = True Then mFD = True
            If .Play.NeedXP = True Then
                mKO = True
                AddPenKO(5)
            End If
        End With
    End Sub
   
    ''' <summary>
    ''' Announces number 15 for 15 yards with mEOP; mFD is set only outside returns. With TD, SAF,
    ''' NeedXP or FG set the 15 go to the kick instead of PenLength.
    ''' </summary>
    Public Sub Penalty_PF_Def()
        With glGame(glGlobal.RTSGame)
            .Play.SpeechNo = SpeechNos.PersonalF
            If .Play.PenReturn <> NoYes.No Then
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 4 Then
                    SetFilmColor(FilmSpots.RoughKick)
                    ShowComm("Penalty\Penalty", "Personal Foul", "on the return")
                    .Play.SpeechPen = SpeechPens.Def
                    ShowComm("Penalty\Penalty", "OffO")
                Else
                    SetFilmColor(FilmSpots.RoughKick)
                    ShowComm("Penalty\Penalty", "Personal Foul", "on the return")
                    .Play.SpeechPen = SpeechPens.Kick
                    ShowComm("Penalty\Penalty", "Kick")
                End If
            Else
                SetFilmColor(FilmSpots.RoughKick)
                ShowComm("Penalty\Penalty", "Personal Foul")
                .Play.SpeechPen = SpeechPens.Def
                ShowComm("Penalty\Penalty", "Def")
                mFD = True
            End If
            mEOP = True
            If .Play.TD = True Or .Play.SAF = True _
             Or .Play.NeedXP = True Or .Play.FG = True Then
                If .Play.NeedXP = True Then mKO = True
                mKO = True
                AddPenKO(15)
            Else
                .Play.PenLength = 15
            End If
        End With
    End Sub
    
    ''' <summary>
    ''' Announces number 14 for 15 yards with mFD and mLOS; with NeedXP set the 15 also go to the
    ''' kick, and PenLength is 15 either way.
    ''' </summary>
    Public Sub Penalty_RoughingK()
        With glGame(glGlobal.RTSGame)
            SetFilmColor(FilmSpots.RoughKick)
            ShowComm("Penalty\Penalty", "Roughing Kicker")
            .Play.SpeechPen = SpeechPens.Def
            .Play.SpeechNo = SpeechNos.RoughingK
            If .Play.ThisPlay = 7 Then .Play.SpeechPen = .Play.SpeechPen
            ShowComm("Penalty\Penalty", "Def")
            mFD = True
            mLOS = True
            If .Play.NeedXP = True Then
                mKO = True
                AddPenKO(15)
            End If
            .Play.PenLength = 15
        End With
    End Sub
    
    ''' <summary>
    ''' Mirror of Penalty_PF_Def for number 16: -15, Off or Ret wording, mEOP, and the same kick
    ''' carry-over when TD, SAF, NeedXP or FG is set.
    ''' </summary>
    Public Sub Penalty_PF_Off()
        With glGame(glGlobal.RTSGame)
            .Play.SpeechNo = SpeechNos.PersonalF
            SetFilmColor(FilmSpots.RoughKick)
            If .Play.PenReturn <> NoYes.No Then
                ShowComm("Penalty\Penalty", "Personal Foul", "on the return")
                .Play.SpeechPen = SpeechPens.penalized
                ShowComm("Penalty\Penalty", "Ret")
            Else
                ShowComm("Penalty\Penalty", "Personal Foul")
                .Play.SpeechPen = SpeechPens.Off
                ShowComm("Penalty\Penalty", "Off")
            End If
            If .Play.TD = True Or .Play.SAF = True _
             Or .Play.NeedXP = True Or .Play.FG = True Then
                If .Play.NeedXP = True Then mKO = True
                mKO = True
                AddPenKO(-15)
            Else
                .Play.PenLength = -15
            End If
            mEOP = True

        End With
    End Sub

    ''' <summary>
    ''' Announces number 17 as -15 or -10 chosen by fRand(2, 1), with the Clipping10 or Clipping15
    ''' line matching the length. On a return SOF is computed as in Penalty_Holding_Off and the spot
    ''' line is requested; otherwise the foul is from OriginalYardLine.
    ''' </summary>
    Public Sub Penalty_Clipping(ByVal sWhereRetStart As Integer)
        With glGame(glGlobal.RTSGame)
            IRN("PenClipping")
            If fRand(2, 1) = 1 Then
                .Play.PenLength = -15
            Else
                .Play.PenLength = -10
            End If
            .Play.SpeechNo = SpeechNos.Clipping
            SetFilmColor(FilmSpots.Clipping)

            If .Play.PenReturn <> NoYes.No Then
                If .Play.PlayType = PlayTypes.PuntReturn Then
                    If .Play.ReturnPenHalf = False Then
                        .Play.SOF = -(.YardLine - sWhereRetStart)
                    Else
                        .Play.SOF = -(.YardLine - sWhereRetStart) + Int(.Play.ReturnYds / 2)
                    End If
                Else
                    .Play.SOF = -(.YardLine - sWhereRetStart) + Int(.Play.ReturnYds / 2)
                End If
                If .Play.SOF + .YardLine < 1 Then
                    .Play.SOF = .Play.SOF
                End If
                If .Play.PenLength = -10 Then
                    ShowComm("Penalty\Penalty", "Clipping10", "on the return")
                    .Play.SpeechPen = SpeechPens.penalized
                Else
                    ShowComm("Penalty\Penalty", "Clipping15", "on the return")
                    .Play.SpeechPen = SpeechPens.penalized
                End If
                mShowRetSpot = True
                ShowComm("Penalty\Penalty", "Ret")
                mRet = True
            Else
                If .Play.PenLength = -10 Then
                    ShowComm("Penalty\Penalty", "Clipping10")
                    .Play.SpeechPen = SpeechPens.Off
                Else
                    ShowComm("Penalty\Penalty", "Clipping15")
                    .Play.SpeechPen = SpeechPens.Off
                End If
                ShowComm("Penalty\Penalty", "Off")
                mLOS = True
            End If
        End With
    End Sub
    
    ''' <summary>
    ''' Announces number 18 as -5 from OriginalYardLine, left for a later decision.
    ''' </summary>
    Public Sub Penalty_IllegalMan()
        With glGame(glGlobal.RTSGame)
            SetFilmColor(FilmSpots.IllegalMan)
            ShowComm("Penalty\Penalty", "Illegal man downfield")
            .Play.SpeechPen = SpeechPens.Off
            .Play.SpeechNo = SpeechNos.IllegalMan
            ShowComm("Penalty\Penalty", "Off")
            mLOS = True
            .Play.PenLength = -5
        End With
    End Sub
    
    ''' <summary>
    ''' Announces number 19 with no yards and always assesses it at once. An fRand(4, 1) draw
    ''' becomes SpeechNo 35, 37, 39 or 41, and the Select shows the pair of lines whose
    ''' OffsettingOffNew member equals that value; a draw matching none shows only the closing
    ''' Offset line. Kickoffs use the on-the-return wording and Kick speech; other plays charge the
    ''' side in possession.
    ''' </summary>
    Public Sub Penalty_Offsetting()

        #Region "Variables"
        Dim i As Integer

        #End Region

        With glGame(glGlobal.RTSGame)
            .Play.SpeechPen = SpeechPens.Offsetting

            If .Play.PlayType = PlayTypes.KickOff Then
                IRN("Which Offset")
                i = fRand(4, 1)
                .Play.SpeechNo = 35 + ((i - 1) * 2)
                .Play.SpeechPen = SpeechPens.Kick
                Select Case .Play.SpeechNo
                    Case SpeechNos.OffsettingOffNewA
                        SetFilmColor(FilmSpots.HoldingC)
                        ShowComm("Penalty\Penalty", "OffsettingOffNewA", "on the return")
                        ShowComm("Penalty\Penalty", "Off")
                        SetFilmColor(FilmSpots.HoldingC)
                        ShowComm("Penalty\Penalty", "OffsettingDefNewA", "on the return")
                        ShowComm("Penalty\Penalty", "Def")
                    Case SpeechNos.OffsettingOffNewB
                        SetFilmColor(FilmSpots.HoldingD)
                        ShowComm("Penalty\Penalty", "OffsettingOffNewB", "on the return")
                        ShowComm("Penalty\Penalty", "Off")
                        SetFilmColor(FilmSpots.HoldingC)
                        ShowComm("Penalty\Penalty", "OffsettingDefNewB", "on the return")
                        ShowComm("Penalty\Penalty", "Def")
                    Case SpeechNos.OffsettingOffNewC
                        SetFilmColor(FilmSpots.HoldingC)
                        ShowComm("Penalty\Penalty", "OffsettingOffNewC", "on the return")
                        ShowComm("Penalty\Penalty", "Off")
                        SetFilmColor(FilmSpots.HoldingC)
                        ShowComm("Penalty\Penalty", "OffsettingDefNewC", "on the return")
                        ShowComm("Penalty\Penalty", "Def")
                    Case SpeechNos.OffsettingOffNewD
                        SetFilmColor(FilmSpots.HoldingC)
                        ShowComm("Penalty\Penalty", "OffsettingOffNewD", "on the return")
                        ShowComm("Penalty\Penalty", "Off")
                        SetFilmColor(FilmSpots.HoldingC)
                        ShowComm("Penalty\Penalty", "OffsettingDefNewD", "on the return")
                        ShowComm("Penalty\Penalty", "Def")
                End Select
            Else
                .Play.PenTeam = .Poss
                .Play.SpeechPen = SpeechPens.Off
                .Play.SpeechNo = SpeechNos.OffsettingOffNewA
                IRN("Which Offset")
                i = fRand(4, 1)
                .Play.SpeechNo = 35 + ((i - 1) * 2)
                Select Case .Play.SpeechNo
                    Case SpeechNos.OffsettingOffNewA
                        SetFilmColor(FilmSpots.HoldingC)
                        ShowComm("Penalty\Penalty", "OffsettingOffNewA")
                        ShowComm("Penalty\Penalty", "Off")
                        SetFilmColor(FilmSpots.HoldingC)
                        ShowComm("Penalty\Penalty", "OffsettingDefNewA")
                        ShowComm("Penalty\Penalty", "Def")
                    Case SpeechNos.OffsettingOffNewB
                        SetFilmColor(FilmSpots.HoldingD)
                        ShowComm("Penalty\Penalty", "OffsettingOffNewB")
                        ShowComm("Penalty\Penalty", "Off")
                        SetFilmColor(FilmSpots.HoldingC)
                        ShowComm("Penalty\Penalty", "OffsettingDefNewB")
                        ShowComm("Penalty\Penalty", "Def")
                    Case SpeechNos.OffsettingOffNewC
                        SetFilmColor(FilmSpots.HoldingC)
                        ShowComm("Penalty\Penalty", "OffsettingOffNewC")
                        ShowComm("Penalty\Penalty", "Off")
                        SetFilmColor(FilmSpots.HoldingC)
                        ShowComm("Penalty\Penalty", "OffsettingDefNewC")
                        ShowComm("Penalty\Penalty", "Def")
                    Case SpeechNos.OffsettingOffNewD
                        SetFilmColor(FilmSpots.HoldingC)
                        ShowComm("Penalty\Penalty", "OffsettingOffNewD")
                        ShowComm("Penalty\Penalty", "Off")
                        SetFilmColor(FilmSpots.HoldingC)
                        ShowComm("Penalty\Penalty", "OffsettingDefNewD")
                        ShowComm("Penalty\Penalty", "Def")
                End Select
            End If
            ShowComm("Penalty\Penalty", "Offset")
            mAss = True
        End With
    End Sub

    ''' <summary>
    ''' Announces number 20 for -5 with mLOD. In college SOF is 1 or 2 past OriginalYardLine and the
    ''' RetSpot line mirrors the spot when Poss differs from OldPoss; AssessPenalty later moves
    ''' YardLine by the same SOF. Otherwise the foul is from OriginalYardLine.
    ''' </summary>
    Public Sub Penalty_IllegalPass()
        With glGame(glGlobal.RTSGame)
            SetFilmColor(FilmSpots.IllegalPass)
            ShowComm("Penalty\Penalty", "Illegal Forward Pass")
            .Play.SpeechPen = SpeechPens.Off
            .Play.SpeechNo = SpeechNos.IllegalPass
            ShowComm("Penalty\Penalty", "Off")
            If glUserOpt.College = True Then
                IRN("Illegal FP")
                .Play.SOF = fRand(2, 1)
                mLOD = True
                .Play.PenLength = -5
                If .Poss <> .OldPoss Then
                    ShowComm("Penalty\Penalty", "RetSpot", fGetYLPEN((100 - (.Play.OriginalYardLine + .Play.SOF))))
                Else
                    ShowComm("Penalty\Penalty", "RetSpot", fGetYLPEN(.Play.OriginalYardLine + .Play.SOF))
                End If
            Else
                mLOS = True
                mLOD = True
                .Play.PenLength = -5
            End If
        End With
    End Sub
    
    ''' <summary>
    ''' Announces number 21: -5 from OriginalYardLine, assessed at once.
    ''' </summary>
    Public Sub Penalty_Delay()
        With glGame(glGlobal.RTSGame)
            SetFilmColor(FilmSpots.DelaySubs)
            ShowComm("Penalty\Penalty", "Delay of Game")
            .Play.SpeechPen = SpeechPens.Off
            .Play.SpeechNo = SpeechNos.Delay
            ShowComm("Penalty\Penalty", "Off")
            .Play.PenLength = -5
            mLOS = True
            mAss = True
        End With
    End Sub
    
    ''' <summary>
    ''' Announces number 22 against the kicking side: -5, assessed at once.
    ''' </summary>
    Public Sub Penalty_OSK()
        With glGame(glGlobal.RTSGame)
            SetFilmColor(FilmSpots.OSK)
            ShowComm("Penalty\Penalty", "OSK")
            .Play.SpeechPen = SpeechPens.Kick
            .Play.SpeechNo = SpeechNos.OSK
            ShowComm("Penalty\Penalty", "Kick")
            .Play.PenLength = -5
            mAss = True
        End With
    End Sub
    
    ''' <summary>
    ''' Announces number 23 for 30 yards with mEOP. With TD, SAF, NeedXP or FG set the 30 go to the
    ''' kick; otherwise mFD is set unless PlayType is 0.
    ''' </summary>
    Public Sub Penalty_DoublePF()
        With glGame(glGlobal.RTSGame)
            .Play.SpeechNo = SpeechNos.DoublePF
            If .Play.PenReturn <> NoYes.No Then
                SetFilmColor(FilmSpots.RoughKick)
                ShowComm("Penalty\Penalty", "Personal Foul", "on the return")
                .Play.SpeechPen = SpeechPens.Kick
                ShowComm("Penalty\Penalty", "Kick")
                ShowComm("Penalty\Penalty", "Uns", "on the return")
            Else
                SetFilmColor(FilmSpots.RoughKick)
                ShowComm("Penalty\Penalty", "Personal Foul")
                .Play.SpeechPen = SpeechPens.Def
                ShowComm("Penalty\Penalty", "Def")
                ShowComm("Penalty\Penalty", "Uns")
            End If
            mEOP = True
            If .Play.TD = True Or .Play.SAF = True _
             Or .Play.NeedXP = True Or .Play.FG = True Then
                mKO = True
                AddPenKO(30)
            Else
                If .Play.PlayType <> 0 Then mFD = True
                .Play.PenLength = 30
            End If
        End With
    End Sub
    
    ''' <summary>
    ''' Announces number 24 for 30 yards with mEOP and mFD, or the same 30 carried to the kick when
    ''' TD, SAF, NeedXP or FG is set.
    ''' </summary>
    Public Sub Penalty_RoughingP()
        With glGame(glGlobal.RTSGame)
            .Play.SpeechNo = SpeechNos.RoughingP
            SetFilmColor(FilmSpots.RoughPasser)
            ShowComm("Penalty\Penalty", "Roughing Passer")
            .Play.SpeechPen = SpeechPens.Def
            ShowComm("Penalty\Penalty", "Def")
            ShowComm("Penalty\Penalty", "Uns")
            ShowComm("Penalty\Penalty", "Def")
            mEOP = True
            If .Play.TD = True Or .Play.SAF = True _
             Or .Play.NeedXP = True Or .Play.FG = True Then
                mKO = True
                AddPenKO(30)
            Else
                mFD = True
                .Play.PenLength = 30
            End If
        End With
    End Sub

    ''' <summary>
    ''' Announces number 26: 5 yards from OriginalYardLine, left for a later decision.
    ''' </summary>
    Public Sub Penalty_UPBack()
        With glGame(glGlobal.RTSGame)
            .Play.SpeechNo = SpeechNos.UpBack
            SetFilmColor(FilmSpots.RoughPasser)
            ShowComm("Penalty\Penalty", "UpBack")
            .Play.SpeechPen = SpeechPens.Def
            ShowComm("Penalty\Penalty", "Def")
            mLOS = True
            .Play.PenLength = 5
        End With
    End Sub
    
    ''' <summary>
    ''' Announces number 25 against the kicking side: -5 with the RepKO line, assessed at once.
    ''' </summary>
    Public Sub Penalty_KOOB()
        With glGame(glGlobal.RTSGame)
            .Play.SpeechNo = SpeechNos.KOOB
            SetFilmColor(FilmSpots.OSK)
            ShowComm("Penalty\Penalty", "KOOB")
            .Play.SpeechPen = SpeechPens.Kick
            ShowComm("Penalty\Penalty", "Kick")
            ShowComm("Penalty\Penalty", "RepKO")
            .Play.PenLength = -5
            mAss = True
        End With
    End Sub
    
    ''' <summary>
    ''' Announces number 27, which CheckExcessive throws. The -15 always go to the kick through
    ''' AddPenKO, so ShowPenalty uses the kick wording and draws no spot line.
    ''' </summary>
    Public Sub Penalty_Excessive()
        With glGame(glGlobal.RTSGame)
            .Play.SpeechNo = SpeechNos.Excessive
            SetFilmColor(FilmSpots.RoughPasser)
            ShowComm("Penalty\Penalty", "Excessive")
            .Play.SpeechPen = SpeechPens.Off
            mKO = True
            AddPenKO(-15)
            mEOP = True
        End With
    End Sub
    
    ''' <summary>
    ''' Announces number 28: 5 yards from OriginalYardLine with mFD. ShowPenalty turns 28 into 3
    ''' before dispatch when Teams(OldPoss).Year is below 1978.
    ''' </summary>
    Public Sub Penalty_IllegalContact()
        With glGame(glGlobal.RTSGame)
            .Play.SpeechNo = SpeechNos.IllegalContact
            .Play.SpeechPen = SpeechPens.Def
            SetFilmColor(FilmSpots.Clipping)
            ShowComm("Penalty\Penalty", "IllegalContact")
            .Play.PenLength = 5
            ShowComm("Penalty\Penalty", "Def")
            mLOS = True
            mFD = True
        End With
    End Sub


    ''' <summary>
    ''' Builds the spoken form of yard line sY for the foul-spot lines: 50 stays bare, below 50 it
    ''' is the original possessor's label and sY, above 50 the other side's label and 100 - sY.
    ''' Example: sY 63 reads as the other side's label followed by 37. Labels start as the trimmed
    ''' AKA.
    ''' </summary>
    Public Function fGetPIYLF(ByVal sY) As String

        #Region "Variables"
        Dim u As String
        Dim u1 As String

        #End Region

        With glGame(glGlobal.RTSGame)
            u = Trim(glTeamDB(.Teams(.Play.OriginalPoss).ID).AKA)
            u1 = Trim(glTeamDB(.Teams(1 - .Play.OriginalPoss).ID).AKA)
            ' A year game prefixes an apostrophe and the two-character year from fGetYearRight;
            ' NickAll, checked afterward, replaces either form with the nickname.
            If .YearGame = True Then
                u = "'" & fGetYearRight(glTeamDB(.Teams(.Play.OriginalPoss).ID).Year, 2, .Play.OriginalPoss) & " " & Trim(glTeamDB(.Teams(.Play.OriginalPoss).ID).AKA)
                u1 = "'" & fGetYearRight(glTeamDB(.Teams(1 - .Play.OriginalPoss).ID).Year, 2, 1 - .Play.OriginalPoss) & " " & Trim(glTeamDB(.Teams(1 - .Play.OriginalPoss).ID).AKA)
            End If
            If .Teams(.Play.OriginalPoss).NickAll = True Then u = Trim(glTeamDB(.Teams(.Play.OriginalPoss).ID).Nickname)
            If .Teams(1 - .Play.OriginalPoss).NickAll = True Then u1 = Trim(glTeamDB(.Teams(1 - .Play.OriginalPoss).ID).Nickname)
            If sY = 50 Then
                fGetPIYLF = "50"
            ElseIf sY < 50 Then
                fGetPIYLF = u & " " & Format(sY, "")
            Else
                fGetPIYLF = u1 & " " & Format(100 - sY, "")
            End If
        End With
    End Function

    ''' <summary>
    ''' Same reading as fGetPIYLF but relative to the current Poss and always with the plain trimmed
    ''' AKA; callers pass 100 - spot when they need the other side's view.
    ''' </summary>
    Public Function fGetYLPEN(ByVal sY) As String
        With glGame(glGlobal.RTSGame)
            If sY = 50 Then
                fGetYLPEN = "50"
            ElseIf sY < 50 Then
                fGetYLPEN = Trim(glTeamDB(.Teams(.Poss).ID).AKA) & " " & Format(sY, "")
            Else
                fGetYLPEN = Trim(glTeamDB(.Teams(1 - .Poss).ID).AKA) & " " & Format(100 - sY, "")
            End If

        End With
    End Function

    ''' <summary>
    ''' Presents the flagged penalty and decides whether it is enforced now. It clears the m-flags,
    ''' rewrites a few numbers, shows flag lines, dispatches PenNo to one handler, works out
    ''' half-distance and the DefDecline offer, and words the enforcement from the flags. With mAss
    ''' still set it records and assesses at once; otherwise a watched game gets the spot line and
    ''' the decision waits.
    ''' </summary>
    Public Sub ShowPenalty()

        #Region "Variables"
        Dim sToGo As Integer
        Dim v As Boolean
        Dim FormerSpot As Integer
        Dim HD As Boolean
        Dim AlreadyDone As Boolean

        #End Region

        ' The flags only describe the handler run in this call; any flag a handler does not set
        ' stays False.
        mAss = False
        mLOS = False
        mKO = False
        mGoodXP = False
        mFD = False
        mEOP = False
        mRet = False
        mSOFH = False
        mLOD = False
        mShowRetSpot = False

        With glGame(glGlobal.RTSGame)
            ' FormerSpot is where the return began, seen from the returning side: OriginalYardLine
            ' plus the punt, PassCatch, row or KOLength yards for the row's Play value, then
            ' mirrored. Example: OriginalYardLine 30 and PuntLength 45 give 75, mirrored to 25.
            ' Unlisted Play values leave it at 100, and without a return it stays 0, where the
            ' handlers that take it ignore it.
            If .Play.PenReturn <> NoYes.No Then
                Select Case glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play
                    Case 9
                        FormerSpot = .Play.OriginalYardLine + .Play.PuntLength
                    Case 18, 19, 39
                        FormerSpot = .Play.OriginalYardLine + glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards
                    Case 4
                        FormerSpot = .Play.OriginalYardLine + .PassCatch
                    Case 14, 15, 16, 27
                        FormerSpot = .Play.OriginalYardLine + .Play.KOLength
                End Select
                FormerSpot = 100 - FormerSpot
            End If

            ' mGoodXP is worked out before dispatch because the Def offside and Def holding
            ' handlers read it.
            If .Play.ThisPlay = 8 And glUserOpt.College = False Then
                If .Play.Good = True Then If glSeasonRules.XPKO = True Then mGoodXP = True
            End If

            ' Number 20 becomes 6 when Incomplete is set, before the ReturnYds test below can turn
            ' 20 into 4; 5 becomes 3 when PassCatch is under 3, and 28 becomes 3 for a
            ' Teams(OldPoss).Year before 1978.
            If .Play.Incomplete = True Then
                If .Play.PenNo = 20 Then .Play.PenNo = 6
            End If

            If .Play.PenNo = 5 Then If .PassCatch < 3 Then .Play.PenNo = 3

            If .Play.ReturnYds <= 0 Then If .Play.PenNo = 20 Then .Play.PenNo = 4

            If .Play.PenNo = 28 Then If Val(.Teams(.OldPoss).Year) < 1978 Then .Play.PenNo = 3
            .PenDisplay = .Play.PenTeam

            'Show flag
            If .Play.NewFlagThrown = 0 Then
                If .Play.NewFlagWhen <> 3 Then
                    If .AutoPlay = False Or .Viewing = True _
                     Or glSeasonOpt.GameFilm = True Then
                        ShowComm("penalty\Flag", "Flag")
                        .Play.NewFlagThrown = -1
                    End If
                Else
                    If .AutoPlay = False Or .Viewing = True _
                     Or glSeasonOpt.GameFilm = True Then
                        ShowComm("penalty\Flag", "Flag")
                        .Play.NewFlagThrown = -1
                    End If
                End If
            End If

            'Show flags
            If .Play.DummyPI = 0 Then
                If .Play.NoPlay = True Then
                    If .Delay = True Then
                        ShowComm("Penalty\Penalty", "DOGFlags")
                    Else
                        ShowComm("Penalty\Penalty", "NPFlags")
                    End If
                Else
                    ShowComm("Penalty\Penalty", "Flags")
                End If
            End If

            ' TD gets the Important line, except for number 27, which CheckExcessive only throws
            ' when TD is set.
            If .Play.PenNo <> 27 Then
                If .Play.TD = True Then
                    ShowComm("Penalty\Penalty", "Important")
                End If
            End If

            'Record penalty
            glGlobal.PenCount(.Play.PenNo, 0) += 1

            'Show penalty type
            Select Case .Play.PenNo
                ' PenCount column 0 counts every penalty shown, while AssessPenalty adds to column
                ' 1 only for those it enforces outside the KOPen path. This Select is the map from
                ' number to handler; a number not listed shows no foul text and leaves every flag
                ' False.
                Case 1 : Penalty_Offsides_Def()
                Case 2 : Penalty_Offsides_Off()
                Case 3 : Penalty_Holding_Def()
                Case 4 : Penalty_Holding_Off(FormerSpot)
                Case 5 : Penalty_PI_Def()
                Case 6 : Penalty_PI_Off()
                Case 7 : Penalty_12men()
                Case 8 : Penalty_IllegalRec()
                Case 9 : Penalty_RoughingPasser()
                Case 10 : Penalty_IG()
                Case 11 : Penalty_FaceMask()
                Case 12 : Penalty_FacemaskFlagrant()
                Case 13 : Penalty_RunningK()
                Case 14 : Penalty_RoughingK()
                Case 15 : Penalty_PF_Def()
                Case 16 : Penalty_PF_Off()
                Case 17 : Penalty_Clipping(FormerSpot)
                Case 18 : Penalty_IllegalMan()
                Case 19 : Penalty_Offsetting()
                Case 20 : Penalty_IllegalPass()
                Case 21 : Penalty_Delay()
                Case 22 : Penalty_OSK()
                Case 23 : Penalty_DoublePF()
                Case 24 : Penalty_RoughingP()
                Case 25 : Penalty_KOOB()
                Case 26 : Penalty_UPBack()
                Case 27 : Penalty_Excessive()
                Case 28 : Penalty_IllegalContact()
            End Select

            'Now assess it
            sToGo = .Play.PenLength
            ' Half-distance is tested from the spot the handler implied: the SOF holding spot, the
            ' return spot, OriginalYardLine, or else YardLine. Numbers 5 and 10 skip the test and
            ' leave HD False.
            If .Play.PenNo <> 5 And .Play.PenNo <> 10 Then
                If mSOFH = True Then
                    HD = fGetHD(4)
                ElseIf .Play.PenReturn <> NoYes.No Then
                    HD = fGetHD(1)
                ElseIf mLOS = True Then
                    HD = fGetHD(2)
                Else
                    HD = fGetHD(3)
                End If
            End If
            ' College never keeps DefDecline.
            If glUserOpt.College = True Then .Play.DefDecline = False

            ' A DefDecline set by a handler is cleared first and set again only in the second or
            ' fourth quarter, on the listed ThisPlay values, without NeedXP, with the clock
            ' running, when the row's Play is neither 3 nor 4, under 40 seconds, without TD or OB,
            ' with Poss equal to OldPoss, the other side out of time-outs and the score not level.
            If .Play.DefDecline = True Then
                .Play.DefDecline = False
                If glGA(glGlobal.RTSGame).Quarter = 2 Or glGA(glGlobal.RTSGame).Quarter = 4 Then
                    Select Case .Play.ThisPlay
                        Case 1, 2, 3, 4, 9, 10, 11, 14, 16
                            If Not .Play.NeedXP Then
                                If .ClockStopped = False Then
                                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play <> 3 And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play <> 4 Then
                                        If .Seconds < 40 Then
                                            If .Play.TD = False Then
                                                If .Play.OB = False Then
                                                    If .Poss = .OldPoss Then
                                                        If .TimeOuts(1 - .OldPoss) = 0 Then
                                                            If glGA(glGlobal.RTSGame).Pts(0, .OldPoss) - glGA(glGlobal.RTSGame).Pts(0, 1 - .OldPoss) <> 0 Then
                                                                .Play.DefDecline = True
                                                                Exit Select
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                    End Select
                End If
            End If
            ' NeedXP always clears DefDecline, even when the test above set it.
            If .Play.DefDecline = True And .Play.NeedXP = True Then .Play.DefDecline = False

            ' A kick carry-over never also asks for the FD line.
            If mKO = True Then mFD = False

            'Before punt
            If .Play.PenReturn = NoYes.No And mAss = False Then
                Select Case glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play
                    Case 9, 18, 39
                        ShowComm("Penalty\Penalty", "BeforePunt")
                    Case 19
                        ShowComm("Penalty\Penalty", "BeforeFG")
                    Case 4
                        ShowComm("Penalty\Penalty", "BeforeInt")
                End Select
            End If

            ' At most one enforcement line is shown: the kick wording (college OT, the KO2024
            ' rule, or plain) first, then half-distance when HD holds without HoldSaf, then the
            ' length from the return spot, YardLine or OriginalYardLine in that order of
            ' precedence.
            If mKO = True Then
                If glGA(glGlobal.RTSGame).OT = True Then mKO = True
                If glGA(glGlobal.RTSGame).OT = True And glUserOpt.College = True Then
                    ShowComm("Penalty\Penalty", "OnKOOT")
                ElseIf glSeasonRules.KO2024 = True Then
                    ShowComm("Penalty\Penalty", "OnXP")
                Else
                    ShowComm("Penalty\Penalty", "OnKO")
                End If
            ElseIf HD = True And .Play.HoldSaf = False Then
                If mEOP = True Then
                    ShowComm("Penalty\Penalty", "HDEOP")
                Else
                    ShowComm("Penalty\Penalty", "HD")
                End If
            Else
                If mRet = True Then
                    ShowComm("Penalty\Penalty", "LengthSOF", Format(Math.Abs(.Play.PenLength), ""))
                ElseIf v = True And .Play.HoldSaf = False Then
                    If .Play.PenLength = 0 Then
                        ShowComm("Penalty\Penalty", "LengthSOF0")
                    Else
                        ShowComm("Penalty\Penalty", "LengthSOF", Format(Math.Abs(.Play.PenLength), ""))
                    End If
                ElseIf mEOP = True Then
                    ShowComm("Penalty\Penalty", "LengthEOP", Format(Math.Abs(.Play.PenLength), ""))
                ElseIf mLOS = True Then
                    ShowComm("Penalty\Penalty", "LengthLOS", Format(Math.Abs(.Play.PenLength), ""))
                End If
            End If

            ' With Poss equal to OldPoss the spot reads from OriginalYardLine + SOF in college and
            ' for number 4, otherwise as 100 - (YardLine + SOF); with a change of possession it
            ' reads from YardLine + SOF.
            If mShowRetSpot = True And .Play.HoldSaf = False Then
                If .Poss = .OldPoss Then
                    If glUserOpt.College = True Then
                        ShowComm("Penalty\Penalty", "RetSpot", fGetYLPEN((.Play.OriginalYardLine + .Play.SOF)))
                    Else
                        If .Play.PenNo = 4 Then
                            ShowComm("Penalty\Penalty", "RetSpot", fGetYLPEN((.Play.OriginalYardLine + .Play.SOF)))
                        Else
                            ShowComm("Penalty\Penalty", "RetSpot", fGetYLPEN(100 - (.YardLine + .Play.SOF)))
                        End If
                    End If
                Else
                    ShowComm("Penalty\Penalty", "RetSpot", fGetYLPEN(.YardLine + .Play.SOF))
                End If
            End If
            If mLOD = True Then
                SetFilmColor(FilmSpots.LOD)
                ShowComm("Penalty\Penalty", "LOD")
            End If

            'Flag for down?
            If mFD = True And .Play.NeedXP = False Then
                ShowComm("Penalty\Penalty", "FD")
            End If

            'First down penalty and marker?
            If .Play.PenTeam = .Play.OriginalPoss And mFD = False _
             And .Play.NeedXP = False And .Play.TD = False And mEOP = False _
             And .Play.PenReturn = NoYes.No And mAss = False Then
                If .ToGo = .Play.ReturnYds Then
                    If .Play.COP = False Then
                        ShowComm("Penalty\Penalty", "FDM")
                    End If
                End If
            End If

            ' A kept DefDecline is announced and cancels immediate assessment, so a watched game
            ' gets the spot line instead.
            If .Play.DefDecline = True Then
                ShowComm("Penalty\Penalty", "DefDecline")
                mAss = False
            End If

            'Assess
            If mAss = True Then
                AddtoPlaybyPlay()
                AssessPenalty()
            End If

            'Send data
            If glInternet.Connected = True Then
                ' Only the server side of a connected game sends the play.
                If glInternet.AmIServer = True Then SendPlay()
            End If
            FireComm()

            'Call on extra functions
            If mKO = False Then
                If .AutoPlay = False Or .Viewing = True Then
                    If mAss = False Then
                        If .Play.PenReturn <> NoYes.No Then
                            ShowPenaltyReturn()
                        ElseIf mEOP = True Then
                            ShowPenaltyEOP()
                        Else
                            ShowPenaltyLOS()
                        End If
                    End If
                End If
            End If
            ' ShowingPenalty is cleared only when enforcement already happened in this call.
            If mAss = True Then .ShowingPenalty = False
        End With
    End Sub

    ''' <summary>
    ''' Returns True when PenLength reaches half the distance to the goal it points at, measured
    ''' from the spot chosen by sWhich: 1 is YardLine + SOF, 2 OriginalYardLine, 3 YardLine mirrored
    ''' when Poss differs from OldPoss, 4 OriginalYardLine + SOF; SOF spots are raised to 1.
    ''' Example: -15 from 25 qualifies since 25 &lt;= 30, +15 from 80 since 20 &lt;= 30, but +5 from
    ''' 50 does not. Numbers 5 and 10 return False.
    ''' </summary>
    Public Function fGetHD(ByVal sWhich As Integer) As Boolean

        #Region "Variables"
        Dim mToGo As Integer
        Dim sFormerSpot As Integer
        Dim sToGo As Integer

        #End Region

        With glGame(glGlobal.RTSGame)
            Select Case sWhich
                Case 1 : sFormerSpot = .YardLine + .Play.SOF
                    If sFormerSpot < 1 Then sFormerSpot = 1
                Case 3
                    If .Poss <> .OldPoss Then
                        sFormerSpot = 100 - .YardLine
                    Else
                        sFormerSpot = .YardLine
                    End If
                Case 2
                    sFormerSpot = .Play.OriginalYardLine
                Case 4 : sFormerSpot = .Play.OriginalYardLine + .Play.SOF
                    If sFormerSpot < 1 Then sFormerSpot = 1
            End Select
            sToGo = .Play.PenLength
            If .Play.PenNo <> 5 And .Play.PenNo <> 10 Then
                If sToGo < 0 Then
                    mToGo = sFormerSpot
                    If mToGo <= Math.Abs(sToGo) * 2 Then fGetHD = True
                Else
                    mToGo = 100 - sFormerSpot
                    If mToGo <= sToGo * 2 Then fGetHD = True
                End If
            End If
        End With
    End Function

    ''' <summary>
    ''' Enforces the penalty ShowPenalty presented, then always ends in AddPen. With KOPen set every
    ''' scoring flag is cleared and the play finished from YardLine. Otherwise the number picks a
    ''' pattern: ResetYards plus LoseDown replays from OriginalYardLine one down below OriginalDown;
    ''' a return foul moves YardLine by SOF, drops any fumble and clears scores before
    ''' FinishPlay(True); an end-of-play foul keeps the play through FinishPlay(True). A ToGo of
    ''' -100 tells AddPen to leave ToGo alone.
    ''' </summary>
    Public Sub AssessPenalty()
        With glGame(glGlobal.RTSGame)
            If .Play.KOPen = True Then
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PenRet = 2
                ' The length is reversed when Poss differs from OldPoss, so AddPen moves YardLine
                ' the other way.
                If .Poss <> .OldPoss Then .Play.PenLength = -.Play.PenLength
                .Play.TD = False
                .Play.SAF = False
                .Play.Good = False
                .Play.RushTD = False
                .Play.PassTD = False
                .Play.IntTD = False
                .Play.BLKTD = False
                .Play.PenReturn = -1
                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                FinishPlay(True)
            Else
                ' Column 1 counts only penalties that reach this numbered path.
                glGlobal.PenCount(.Play.PenNo, 1) += 1
                'Regular penalties
                Select Case .Play.PenNo
                    Case 1 'Off side def
                        If .Play.PlayType = PlayTypes.KickOff Then
                            .Play.PenLength = 5
                            ResetYards()
                        Else
                            ResetYards()
                            LoseDown()
                            .Play.PenLength = 5
                        End If
                    Case 2 'Off side off
                        If .Play.PlayType = PlayTypes.KickOff Then
                            .Play.PenLength = -5
                            ResetYards()
                        Else
                            ResetYards()
                            LoseDown()
                            .Play.PenLength = -5
                        End If
                    ' Non-college number 3: a return just resets; rows with Play 2, 3, 4, 23 or 24
                    ' replay the down; otherwise a gain on ThisPlay other than 5, 7 or 8 is kept,
                    ' with LoseDown before FinishPlay(True), and anything else replays. Every path
                    ' falls through to SkipOut1, which sets the -100 marker and 5 yards.
                    Case 3 'Holding def
                        If glUserOpt.College = False Then
                            If .Play.PenReturn <> NoYes.No Then
                                ResetYards()
                            Else
                                Select Case glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Play
                                    Case 2, 3, 4, 23, 24
                                        ResetYards()
                                        LoseDown()
                                        GoTo SkipOut1
                                End Select
                                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                                If .Play.ReturnYds > 0 And .Play.ThisPlay <> 7 And .Play.ThisPlay <> 8 And .Play.ThisPlay <> 5 Then
                                    LoseDown()
                                    FinishPlay(True)
                                Else
                                    ResetYards()
                                    LoseDown()
                                End If
                            End If
SkipOut1:
                            .ToGo = -100
                            .Play.PenLength = 5
                        Else
                            If .Play.PenReturn <> NoYes.No Then
                                ResetYards()
                            Else
                                Select Case glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Play
                                    Case 2, 3, 4, 23, 24
                                        ResetYards()
                                        LoseDown()
                                        GoTo SkipOut
                                End Select
                                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                                If .Play.ReturnYds > 0 And .Play.ThisPlay <> 7 And .Play.ThisPlay <> 8 And .Play.ThisPlay <> 5 Then
                                    LoseDown()
                                    FinishPlay(True)
                                Else
                                    ResetYards()
                                    LoseDown()
                                End If
                            End If
SkipOut:
                            .Play.PenLength = 10
                        End If
                    Case 4 'Holding off
                        ' On a return the ball goes to YardLine + SOF, any fumble is removed and
                        ' every score cleared, and PenRet 1 marks return enforcement before the
                        ' play is finished.
                        If .Play.PenReturn <> NoYes.No Then
                            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble = True Then RemoveFumble()

                            .YardLine = .YardLine + .Play.SOF
                            .Play.TD = False
                            .Play.SAF = False
                            .Play.Good = False
                            .Play.RushTD = False
                            .Play.PassTD = False
                            .Play.IntTD = False
                            .Play.BLKTD = False
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PenRet = 1
                            .Play.ReturnYds = .Play.ReturnYds + .Play.SOF
                            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                            FinishPlay(True)
                        Else
                            ' Outside returns a SOF of 0 or less replays the down, while a
                            ' positive SOF keeps the play up to that spot: YardLine becomes
                            ' OriginalYardLine + SOF and ReturnYds becomes SOF. Example:
                            ' OriginalYardLine 30 and SOF 2 leave the ball at 32 before AddPen
                            ' takes the holding yards off.
                            If .Play.SOF <= 0 Then
                                ResetYards()
                                LoseDown()
                            Else
                                .Play.TD = False
                                .Play.SAF = False
                                .Play.Good = False
                                .Play.RushTD = False
                                .Play.PassTD = False
                                .Play.IntTD = False
                                .Play.BLKTD = False
                                If .Play.SOF > .Play.ReturnYds Then .Play.SOF = .Play.SOF
                                .YardLine = .Play.OriginalYardLine + .Play.SOF
                                .Play.ReturnYds = .Play.SOF
                                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                                LoseDown()
                                FinishPlay(True)
                            End If
                        End If
                        If glSeasonRules.Holding10 = True Then
                            .Play.PenLength = -10
                        Else
                            .Play.PenLength = -15
                        End If
                        ' When a return foul happens with Poss equal to OldPoss the sign is
                        ' reversed so AddPen moves the other way; cases 9, 11, 12, 15, 16 and 17
                        ' end with the same flip.
                        If .Play.PenReturn <> NoYes.No Then
                            If .Poss = .OldPoss Then
                                .Play.PenLength = -.Play.PenLength
                            End If
                        End If
                    ' Number 5 replays from OriginalYardLine without LoseDown and sets the marker;
                    ' AddPen then applies the handler's length without half-distance.
                    Case 5 'PI def
                        ResetYards()
                        .ToGo = -100
                    Case 6 'PI off
                        ResetYards()
                        LoseDown()
                        If glSeasonRules.Holding10 = True Then
                            .Play.PenLength = -10
                        Else
                            .Play.PenLength = -15
                        End If
                    Case 7 'Too many men
                        If .Play.PlayType = PlayTypes.KickOff Then
                            ResetYards()
                            If .Play.PenTeam = .Play.OriginalPoss Then
                                .Play.PenLength = -5
                            Else
                                .Play.PenLength = 5
                            End If
                        Else
                            ResetYards()
                            LoseDown()
                            If .Play.PenTeam = .Play.OriginalPoss Then
                                .Play.PenLength = -5
                            Else
                                .Play.PenLength = 5
                            End If
                        End If
                    Case 8 'Illegal rec
                        ResetYards()
                        LoseDown()
                        .Play.PenLength = -5
                    ' A gain without COP is kept from its end, and the marker is set only when
                    ' ReturnYds fell short of ToGo; otherwise the down is replayed with the
                    ' marker.
                    Case 9 'Roughing passer
                        If .Play.ReturnYds > 0 And .Play.COP = False Then
                            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                            FinishPlay(True)
                            If .Play.ReturnYds < .ToGo Then .ToGo = -100
                        Else
                            ResetYards()
                            LoseDown()
                            .ToGo = -100
                        End If
                        .Play.PenLength = 15
                        If .Play.PenReturn <> NoYes.No Then
                            If .Poss = .OldPoss Then
                                .Play.PenLength = -.Play.PenLength
                            End If
                        End If
                    ' Number 10 replays without LoseDown; college also turns SOF into the play's
                    ' yards on .Play and the row and calls GetSacker and UpdateSackStats.
                    Case 10 'IG
                        ResetYards()
                        If glUserOpt.College = True Then
                            GetSacker()
                            .Play.ReturnYds = .Play.SOF
                            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Yards = .Play.ReturnYds
                            UpdateSackStats()
                        End If
                    Case 11 'Facemask
                        If .Play.PenReturn <> NoYes.No Then
                            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble = True Then RemoveFumble()

                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PenRet = 1
                            .YardLine = .YardLine + .Play.SOF
                            .Play.TD = False
                            .Play.SAF = False
                            .Play.Good = False
                            .Play.RushTD = False
                            .Play.PassTD = False
                            .Play.IntTD = False
                            .Play.BLKTD = False
                            .Play.ReturnYds = .Play.ReturnYds + .Play.SOF
                            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                            FinishPlay(True)
                        Else
                            ' After a kept gain the marker depends on Facemask1, the same rule
                            ' that gave mFD in Penalty_FaceMask.
                            If .Play.ReturnYds > 0 And .Play.COP = False Then
                                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                                LoseDown()
                                FinishPlay(True)
                                If glSeasonRules.Facemask1 = True Then
                                    If .Play.ReturnYds < .ToGo Then .ToGo = -100
                                End If
                            Else
                                ResetYards()
                                LoseDown()
                                If glSeasonRules.Facemask1 = True Then .ToGo = -100
                            End If
                        End If
                        .Play.PenLength = 5
                        If .Play.PenReturn <> NoYes.No Then
                            If .Poss = .OldPoss Then
                                .Play.PenLength = -.Play.PenLength
                            End If
                        End If
                    Case 12 'Facemask flag
                        If .Play.PenReturn <> NoYes.No Then
                            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble = True Then RemoveFumble()

                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PenRet = 1
                            .YardLine = .YardLine + .Play.SOF
                            .Play.TD = False
                            .Play.SAF = False
                            .Play.Good = False
                            .Play.RushTD = False
                            .Play.PassTD = False
                            .Play.IntTD = False
                            .Play.BLKTD = False
                            .Play.ReturnYds = .Play.ReturnYds + .Play.SOF
                            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                            FinishPlay(True)
                            .Play.PenLength = 15
                        Else
                            ' Unlike case 11, the marker test here runs before FinishPlay and
                            ' applies at every level.
                            If .Play.ReturnYds > 0 And .Play.COP = False Then
                                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                                If .Play.ReturnYds < .ToGo Then .ToGo = -100
                                FinishPlay(True)
                            Else
                                ResetYards()
                                LoseDown()
                                .ToGo = -100
                            End If
                            .Play.PenLength = 15
                        End If
                        If .Play.PenReturn <> NoYes.No Then
                            If .Poss = .OldPoss Then
                                .Play.PenLength = -.Play.PenLength
                            End If
                        End If
                    ' Number 13 replays the down; the marker is set only under RunningK1.
                    Case 13 'Running into k
                        ResetYards()
                        LoseDown()
                        .Play.PenLength = 5
                        If glSeasonRules.RunningK1 = True Then .ToGo = -100
                    ' Number 14 replays without LoseDown and always sets the marker.
                    Case 14 'Roughing k
                        ResetYards()
                        .ToGo = -100
                        .Play.PenLength = 15
                    Case 15 'Personal foul def
                        If .Play.PenReturn <> NoYes.No Then
                            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble = True Then RemoveFumble()

                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PenRet = 1
                            .YardLine = .YardLine + .Play.SOF
                            .Play.TD = False
                            .Play.SAF = False
                            .Play.Good = False
                            .Play.RushTD = False
                            .Play.PassTD = False
                            .Play.IntTD = False
                            .Play.BLKTD = False
                            .Play.ReturnYds = .Play.ReturnYds + .Play.SOF
                            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                            FinishPlay(True)
                            .Play.PenLength = 15
                        Else
                            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                            FinishPlay(True)
                            If .Play.ReturnYds < .ToGo Then .ToGo = -100
                            .Play.PenLength = 15
                            If .Poss <> .OldPoss Then
                                .Play.PenLength = -.Play.PenLength

                            End If
                        End If
                        If .Play.PenReturn <> NoYes.No Then
                            If .Poss = .OldPoss Then
                                .Play.PenLength = -.Play.PenLength
                            End If
                        End If
                     ' The length starts as -15, reversed when Poss differs from OldPoss; the
                     ' return path sets it back to -15 before the flip below. Outside returns the
                     ' play stands and the marker is set only when ReturnYds reaches ToGo; AddPen
                     ' later stores the yards it applied in PenLength and leaves ToGo alone for
                     ' 16.
                     Case 16 'Personal foul off
                        .Play.PenLength = -15
                        If .Poss <> .OldPoss Then
                            .Play.PenLength = -.Play.PenLength
                        End If
                        If .Play.PenReturn <> NoYes.No Then
                            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble = True Then RemoveFumble()

                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PenRet = 1
                            .YardLine = .YardLine + .Play.SOF
                            .Play.TD = False
                            .Play.RushTD = False
                            .Play.PassTD = False
                            .Play.SAF = False
                            .Play.Good = False
                            .Play.IntTD = False
                            .Play.BLKTD = False
                            .Play.ReturnYds = .Play.ReturnYds + .Play.SOF
                            .Play.PenLength = -15
                            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                            FinishPlay(True)
                        Else
                            If .Play.ReturnYds < .ToGo Then
                            Else
                                .ToGo = -100
                            End If
                            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                            FinishPlay(True)
                        End If
                        If .Play.PenReturn <> NoYes.No Then
                            If .Poss = .OldPoss Then
                                .Play.PenLength = -.Play.PenLength
                            End If
                        End If
                    ' Number 17 keeps the handler's -10 or -15: return fouls use the SOF spot,
                    ' others replay the down.
                    Case 17 'Clipping
                        If .Play.PenReturn <> NoYes.No Then
                            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble = True Then RemoveFumble()

                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PenRet = 1
                            .YardLine = .YardLine + .Play.SOF
                            .Play.TD = False
                            .Play.SAF = False
                            .Play.Good = False
                            .Play.RushTD = False
                            .Play.PassTD = False
                            .Play.IntTD = False
                            .Play.BLKTD = False
                            .Play.ReturnYds = .Play.ReturnYds + .Play.SOF
                            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                            FinishPlay(True)
                        Else
                            ResetYards()
                            LoseDown()
                        End If
                        If .Play.PenReturn <> NoYes.No Then
                            If .Poss = .OldPoss Then
                                .Play.PenLength = -.Play.PenLength
                            End If
                        End If
                    Case 18 'illegal man
                        ResetYards()
                        LoseDown()
                        .Play.PenLength = -5
                    ' Number 19 applies no yards: the down is reset, with LoseDown only outside
                    ' kickoffs.
                    Case 19 'Offsetting
                        If .Play.PlayType = PlayTypes.KickOff Then
                            .Play.PenLength = 0
                            ResetYards()
                        Else
                            ResetYards()
                            LoseDown()
                            .Play.PenLength = 0
                        End If
                    ' Number 20 resets without LoseDown; college then moves YardLine by the SOF
                    ' chosen in Penalty_IllegalPass, records that spot and calls
                    ' UpdateRunStatsQBIFP before AddPen takes the 5 off.
                    Case 20 'Illegal forward pass
                        ResetYards()
                        If glUserOpt.College = True Then
                            .YardLine = .YardLine + .Play.SOF
                            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                            UpdateRunStatsQBIFP()
                        End If
                        .Play.PenLength = -5
                    Case 21 'Delay of game
                        ResetYards()
                        LoseDown()
                        .Play.PenLength = -5
                    Case 22 'Offside on k
                        .Play.PenLength = -5
                        ResetYards()
                    ' Numbers 23 and 24 keep the play and add 30 from its end; the marker is set
                    ' when ReturnYds fell short of ToGo.
                    Case 23 'Double foul
                        glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                        FinishPlay(True)
                        If .Play.ReturnYds < .ToGo Then .ToGo = -100
                        .Play.PenLength = 30
                    Case 24 'Roughing passer
                        glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                        FinishPlay(True)
                        If .Play.ReturnYds < .ToGo Then .ToGo = -100
                        .Play.PenLength = 30
                    Case 25 'KOOB
                        .Play.PenLength = -5
                        ResetYards()
                    Case 26 'UPBACK
                        ResetYards()
                        LoseDown()
                        .Play.PenLength = 5
                    ' Number 27 keeps the play and sets -15 for AddPen.
                    Case 27 'Excessive
                        glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .YardLine
                        FinishPlay(True)
                        .Play.PenLength = -15
                    ' Number 28 replays without LoseDown and sets the marker; the 5 yards come
                    ' from Penalty_IllegalContact.
                    Case 28 'IllegalContact

                        ResetYards()
                        .ToGo = -100
                        
                End Select
            End If
            ' A TD still set after enforcement is announced before the yards are applied.
            If .Play.TD = True Then
                ShowComm("Other\Score", "TD")
                SetFilmColor(FilmSpots.TDCheer)
            End If
            AddPen()
        End With
    End Sub
    
    ''' <summary>
    ''' Undoes a fumble before a return foul is enforced: ChangePossession runs when Poss equals
    ''' OldPoss, the ball goes back to TOYL, and the fumble, TD, SAF, TB and OB fields are cleared
    ''' on .Play and on the current row.
    ''' </summary>
    Public Sub RemoveFumble()
        With glGame(glGlobal.RTSGame)
            If .Poss = .OldPoss Then ChangePossession()
            
            .Play.COP = False
            .YardLine = .Play.TOYL
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = 0
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = 0
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleSpot = .YardLine
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble = False
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleTeam = 0
            .Play.FumbYL = 0
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds = 0
            .Play.TD = False
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleLost = False
            .Play.FumbYL = 0
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds = 0
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleTD = False

            .Play.TD = False
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = False

            .Play.SAF = False
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = False
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleSaf = False

            .Play.TB = False
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TB = False

            .Play.OB = False
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = False
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleOB = False
        End With
    End Sub

    ''' <summary>
    ''' Restores YardLine, Down, ToGo and Poss from their Original values, replaces ShowStats,
    ''' clears the play's yards and every scoring flag, and marks the last row NoPlay with
    ''' PenEnforced at OriginalYardLine. Cases that add LoseDown end one down below OriginalDown;
    ''' the rest keep it.
    ''' </summary>
    Public Sub ResetYards()
        With glGame(glGlobal.RTSGame)
            .Play.ShowStats = New c_SHowStats
            .YardLine = .Play.OriginalYardLine
            .Down = .Play.OriginalDown
            .ToGo = .Play.OriginalToGo
            .Poss = .Play.OriginalPoss
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds = 0
            .Play.LateralYds = 0
            .Play.COP = False
            .Play.ReturnYds = 0
            .Play.TD = False
            .Play.BLKTD = False
            .Play.IntTD = False
            .Play.SAF = False
            .Play.Good = False
            .Play.RushTD = False
            .Play.PassTD = False
            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).NoPlay = True
            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenEnforced = .Play.OriginalYardLine
            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).FumbleYds = 0
        End With
    End Sub

    ''' <summary>
    ''' Lowers Down by one; when it was 4, the possessing side's GATeam counter 15 drops by one
    ''' first. Example: Down 4 becomes 3 and GATeam(15, Poss) goes down by 1.
    ''' </summary>
    Public Sub LoseDown()
        With glGame(glGlobal.RTSGame)
            If .Down = 4 Then glGA(glGlobal.RTSGame).GATeam(15, .Poss) -= 1
            .Down -= 1
        End With
    End Sub
    
    ''' <summary>
    ''' Applies PenLength to YardLine with half-distance, the 1 to 99 clamp and HoldSaf, adjusts
    ''' ToGo unless told not to, and passes the yards actually applied to AddPenStats.
    ''' </summary>
    Public Sub AddPen()

        #Region "Variables"
        Dim FormerSpot As Integer
        Dim mToGo As Integer
        Dim sToGo As Integer

        #End Region

        With glGame(glGlobal.RTSGame)
            If .Play.PenNo = 10 And glUserOpt.College = True Then
                sToGo = .Play.PenLength
            Else
                sToGo = .Play.PenLength
            End If

            If .Play.PenNo = 19 Then FormerSpot = .YardLine

            ' Numbers 5, 10 and 19 and HoldSaf skip half-distance. A negative length at least half
            ' the way to 0 becomes -YardLine / 2, a positive one at least half the way to 100
            ' becomes (100 - YardLine) / 2, and the Double is rounded to even when stored.
            ' Example: -15 at YardLine 9 gives -4.5, stored as -4; +15 at 85 gives 7.5, stored as
            ' 8.
            If .Play.PenNo <> 5 And .Play.PenNo <> 19 And .Play.PenNo <> 10 _
             And .Play.HoldSaf = False Then
                If sToGo < 0 Then
                    mToGo = .YardLine
                    If mToGo <= Math.Abs(sToGo) * 2 Then _
                     sToGo = .YardLine / 2 * -1
                Else
                    mToGo = 100 - .YardLine
                    If mToGo <= sToGo * 2 Then sToGo = (mToGo / 2)
                End If
            End If

            ' Every number, exempt or not, keeps the new spot between 1 and 99.
            If .YardLine + sToGo > 99 Then sToGo = 99 - .YardLine
            If .YardLine + sToGo < 1 Then sToGo = 1 - .YardLine

            ' HoldSaf takes the full YardLine, reaching 0, which the clamp two steps on puts back
            ' at 1.
            If .Play.HoldSaf = True Then sToGo = -.YardLine

            .YardLine += sToGo

            If .YardLine < 1 Then .YardLine = 1

            ' Number 16 stores the yards applied back into PenLength; number 10 reports its full
            ' PenLength to AddPenStats even if the clamp cut the move.
            If .Play.PenNo = 16 Then .Play.PenLength = sToGo
            If .Play.PenNo = 10 Then sToGo = .Play.PenLength
            ' College number 10 leaves ToGo alone.
            If glUserOpt.College = True And .Play.PenNo = 10 Then
            Else
                ' Otherwise ToGo shrinks by the yards applied (grows for a negative length) except
                ' on returns, kickoffs, number 16 or when the -100 marker is set. Example: ToGo 10
                ' and +5 leave 5; -10 makes it 20.
                If .Play.PenReturn = NoYes.No And .Play.PlayType <> PlayTypes.KickOff _
                 And .ToGo <> -100 Then
                    If .Play.PenNo <> 16 Then .ToGo -= sToGo
                End If
            End If

            AddPenStats(sToGo)
        End With
    End Sub

    ''' <summary>
    ''' Writes the enforced penalty into the last row, copying PenRet from the PBPNo row where the
    ''' return paths set it, counts it for PenTeam, clears the Flags grid and closes the play with
    ''' UpdateDown, ShowRest and AddTime(True). Every AssessPenalty call ends here through AddPen.
    ''' </summary>
    Public Sub AddPenStats(ByVal sYards As Integer)

        #Region "Variables"
        Dim mTeam As Integer

        #End Region

        With glGame(glGlobal.RTSGame)
            mTeam = .Play.PenTeam
            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenRet = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PenRet
            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenTeam = mTeam
            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenNo = .Play.PenNo
            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Flag = True
            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenLength = sYards

            ' College number 10 is counted even with 0 yards; every other number adds to counters
            ' 19 and 20 only when it moved the ball.
            If glUserOpt.College = True And .Play.PenNo = 10 Then
                glGA(glGlobal.RTSGame).GATeam(19, mTeam) += 1
                glGA(glGlobal.RTSGame).GATeam(20, mTeam) += Math.Abs(sYards)
            Else
                If sYards <> 0 Then
                    glGA(glGlobal.RTSGame).GATeam(19, mTeam) += 1
                    glGA(glGlobal.RTSGame).GATeam(20, mTeam) += Math.Abs(sYards)
                End If
            End If

            .Play.Flags(1, 1) = 0
            .Play.Flags(1, 2) = 0

            .Play.Flags(2, 1) = 0
            .Play.Flags(2, 2) = 0

            .Play.Flags(3, 1) = 0
            .Play.Flags(3, 2) = 0

            ' For rows whose Play is one of the values ShowPenalty adds KOLength for, a PenRet
            ' above 0 shifts the drive's DriveBegan by the applied length.
            Select Case glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Play
                Case 14, 15, 16, 27
                    If glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenRet > 0 Then glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).DriveBegan += glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PenLength
            End Select

            ' When the row has SAF set and the number is 10 or HoldSaf is set, AddScore runs here,
            ' the row records both scores after it, and the scoring side is the one not in
            ' possession with ScoringPts 9.
            If glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).SAF = True _
             And (.Play.PenNo = 10 Or .Play.HoldSaf = True) Then
                .Play.SAF = True
                AddScore()
                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).OffScoreAfter = glGA(glGlobal.RTSGame).Pts(0, 0)
                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).DefScoreAfter = glGA(glGlobal.RTSGame).Pts(0, 1)
                .ScoringUID = 0
                .ScoringTeam = 1 - .Poss
                .ScoringPts = 9
            End If
            UpdateDown()
            ShowRest()
            AddTime(True)
            .Play.FlagDown = False 'Force this flag up - prevents lingering
            ' When sHurry is set for the side in possession and that side is not AI-run on
            ' offense, Outside is set.
            If .sHurry(.Poss) = True Then
                If .Teams(.Poss).AIOff = False Then .Outside = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' While a penalty waits for its decision, a yellow line on the field marks the spot it is
    ''' measured from: the spot named by the RetSpot line on a return, the end of the play, or the
    ''' line of scrimmage. The next snap takes it away (ClearPenaltySpot).
    ''' </summary>
    Public Sub ShowPenaltyReturn()
        With glGame(glGlobal.RTSGame)
            ' Marks YardLine + SOF on the Poss side.
            ShowPenaltySpot(.YardLine + .Play.SOF, .Poss)
        End With
    End Sub

    Public Sub ShowPenaltyEOP()
        With glGame(glGlobal.RTSGame)
            ' Marks YardLine on the Poss side.
            ShowPenaltySpot(.YardLine, .Poss)
        End With
    End Sub

    Public Sub ShowPenaltyLOS()
        With glGame(glGlobal.RTSGame)
            ' Marks OriginalYardLine on the OldPoss side, unlike the other two, which use Poss.
            ShowPenaltySpot(.Play.OriginalYardLine, .OldPoss)
        End With
    End Sub

    ''' <summary>
    ''' iYL is in the yards of side iT, placed as Stadium_Field places the field marks.
    ''' </summary>
    Private Sub ShowPenaltySpot(ByVal iYL As Integer, ByVal iT As Integer)
        ' Only one spot line exists at a time: the old one is removed before the new one is added.
        ClearPenaltySpot()
        ' The yard line is pinned to 0 to 100 before fFieldX converts it.
        If iYL < 0 Then iYL = 0
        If iYL > 100 Then iYL = 100
        Dim x As Double = Stadium_Field.fFieldX(iYL, iT)
        ' The line spans the full ActualHeight of cnv_field on cnv_overlay, lets mouse hits pass
        ' through, and carries the PenaltySpot tag that ClearPenaltySpot looks for.
        Dim ln As New Line
        ln.X1 = x : ln.X2 = x
        ln.Y1 = 0 : ln.Y2 = glSeasonW.cnv_field.ActualHeight
        ln.Stroke = Brushes.Yellow
        ln.StrokeThickness = GetThickness(4)
        ln.IsHitTestVisible = False
        ln.Tag = "PenaltySpot"
        glSeasonW.cnv_overlay.Children.Add(ln)
    End Sub

    Public Sub ClearPenaltySpot()
        ' Removes the overlay children tagged PenaltySpot through Stadium_Field.ClearCanvasTag.
        Stadium_Field.ClearCanvasTag(glSeasonW.cnv_overlay, "PenaltySpot")
    End Sub

End Module
