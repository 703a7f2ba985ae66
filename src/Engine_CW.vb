' Handles the clock-watch step between plays. There the team with the ball may take a timeout,
' spike or throw out of bounds, or RD, and the defense may take a timeout. CheckClockwatch appends
' a row of buttons to the commentary panel for the sides entitled to them; if none apply, it
' submits decision 4 at once. CW_Click removes that row and turns the button's tag into a decision
' number. CWDecision applies that number and updates clock, drive and commentary. Online, each
' side sends its choice as a CW: message, InternetCWDecision combines the choices, and both sides
' must send HUDDLE: before SetForNextPlay runs.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Engine_CW


    Public Sub CheckClockwatch(ByVal bTimeOut As Boolean)

        Dim sTemp As String
        With glGame(glGlobal.RTSGame)
            Dim bDone As Boolean = False

            ' No prompt while PenShowing is set or while an online game has WaitingFor 7.
            If .PenShowing Or (glInternet.Connected And glInternet.WaitingFor = 7) Then Exit Sub

            ' Online, bDone hides the offense buttons on the machine that does not control the
            ' team in possession.
            If glInternet.Connected AndAlso (glInternet.AmIClient And Not (.Poss = glInternet.ClientTeam)) Then bDone = True
            If glInternet.Connected AndAlso (glInternet.AmIServer And Not (.Poss = glInternet.ServerTeam)) Then bDone = True

            .CWShowing = False
            Dim myBorder As New Border
            myBorder.Background = Brushes.Transparent
            myBorder.BorderThickness = New Thickness(0)
            Dim mySP As New StackPanel
            mySP.Orientation = Orientation.Horizontal
            mySP.HorizontalAlignment = HorizontalAlignment.Center
            myBorder.Child = mySP

            ' Buttons appear only when the latest play-by-play entry has no timeout, the clock is
            ' running and the play allows a timeout.
            If glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Timeout = 0 And Not .ClockStopped And .Play.CanTO Then

                ' Offense buttons need clock watching for the possessing team and a human offense;
                ' the timeout button, tagged TO plus the team index, needs a timeout left, and RD
                ' is added only at 0 seconds.
                If Not bDone And .ClockWatch(.Poss) And Not .Teams(.Poss).AIOff Then
                    If .TimeOuts(.Poss) > 0 Then
                        mySP.Children.Add(AddButton(" TO: " & fGetYearNameS(.Teams(.Poss).ID) & " ", "TO" & Format(.Poss), 7, 0, 0, True, False, False, False, 1, .Teams(.Poss).ID, CInt(glSeasonW.ActualWidth / 20), 1, False, False, False, False, 1, "B-TO"))
                        .CWShowing = True
                        If .Seconds = 0 Then mySP.Children.Add(AddButton(" RD: " & fGetYearNameS(.Teams(.Poss).ID) & " ", "RD", 7, 0, 0, True, False, False, False, 1, .Teams(.Poss).ID, CInt(glSeasonW.ActualWidth / 20), 1, False, False, False, False, 1, "B-RD"))
                    End If
                    ' On any down but fourth, a Spike or ThrowOB button follows the season's Spike
                    ' rule; both carry the tag SPIKE.
                    If .Play.CanTO And Not .Down = 4 Then
                        .CWShowing = True
                        If glGlobal.Test Then
                            Dim x As Integer = GetSpikeTime()
                            If glSeasonRules.Spike Then
                                mySP.Children.Add(AddButton(" Spike [" & x & "] ", "SPIKE", 7, 0, 0, True, False, False, False, 1, .Teams(.Poss).ID, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, "B-Spike"))
                            Else
                                mySP.Children.Add(AddButton(" ThrowOB [" & x & "] ", "SPIKE", 7, 0, 0, True, False, False, False, 1, .Teams(.Poss).ID, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, "B-ThrowOB"))
                            End If
                        Else
                            If glSeasonRules.Spike Then
                                mySP.Children.Add(AddButton(" Spike ", "SPIKE", 7, 0, 0, True, False, False, False, 1, .Teams(.Poss).ID, CInt(glSeasonW.ActualWidth / 20), 1, False, False, False, False, 1, "B-Spike"))
                            Else
                                mySP.Children.Add(AddButton(" ThrowOB ", "SPIKE", 7, 0, 0, True, False, False, False, 1, .Teams(.Poss).ID, CInt(glSeasonW.ActualWidth / 20), 1, False, False, False, False, 1, "B-ThrowOB"))
                            End If
                        End If

                    End If
                End If

                ' The test is reversed for the defense: online, its timeout shows only on the
                ' machine not controlling the team in possession.
                bDone = False
                If glInternet.Connected AndAlso (glInternet.AmIClient And .Poss = glInternet.ClientTeam) Then bDone = True
                If glInternet.Connected AndAlso (glInternet.AmIServer And .Poss = glInternet.ServerTeam) Then bDone = True
                If Not bDone And .ClockWatch(1 - .Poss) And Not .Teams(1 - .Poss).AIDef Then
                    If .TimeOuts(1 - .Poss) > 0 Then
                        mySP.Children.Add(AddButton(" TO: " & fGetYearNameS(.Teams(1 - .Poss).ID) & " ", "TO" & Format(1 - .Poss), 7, 0, 0, True, False, False, False, 1, .Teams(1 - .Poss).ID, CInt(glSeasonW.ActualWidth / 20), 1, False, False, False, False, 1, "B-TO"))
                        .CWShowing = True
                    End If
                End If
                ' None, with an empty tag, appears whenever any other button does and becomes
                ' decision 4 in CW_Click.
                If .CWShowing Then
                    mySP.Children.Add(AddButton(" None ", "", 7, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 20), 1, False, False, False, False, 1, ""))
                End If
            End If

            If .CWShowing Then
                sTemp = ""
                Select Case .WhichTime
                    Case 1
                        sTemp = Format(glTiming.S24 + 1) & " - " & Format(glTiming.S24 + glTiming.S24R) & " secs."
                    Case 2
                        sTemp = Format(glTiming.S36SD + 1) & " - " & Format(glTiming.S36SD + glTiming.S36SDR) & " secs."
                    Case 3
                        sTemp = Format(glTiming.S36 + 1) & " - " & Format(glTiming.S36 + glTiming.S36R) & " secs."
                    Case 11
                        sTemp = Format(glTiming.S24 + 1 + glTiming.Hurry1) & " - " & Format(glTiming.S24 + glTiming.S24R +
                                glTiming.Hurry1) & " secs."
                    Case 13
                        sTemp = Format(glTiming.S36 + 1 + glTiming.Hurry1) & " - " & Format(glTiming.S36 + glTiming.S36R +
                                glTiming.Hurry1) & " secs."
                    Case 21
                        sTemp = Format(glTiming.S24 + 1 + glTiming.Hurry2) & " - " & Format(glTiming.S24 + glTiming.S24R +
                                glTiming.Hurry2) & " secs."
                    Case 23
                        sTemp = Format(glTiming.S36 + 1 + glTiming.Hurry2) & " - " & Format(glTiming.S36 + glTiming.S36R +
                                glTiming.Hurry2) & " secs."
                End Select

                If .WhichTime > 0 Then
                    sTemp = fGetTime()
                    ShowComm("Other\PlayTime", "PlayTime1", sTemp, False, False)
                    FireComm(False, False)
                End If

                ' The row is appended last, which CW_Click relies on when it removes the last
                ' child.
                glSeasonW.stk_comm.Children.Add(myBorder)
                glSeasonW.sv_comm.ScrollToBottom()

            Else
                ' With no buttons, decision 4 is taken without asking; online it is sent as CW:4
                ' and resolved once the other side's choice is known.
                If Not glInternet.Connected Then CWDecision(4)
                If glInternet.Connected Then
                    If glInternet.AmIClient Then
                        SendMessage("CW:4", False)
                        glInternet.WaitingFor = 9
                        glInternet.ClientClockwatch = 4
                        ' The client resolves only if the server also chose 4; the server resolves
                        ' once the client's choice is no longer -1.
                        If glInternet.ServerClockwatch = 4 Then
                            InternetCWDecision()
                            CWDecision(glInternet.CWDecision)
                        End If
                    End If
                    If glInternet.AmIServer Then
                        SendMessage("CW:4", False)
                        glInternet.WaitingFor = 9
                        glInternet.ServerClockwatch = 4
                        If Not glInternet.ClientClockwatch = -1 Then
                            InternetCWDecision()
                            CWDecision(glInternet.CWDecision)
                        End If
                    End If
                End If

            End If

        End With
    End Sub

    Sub CW_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim sTemp As Object = CType(sender, FrameworkElement).Tag


        ' Removes the button row added last by CheckClockwatch, so any click clears every button.
        glSeasonW.stk_comm.Children.RemoveAt(glSeasonW.stk_comm.Children.Count - 1)
        glSeasonW.stk_comm.Refresh()

        glGame(glGlobal.RTSGame).PenShowing = False
        ' TO0 gives 2 and TO1 gives 3, a timeout for team 0 or 1; SPIKE gives 0, RD gives 5, and
        ' None's empty tag gives 4.
        Select Case sTemp
            Case "TO0"
                CWDecision(2)
            Case "TO1"
                CWDecision(3)
            Case "SPIKE"
                CWDecision(0)
            Case "RD"
                CWDecision(5)
            Case ""
                CWDecision(4)
        End Select
        ' Online, SetForNextPlay is left to CWDecision's huddle handshake.
        If Not glInternet.Connected Then

            SetForNextPlay()
        End If
    End Sub

    Sub CWDecision(ByVal iWhich As Integer)

        With glGame(glGlobal.RTSGame)

            ' Online, each side sends its choice only while its stored value is -1. The combined
            ' CWDecision then replaces iWhich, and the method returns to wait while that is still
            ' -1.
            If glInternet.Connected Then
                If glInternet.AmIClient And glInternet.ClientClockwatch = -1 Then
                    SendMessage("CW:" & Format(iWhich), False)
                    glInternet.ClientClockwatch = iWhich
                    glInternet.WaitingFor = 9
                    If glInternet.ServerClockwatch = 4 And iWhich = 4 Then InternetCWDecision()
                End If
                If glInternet.AmIServer Then
                    If glInternet.ServerClockwatch = -1 Then
                        SendMessage("CW:" & Format(iWhich), False)
                        glInternet.ServerClockwatch = iWhich
                        glInternet.WaitingFor = 9
                    End If
                    If Not glInternet.ClientClockwatch = -1 Then InternetCWDecision()
                End If
                If glInternet.CWDecision = -1 Then Exit Sub
                iWhich = glInternet.CWDecision
            End If

            Select Case iWhich
                Case 0
                    SpikeBall()

                ' If the defense is AI, the offense timeout is only marked through OffTO;
                ' otherwise CallTimeOut runs for the possessing team.
                Case 5
                    If .Teams(1 - .Poss).AIDef Then
                        .Play.OffTO(.Poss) = True
                    Else
                        CallTimeOut(.Poss, True, False)
                    End If

                ' Decision 4 matches no case, so only the time, drive and commentary updates below
                ' run.
                Case 2
                    CallTimeOut(0, False, False)

                Case 3
                    CallTimeOut(1, False, False)

            End Select
            If glInternet.Connected Then
                glInternet.InHuddle = True
                glInternet.NeedClockwatch = False
            End If
            UpdateTime()
            ' The drive display is skipped right after a kickoff.
            If Not .JustKickedOff Then UpdateDrive()
            autoUpdate()
            ' Only the server sends the play, and only for a choice other than 4.
            If glInternet.AmIServer And Not iWhich = 4 Then SendPlay(True)
            FireComm(False, glInternet.Connected)
            ' Each side sends HUDDLE:, marks its own huddle, sets its choice to -2 and waits with
            ' WaitingFor 5; the side that huddles second finds the other's flag set and calls
            ' SetForNextPlay.
            If glInternet.Connected Then
                glInternet.NoUpdate = False
                SendMessage("HUDDLE:", False)
                glInternet.WaitingFor = 0
                If glInternet.AmIClient Then
                    glInternet.ClientHuddle = True
                    glInternet.ClientClockwatch = -2
                    glInternet.WaitingFor = 5
                    If glInternet.ServerHuddle Then
                        SetForNextPlay()
                    End If
                Else
                    glInternet.ServerHuddle = True
                    glInternet.ServerClockwatch = -2
                    glInternet.WaitingFor = 5
                    If glInternet.ClientHuddle Then
                        SetForNextPlay()
                    End If
                End If
            End If
        End With
    End Sub

End Module
