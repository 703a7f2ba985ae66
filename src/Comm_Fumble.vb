Module Comm_Fumble
    ''' <summary>
    ''' Voices the loose ball and its recovery once FumbleIt has settled them. The ball-out line is
    ''' skipped when the play's own fumble lines already gave it (NoShowFumble), as in
    ''' CommDummyFumbleIt. A ball out of bounds (FumblePlayerRec -1) has no recoverer to name;
    ''' otherwise the Scramble line names the side now holding the ball. sYds is the recoverer's
    ''' advance: from 1 yard on it is voiced in bands, with a yard-line call for every ten passed
    ''' from .Play.FumbYL, the spot of the recovery.
    ''' </summary>
    Public Sub CommFumble(ByVal sYds As Integer)
        Dim f As Integer
        With glGame(glGlobal.RTSGame)
            If Not .Play.NoShowFumble Then
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralInt > 0 Or glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralWR > 0 Or glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralKOR > 0 Then
                    ShowComm("Fumble\Fumble", "FumbleLAT", "", False, False)
                Else
                    ShowComm("Fumble\Fumble", "Fumble", "", False, False)
                End If
            End If
            ThrowFlagOnField()

            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = -1 Then
                ShowComm("Fumble\Fumble", "FumbleOB", "", False, False)
                Exit Sub
            End If
            If .Teams(.Poss).NickAll Then
                ShowComm("Fumble\Fumble", "Scramble", Trim(glTeamDB(.Teams(.Poss).ID).Nickname), False, False)
            ElseIf .YearGame Then
                ShowComm("Fumble\Fumble", "Scramble", fGetYearName(.Teams(.Poss).ID), False, False)
            Else
                ShowComm("Fumble\Fumble", "Scramble", Trim(glTeamDB(.Teams(.Poss).ID).AKA), False, False)
            End If

            ' The bands follow the return commentary: 1-9, 10-15, and 16 and up with the calls.
            Select Case sYds
                Case Is < 1
                Case 1 To 9
                    ShowComm("Fumble\Return", "Ret19", "", False, False)
                Case 10 To 15
                    ShowComm("Fumble\Return", "Ret1015", "", False, False)
                Case Else
                    ShowComm("Fumble\Return", "Ret16+", "", False, False)
                    ' Line f is called when the recovery was behind it and the advance reached it:
                    ' recovered at the 35 and run 30 yards gives Over 40, midfield and Into 40.
                    For f = 10 To 90 Step 10
                        If fRand(3, 2) = 1 Then ThrowFlagOnField()
                        If .Play.FumbYL < f Then
                            If .Play.FumbYL + sYds < f Then Exit For
                            .Play.SafToDef = True
                            If f = 50 Then
                                ShowComm("Long\Long", "OverMidField", "", False, False)
                            ElseIf f = 90 And .Play.FumbYL + sYds >= 100 Then
                                ShowComm("Long\Long", "TD", "", False, False)
                            ElseIf f < 50 Then
                                ShowComm("Long\Long", "Over", Format(f, ""), False, False)
                            Else
                                ShowComm("Long\Long", "Into", Format(100 - f, ""), False, False)
                            End If
                            .Play.SafToDef = False
                        End If
                    Next f
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Voices how the fumble ends. A recovery carried to the end zone gets the touchdown (or the
    ''' good try) through Comm_Touchdown, with the run line when there was an advance; the fumbling
    ''' side held behind its own goal is a safety; a ball dead behind the other goal a touchback.
    ''' An advance that did not score ends out of bounds or tackled in bounds.
    ''' </summary>
    Public Sub CommFumbleReturn()
        With glGame(glGlobal.RTSGame)
            Dim iYds As Integer = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleTD Or (.Play.NeedXP And .Play.Good And .YardLine >= 100) Then
                Comm_Touchdown(-1, True)
                If iYds > 0 Then ShowComm("Fumble\Return", "TDRun", "", False, False)
            ElseIf glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleSaf Then
                ShowComm("Fumble\Return", "SAF", "", False, False)
            ElseIf .Play.TB Then
                ShowComm("Fumble\Return", "TB", "", False, False)
            ElseIf iYds > 0 Then
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleOB Then
                    ShowComm("Fumble\Return", "LongTackledOB", "", False, False)
                Else
                    ShowComm("Fumble\Return", "LongTackledIB", "", False, False)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Sums up the play for the side that kept the ball after a fumble, real or dummy: a loss, no
    ''' gain or a gain on .Play.ReturnYds plus the fumbler's own advance .Play.FX, which ShowComm
    ''' adds to the yards of these lines. A lost fumble or a score has been told already.
    ''' </summary>
    Public Sub CommFumbleOYDS()
        With glGame(glGlobal.RTSGame)
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleLost Or .Play.TD Or .Play.SAF Or .Play.TB Then Exit Sub
            Select Case .Play.ReturnYds + .Play.FX
                Case Is < 0
                    ShowComm("Fumble\Fumble", "FumbLoss", "", False, False)
                Case 0
                    ShowComm("Fumble\Fumble", "FumbNoGain", "", False, False)
                Case Else
                    ShowComm("Fumble\Fumble", "FumbGain", "", False, False)
            End Select
        End With
    End Sub

End Module
