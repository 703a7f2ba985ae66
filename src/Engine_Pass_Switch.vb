''' <summary>
''' Pairs up to three defenders of the side without the ball with receivers of the side in
''' possession for the current play, then uses those pairings to decide whether a pass is
''' redirected. SetSDCB fills Play.CB(1), CB(2) and CB3 and calls GetWR, which fills Play.CB_WR(1),
''' CB_WR(2) and CB_WR3, so slot n of one set is matched to slot n of the other. The covering
''' checks, fIsSDCB and fSDCBCovered compare those slots with Play.Player, and ClearSDCB zeroes
''' them. fDoesHeSwitch, fIsSDCB and fSwitchForDC share the SwitchDC flag and Play.SDCB.
''' </summary>
Module Engine_Pass_Switch
    Public Sub SetSDCB()
        With glGame(glGlobal.RTSGame)
            ' Play.SDCB is zeroed on every call, even when the option check below exits early.
            .Play.SDCB = 0
            If glGlobalOpt.SDCB = False Or glSeasonOpt.OverRideSDCB_OFF Then Exit Sub
            Dim i As Integer = 0
            Dim c As Integer = 0
            Dim c2 As Integer = 0
            Dim sTemp(0) As Integer
            ' 1 - Poss gives the side index opposite the one in possession, as in the other
            ' methods of this module.
            Dim sDef As Integer = Fix(1 - .Poss)
            For i = 1 To 2
                .Play.CB_WR(i) = 0
                .Play.CB(i) = 0
            Next
            .Play.CB_WR3 = 0
            .Play.CB3 = 0
            ' Two passes over the same roster put every eligible defender with Star(1) = 2 ahead
            ' of every one with Star(1) = 1, in roster order within each group. sTemp(0) is never
            ' filled, so entries start at 1. Example: Star 2 at indices 4 and 9 and Star 1 at
            ' index 6 give sTemp = (0, 4, 9, 6).
            For i = 1 To .Players(sDef).Players.Count - 1
                If .Players(sDef).Players(i).InjNew_Inj = False Then
                    ' Only players without InjNew_Inj whose DefPos is 22, 23 or 24 qualify.
                    If .Players(sDef).Players(i).Def.DefPos > 21 And .Players(sDef).Players(i).Def.DefPos < 25 Then
                        Select Case .Players(sDef).Players(i).Def.Star(1)
                            Case 2
                                c += 1
                                ReDim Preserve sTemp(c)
                                sTemp(c) = i
                        End Select
                    End If
                End If
            Next
            For i = 1 To .Players(sDef).Players.Count - 1
                If .Players(sDef).Players(i).InjNew_Inj = False Then
                    If .Players(sDef).Players(i).Def.DefPos > 21 And .Players(sDef).Players(i).Def.DefPos < 25 Then
                        Select Case .Players(sDef).Players(i).Def.Star(1)
                            Case 1
                                c2 += 1
                                ' Indexing by c + c2 appends after the first group, so c must be
                                ' final before this loop runs.
                                ReDim Preserve sTemp(c + c2)
                                sTemp(c + c2) = i
                        End Select
                    End If
                End If
            Next
            ' With no eligible defender GetWR is never called, so every receiver slot stays at the
            ' zero set above.
            If c = 0 And c2 = 0 Then Exit Sub
            Call GetWR()
            .Play.CB(1) = sTemp(1)
            ' Later slots are filled only while candidates remain, so with one candidate CB(2) and
            ' CB3 stay 0.
            If c + c2 = 1 Then Exit Sub
            .Play.CB(2) = sTemp(2)
            ' Same formation test GetWR uses before filling CB_WR3: a third pairing needs
            ' Formation(Poss, 3) of at least 3 and Formation(Poss, 3) + Formation(Poss, 2) of at
            ' least 4.
            If glGame(glGlobal.RTSGame).Formation(.Poss, 3) < 3 Or glGame(glGlobal.RTSGame).Formation(.Poss, 3) + glGame(glGlobal.RTSGame).Formation(.Poss, 2) < 4 Then Exit Sub
            If c + c2 = 2 Then Exit Sub
            .Play.CB3 = sTemp(3)
        End With
    End Sub
    ''' <summary>
    ''' Ranks the possession side's picked receivers with positive Rec.CPG by a score and stores the
    ''' top one to three as player indices (RecNos values) in the CB_WR slots. Passer is indexed by
    ''' position in RecNos and holds indices 0 to 30, so RecNos may hold at most 30 receivers after
    ''' index 0.
    ''' </summary>
    Public Sub GetWR()
        Dim w As Integer
        Dim i As Integer
        Dim eY As Integer
        Dim eY2 As Integer
        Dim eRed As Integer
        Dim Passer(30) As Long
        Dim PasserA As Long
        Dim Tempa As Integer
        Dim HotPass As Integer = 0
        Dim HotPassY As Integer = 0
        Dim HotPassX As Integer = 0
        With glGame(glGlobal.RTSGame)
            For w = 1 To .Teams(.Poss).RecNos.Count - 1
                With .Players(.Poss).Players(.Teams(.Poss).RecNos(w))
                    If .PickedRec = True Then
                        If .Rec.CPG > 0 Then
                            HotPass += 1 'Look for receiver having hot hand
                            If .Rec.PRR > 3 And .Rec.CPG > 0 Then
                                HotPassY += 1
                                HotPassX = w
                            End If
                        End If
                    End If
                End With
            Next
            For w = 1 To .Teams(.Poss).RecNos.Count - 1
                With .Players(.Poss).Players(.Teams(.Poss).RecNos(w))
                    ' eY is reset per receiver so one receiver's adjustment never carries into the
                    ' next.
                    eY = 0
                    If .PickedRec = True Then
                        If .Rec.CPG > 0 Then
                            ' Past YardLine 75 the adjustment is subtracted; otherwise, when Down
                            ' is above 2 and DDefense is 5, the same amounts are added.
                            If glGame(glGlobal.RTSGame).YardLine > 75 Then
                                eY2 = fGetYPM(5, glGame(glGlobal.RTSGame).Poss)
                                Tempa = fGetYPM(4, glGame(glGlobal.RTSGame).Poss)
                                ' For Yds(1) = 5 the sum of the fGetYPM(5) value and the
                                ' receiver's YDSPM picks one NewDC option amount for -1, 0, +1 or
                                ' above +1; a sum below -1 leaves eY at 0. For Yds(1) = 4 the
                                ' receiver's own YDSPM is used when Tempa + YDSPM is positive.
                                If .Rec.Yds(1) = 5 Then
                                    If eY2 + .Rec.YDSPM = -1 Then
                                        eY = -glOptions.NewDC(1)
                                    ElseIf eY2 + .Rec.YDSPM = 0 Then
                                        eY = -glOptions.NewDC(2)
                                    ElseIf eY2 + .Rec.YDSPM = +1 Then
                                        eY = -glOptions.NewDC(3)
                                    ElseIf eY2 + .Rec.YDSPM > +1 Then
                                        eY = -glOptions.NewDC(4)
                                    End If
                                End If
                                If .Rec.Yds(1) = 4 Then
                                    If Tempa + .Rec.YDSPM > 0 Then
                                        eY = -.Rec.YDSPM
                                    End If
                                End If
                            ElseIf glGame(glGlobal.RTSGame).Down > 2 And glGame(glGlobal.RTSGame).Defense.DDefense = 5 Then
                                eY2 = fGetYPM(5, glGame(glGlobal.RTSGame).Poss)
                                Tempa = fGetYPM(4, glGame(glGlobal.RTSGame).Poss)
                                If .Rec.Yds(1) = 5 Then
                                    If eY2 + .Rec.YDSPM = -1 Then
                                        eY = glOptions.NewDC(1)
                                    ElseIf eY2 + .Rec.YDSPM = 0 Then
                                        eY = glOptions.NewDC(2)
                                    ElseIf eY2 + .Rec.YDSPM = +1 Then
                                        eY = glOptions.NewDC(3)
                                    ElseIf eY2 + .Rec.YDSPM > +1 Then
                                        eY = glOptions.NewDC(4)
                                    End If
                                End If
                                If .Rec.Yds(1) = 4 Then
                                    If Tempa + .Rec.YDSPM > 0 Then
                                        eY = .Rec.YDSPM
                                    End If
                                End If
                            End If
                            ' A fatigued receiver loses a flat 4; otherwise RedPlays is
                            ' subtracted, capped at 4, so the two penalties never stack.
                            If fIsFatigued(glGame(glGlobal.RTSGame).Poss, w) = True Then
                                eY = eY - 4
                            Else
                                eRed = .RedPlays
                                If eRed > 4 Then
                                    eRed = 4
                                End If
                                If eRed > 0 Then eY = eY - eRed
                            End If

                            ' Clamps DCNew + eY at zero, so the base score is never negative.
                            ' Example: DCNew 3 with eY -5 becomes eY -3 and a base of 0.
                            If eY + .DCNew < 0 Then
                                eY = -.DCNew
                            End If

                            Passer(w) = .DCNew + eY

                            ' Data(79) of the receiver's game stats adds 2, 4, 6 or 8 at 100, 150,
                            ' 200 and 250 or more; lower values and receivers without a StatID add
                            ' nothing.
                            If .StatID > 0 Then
                                Select Case glGA(glGlobal.RTSGame).GAStats(.StatID).Data(79)
                                    Case Is >= 250
                                        Passer(w) += 8
                                    Case Is >= 200
                                        Passer(w) += 6
                                    Case Is >= 150
                                        Passer(w) += 4
                                    Case Is >= 100
                                        Passer(w) += 2
                                End Select
                            End If

                            ' Multiplying by 1000 lets the base score decide the order, with the
                            ' adjusted CPG only separating equal bases while it stays below 1000.
                            ' Example: DCNew 5, eY -2 and Data(79) of 210 give 9, then 9000 + 35 =
                            ' 9035.
                            Passer(w) = (Passer(w) * 1000) + fGetAdjustedCPG(glGame(glGlobal.RTSGame).Teams(glGame(glGlobal.RTSGame).Poss).RecNos(w), glGame(glGlobal.RTSGame).Poss)

                            ' A Rec.Pos 6 receiver's score is multiplied by a further 100, so 9035
                            ' becomes 903500; Passer is Long so these products fit.
                            If .Rec.Pos = 6 Then Passer(w) = Passer(w) * 100
                        End If
                    End If
                End With
            Next

            PasserA = 0
            w = 0
            ' Each selection pass takes the highest score among eligible receivers; >= lets a
            ' later receiver win a tie, and PasserA starting at 0 means a receiver scored 0 can
            ' still be chosen.
            For i = 1 To .Teams(.Poss).RecNos.Count - 1
                With .Players(.Poss).Players(.Teams(.Poss).RecNos(i))
                    If .PickedRec = True Then
                        If .Rec.CPG > 0 Then
                            If Passer(i) >= PasserA Then
                                PasserA = Passer(i)
                                w = i
                            End If
                        End If
                    End If
                End With
            Next
            If w > 0 Then
                .Play.CB_WR(1) = .Teams(.Poss).RecNos(w)
                ' Zeroing the chosen score drops it to the bottom for the next pass, but it can
                ' still win again if every other score is 0 too.
                Passer(w) = 0
            End If

            PasserA = 0
            w = 0
            For i = 1 To .Teams(.Poss).RecNos.Count - 1
                With .Players(.Poss).Players(.Teams(.Poss).RecNos(i))
                    If .PickedRec = True Then
                        If .Rec.CPG > 0 Then
                            If Passer(i) >= PasserA Then
                                PasserA = Passer(i)
                                w = i
                            End If
                        End If
                    End If
                End With
            Next
            ' The comparison with CB_WR(1) stops a duplicate pairing. Example: with one eligible
            ' receiver the second pass picks it again at score 0, and CB_WR(2) stays 0.
            If w > 0 And .Play.CB_WR(1) <> .Teams(.Poss).RecNos(w) Then
                .Play.CB_WR(2) = .Teams(.Poss).RecNos(w)
                Passer(w) = 0
            End If

            PasserA = 0
            w = 0
            ' Same formation test as SetSDCB, so CB_WR3 is only filled under the same condition
            ' that lets SetSDCB fill CB3.
            If glGame(glGlobal.RTSGame).Formation(.Poss, 3) < 3 Or glGame(glGlobal.RTSGame).Formation(.Poss, 3) + glGame(glGlobal.RTSGame).Formation(.Poss, 2) < 4 Then Exit Sub
            For i = 1 To .Teams(.Poss).RecNos.Count - 1
                With .Players(.Poss).Players(.Teams(.Poss).RecNos(i))
                    If .PickedRec = True Then
                        If .Rec.CPG > 0 Then
                            If Passer(i) >= PasserA Then
                                PasserA = Passer(i)
                                w = i
                            End If
                        End If
                    End If
                End With
            Next
            ' CB_WR3 must differ from both earlier picks, for the same reason as the check for
            ' CB_WR(2).
            If w > 0 And .Play.CB_WR(1) <> .Teams(.Poss).RecNos(w) And .Play.CB_WR(2) <> .Teams(.Poss).RecNos(w) Then
                .Play.CB_WR3 = .Teams(.Poss).RecNos(w)
                Passer(w) = 0
            End If
        End With
    End Sub
    ''' <summary>
    ''' Returns False only when sP occupies a defender slot whose paired receiver slot is filled; a
    ''' player in no slot, or in a slot without a receiver, counts as not covering.
    ''' </summary>
    Public Function fNotCovering(ByVal sP As Integer) As Boolean
        Dim f As Boolean = True
        With glGame(glGlobal.RTSGame)
            If sP = .Play.CB(1) Then
                If .Play.CB_WR(1) > 0 Then f = False
            End If
            If sP = .Play.CB(2) Then
                If .Play.CB_WR(2) > 0 Then f = False
            End If
            If sP = .Play.CB3 Then
                If .Play.CB_WR3 > 0 Then f = False
            End If
        End With
        Return f
    End Function
    ''' <summary>
    ''' True when sP is paired with the current target Play.Player; FindTackle uses this to add
    ''' weight to that defender.
    ''' </summary>
    Public Function fCoveringWR(ByVal sP As Integer) As Boolean
        Dim f As Boolean = False
        With glGame(glGlobal.RTSGame)
            If sP = .Play.CB(1) Then
                If .Play.CB_WR(1) = .Play.Player Then f = True
            End If
            If sP = .Play.CB(2) Then
                If .Play.CB_WR(2) = .Play.Player Then f = True
            End If
            If sP = .Play.CB3 Then
                If .Play.CB_WR3 = .Play.Player Then f = True
            End If
        End With
        Return f
    End Function
    ''' <summary>
    ''' True when sP is paired with some receiver other than Play.Player; an empty receiver slot (0)
    ''' does not count.
    ''' </summary>
    Public Function fCoveringAnother(ByVal sP As Integer) As Boolean
        Dim f As Boolean = False
        With glGame(glGlobal.RTSGame)
            If sP = .Play.CB(1) Then
                If .Play.CB_WR(1) <> .Play.Player Then
                    If .Play.CB_WR(1) > 0 Then f = True
                End If
            End If
            If sP = .Play.CB(2) Then
                If .Play.CB_WR(2) <> .Play.Player Then
                    If .Play.CB_WR(2) > 0 Then f = True
                End If
            End If
            If sP = .Play.CB3 Then
                If .Play.CB_WR3 <> .Play.Player Then
                    If .Play.CB_WR3 > 0 Then f = True
                End If
            End If
        End With
        Return f
    End Function
    ''' <summary>
    ''' Resets all six pairing slots and Play.SDCB.
    ''' </summary>
    Public Sub ClearSDCB()
        Dim w As Integer
        Dim sDef As Integer
        With glGame(glGlobal.RTSGame)
            sDef = Fix(1 - .Poss)
            For w = 1 To 2
                .Play.CB_WR(w) = 0
                .Play.CB(w) = 0
            Next
            .Play.CB_WR3 = 0
            .Play.CB3 = 0
            .Play.SDCB = 0
        End With
    End Sub

    ''' <summary>
    ''' Returns 0 when no check fires, 2 from the random switch or from fIsSDCB, 3 when the random
    ''' switch fires with Defense.TRP set, or 1 from fIsSecRec. The checks run in that order and
    ''' each later one runs only while the result is still 0.
    ''' </summary>
    Public Function fDoesHeSwitch(ByVal sD1 As Integer, ByVal sD3 As Integer) As Integer
        Dim f As Integer = 0
        Dim e As Boolean
        Dim s As Boolean

        With glGame(glGlobal.RTSGame)
            ' SwitchDC is cleared so it reflects only this call; only a successful draw here or in
            ' fIsSDCB sets it again.
            .SwitchDC = False

            If fGetPassKey() = True And .Play.ThisPlay = 3 Then
                e = True
                If .Defense.TRP = True Then s = True
            End If

            If e = True Then
                Call IRN("SwitchDC")

                ' A True comparison converts to -1, so the threshold is 50 + 40 = 90 with TRP set
                ' and 50 without it.
                If fRand(100, 1) <= 50 - ((s = True) * 40) Then
                    f = 2
                    .SwitchDC = True
                End If
                If s = True And f = 2 Then
                    f = 3
                End If
            End If

            If f = 0 Then
                If .Play.ThisPlay = 3 Then
                    ' The pairing draw is tried only for a ThisPlay 3 target with Rec.Pos 6, or
                    ' when the possession team's Y50 is set.
                    If .Players(.Poss).Players(.Play.Player).Rec.Pos = 6 Or .Teams(.Poss).Y50 = True Then
                        f = fIsSDCB()
                    End If
                End If
            End If

            ' fGetPassKey is called a second time here; the fIsSecRec check only runs when it is
            ' False.
            If f = 0 And fGetPassKey() = False Then
                If Engine_Pass_SecRec.fIsSecRec(sD3) = True Then f = 1
            End If
        End With

        Return f
    End Function
    ''' <summary>
    ''' Finds the defender paired with Play.Player and stores it in Play.SDCB, then draws whether
    ''' the pass switches: 33 percent when that defender's Star(1) is 2, 22 percent otherwise.
    ''' Returns 2 and sets SwitchDC on success, else 0; Play.SDCB stays set even when the draw
    ''' fails, and fSwitchForDC reads it.
    ''' </summary>
    Public Function fIsSDCB() As Integer
        Dim f As Integer = 0
        Dim w As Integer
        Dim sT As Integer
        Dim SDef As Integer
        With glGame(glGlobal.RTSGame)
            .Play.SDCB = 0
            w = 0
            If .Play.CB_WR(1) = .Play.Player Then
                .Play.SDCB = .Play.CB(1)
                w = 1
            End If
            If .Play.CB_WR(2) = .Play.Player Then
                .Play.SDCB = .Play.CB(2)
                w = 2
            End If
            ' A later match overwrites an earlier one, so if Play.Player sat in two slots the
            ' higher slot wins.
            If .Play.CB_WR3 = .Play.Player Then
                .Play.SDCB = .Play.CB3
                w = 3
            End If

            If w = 0 Then Exit Function
            ' A matched slot whose defender slot is 0 gives no pairing, so no draw is made.
            If .Play.SDCB = 0 Then Exit Function

            SDef = Fix(1 - .Poss)
            If .Players(SDef).Players(.Play.SDCB).Def.Star(1) = 2 Then
                sT = 33
            Else
                sT = 22
            End If

            Call IRN("ISSDCB")
            If fRand(100, 1) <= sT Then
                f = 2
                .SwitchDC = True
            End If
        End With
        Return f
    End Function
    ''' <summary>
    ''' Lets AIPassTheBallSwitch pick a new pass and keeps it only if it changes the target or the
    ''' play, returning True when the switch stands. Player, ThisPlay and PlayNumber are saved first
    ''' so they can be put back, while PassLength is restored from Play.OldLength rather than from
    ''' the saved copy.
    ''' </summary>
    Public Function fSwitchForDC() As Boolean
        Dim f As Boolean
        With glGame(glGlobal.RTSGame)
            Dim eY As Integer
            Dim eC As Integer

            Dim s As Boolean

            ' s is computed before the AI call, so it reflects the TRP state of the original play.
            If fGetPassKey() = True And .Play.ThisPlay = 3 Then
                If .Defense.TRP = True Then
                    s = True
                End If
            End If

            Dim tP As Integer = .Play.Player
            Dim tT As Integer = .Play.ThisPlay
            Dim tL As Integer = .Play.PassLength
            Dim tN As Integer = .Play.PlayNumber

            Call AIPassTheBallSwitch() 'AI sets Passer
            If .Play.ThisPlay = 3 Then
                eC = .Players(.Poss).Players(.Play.Player).StatID
                If eC > 0 Then eY = glGA(glGlobal.RTSGame).GAStats(eC).Data(78)
            End If
            ' With a pairing in Play.SDCB, eY is 0, so the revert below only happens if the new
            ' target's Rec.CPG is 0 or less.
            If .Play.SDCB > 0 Then eY = 0

            f = True
            .SwitchDC = True

            If .Play.ThisPlay = 3 Then
                ' Reverts when the new target's Data(78) is at least its Rec.CPG, unless TRP was
                ' set. Example: Data(78) of 4 and CPG of 3 restore the original play.
                If eY >= .Players(.Poss).Players(.Play.Player).Rec.CPG And s = False Then
                    .Play.PassLength = .Play.OldLength
                    .Play.ThisPlay = tT
                    .Play.PlayNumber = tN
                    .Play.Player = tP
                    f = False
                    .SwitchDC = False
                End If
            End If

            ' After the revert above, Player and ThisPlay equal the saved values, so this block
            ' also runs and clears Play.SDCB; it also catches an AI pick that kept the same target
            ' and play.
            If .Play.Player = tP And .Play.ThisPlay = tT Then
                .Play.PassLength = .Play.OldLength
                .Play.ThisPlay = tT
                .Play.PlayNumber = tN
                f = False
                .SwitchDC = False
                .Play.SDCB = 0
            End If
        End With
        Return f
    End Function
    ''' <summary>
    ''' True when Play.Player is paired with a defender whose Star(1) is 2, checking both numbered
    ''' slots and then CB3.
    ''' </summary>
    Public Function fSDCBCovered() As Boolean
        Dim f As Boolean = False
        Dim w As Integer
        Dim SDef As Integer

        With glGame(glGlobal.RTSGame)
            SDef = Fix(1 - .Poss)
            For w = 1 To 2
                If .Play.CB_WR(w) = .Play.Player Then
                    If .Players(SDef).Players(.Play.CB(w)).Def.Star(1) = 2 Then
                        f = True
                        Exit For
                    End If
                End If
            Next
            If .Play.CB_WR3 = .Play.Player Then
                If .Players(SDef).Players(.Play.CB3).Def.Star(1) = 2 Then f = True
            End If
        End With
        Return f
    End Function
End Module
