''' <summary>
''' Narrates a pooch punt from the play record, using the landing spot (PuntLength plus
''' OriginalYardLine). Two early checks end the narration with their own lines and a flag check: an
''' out-of-bounds kick landing past 80 from beyond midfield, and a touchback from beyond the 59. A
''' landing past 90 from beyond midfield plays only the high-punt line. Otherwise KickAdj(8) fills
''' Play.KickAdj, whose entries pick a wet, with, into or plain distance line, banded on PuntLength
''' minus sRoll. The finish calls ThrowFlagOnField, describes the out-of-bounds, touchback or
''' rolling end, and may add an inside-5 note.
''' </summary>
Module Comm_Punt_Pooch
    ''' <summary>
    ''' Punt Execution
    ''' Comm Type 02
    ''' </summary>
    ''' <param name="sRoll"></param>
    ''' <remarks></remarks>
    Public Sub CommPoochPunt(Optional ByVal sRoll As Integer = 0)
        ' bNotEnough starts False and is set only by the deep-landing check, where it suppresses
        ' the distance lines.
        Dim bNotEnough As Boolean
        Dim bWet As Boolean
        'Command List
        'Punt\Flag
        'Punt\Fumble
        'Punt\Penalty
        'Punt\Injury
        'Punt\Kicker Ejection
        'Punt\No Punt

        'Combination List
        'Punt\Punt

        '1 Normal Punt
        '2 Injury Punt
        '3 Kicker Ejection
        '4 Penalty Flag Punt
        '5 Fumble on Kick
        '6 No Punt
        '7 Trick Play(Comm_KickerFake, Comm_KickerRun, Comm_Over)

        With glGame(glGlobal.RTSGame)
            ' Example: from OriginalYardLine 55, a 30-yard punt lands at 85, past 80, so an
            ' out-of-bounds non-touchback plays PuntHigh and PuntDead and returns.
            If (((.Play.TB = False) And (.Play.PuntOB = True) And ((.Play.PuntLength + .Play.OriginalYardLine) > 80) And (.Play.OriginalYardLine > 50))) Then 'Good punt but no chase!
                If glInternet.Connected = True Then Internet_RN.IRN("Comm Punt")
                ShowComm("Punt\PoochPunt", "PuntHigh", Format(.Play.PuntLength), False, False)
                ShowComm("Punt\PoochPunt", "PuntDead", Format(.Play.PuntLength), False, False)
                ThrowFlagOnField()
                Exit Sub
            End If
            ' Touchbacks from beyond the 59 play OverCooked and return; bNotEnough is still False
            ' at this point.
            If (.Play.TB = True) And (.Play.OriginalYardLine > 59) And (bNotEnough = False) Then
                ShowComm("Punt\PoochPunt", "PuntHigh", Format(.Play.PuntLength), False, False)
                ShowComm("Punt\PoochPunt", "OverCooked", Format(.Play.PuntLength), False, False)
                ThrowFlagOnField()
                Exit Sub
            End If
            ' A landing past 90 from beyond midfield plays only PuntHigh here and skips the
            ' distance lines, going on to the finish.
            If (bNotEnough = False) And ((.Play.PuntLength + .Play.OriginalYardLine) > 90) And (.Play.OriginalYardLine > 50) Then
                Internet_RN.IRN("Comm Punt")
                ShowComm("Punt\PoochPunt", "PuntHigh", Format(.Play.PuntLength), False, False)
                bNotEnough = True
            End If
            If bNotEnough = False Then
                ' KickAdj(8) is called before Play.KickAdj is read. An entry 0 beyond 5 in either
                ' direction selects a weather line. If entry 3 is larger in size than entry 2, the
                ' wet line plays; otherwise the sign of entry 2 picks With or Into. An entry 2 of
                ' exactly 0 leaves bWet False, so the plain line is used.
                KickAdj(8)
                If (Math.Abs(.Play.KickAdj(0)) > 5) Then
                    If (Math.Abs(.Play.KickAdj(3)) > Math.Abs(.Play.KickAdj(2))) Then
                        bWet = True
                        ' Bands use PuntLength minus sRoll; for example, 45 and 7 give 38, which
                        ' is the 36 to 50 line. Results of 0 or below fall into Case Else along
                        ' with those above 60.
                        Select Case .Play.PuntLength - sRoll
                            Case 1 To 10
                                ShowComm("Punt\PoochPunt", "WetPunt0110", "", False, False)
                            Case 11 To 20
                                ShowComm("Punt\PoochPunt", "WetPunt1120", "", False, False)
                            Case 21 To 35
                                ShowComm("Punt\PoochPunt", "WetPunt2135", "", False, False)
                            Case 36 To 50
                                ShowComm("Punt\PoochPunt", "WetPunt3650", "", False, False)
                            Case 51 To 60
                                ShowComm("Punt\PoochPunt", "WetPunt5160", "", False, False)
                            Case Else
                                ShowComm("Punt\PoochPunt", "WetPunt61+", "", False, False)
                        End Select
                    Else
                        If .Play.KickAdj(2) > 0 Then
                            bWet = True
                            Select Case .Play.PuntLength - sRoll
                                Case 1 To 10
                                    ShowComm("Punt\PoochPunt", "WithPunt0110", "", False, False)
                                Case 11 To 20
                                    ShowComm("Punt\PoochPunt", "WithPunt1120", "", False, False)
                                Case 21 To 35
                                    ShowComm("Punt\PoochPunt", "WithPunt2135", "", False, False)
                                Case 36 To 50
                                    ShowComm("Punt\PoochPunt", "WithPunt3650", "", False, False)
                                Case 51 To 60
                                    ShowComm("Punt\PoochPunt", "WithPunt5160", "", False, False)
                                Case Else
                                    ShowComm("Punt\PoochPunt", "WithPunt61+", "", False, False)
                            End Select
                        ElseIf .Play.KickAdj(2) < 0 Then
                            bWet = True
                            Select Case .Play.PuntLength - sRoll
                                Case 1 To 10
                                    ShowComm("Punt\PoochPunt", "IntoPunt0110", "", False, False)
                                Case 11 To 20
                                    ShowComm("Punt\PoochPunt", "IntoPunt1120", "", False, False)
                                Case 21 To 35
                                    ShowComm("Punt\PoochPunt", "IntoPunt2135", "", False, False)
                                Case 36 To 50
                                    ShowComm("Punt\PoochPunt", "IntoPunt3650", "", False, False)
                                Case 51 To 60
                                    ShowComm("Punt\PoochPunt", "IntoPunt5160", "", False, False)
                                Case Else
                                    ShowComm("Punt\PoochPunt", "IntoPunt61+", "", False, False)
                            End Select
                        End If
                    End If
                End If
                ' Each weather line sets bWet, so at most one distance line plays.
                If bWet = False Then
                    Select Case .Play.PuntLength - sRoll
                        Case 1 To 10
                            ShowComm("Punt\PoochPunt", "Punt0110", "", False, False)
                        Case 11 To 20
                            ShowComm("Punt\PoochPunt", "Punt1120", "", False, False)
                        Case 21 To 35
                            ShowComm("Punt\PoochPunt", "Punt2135", "", False, False)
                        Case 36 To 50
                            ShowComm("Punt\PoochPunt", "Punt3650", "", False, False)
                        Case 51 To 60
                            ShowComm("Punt\PoochPunt", "Punt5160", "", False, False)
                        Case Else
                            ShowComm("Punt\PoochPunt", "Punt61+", "", False, False)
                    End Select
                End If
            End If
            'Starters
            'Check for Flag
            ThrowFlagOnField()
            'Natural End of the Defensive Play
            'Wrap it up on what Happened
            'Make the Kick
            If (.Play.PuntOB = True) And (.Play.TB = False) Then
                ' Out of bounds without a touchback takes precedence over the touchback and roll
                ' lines.
                If glInternet.Connected = True Then Internet_RN.IRN("Comm Punt Dead/OB")
                ShowComm("Punt\PoochPunt", "PuntOB", Format(.Play.PuntLength), False, False)
            ElseIf .Play.TB = True Then
                ' A touchback landing past 105 plays PuntTB, and any other touchback plays
                ' PuntDownTB.
                If (.Play.PuntLength + .Play.OriginalYardLine) > 105 Then 'Touchback
                    ShowComm("Punt\PoochPunt", "PuntTB", Format(.Play.PuntLength), False, False)
                Else
                    ShowComm("Punt\PoochPunt", "PuntDownTB", Format(.Play.PuntLength), False, False)
                End If
            Else
                'Starters
                'Did the Punt Bounce?
                'Bounce around if necessary
                If sRoll < 0 Then
                    ' The roll bands are below 0, 0 to 4, 5 to 9, 10 to 15, 16 to 35, and 36 and
                    ' over; for example, sRoll 9 plays Roll5to10.
                    ShowComm("Punt\PoochPunt", "RollNegative", "", False, False)
                ElseIf sRoll < 5 Then
                    ShowComm("Punt\PoochPunt", "Roll0to4", "", False, False)
                ElseIf sRoll < 10 Then
                    ShowComm("Punt\PoochPunt", "Roll5to10", "", False, False)
                ElseIf sRoll < 16 Then
                    ShowComm("Punt\PoochPunt", "Roll1015", "", False, False)
                ElseIf sRoll < 36 Then
                    ShowComm("Punt\PoochPunt", "Roll1635", "", False, False)
                Else
                    ShowComm("Punt\PoochPunt", "Roll35+", "", False, False)
                End If
                ' The length line follows every roll line and carries PuntLength.
                ShowComm("Punt\PoochPunt", "Punt Length", Format(.Play.PuntLength), False, False)
            End If
            ' Any non-touchback landing past 95 adds Inside5, including an out-of-bounds one.
            If (((.Play.PuntLength + .Play.OriginalYardLine) > 95) And (.Play.TB = False)) Then
                ShowComm("Punt\PoochPunt", "Inside5", "", False, False)
            End If
        End With
    End Sub

End Module
