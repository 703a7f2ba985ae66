''' <summary>
''' Narrates a kickoff return as a run of ShowComm lines, picked from the play state of the current
''' game, glGame(glGlobal.RTSGame). CommKOReturn first decides whether fumble wording is used and
''' which fumble file applies. It then picks one line by safety, touchback or return-yardage band.
''' For returns past 40 it walks the ten-yard markers, and unless the play was a safety or touchback
''' it ends with the flag, cold-weather and touchdown lines. CommKOReturnLateral narrates a lateral
''' with its own marker walk, which widens the spot by LateralYds on both sides.
''' </summary>
Module Comm_KOReturn

    Public Sub CommKOReturn(ByVal bFumb As Boolean)

        Dim i As Integer
        Dim Temp As Boolean
        Dim bCold As Boolean
        Dim t2 As Integer
        Dim d As String
        Dim t1 As Integer
        Dim sCFrom As String = ""
        Dim i2 As Integer
        Dim b As Boolean

        With glGame(glGlobal.RTSGame)

            b = bFumb

            If glInternet.Connected Then Call IRN("Comm KO Ret Fumble")

            ' Fumble wording survives only when fRand(100) does not exceed glOptions.FumbleDes.
            ' With FumbleDes 30, a roll of 45 clears bFumb, so the file d below is not used.
            If fRand(100) > glOptions.FumbleDes And bFumb = True Then bFumb = False

            ' The -Side suffix is added only to the in-bounds 7TO15, 16TO25 and 26TO40 keys, not
            ' to their OB keys or to the other bands.
            If .Play.ReturnSide Then sCFrom = "-Side"

            d = "Kick\KOReturn-F"

            ' Set only when a line below will use the fumble file.
            If bFumb = True And .Play.SAF = False And .Play.TB = False And .Play.PlayOB = False And (.Play.ReturnYds <= 40 Or .Play.RushTD = False) Then
                .Play.NoShowFumble = True
            End If

            ' The roll is drawn against .Weather(6, 0) whether or not bFumb is set. At or under
            ' .Weather(6, 1) it sets bCold, which adds the Analyst\Cold line near the end. Above
            ' it, the fumble file becomes Kick\KOReturn-FWR, so a play gets only one of the two
            ' effects.
            If .Play.Weather_Fumble = True Then
                t2 = fRand(.Weather(6, 0))
                If t2 <= .Weather(6, 1) Then
                    bCold = True
                Else
                    d = "Kick\KOReturn-FWR"
                End If
            End If

            ' A safety or a touchback gets one line and a flag check, and then skips everything
            ' else, including the cold and touchdown lines.
            If .Play.SAF = True Then
                Call ShowComm("Kick\KOReturn", "SAF")
                Call ThrowFlagOnField()
            Else
                If .Play.TB = True Then
                    Call ShowComm("Kick\KOReturn", "TB")
                    Call ThrowFlagOnField()
                Else
                    ' Each band's out-of-bounds key ignores the fumble flag; only an in-bounds
                    ' return switches between the file d and Kick\KOReturn under the same key.
                    Select Case .Play.ReturnYds
                        Case Is < 0
                            If .Play.PlayOB = True Then
                                Call ShowComm("Kick\KOReturn", "LossOB")
                            Else
                                If bFumb Then
                                    Call ShowComm(d, "Loss")
                                Else
                                    Call ShowComm("Kick\KOReturn", "Loss")
                                End If
                            End If
                        Case Is = 0
                            If .Play.PlayOB = True Then
                                Call ShowComm("Kick\KOReturn", "0OB")
                            Else
                                If bFumb Then
                                    Call ShowComm(d, "0")
                                Else
                                    Call ShowComm("Kick\KOReturn", "0")
                                End If
                            End If
                        Case 1 To 6
                            If .Play.PlayOB = True Then
                                Call ShowComm("Kick\KOReturn", "1TO6OB")
                            Else
                                If bFumb Then
                                    Call ShowComm(d, "1TO6")
                                Else
                                    Call ShowComm("Kick\KOReturn", "1TO6")
                                End If
                            End If
                        Case 7 To 15
                            If .Play.PlayOB = True Then
                                Call ShowComm("Kick\KOReturn", "7TO15OB")
                            Else
                                If bFumb Then
                                    Call ShowComm(d, "7TO15" & sCFrom)
                                Else
                                    Call ShowComm("Kick\KOReturn", "7TO15" & sCFrom)
                                End If
                            End If
                        Case 16 To 25
                            If .Play.PlayOB Then
                                Call ShowComm("Kick\KOReturn", "16TO25OB")
                            Else
                                If bFumb Then
                                    Call ShowComm(d, "16TO25" & sCFrom)
                                Else
                                    Call ShowComm("Kick\KOReturn", "16TO25" & sCFrom)
                                End If
                            End If
                        Case 26 To 40
                            If .Play.PlayOB Then
                                Call ShowComm("Kick\KOReturn", "26TO40OB")
                            Else
                                If bFumb Then
                                    Call ShowComm(d, "26TO40" & sCFrom)
                                Else
                                    Call ShowComm("Kick\KOReturn", "26TO40" & sCFrom)
                                End If
                            End If
                        Case Else
                            Call ShowComm("Kick\KOReturn", "Long")

                            ' i2 is the end spot rounded down to a ten, and one ten further when
                            ' the units digit is under 4, so a marker is called only once the
                            ' runner is four yards past it. A spot of 72 gives 60, 78 gives 70,
                            ' and 100 gives 90.
                            i2 = .Play.RetYL + .Play.ReturnYds

                            If i2 Mod 10 < 4 Then
                                i2 = Int(i2 / 10) * 10 - 10
                            Else
                                i2 = Int(i2 / 10) * 10
                            End If

                            ' Markers at or behind RetYL are skipped, and the first marker beyond
                            ' i2 ends the walk. With RetYL 25 and ReturnYds 47, i2 is 60, so Over
                            ' 30, Over 40, OverMidField and Into 40 are called, and 70 stops the
                            ' loop. At 90 the TD line needs the real spot to reach 100; otherwise
                            ' Into 10 is called.
                            For i = 10 To 90 Step 10

                                ' Every pass of the loop gets a flag chance when fRand(3) returns
                                ' 1, including skipped markers and the pass that ends the walk.
                                If fRand(3) = 1 Then Call ThrowFlagOnField()

                                If .Play.RetYL < i Then

                                    If i2 >= i Then
                                        ' SafToDef is raised only for this one Long\Long call and
                                        ' lowered right after it.
                                        .Play.SafToDef = True
                                        If i = 50 Then
                                            Call ShowComm("Long\Long", "OverMidField")
                                        ElseIf i = 90 And .Play.RetYL + .Play.ReturnYds >= 100 Then
                                            Call ShowComm("Long\Long", "TD")
                                        ElseIf i < 50 Then
                                            Call ShowComm("Long\Long", "Over", Format(i))
                                        Else
                                            Call ShowComm("Long\Long", "Into", Format(100 - i))
                                        End If
                                        .Play.SafToDef = False
                                    Else
                                        Exit For
                                    End If

                                End If

                            Next

                            ' A scoring return gets no tackle or gain line here; its TDRun line
                            ' follows the flag check below.
                            If .Play.RushTD = False Then

                                If .Play.PlayOB Then
                                    Call ShowComm("Kick\KOReturn", "LongTackledOB")
                                Else
                                    If bFumb Then
                                        Call ShowComm(d, "LongTackledIB")
                                    Else
                                        Call ShowComm("Kick\KOReturn", "LongTackledIB")
                                    End If
                                End If

                                ' The gain line is left out when fumble wording is in use. Bands
                                ' are tested in order, so a 55-yard return picks Gain70.
                                If bFumb = False Then
                                    .Play.SafToDef = True
                                    Select Case .Play.ReturnYds
                                        Case Is < 30
                                            Call ShowComm("Long\Long", "Gain30")
                                        Case Is < 50
                                            Call ShowComm("Long\Long", "Gain50")
                                        Case Is < 70
                                            Call ShowComm("Long\Long", "Gain70")
                                        Case Else
                                            Call ShowComm("Long\Long", "Gain100")
                                    End Select
                                    .Play.SafToDef = False
                                End If

                            End If
                    End Select
                    Call ThrowFlagOnField()

                    If bCold Then Call ShowComm("Analyst\Cold", "Cold")

                    ' A return touchdown gets Comm_Touchdown and TDRun only when the current
                    ' play-by-play entry, GAPBP(.PBPNo), is not marked FumbleTD.
                    If .Play.RushTD = True And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleTD = False Then
                        Call Comm_Touchdown()
                        Call ShowComm("Kick\KOReturn", "TDRun")
                    End If

                End If

            End If

        End With

    End Sub
    ''' <summary>
    ''' sMisc is passed to each Kick\KOReturn line. ReturnYds 30 to 40 gets only Lateral26TO40; any
    ''' other value, shorter returns included, gets Long, the marker walk and LongTackledIBLateral.
    ''' </summary>
    Public Sub CommKOReturnLateral(ByVal sMisc As String)

        Dim I As Integer

        With glGame(glGlobal.RTSGame)

            Select Case .Play.ReturnYds
                Case 30 To 40
                    Call ShowComm("Kick\KOReturn", "Lateral26TO40", sMisc)
                Case Else
                    Call ShowComm("Kick\KOReturn", "Long", sMisc)
                    ' Markers are I + 10, so 20 to 100, and I = 40 is midfield. A marker is called
                    ' when it lies strictly between the spot less LateralYds and the spot plus
                    ' LateralYds, with no rounding. RetYL 20, ReturnYds 35 and LateralYds 10 give
                    ' 45 to 65, so midfield and Into 40 are called. The first marker past the near
                    ' end that the far end does not pass stops the walk.
                    ' The goal line is also called when the far end reaches it.
                    For I = 10 To 90 Step 10
                        ' As in CommKOReturn, each pass of the loop, called or not, gets a flag
                        ' chance when fRand(3) returns 1.
                        If fRand(3) = 1 Then Call ThrowFlagOnField()
                        If .Play.RetYL + .Play.ReturnYds - .Play.LateralYds < I + 10 Then
                            If .Play.RetYL + .Play.ReturnYds + .Play.LateralYds > I + 10 Or (I = 90 And .Play.RetYL + .Play.ReturnYds + .Play.LateralYds >= 100) Then
                                .Play.SafToDef = True
                                If I = 40 Then
                                    Call ShowComm("Long\Long", "OverMidField")
                                ElseIf I = 90 And .Play.RetYL + .Play.ReturnYds + .Play.LateralYds >= 100 Then
                                    Call ShowComm("Long\Long", "TD")
                                ElseIf I < 40 Then
                                    Call ShowComm("Long\Long", "Over", Format(I + 10))
                                Else
                                    Call ShowComm("Long\Long", "Into", Format(100 - (I + 10)))
                                End If
                                .Play.SafToDef = False
                            Else
                                Exit For
                            End If
                        End If
                    Next
                    Call ShowComm("Kick\KOReturn", "LongTackledIBLateral", sMisc)
            End Select

            ' Unlike CommKOReturn, no cold-weather or touchdown line is given for a lateral.
            Call ThrowFlagOnField()

        End With

    End Sub

End Module
