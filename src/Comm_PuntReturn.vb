''' <summary>
''' Chooses and shows the commentary for a punt return on glGame(glGlobal.RTSGame) by calling
''' ShowComm with a category and a key picked from the play's flags and ReturnYds. A safety or
''' touchback gets a single line and nothing more. Other returns are sorted into yardage buckets,
''' and returns of 16 yards or more are called ten-yard line by ten-yard line under Long\Long. A
''' fumble that passes the gate switches the category to sLoc and sets NoShowFumble. Play ends with
''' the flag, cold-weather, touchdown and Comm_PT2 calls, in that order.
''' </summary>
Module Comm_PuntReturn
    Public Sub CommPuntReturn(ByVal sMisc As String, Optional ByVal sFumb As Boolean = False)
        With glGame(glGlobal.RTSGame)
            Dim longgone As Integer
            Dim newYL As Integer
            Dim tflag As Boolean = sFumb
            Dim sfoo As String = ""
            Dim f As Integer
            Dim cc As Boolean
            Dim i As Integer
            Internet_RN.IRN("Comm Return Fumble")
            ' The fumble variant is dropped when fRand(100, 2) is above glOptions.FumbleDes, and
            ' then every later choice uses the plain Punt\Return keys. Because sFumb is ByVal, the
            ' caller's value is not changed.
            If fRand(100, 2) > glOptions.FumbleDes And sFumb = True Then
                sFumb = False
            End If
            ' NoShowFumble is set in exactly the cases where a key from sLoc is shown below: a
            ' loss or no gain in bounds, an in-bounds 1 to 15 yard return without RushTD or IntTD,
            ' or a long in-bounds tackle that is not a touchdown or a good Pt2Def play.
            If sFumb = True And .Play.SAF = False And .Play.TB = False And .Play.PlayOB = False And (.Play.ReturnYds <= 0 Or (.Play.RushTD = False And .Play.IntTD = False And (.Play.ReturnYds < 16 Or .Play.Pt2Def <= 0 Or .Play.Good = False))) Then
                .Play.NoShowFumble = True
            End If
            ' The -Side suffix reaches only the in-bounds, non-touchdown short keys (Loss, Ret0,
            ' Ret13, Ret49, Ret1015), and it goes on plain and fumble keys alike.
            If .Play.ReturnSide <> 0 Then
                sfoo = "-Side"
            End If
            Dim sLoc As String = "Punt\Return-F"
            ' If i is at or below .Weather(6, 1), sLoc stays Punt\Return-F and cc adds the
            ' Analyst\Cold line later. Otherwise the fumble category becomes Punt\Return-FWR.
            If .Play.Weather_Fumble = True Then
                i = fRand(.Weather(6, 0), 2)
                If i <= .Weather(6, 1) Then
                    cc = True
                Else
                    sLoc = "Punt\Return-FWR"
                End If
            End If
            ' SAF and TB take priority over every other flag and skip the flag, cold, touchdown
            ' and Comm_PT2 steps, because all of those are inside the final Else.
            If .Play.SAF = True Then
                ShowComm("Punt\Return", "SAF", sMisc, False, False)
            ElseIf .Play.TB = True Then
                ShowComm("Punt\Return", "TB", sMisc, False, False)
            Else
                ' In each short bucket a touchdown key takes priority over out of bounds, which
                ' takes priority over the fumble or plain key. Losses and zero gains have no
                ' touchdown key.
                If .Play.ReturnYds < 0 Then
                    If .Play.PlayOB = True Then
                        ShowComm("Punt\Return", "LossOB", sMisc, False, False)
                    Else
                        If sFumb = True Then
                            ShowComm(sLoc, "Loss" & sfoo, sMisc, False, False)
                        Else
                            ShowComm("Punt\Return", "Loss" & sfoo, sMisc, False, False)
                        End If
                    End If
                ElseIf .Play.ReturnYds = 0 Then
                    If .Play.PlayOB = True Then
                        ShowComm("Punt\Return", "Ret0OB", sMisc, False, False)
                    Else
                        If sFumb = True Then
                            ShowComm(sLoc, "Ret0" & sfoo, sMisc, False, False)
                        Else
                            ShowComm("Punt\Return", "Ret0" & sfoo, sMisc, False, False)
                        End If
                    End If
                ElseIf .Play.ReturnYds >= 1 And .Play.ReturnYds <= 3 Then
                    If .Play.RushTD = True Or .Play.IntTD = True Then
                        ShowComm("Punt\Return", "Ret13TD", sMisc, False, False)
                    Else
                        If .Play.PlayOB = True Then
                            ShowComm("Punt\Return", "Ret13OB", sMisc, False, False)
                        Else
                            If sFumb = True Then
                                ShowComm(sLoc, "Ret13" & sfoo, sMisc, False, False)
                            Else
                                ShowComm("Punt\Return", "Ret13" & sfoo, sMisc, False, False)
                            End If
                        End If
                    End If
                ElseIf .Play.ReturnYds >= 4 And .Play.ReturnYds <= 9 Then
                    If .Play.RushTD = True Or .Play.IntTD = True Then
                        ShowComm("Punt\Return", "Ret49TD", sMisc, False, False)
                    Else
                        If .Play.PlayOB = True Then
                            ShowComm("Punt\Return", "Ret49OB", sMisc, False, False)
                        Else
                            If sFumb = True Then
                                ShowComm(sLoc, "Ret49" & sfoo, sMisc, False, False)
                            Else
                                ShowComm("Punt\Return", "Ret49" & sfoo, sMisc, False, False)
                            End If
                        End If
                    End If
                ElseIf .Play.ReturnYds >= 10 And .Play.ReturnYds <= 15 Then
                    If .Play.RushTD = True Or .Play.IntTD = True Then
                        ShowComm("Punt\Return", "Ret1015TD", sMisc, False, False)
                    Else
                        If .Play.PlayOB = True Then
                            ShowComm("Punt\Return", "Ret1015OB", sMisc, False, False)
                        Else
                            If sFumb = True Then
                                ShowComm(sLoc, "Ret1015" & sfoo, sMisc, False, False)
                            Else
                                ShowComm("Punt\Return", "Ret1015" & sfoo, sMisc, False, False)
                            End If
                        End If
                    End If
                ElseIf .Play.ReturnYds >= 16 Then
                    ShowComm("Punt\Return", "Ret16+", sMisc, False, False)
                    ' newYL is the last ten-yard line to call: the end spot rounded down to a
                    ' multiple of ten, moved back one more line when the end is less than 4 yards
                    ' past that multiple. Example: 20 plus 33 is 53, so newYL is 40; 20 plus 37 is
                    ' 57, so newYL is 50.
                    newYL = .Play.RetYL + .Play.ReturnYds
                    If (newYL Mod 10) < 4 Then
                        newYL = Int(newYL / 10) * 10 - 10
                    Else
                        newYL = Int(newYL / 10) * 10
                    End If
                    ' Lines strictly ahead of RetYL are called in order until one passes newYL.
                    ' Trace from RetYL 20 to newYL 50: 10 and 20 are skipped, 30 and 40 give Over,
                    ' 50 gives OverMidField, and 60 exits. Lines past midfield are called as Into
                    ' 100 - f.
                    For f = 10 To 90 Step 10
                        If fRand(3, 2) = 1 Then
                            ThrowFlagOnField()
                        End If
                        If .Play.RetYL < f Then
                            If newYL >= f Then
                                .Play.SafToDef = True
                                If f = 50 Then
                                    ShowComm("Long\Long", "OverMidField", "", False, False)
                                ElseIf f = 90 And (.Play.RetYL + .Play.ReturnYds >= 100) Then
                                    If .Play.Pt2Def > 0 And .Play.Good = True Then
                                        ShowComm("Long\Long", "XP", "", False, False)
                                    Else
                                        ShowComm("Long\Long", "TD", "", False, False)
                                    End If
                                ElseIf f < 50 Then
                                    ShowComm("Long\Long", "Over", Format(f, ""), False, False)
                                Else
                                    ShowComm("Long\Long", "Into", Format(100 - f, ""), False, False)
                                End If
                                .Play.SafToDef = False
                                ' longgone counts the lines called so far. From the third line on,
                                ' a scoring return can end early with Gone when fRand(10, 2) is at
                                ' most that count. SafToDef has already been reset by this point.
                                longgone += 1
                                If longgone > 2 Then
                                    If .Play.RushTD = True Or .Play.IntTD = True Or (.Play.Pt2Def > 0 And .Play.Good = True) Then
                                        If glInternet.Connected = True Then
                                            Internet_RN.IRN("Comm Return Long Gone")
                                        End If
                                        If fRand(10, 2) <= longgone Then
                                            ShowComm("Long\Long", "Gone", "", False, False)
                                            Exit For
                                        End If
                                    End If
                                End If
                            Else
                                Exit For
                            End If
                        End If
                    Next f
                    ' The tackle wrap-up runs only when the return did not score. Out of bounds
                    ' takes priority over the fumble key, and only the fumble key receives sMisc.
                    If .Play.RushTD = False And .Play.IntTD = False And (.Play.Pt2Def <= 0 Or .Play.Good = False) Then
                        If .Play.PlayOB = True Then
                            ShowComm("Punt\Return", "LongTackledOB", "", False, False)
                        Else
                            If sFumb = True Then
                                ShowComm(sLoc, "LongTackledIB", sMisc, False, False)
                            Else
                                ShowComm("Punt\Return", "LongTackledIB", "", False, False)
                            End If
                        End If
                        ' The total-gain line needs no fumble and Pt2Def exactly 0. The first Case
                        ' that matches is used, so 45 yards gives Gain50 and 70 or more gives
                        ' Gain100.
                        If sFumb = False And .Play.Pt2Def = 0 Then
                            .Play.SafToDef = True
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
                    End If
                End If
                ThrowFlagOnField()
                If cc = True Then
                    ShowComm("Analyst\Cold", "Cold", "", False, False)
                End If
                ' Touchdown commentary is skipped when the play record marks FumbleTD. TDRun
                ' follows Comm_Touchdown only when ReturnYds is positive.
                If (.Play.RushTD = True Or .Play.IntTD = True) And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleTD = False Then
                    Comm_Touchdown(-1, False)
                    If .Play.ReturnYds > 0 Then ShowComm("Punt\Return", "TDRun", sMisc, False, False)
                End If
                ' Comm_PT2 always comes after any touchdown call.
                If .Play.Pt2Def > 0 And .Play.Good = True Then
                    Comm_PT2()
                End If
            End If
        End With
    End Sub
End Module
