''' <summary>
''' Narrates a completed pass followed by a lateral: the throw line, a completion line, then a
''' lateral line banded on the yards gained after the catch. sMisc is passed to each lateral line.
''' Gains over 15 are walked ten yards at a time from the catch spot, calling each yard mark the
''' runner passes, before the tackle line. A pending flag may be called during that walk and is
''' otherwise called at the end, with NewFlagThrown keeping it to one call.
''' </summary>
Module Comm_Lateral

    Public Sub CommLateral(ByVal sMisc As String)

        'CommLateral Engine
        'Find out which type of Lateral to do
        'Logic Holder
        'Temporary Variables
        With glGame(glGlobal.RTSGame)
            Dim sRet As Integer
            Dim i As Integer
            Dim sTrimThrow As String
            Dim sTrimMid As String
            Dim sStart As String = ""

            If .Play.PassOutside Then sStart = "O"
            If .sHurry(.Poss) And Not .Play.PassOutside Then sStart = "I"

            ' With sRet set to 1, the normal completion line is played.
            sRet = 1
            ' Both keys use the two-character table, so PassLength 2 gives "ML" for the throw and
            ' for the completion.
            sTrimThrow = Trim(Mid("L MLM MSS ", 1 + ((.Play.PassLength - 1) * 2), 2))
            sTrimMid = Trim(Mid("L MLM MSS ", 1 + ((.Play.PassLength - 1) * 2), 2))

            ' With PassLength 5, PlayNumber 4 gives "ThrowSC" with no suffix and PlayNumber 5
            ' gives "ThrowSRB". The completion key keeps sTrimMid.
            If .Play.PassLength = 5 Then 'screen or rb short
                If .Play.PlayNumber = 4 Then
                    sTrimThrow = "SC"
                    sStart = ""
                ElseIf .Play.PlayNumber = 5 Then
                    sTrimThrow = "SRB"
                End If
            End If

            'Play Comm
            ShowComm("Pass\Throw", "Throw" + sTrimThrow + sStart, "", False, False)

            'Do the Play
            Select Case sRet
                Case 1 'Normal Completion
                    ShowComm("Pass\Complete-N", sTrimMid, "", False, False)
                Case 2 'QB Pass Completion
                    ShowComm("Pass\Complete-QB", sTrimMid, "", False, False)
                Case 3 'Receiver Pass Completion
                    ShowComm("Pass\Complete-Rec", sTrimMid, "", False, False)
                Case 4 'Defensive Pass Completion
                    ShowComm("Pass\Complete-Def", sTrimMid, "", False, False)
            End Select
            'Now decide on the lateral, a potential flag and generci return yards
            'Short and Medium are Short and Medium
            'Long is broken down
            If .Play.ReturnYds - .PassCatch < 0 Then
                ' The lateral gain is ReturnYds minus PassCatch: below 0 Loss, 0 to 3 Short, 4 to
                ' 7 Medium, 8 to 15 Long0815, and larger gains are walked below.
                ShowComm("Lateral\Lateral", "Loss", sMisc, False, False)
            ElseIf .Play.ReturnYds - .PassCatch >= 0 And .Play.ReturnYds - .PassCatch <= 3 Then
                ShowComm("Lateral\Lateral", "Short", sMisc, False, False)
            ElseIf .Play.ReturnYds - .PassCatch >= 4 And .Play.ReturnYds - .PassCatch <= 7 Then
                ShowComm("Lateral\Lateral", "Medium", sMisc, False, False)
            ElseIf .Play.ReturnYds - .PassCatch >= 8 And .Play.ReturnYds - .PassCatch <= 15 Then
                ShowComm("Lateral\Lateral", "Long0815", sMisc, False, False)
            Else
                ' The mark tested is i + 10, from 20 up to 100, and each step may call a pending
                ' flag on a fRand(3, 2) roll of 1. Marks at or behind the catch spot are skipped,
                ' and the first later mark that the end spot does not pass ends the walk. Example:
                ' OriginalYardLine 25, PassCatch 10 and ReturnYds 40 put the catch at 35 and the
                ' end at 65. Marks 40, 50 and 60 then give "Into" 40, "OverMidField" and "Into"
                ' 40, and mark 70 stops the walk.
                i = 10
                Do While 1
                    If fRand(3, 2) = 1 Then
                        If .Play.NewFlagWhen = 2 And .Play.NewFlagThrown = 0 Then
                            If (.AutoPlay = False) Or (.Viewing = True) Or (glSeasonOpt.GameFilm = True) Then
                                ShowComm("penalty\Flag", "Flag", "", False, False)
                                .Play.NewFlagThrown = -1
                            End If
                        End If
                    End If
                    If .Play.OriginalYardLine + .PassCatch < i + 10 Then
                        ' An end spot exactly on a mark counts as not passed and ends the walk,
                        ' except at the goal line, which is called as a touchdown.
                        If .Play.OriginalYardLine + .Play.ReturnYds > i + 10 Or (i = 90 And .Play.OriginalYardLine + .Play.ReturnYds >= 100) Then
                            If i = 40 Then
                                ShowComm("Long\Long", "OverMidField", "", False, False)
                            ElseIf i = 90 And .Play.OriginalYardLine + .Play.ReturnYds >= 100 Then
                                ShowComm("Long\Long", "TD", "", False, False)
                            ElseIf i < 40 Then
                                ' Marks below 50 are announced as they are, while marks past 50
                                ' are announced as 100 minus the mark, so mark 70 is given as 30.
                                ShowComm("Long\Long", "Into", Format(i + 10), False, False)
                            Else
                                ShowComm("Long\Long", "Into", Format(100 - (i + 10)), False, False)
                            End If
                        Else
                            Exit Do
                        End If
                    End If
                    i = i + 10
                    If Not i <= 90 Then Exit Do
                Loop
                ' The tackle line follows the walk, however it ended.
                ShowComm("Lateral\Lateral", "LongTackledIB", sMisc, False, False)
            End If
            ' A pending flag not called during the walk, or on a shorter gain, is called here
            ' under the watched-game test.
            If .Play.NewFlagWhen = 2 And .Play.NewFlagThrown = 0 Then
                If (.AutoPlay = False) Or (.Viewing = True) Or (glSeasonOpt.GameFilm = True) Then
                    ShowComm("penalty\Flag", "Flag", "", False, False)
                    .Play.NewFlagThrown = -1
                End If
            End If
        End With

    End Sub

End Module
