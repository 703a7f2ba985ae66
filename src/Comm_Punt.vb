''' <summary>
''' Narrates punts and fake punts from the current game's play state. CommFakePunt rolls for fumble
''' wording and weather, gives one line by yardage band, hands runs past 20 yards to LongGainV4, and
''' ends with the flag, cold and touchdown lines. GetPuntOff picks the snap line from
''' .Play.PuntReturn. CommPunt gives one description of the punt from its length, field position,
''' touchback and wind or wet weather. It then adds the penalty flag, an ending line (out of bounds,
''' dead, touchback or roll) and, for deep punts, Inside5.
''' </summary>
Module Comm_Punt
    Public Sub CommFakePunt(ByVal sFumb As Boolean)
        Dim sCT As Integer
        Dim b As Boolean
        Dim bDef As Boolean
        Dim tFumb As Boolean
        Dim sFile As String
        Dim sBlock As Boolean
        Dim iRoll As Integer

        With glGame(glGlobal.RTSGame)

            tFumb = sFumb
            sFile = "Punt\FakePunt-F"

            ' A roll at or under .Weather(6, 1) sets sBlock, which only adds the Analyst\Cold line
            ' after the flag check. A higher roll switches the fumble file to Punt\FakePunt-FWR.
            If .Play.Weather_Fumble = True Then
                iRoll = fRand(.Weather(6, 0))
                If iRoll <= .Weather(6, 1) Then
                    sBlock = True
                Else
                    sFile = "Punt\FakePunt-FWR"
                End If
            End If

            If glInternet.Connected Then Call IRN("Comm Fake Punt Fumble")

            ' When fRand(100) is above glOptions.FumbleDes, sFumb is cleared and no line below
            ' uses sFile.
            If fRand(100) > glOptions.FumbleDes And sFumb = True Then sFumb = False

            If .Play.HoldingPen = True Then ThrowFlagOnField()

            ' Raised only when the fumble wording survived the roll above and one of the lines
            ' below will use the fumble file; safety, Stuff, touchdown, out-of-bounds and a good
            ' long try leave the fumble to CommFumble.
            If sFumb = True And Not .Play.PlayOB And Not (.Play.ReturnYds < 0 And .Play.SAF) And Not (.Play.ReturnYds = 0 And .Play.Stuff) And Not (.Play.ReturnYds > 0 And .Play.RushTD) And Not (.Play.ReturnYds > 20 And .Play.Good) Then .Play.NoShowFumble = True

            sCT = .ToGo

            ' The bands are: under -3 a big loss, -3 to -1 a loss, 0 no gain, 1 to 3 small, 4 to 8
            ' medium, and 9 or more long. Each band tests its special outcome (safety, Stuff or
            ' touchdown) first, then out of bounds, and only an in-bounds play can use sFile.
            Select Case .Play.ReturnYds
                Case Is < -3
                    If .Play.SAF Then
                        Call ShowComm("Punt\FakePunt", "Safety")
                    ElseIf .Play.PlayOB Then
                        Call ShowComm("Punt\FakePunt", "BigLoss-OB")
                    Else
                        If sFumb Then
                            Call ShowComm(sFile, "BigLoss-IB")
                        Else
                            Call ShowComm("Punt\FakePunt", "BigLoss-IB")
                        End If
                    End If
                Case Is < 0
                    If .Play.SAF Then
                        Call ShowComm("Punt\FakePunt", "Safety")
                    ElseIf .Play.PlayOB Then
                        Call ShowComm("Punt\FakePunt", "Loss-OB")
                    Else
                        If sFumb Then
                            Call ShowComm(sFile, "Loss-IB")
                        Else
                            Call ShowComm("Punt\FakePunt", "Loss-IB")
                        End If
                    End If
                Case Is = 0
                    If .Play.Stuff Then
                        Call ShowComm("Punt\FakePunt", "Stuff")
                    ElseIf .Play.PlayOB Then
                        Call ShowComm("Punt\FakePunt", "NoGain-OB")
                    Else
                        If sFumb Then
                            Call ShowComm(sFile, "NoGain-IB")
                        Else
                            Call ShowComm("Punt\FakePunt", "NoGain-IB")
                        End If
                    End If
                Case 1 To 3
                    If .Play.RushTD Then
                        Call ShowComm("Punt\FakePunt", "Small-TD")
                    ElseIf .Play.PlayOB Then
                        Call ShowComm("Punt\FakePunt", "Small-OB")
                    Else
                        If sFumb Then
                            Call ShowComm(sFile, "Small-IB")
                        Else
                            Call ShowComm("Punt\FakePunt", "Small-IB")
                        End If
                    End If
                Case 4 To 8
                    If .Play.RushTD Then
                        Call ShowComm("Punt\FakePunt", "Medium-TD")
                    ElseIf .Play.PlayOB Then
                        Call ShowComm("Punt\FakePunt", "Medium-OB")
                    Else
                        If sFumb Then
                            Call ShowComm(sFile, "Medium-IB")
                        Else
                            Call ShowComm("Punt\FakePunt", "Medium-IB")
                        End If
                    End If
                Case Else
                    ' Long is shown before either long branch, so a 9 to 20 yard run gets two
                    ' lines.
                    Call ShowComm("Punt\FakePunt", "Long")
                    Select Case .Play.ReturnYds
                        Case 9 To 20
                            If .Play.RushTD Then
                                Call ShowComm("Punt\FakePunt", "Long920-TD")
                            ElseIf .Play.PlayOB Then
                                If bDef Then
                                    Call ShowComm("Punt\FakePunt", "LongRunDef2-OB")
                                Else
                                    Call ShowComm("Punt\FakePunt", "Long920-OB")
                                End If
                            Else
                                If sFumb Then
                                    Call ShowComm(sFile, "Long920-IB")
                                Else
                                    Call ShowComm("Punt\FakePunt", "Long920-IB")
                                End If
                            End If
                        Case Else
                            ' Past 20 yards, LongGainV4 walks the markers from OriginalYardLine
                            ' and gives the tackle and gain lines under Punt\FakePunt. It picks
                            ' its -F or -FWR file from its own weather roll.
                            Call LongGainV4("Punt\FakePunt", bDef, sFumb)
                    End Select
            End Select

            Call ThrowFlagOnField()

            If sBlock Then
                Call ShowComm("Analyst\Cold", "Cold")
            End If

            If .Play.RushTD = True And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleTD = False Then
                Call Comm_Touchdown()
                Call ShowComm("Punt\FakePunt", "TDRun")
            End If

        End With

    End Sub
    Public Sub GetPuntOff()
        Select Case glGame(glGlobal.RTSGame).Play.PuntReturn
            Case 2
                Call ShowComm("Punt\Punt", "PuntOff-Rush")
            Case 1, 3
                Call ShowComm("Punt\Punt", "PuntOff-NoRush")
            Case Else
                Call ShowComm("Punt\Punt", "PuntOff")
        End Select
    End Sub
    ''' <summary>
    ''' PuntLength less sRoll chooses the length band, and sRoll alone picks the roll line when
    ''' PuntReturn is 4.
    ''' </summary>
    Public Sub CommPunt(Optional ByVal sRoll As Integer = 0)
        Dim sLength As Integer
        Dim bPuntOB As Boolean
        Dim bWnE As Boolean
        Dim b As Boolean
        Dim bDef As Boolean 'Unused
        Dim bSAF As Boolean ' Unused

        With glGame(glGlobal.RTSGame)


            ' Play code 22 gets only the KickerPunt line in place of the description, but the flag
            ' check and ending lines after this block still run.
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 22 Then
                Call ShowComm("UP\KickerPunt", "KickerPunt")
            Else

                ' This branch is for a punt out of bounds from beyond the 50, with length plus
                ' start over 80 (e.g. 55 + 30 = 85). One time in three it gives the corner-and-out
                ' pair, otherwise the high-and-dead pair, then flags and returns before the ending
                ' lines below.
                If .Play.TB = False And .Play.PuntOB = True And .Play.PuntLength + .Play.OriginalYardLine > 80 And .Play.OriginalYardLine > 50 Then

                    If glInternet.Connected Then Call IRN("Comm Punt")

                    If fRand(3) = 1 Then

                        Call ShowComm("Punt\Punt", "PuntCorner", Format(.Play.PuntLength))
                        Call ShowComm("Punt\Punt", "PuntOB", Format(.Play.PuntLength))

                    Else

                        Call ShowComm("Punt\Punt", "PuntHigh", Format(.Play.PuntLength))
                        Call ShowComm("Punt\Punt", "PuntDead", Format(.Play.PuntLength))

                    End If

                    ' The flag line is shown only if not already shown, and only when AutoPlay is
                    ' off or Viewing or GameFilm is on; NewFlagThrown -1 marks it as shown.
                    If .Play.NewFlagWhen = 2 And .Play.NewFlagThrown = 0 Then
                        If .AutoPlay = False Or .Viewing = True Or glSeasonOpt.GameFilm = True Then
                            Call ShowComm("penalty\Flag", "Flag")
                            .Play.NewFlagThrown = -1
                        End If
                    End If

                    Exit Sub

                End If

                If .Play.TB = True And .Play.OriginalYardLine > 59 And b = False Then

                    Call ShowComm("Punt\Punt", "PuntHigh", Format(.Play.PuntLength))
                    Call ShowComm("Punt\Punt", "OverCooked", Format(.Play.PuntLength))

                    If .Play.NewFlagWhen = 2 And .Play.NewFlagThrown = 0 Then
                        If .AutoPlay = False Or .Viewing = True Or glSeasonOpt.GameFilm = True Then
                            Call ShowComm("penalty\Flag", "Flag")
                            .Play.NewFlagThrown = -1
                        End If
                    End If

                    Exit Sub

                End If

                ' A punt reaching the 90 from the 50 or beyond (e.g. 50 + 42 = 92) gets a corner
                ' or high line. b then skips the length and weather lines, but the flag and ending
                ' lines still run.
                If b = False And .Play.PuntLength + .Play.OriginalYardLine >= 90 And .Play.OriginalYardLine >= 50 Then
                    If glInternet.Connected Then Call IRN("Comm Punt")
                    If fRand(3) = 1 Then
                        Call ShowComm("Punt\Punt", "PuntCorner", Format(.Play.PuntLength))
                    Else
                        Call ShowComm("Punt\Punt", "PuntHigh", Format(.Play.PuntLength))
                    End If
                    b = True
                End If

                If b = False Then

                    ' .Play.KickAdj is read after KickAdj(8) is called, and weather lines are used
                    ' only when element 0 exceeds 5 in size. Element 3 larger in size than element
                    ' 2 picks Wet; otherwise a positive element 2 picks With and a negative one
                    ' picks Into. Element 2 at 0 gives no weather line.
                    Call KickAdj(8)

                    If Math.Abs(.Play.KickAdj(0)) > 5 Then

                        If Math.Abs(.Play.KickAdj(3)) > Math.Abs(.Play.KickAdj(2)) Then

                            bWnE = True

                            ' For example, a 45-yard punt with sRoll 7 gives 38 and the 3650 line;
                            ' the With, Into and plain lines use the same bands.
                            Select Case .Play.PuntLength - sRoll
                                Case 1 To 10
                                    Call ShowComm("Punt\Weather", "WetPunt0110")
                                Case 11 To 20
                                    Call ShowComm("Punt\Weather", "WetPunt1120")
                                Case 21 To 35
                                    Call ShowComm("Punt\Weather", "WetPunt2135")
                                Case 36 To 50
                                    Call ShowComm("Punt\Weather", "WetPunt3650")
                                Case 51 To 60
                                    Call ShowComm("Punt\Weather", "WetPunt5160")
                                Case Else
                                    Call ShowComm("Punt\Weather", "WetPunt61+")
                            End Select

                        ElseIf .Play.KickAdj(2) > 0 Then

                            bWnE = True

                            Select Case .Play.PuntLength - sRoll
                                Case 1 To 10
                                    Call ShowComm("Punt\Weather", "WithPunt0110")
                                Case 11 To 20
                                    Call ShowComm("Punt\Weather", "WithPunt1120")
                                Case 21 To 35
                                    Call ShowComm("Punt\Weather", "WithPunt2135")
                                Case 36 To 50
                                    Call ShowComm("Punt\Weather", "WithPunt3650")
                                Case 51 To 60
                                    Call ShowComm("Punt\Weather", "WithPunt5160")
                                Case Else
                                    Call ShowComm("Punt\Weather", "WithPunt61+")
                            End Select
                        ElseIf .Play.KickAdj(2) < 0 Then
                            bWnE = True
                            Select Case .Play.PuntLength - sRoll
                                Case 1 To 10
                                    Call ShowComm("Punt\Weather", "IntoPunt0110")
                                Case 11 To 20
                                    Call ShowComm("Punt\Weather", "IntoPunt1120")
                                Case 21 To 35
                                    Call ShowComm("Punt\Weather", "IntoPunt2135")
                                Case 36 To 50
                                    Call ShowComm("Punt\Weather", "IntoPunt3650")
                                Case 51 To 60
                                    Call ShowComm("Punt\Weather", "IntoPunt5160")
                                Case Else
                                    Call ShowComm("Punt\Weather", "IntoPunt61+")
                            End Select
                        End If

                    End If

                    If bWnE = False Then

                        Select Case .Play.PuntLength - sRoll
                            Case 1 To 10
                                Call ShowComm("Punt\Punt", "Punt0110")
                            Case 11 To 20
                                Call ShowComm("Punt\Punt", "Punt1120")
                            Case 21 To 35
                                Call ShowComm("Punt\Punt", "Punt2135")
                            Case 36 To 50
                                Call ShowComm("Punt\Punt", "Punt3650")
                            Case 51 To 60
                                Call ShowComm("Punt\Punt", "Punt5160")
                            Case Else
                                Call ShowComm("Punt\Punt", "Punt61+")
                        End Select

                    End If

                End If

            End If



            ' Every path reaches this check except the two early returns above, which run their
            ' own copy.
            If .Play.NewFlagWhen = 2 And .Play.NewFlagThrown = 0 Then
                If .AutoPlay = False Or .Viewing = True Or glSeasonOpt.GameFilm = True Then
                    Call ShowComm("penalty\Flag", "Flag")
                    .Play.NewFlagThrown = -1
                End If
            End If

            If .Play.PuntOB = True And .Play.TB = False Then

                If glInternet.Connected Then Call IRN("Comm Punt Dead/OB")

                If fRand(3) = 1 Then
                    Call ShowComm("Punt\Punt", "PuntOB", Format(.Play.PuntLength))
                Else
                    Call ShowComm("Punt\Punt", "PuntDead", Format(.Play.PuntLength))
                End If

            ' PuntTB needs length plus start over 105: from the 40, 70 yards gives 110 and PuntTB,
            ' while 62 gives 102 and PuntDownTB.
            ElseIf .Play.TB = True Then
                If .Play.PuntLength + .Play.OriginalYardLine > 105 Then
                    Call ShowComm("Punt\Punt", "PuntTB", Format(.Play.PuntLength))
                Else
                    Call ShowComm("Punt\Punt", "PuntDownTB", Format(.Play.PuntLength))
                End If
            ' The roll line bands sRoll as negative, 0 to 4, 5 to 9 or 10 and over, and the Punt
            ' Length line always follows it.
            ElseIf .Play.PuntReturn = 4 Then
                If sRoll < 0 Then
                    Call ShowComm("Punt\Punt", "RollNegative")
                ElseIf sRoll < 5 Then
                    Call ShowComm("Punt\Punt", "Roll0to4")
                ElseIf sRoll < 10 Then
                    Call ShowComm("Punt\Punt", "Roll5to10")
                Else
                    Call ShowComm("Punt\Punt", "Roll10+")
                End If
                Call ShowComm("Punt\Punt", "Punt Length", Format(.Play.PuntLength))
            End If

            ' Inside5 is added after any ending line for a non-touchback punt whose length plus
            ' start passes 89, such as 30 + 62 = 92.
            If .Play.PuntLength + .Play.OriginalYardLine > 89 And .Play.TB = False Then
                Call ShowComm("Punt\Punt", "Inside5")
            End If

        End With

    End Sub

End Module
