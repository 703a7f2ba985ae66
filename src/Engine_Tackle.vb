''' <summary>
''' Chooses which defenders are credited on the current play with a pass defensed, a hurry, a
''' tackle, a stuff and up to two tackle assists, storing roster indices in Play fields. GetPD and
''' GetTackle both go through FindTackle, which picks a defensive position group from the yardage
''' gained and option tables, then draws one defender of that group by weight; its sW argument says
''' which Play field gets the pick. GetHurry takes its player from fGetCommSacker's selection.
''' Fields filled earlier shape later picks, since FindTackle excludes the tackler, the assist and,
''' on positive yardage, the sackers.
''' </summary>
Module Engine_Tackle
    Public Sub GetPD()
        With glGame(glGlobal.RTSGame)
            Call IRN("PD")
            ' PassReason 15 credits a pass defensed without depending on the Stat_PD draw.
            If fRand(100, 1) <= glOptions.Stat_PD Or .Play.PassReason = 15 Then
                ' Player_Tackle is cleared before FindTackle so no stale tackler is excluded from
                ' the draw, and cleared again after so the pick is recorded only as Player_PD.
                .Play.Player_Tackle = 0
                Call FindTackle(1)
                If .Play.Player_Tackle > 0 Then
                    ' Only a defender with a positive UID is credited.
                    If .Players(Fix(1 - .OldPoss)).Players(.Play.Player_Tackle).UID > 0 Then
                        .Play.Player_PD = .Play.Player_Tackle
                    End If
                End If
                .Play.Player_Tackle = 0
            End If
        End With
    End Sub
    Public Sub GetHurry()
        With glGame(glGlobal.RTSGame)
            ' A play already credited with a pass defensed gets no hurry.
            If .Play.Player_PD > 0 Then Exit Sub
            Call IRN("HurryPlayer")

            If fRand(100, 1) <= glOptions.Stat_Hurry Then
                ' fGetCommSacker is only asked when neither sacker field is set; DDefense 8 passes
                ' mode 3, DDefense 9 mode 8, every other defense mode 2. Player_Hurry then takes
                ' CommSackPlayer if set, else CommSackDummy, which may be 0.
                If .Play.CommSackPlayer = 0 Then
                    If .Play.CommSackDummy = 0 Then
                        Select Case .Defense.DDefense
                            Case 8
                                Call fGetCommSacker(3, False, False)
                            Case 9
                                Call fGetCommSacker(8, False, False)
                            Case Else
                                Call fGetCommSacker(2, False, False)
                        End Select
                    End If
                End If
                If .Play.CommSackPlayer > 0 Then
                    .Play.Player_Hurry = .Play.CommSackPlayer
                Else
                    .Play.Player_Hurry = .Play.CommSackDummy
                End If
            End If
        End With
    End Sub
    Public Sub GetTackle(Optional ByVal sShadow As Boolean = False)
        With glGame(glGlobal.RTSGame)
            ' No tackle is credited on a touchdown.
            If .Play.TD = True Then Exit Sub
            Dim eT As Integer
            Dim eT2 As Integer
            Call FindTackle(1, sShadow)
            ' A stuff set by FindTackle, or a weather rush slip, leaves the single tackler with no
            ' assists.
            If .Play.Player_Stuff = 0 Then
                If .Play.Weather_RushSlip = 0 Then
                    ' The first assist chance depends on the college option and whether ReturnYds
                    ' is under 11; a second chance (Tackle_AssistDouble) exists only for
                    ' non-college plays under 11 yards, eT2 being 0 in every other branch.
                    If glUserOpt.College = True Then
                        Select Case .Play.ReturnYds
                            Case Is < 11
                                eT = glOptions.Tackle_Assist10C
                                eT2 = 0
                            Case Else
                                eT = glOptions.Tackle_Assist11C
                                eT2 = 0
                        End Select
                    Else
                        Select Case .Play.ReturnYds
                            Case Is < 11
                                eT = glOptions.Tackle_Assist10
                                eT2 = glOptions.Tackle_AssistDouble
                            Case Else
                                eT = glOptions.Tackle_Assist11
                                eT2 = 0
                        End Select
                    End If
                    Call IRN("Get Tackle")
                    If fRand(100, 1) <= eT Then
                        ' FindTackle drops Player_Tackle and Player_Assist from its candidates, so
                        ' the assists go to other defenders.
                        Call FindTackle(2)
                        Call IRN("Get Tackle2")
                        If fRand(100, 1) <= eT2 Then
                            Call FindTackle(3)
                        End If
                    End If
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Picks one defender of side 1 - OriginalPoss and writes the index to Player_Tackle (sW 1),
    ''' Player_Assist (sW 2) or Player_Assist1 (any other sW); sShadow forces the middle position
    ''' group.
    ''' </summary>
    Public Sub FindTackle(ByVal sW As Integer, Optional ByVal sShadow As Boolean = False)
        'AI Calls here just to find him
        Dim eI As Integer
        Dim eY As Integer
        Dim eR As Integer
        Dim eL As Integer
        Dim eD As Integer
        Dim eM As Integer
        Dim eT As Integer
        Dim eP As Integer
        Dim eA As Integer
        Dim eZ As Integer
        Dim Passer(,) As Integer
        Dim eF As Boolean

        Dim sT As Integer
        Dim eX As Integer

        With glGame(glGlobal.RTSGame)
            sT = 1 - .Play.OriginalPoss

            ' Play types in the first list read option rows 1 and 2, those in the second list rows
            ' 3 and 4; any other type leaves eR at 0.
            Select Case glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play
                Case 1, 6, 10, 11, 12, 17, 21, 30
                    eR = 1
                Case 2, 3, 23, 24, 28, 29, 32, 33
                    eR = 3
            End Select

            eX = .Play.ReturnYds
            ' Play type 3 buckets by PassCatch instead of ReturnYds.
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 3 Then eX = .PassCatch

            ' Buckets the yardage into eL 0 to 8; for example 12 yards gives eL 4.
            Select Case eX
                Case Is < 0
                    eL = 0
                Case Is = 0
                    eL = 1
                Case 1 To 5
                    eL = 2
                Case 6 To 10
                    eL = 3
                Case 11 To 15
                    eL = 4
                Case 16 To 20
                    eL = 5
                Case 21 To 30
                    eL = 6
                Case 31 To 40
                    eL = 7
                Case Else
                    eL = 8
            End Select

            ' Each option row holds three-character numbers, one per bucket, so eL 4 reads
            ' characters 13 to 15. eD and eM act as cumulative thresholds for the group draw.
            eD = Val(Mid(glOptions.Tackle(eR), 1 + (eL * 3), 3))
            eM = Val(Mid(glOptions.Tackle(eR + 1), 1 + (eL * 3), 3))

            ' Assigning the Double product back to an Integer rounds it, so an eD of 25 becomes 60
            ' and an eM of 80 becomes 77.
            eD *= 2.4
            If eM < 100 Then eM *= 0.96

            Call IRN("FindTackle")
            eA = fRand(100, 1)
            ' eA at or below eD picks group 1 (DefPos under 18), at or below eM group 2 (18 to
            ' 20), otherwise group 3 (above 20).
            If eA <= eD Then
                eI = 1
            ElseIf eA <= eM Then
                eI = 2
            Else
                eI = 3
            End If

            ' eL is at most 8, so a shadow call always uses group 2.
            If sShadow = True Then
                If eL < 11 Then
                    eI = 2
                End If
            End If

            ' Passer(0, k) holds the k-th candidate's roster index and Passer(1, k) the running
            ' total of weights; Passer(1, 0) is a 0 base so each entry can add to the one before.
            ReDim Passer(1, 0)

            For eT = 1 To .Players(sT).Players.Count - 1
                eP = .Players(sT).Players(eT).Def.DefPos
                eF = False
                If eP > 0 Then
                    If .Players(sT).Players(eT).InjNew_Inj = False Then
                        If .Players(sT).Players(eT).NoDef = False Then
                            Select Case eI
                                Case 1
                                    If eP < 18 Then eF = True
                                Case 2
                                    If eP > 17 And eP < 21 Then eF = True
                                Case 3
                                    If eP > 20 Then eF = True
                            End Select
                            If eT = .Play.Player_Tackle Then eF = False
                            If eT = .Play.Player_Assist Then eF = False
                            ' The sackers are excluded only when the yardage is positive.
                            If eT = .Play.CommSackPlayer And eX > 0 Then eF = False
                            If eT = .Play.CommSackDummy And eX > 0 Then eF = False

                            If eF = True Then
                                eY += 1
                                ReDim Preserve Passer(1, eY)

                                ' Group 1 weighs by PV; group 2 by 75 percent of PV, minus 2 per
                                ' InjRat and 5 per SackDef, plus 100 per Starter(1); group 3 by
                                ' PCDef plus 5 per Starter(1) and 3 more for the defender paired
                                ' with the target. Example for group 2: PV 40, InjRat 3, SackDef 2
                                ' and Starter(1) 1 give 30 - 6 - 10 + 100 = 114.
                                Select Case eI
                                    Case 1 : Passer(1, eY) = Passer(1, eY - 1) + glDefDB(.Players(sT).Players(eT).DefID).PV
                                    Case 2
                                        eZ = CInt(glDefDB(.Players(sT).Players(eT).DefID).PV * 0.75)
                                        eZ = eZ - (glDefDB(.Players(sT).Players(eT).DefID).InjRat * 2)
                                        eZ = eZ - (glDefDB(.Players(sT).Players(eT).DefID).Def.SackDef * 5)
                                        eZ = eZ + (glDefDB(.Players(sT).Players(eT).DefID).Def.Starter(1) * 100)
                                        Passer(1, eY) = Passer(1, eY - 1) + eZ
                                    Case 3
                                        Passer(1, eY) = Passer(1, eY - 1) + glDefDB(.Players(sT).Players(eT).DefID).Def.PCDef
                                        Passer(1, eY) += (glDefDB(.Players(sT).Players(eT).DefID).Def.Starter(1) * 5)
                                        If Engine_Pass_Switch.fCoveringWR(eT) = True Then Passer(1, eY) += 3
                                End Select

                                Passer(0, eY) = eT
                            End If
                        End If
                    End If
                End If
            Next

            Call IRN("FindTackle1")

            ' The first candidate whose running total reaches the draw wins, so each is chosen in
            ' proportion to its weight. With no candidates eY is 0, the loop below does not run
            ' and no field is set.
            eP = fRand(Passer(1, eY), 1)

            For eT = 1 To eY
                If eP <= Passer(1, eT) Then
                    If sW = 1 Then
                        .Play.Player_Tackle = Passer(0, eT)
                        ' A tackle behind the line on play types using rows 1 and 2 also records
                        ' the tackler as Player_Stuff, which makes GetTackle skip assists.
                        If eR = 1 And .Play.ReturnYds < 0 Then
                            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play <> 4 And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play <> 31 And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play <> 35 Then
                                .Play.Player_Stuff = Passer(0, eT)
                            End If
                        End If
                    ElseIf sW = 2 Then
                        .Play.Player_Assist = Passer(0, eT)
                    Else
                        .Play.Player_Assist1 = Passer(0, eT)
                    End If
                    Exit For
                End If
            Next
        End With
    End Sub
End Module
