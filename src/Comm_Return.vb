''' <summary>
''' Chooses and shows commentary for returns and laterals on glGame(glGlobal.RTSGame) through
''' ShowComm. CommReturn follows the same steps as CommPuntReturn under the Return\Return
''' categories. CommLateralYards buckets the lateral gain stored in the play record GAPBP(PBPNo),
''' and CommReturnLateral buckets ReturnYds under Lateral\LateralInt. Each of them calls ten-yard
''' lines for long gains, sets SafToDef only around those Long\Long calls, and finishes with
''' touchdown commentary unless the play record marks FumbleTD.
''' </summary>
Module Comm_Return
    ''' <summary>
    ''' The TD variants in the middle buckets follow .Play.TD, while the closing touchdown check
    ''' reads RushTD and PassTD instead.
    ''' </summary>
    Public Sub CommLateralYards()
        With glGame(glGlobal.RTSGame)
            Dim newYL As Integer
            Select Case glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds
                Case 0
                    ShowComm("Lateral\LateralYards", "0", "", False, False)
                Case 1 To 9
                    If .Play.TD = True Then
                        ShowComm("Lateral\LateralYards", "0109TD", "", False, False)
                    Else
                        ShowComm("Lateral\LateralYards", "0109", "", False, False)
                    End If
                Case 10 To 15
                    If .Play.TD = True Then
                        ShowComm("Lateral\LateralYards", "1015TD", "", False, False)
                    Else
                        ShowComm("Lateral\LateralYards", "1015", "", False, False)
                    End If
                ' Case Else takes any value outside 0 to 15, negative values included, and it is
                ' the only branch that calls yard lines.
                Case Else
                    ShowComm("Lateral\LateralYards", "15+", "", False, False)
                    For newYL = 10 To 90 Step 10
                        If fRand(3, 2) = 1 Then
                            ThrowFlagOnField()
                        End If
                        ' Here YardLine is the end spot and YardLine - LateralYds the start. Step
                        ' newYL calls line newYL + 10 when the start is behind it and the end
                        ' strictly past it. Example: end 65 after 30 yards, start 35, gives Over
                        ' 40, midfield and Into 40, then stops at 70.
                        ' The goal line is also called when the end reaches it.
                        If (.YardLine - glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralYds) < (newYL + 10) Then
                            If .YardLine > newYL + 10 Or (newYL = 90 And .YardLine >= 100) Then
                                .Play.SafToDef = True
                                ' The line called is newYL + 10: 50 gives OverMidField, 100 gives
                                ' TD, lines below 50 give Over with that number, and lines above
                                ' 50 give Into 100 minus it. For example, newYL 60 gives Into 30.
                                If newYL = 40 Then
                                    ShowComm("Long\Long", "OverMidField", "", False, False)
                                ElseIf newYL = 90 Then
                                    ShowComm("Long\Long", "TD", "", False, False)
                                ElseIf newYL < 40 Then
                                    ShowComm("Long\Long", "Over", Format(newYL + 10, ""), False, False)
                                Else
                                    ShowComm("Long\Long", "Into", Format(100 - (newYL + 10), ""), False, False)
                                End If
                                .Play.SafToDef = False
                            Else
                                Exit For
                            End If
                        End If
                    Next
                    ' There is no out-of-bounds or fumble variant of this tackle line.
                    If .Play.TD = False Then
                        ShowComm("Lateral\LateralYards", "LongTackled", "", False, False)
                    End If
            End Select
            ' This runs after every bucket, including zero yards.
            ThrowFlagOnField()
            ' The lateral TD line is added after Comm_Touchdown, whatever the yardage.
            If (.Play.RushTD = True Or .Play.PassTD = True) And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleTD = False Then
                Comm_Touchdown(-1, False)
                ShowComm("Lateral\LateralYards", "TD", "", False, False)
            End If
        End With
    End Sub

    ''' <summary>
    ''' This has the same flow as CommPuntReturn but uses the Return categories. It has one 1 to 9
    ''' bucket where the punt version has 1 to 3 and 4 to 9, it has no -Side suffix, and sFumb is
    ''' required rather than optional.
    ''' </summary>
    Public Sub CommReturn(ByVal sMisc As String, ByVal sFumb As Boolean)
        With glGame(glGlobal.RTSGame)
            Dim longgone As Integer
            Dim newYL As Integer
            Dim tflag As Boolean = sFumb
            Dim f As Integer
            Dim cc As Boolean
            Dim i As Integer
            Internet_RN.IRN("Comm Return Fumble")
            ' This is the same gate as for punts: a value from fRand(100, 2) above
            ' glOptions.FumbleDes drops the fumble variant.
            If fRand(100, 2) > glOptions.FumbleDes And sFumb = True Then
                sFumb = False
            End If
            ' NoShowFumble is set in just the cases below that show a key from sLoc, and it is
            ' never cleared here.
            If sFumb = True And .Play.SAF = False And .Play.TB = False And .Play.PlayOB = False And (.Play.ReturnYds <= 0 Or (.Play.RushTD = False And .Play.IntTD = False And (.Play.ReturnYds < 16 Or .Play.Pt2Def <= 0 Or .Play.Good = False))) Then
                .Play.NoShowFumble = True
            End If
            Dim sLoc As String = "Return\Return-F"
            ' If i is at or below .Weather(6, 1), the category stays Return-F and cc is set for
            ' the later Analyst\Cold line. Otherwise the category becomes Return-FWR.
            If .Play.Weather_Fumble = True Then
                i = fRand(.Weather(6, 0), 2)
                If i <= .Weather(6, 1) Then
                    cc = True
                Else
                    sLoc = "Return\Return-FWR"
                End If
            End If
            ' A safety or touchback shows one line and skips the flag, touchdown and Comm_PT2
            ' steps.
            If .Play.SAF = True Then
                ShowComm("Return\Return", "SAF", sMisc, False, False)
            ElseIf .Play.TB = True Then
                ShowComm("Return\Return", "TB", sMisc, False, False)
            Else
                If .Play.ReturnYds < 0 Then
                    If .Play.PlayOB = True Then
                        ShowComm("Return\Return", "LossOB", sMisc, False, False)
                    Else
                        If sFumb = True Then
                            ShowComm(sLoc, "Loss", sMisc, False, False)
                        Else
                            ShowComm("Return\Return", "Loss", sMisc, False, False)
                        End If
                    End If
                ElseIf .Play.ReturnYds = 0 Then
                    If .Play.PlayOB = True Then
                        ShowComm("Return\Return", "Ret0OB", sMisc, False, False)
                    Else
                        If sFumb = True Then
                            ShowComm(sLoc, "Ret0", sMisc, False, False)
                        Else
                            ShowComm("Return\Return", "Ret0", sMisc, False, False)
                        End If
                    End If
                ' For 1 to 15 yards, a touchdown takes priority over out of bounds, which takes
                ' priority over the fumble or plain key.
                ElseIf .Play.ReturnYds >= 1 And .Play.ReturnYds <= 9 Then
                    If .Play.RushTD = True Or .Play.IntTD = True Then
                        ShowComm("Return\Return", "Ret19TD", sMisc, False, False)
                    Else
                        If .Play.PlayOB = True Then
                            ShowComm("Return\Return", "Ret19OB", sMisc, False, False)
                        Else
                            If sFumb = True Then
                                ShowComm(sLoc, "Ret19", sMisc, False, False)
                            Else
                                ShowComm("Return\Return", "Ret19", sMisc, False, False)
                            End If
                        End If
                    End If
                ElseIf .Play.ReturnYds >= 10 And .Play.ReturnYds <= 15 Then
                    If .Play.RushTD = True Or .Play.IntTD = True Then
                        ShowComm("Return\Return", "Ret1015TD", sMisc, False, False)
                    Else
                        If .Play.PlayOB = True Then
                            ShowComm("Return\Return", "Ret1015OB", sMisc, False, False)
                        Else
                            If sFumb = True Then
                                ShowComm(sLoc, "Ret1015", sMisc, False, False)
                            Else
                                ShowComm("Return\Return", "Ret1015", sMisc, False, False)
                            End If
                        End If
                    End If
                ElseIf .Play.ReturnYds >= 16 Then
                    ShowComm("Return\Return", "Ret16+", sMisc, False, False)
                    ' The end spot is rounded down to a ten-yard line, then moved back one more
                    ' line when it is under 4 yards past it. Example: 35 plus 36 is 71, so newYL
                    ' is 60; 35 plus 40 is 75, so newYL is 70.
                    newYL = .Play.RetYL + .Play.ReturnYds
                    If (newYL Mod 10) < 4 Then
                        newYL = Int(newYL / 10) * 10 - 10
                    Else
                        newYL = Int(newYL / 10) * 10
                    End If
                    ' Trace from RetYL 35 to newYL 60: 10 to 30 are skipped, 40 gives Over 40, 50
                    ' gives OverMidField, 60 gives Into 40, and 70 exits.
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
                                ' SafToDef stays True through the possible Gone line here. That is
                                ' why it is cleared both before Exit For and after each called
                                ' line.
                                longgone = longgone + 1
                                ' From the third called line on, a scoring return can end with
                                ' Gone when fRand(10, 2) is at most longgone, which grows by one
                                ' for each line.
                                If longgone > 2 Then
                                    If .Play.RushTD = True Or .Play.IntTD = True Or (.Play.Pt2Def > 0 And .Play.Good = True) Then
                                        If glInternet.Connected = True Then
                                            Internet_RN.IRN("Comm Return Long Gone")
                                        End If
                                        If fRand(10, 2) <= longgone Then
                                            ShowComm("Long\Long", "Gone", "", False, False)
                                            .Play.SafToDef = False
                                            Exit For
                                        End If
                                    End If
                                End If
                                .Play.SafToDef = False
                            Else
                                Exit For
                            End If
                        End If
                    Next f
                    ' The wrap-up runs only for a return that did not score. Out of bounds takes
                    ' priority over the fumble key, and only the fumble key receives sMisc.
                    If .Play.RushTD = False And .Play.IntTD = False And (.Play.Pt2Def <= 0 Or .Play.Good = False) Then
                        If .Play.PlayOB = True Then
                            ShowComm("Return\Return", "LongTackledOB", "", False, False)
                        Else
                            If sFumb = True Then
                                ShowComm(sLoc, "LongTackledIB", sMisc, False, False)
                            Else
                                ShowComm("Return\Return", "LongTackledIB", "", False, False)
                            End If
                        End If
                        ' The first Case that matches is used: under 30, under 50, under 70, then
                        ' Gain100. This needs no fumble and Pt2Def exactly 0.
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
                ' A touchdown on a non-positive return gets Comm_Touchdown without TDRun, and
                ' nothing is shown when the play record marks FumbleTD.
                If (.Play.RushTD = True Or .Play.IntTD = True) And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleTD = False Then
                    Comm_Touchdown(-1, False)
                    If .Play.ReturnYds > 0 Then
                        ShowComm("Return\Return", "TDRun", sMisc, False, False)
                    End If
                End If
                ' This always comes after the touchdown call.
                If .Play.Pt2Def > 0 And .Play.Good = True Then
                    Comm_PT2()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' The yardage buckets are Loss below 0, Short for 0 to 9, Medium for 10 to 15, and Long0815
    ''' above that, and each receives sMisc1.
    ''' </summary>
    Public Sub CommReturnLateral(ByVal sMisc As String, ByVal sMisc1 As String)
        With glGame(glGlobal.RTSGame)
            Dim lYards As Integer
            lYards = .Play.ReturnYds
            If lYards < 0 Then
                ShowComm("Lateral\LateralInt", "Loss", sMisc1, False, False)
            ElseIf lYards >= 0 And lYards <= 9 Then
                ShowComm("Lateral\LateralInt", "Short", sMisc1, False, False)
            ElseIf lYards >= 10 And lYards <= 15 Then
                ShowComm("Lateral\LateralInt", "Medium", sMisc1, False, False)
            Else
                ShowComm("Lateral\LateralInt", "Long0815", sMisc1, False, False)
                Dim newYL As Integer
                For newYL = 10 To 90 Step 10
                    If fRand(3, 2) = 1 Then
                        ' The flag is checked inline here. penalty\Flag is shown only when
                        ' NewFlagWhen is 2 and NewFlagThrown is 0, and only when AutoPlay is off,
                        ' Viewing is on or GameFilm is set. Setting NewFlagThrown to -1 allows at
                        ' most one flag per play.
                        If .Play.NewFlagWhen = 2 And .Play.NewFlagThrown = 0 And (.AutoPlay = False Or .Viewing = True Or glSeasonOpt.GameFilm = True) Then
                            ShowComm("penalty\Flag", "Flag", "", False, False)
                            .Play.NewFlagThrown = -1
                        End If
                    End If
                    ' The start is YardLine - ReturnYds, and the end is RetYL + ReturnYds, which
                    ' must be strictly past the line. So the TD call at newYL 90 needs an end
                    ' above 100. Example: YardLine 50, RetYL 30 and 25 yards give a start of 25
                    ' and an end of 55, which calls Over 30, Over 40 and OverMidField and then
                    ' stops at 60.
                    If (.YardLine - .Play.ReturnYds) < (newYL + 10) Then
                        If (.Play.RetYL + .Play.ReturnYds) > (newYL + 10) Then
                            .Play.SafToDef = True
                            If newYL = 40 Then
                                ShowComm("Long\Long", "OverMidField", "", False, False)
                            ElseIf newYL = 90 Then
                                ShowComm("Long\Long", "TD", "", False, False)
                            ElseIf newYL < 40 Then
                                ShowComm("Long\Long", "Over", Format(newYL + 10, ""), False, False)
                            Else
                                ShowComm("Long\Long", "Into", Format(100 - (newYL + 10), ""), False, False)
                            End If
                            .Play.SafToDef = False
                        Else
                            Exit For
                        End If
                    End If
                Next
                ' The tackle line depends only on RushTD.
                If .Play.RushTD = False Then
                    ShowComm("Lateral\LateralInt", "LongTackledIB", sMisc1, False, False)
                End If
            End If
            ' This repeats the inline flag check so that short and medium returns can draw the
            ' flag too. The NewFlagThrown guard stops a second flag.
            If .Play.NewFlagWhen = 2 And .Play.NewFlagThrown = 0 And (.AutoPlay = False Or .Viewing = True Or glSeasonOpt.GameFilm = True) Then
                ShowComm("penalty\Flag", "Flag", "", False, False)
                .Play.NewFlagThrown = -1
            End If
            ' Touchdown commentary depends on RushTD alone, and TDRun follows whatever the
            ' yardage.
            If .Play.RushTD = True And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleTD = False Then
                Comm_Touchdown(-1, False)
                ShowComm("Return\Return", "TDRun", sMisc1, False, False)
            End If
        End With
    End Sub


End Module
