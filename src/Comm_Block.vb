''' <summary>
''' Announces commentary for a return, choosing ShowComm keys from the play fields of
''' glGame(glGlobal.RTSGame) and naming the returner through BlockPlayerName or BlockPlayerNameS.
''' Safety and touchback outcomes get one line and stop there. Any other return is bucketed by
''' ReturnYds and refined by the BLKTD and PlayOB flags. Returns of 16 yards or more also call each
''' ten-yard marker crossed and close with tackle and gain-size lines. A pending flag and then
''' touchdown commentary follow the yardage lines.
''' </summary>
Module Comm_Block
    Sub CommBlock()

        With glGame(glGlobal.RTSGame)
            ' SAF is tested before TB, so a play with both set gets only the SAF line, and neither
            ' branch reaches the flag or touchdown commentary further down.
            If .Play.SAF = True Then
                ShowComm("Return\Return", "SAF", .Play.BlockPlayerName, False, False)
            ElseIf .Play.TB Then
                ShowComm("Return\Return", "TB", .Play.BlockPlayerName, False, False)
            Else
                Select Case .Play.ReturnYds
                    Case Is < 0
                        If .Play.PlayOB Then
                            ShowComm("Return\Return", "LossOB", .Play.BlockPlayerNameS, False, False)
                        Else
                            ShowComm("Return\Return", "Loss", .Play.BlockPlayerNameS, False, False)
                        End If
                    Case 0
                        ' A zero-yard touchdown return gets no yardage line here; the touchdown
                        ' commentary at the end covers it, and TDRun is skipped there because
                        ' ReturnYds is not above zero.
                        If .Play.BLKTD = False Then
                            If .Play.PlayOB Then
                                ShowComm("Return\Return", "Ret0OB", .Play.BlockPlayerNameS, False, False)
                            Else
                                ShowComm("Return\Return", "Ret0", .Play.BlockPlayerNameS, False, False)
                            End If
                        End If
                    Case 1 To 9
                        If .Play.BLKTD = True Then
                            ShowComm("Return\Return", "Ret19TD", .Play.BlockPlayerNameS, False, False)
                        Else
                            If .Play.PlayOB Then
                                ShowComm("Return\Return", "Ret19OB", .Play.BlockPlayerNameS, False, False)
                            Else
                                ShowComm("Return\Return", "Ret19", .Play.BlockPlayerNameS, False, False)
                            End If
                        End If
                    Case 10 To 15
                        If .Play.BLKTD = True Then
                            ShowComm("Return\Return", "Ret1015TD", .Play.BlockPlayerNameS, False, False)
                        Else
                            If .Play.PlayOB Then
                                ShowComm("Return\Return", "Ret1015OB", .Play.BlockPlayerNameS, False, False)
                            Else
                                ShowComm("Return\Return", "Ret1015", .Play.BlockPlayerNameS, False, False)
                            End If
                        End If
                    Case Else
                        ' Ret16+ is said for scoring and non-scoring returns alike; only the
                        ' tackle and gain lines after the loop depend on BLKTD.
                        ShowComm("Return\Return", "Ret16+", .Play.BlockPlayerNameS, False, False)
                        Dim Over As Integer
                        For Over = 10 To 90 Step 10
                            ' The flag roll runs on each pass before the marker test, even for
                            ' markers behind RetYL, until Exit For. Setting NewFlagThrown makes
                            ' this check and the one after the Select fail, so the flag is
                            ' announced once.
                            If fRand(3, 2) = 1 Then
                                If .Play.NewFlagWhen = 2 And .Play.NewFlagThrown = 0 And .ShowComm Then
                                    ShowComm("penalty\Flag", "Flag", "", False, False)
                                    .Play.NewFlagThrown = True
                                End If
                            End If

                            ' A marker is called only if the return starts short of it and ends
                            ' beyond it. Example: RetYL 25 and ReturnYds 30 end at 55, giving the
                            ' 30, 40 and midfield calls. The loop then exits at the 60.
                            ' The goal line is also called when the return reaches it.
                            If .Play.RetYL < Over + 10 Then
                                ' Markers below 100 need the end strictly past them, but the goal
                                ' line counts at exactly 100; at Over 90 a return ending short of
                                ' 100 exits.
                                If (.Play.RetYL + .Play.ReturnYds) > Over + 10 Or (Over = 90 And (.Play.RetYL + .Play.ReturnYds) >= 100) Then
                                    ' SafToDef is True only while one marker line is shown and is
                                    ' cleared right after.
                                    .Play.SafToDef = True
                                    If Over = 40 Then
                                        ShowComm("Long\Long", "OverMidField", "", False, False)
                                    ElseIf Over = 90 And (.Play.RetYL + .Play.ReturnYds) >= 100 Then
                                        ShowComm("Long\Long", "TD", "", False, False)
                                    ElseIf Over < 40 Then
                                        ShowComm("Long\Long", "Over", Format(Over + 10, ""), False, False)
                                    Else
                                        ' Past midfield the yard line is counted back from 100.
                                        ' Example: RetYL 45 and ReturnYds 40 end at 85, giving
                                        ' midfield, then Into 40, 30 and 20; the 90 is not passed,
                                        ' so the loop exits.
                                        ShowComm("Long\Long", "Into", Format(100 - (Over + 10), ""), False, False)
                                    End If
                                    .Play.SafToDef = False
                                Else
                                    Exit For
                                End If
                            End If
                        Next
                        If .Play.BLKTD = False Then
                            If .Play.PlayOB Then
                                ShowComm("Return\Return", "LongTackledOB", .Play.BlockPlayerNameS, False, False)
                            Else
                                ShowComm("Return\Return", "LongTackledIB", .Play.BlockPlayerNameS, False, False)
                            End If
                            .Play.SafToDef = True
                            ' ReturnYds is at least 16 here, so Gain30 covers 16 to 29, Gain50 30
                            ' to 49, Gain70 50 to 69 and Gain100 70 or more.
                            Select Case .Play.ReturnYds
                                Case Is < 30
                                    ShowComm("Long\Long", "Gain30", "", False, False)
                                Case Is < 50
                                    ShowComm("Long\Long", "Gain50", "", False, False)
                                Case Is < 70
                                    ShowComm("Long\Long", "Gain70", "", False, False)
                                Case Else
                                    ShowComm("Long\Long", "Gain100", "", False, False)
                            End Select
                            .Play.SafToDef = False
                        End If
                End Select
                ' Every return except SAF and TB reaches this, so a flag with NewFlagWhen 2 not
                ' yet given in the marker loop is announced after the yardage lines.
                If .Play.NewFlagWhen = 2 And .Play.NewFlagThrown = 0 And .ShowComm Then
                    ShowComm("penalty\Flag", "Flag", "", False, False)
                    .Play.NewFlagThrown = True
                End If
                If .Play.BLKTD = True Then
                    Comm_Touchdown(-1, False)
                    If .Play.ReturnYds > 0 Then ShowComm("Return\Return", "TDRun", .Play.BlockPlayerNameS, False, False)
                End If
            End If
        End With

    End Sub
End Module
