' Runs the game unattended until a stopping point picked from the menu, then hands control back to
' the user. The clicked element's Tag selects one of ten stop tests. The handler saves each team's
' AI flags and switches the needed units to AI, then calls Snap in a loop until that test or the
' end of the game is met. Afterwards it clears the autoplay flags and rebuilds or clears the
' commentary. If the game goes on, it re-arms clock watching late in a half and restores the saved
' flags before FallThrough.
Imports System.Windows

Module Engine_AutoPlay
    Sub APG_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Tags 1 to 10 have stop tests; any other value gets an empty confirmation text and runs
        ' until AllOver, the only other exit from the loop.
        Dim iWhich As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim sTemp As String

        If glUserOpt.APWarning Then
            sTemp = ""
            Select Case iWhich
                Case 10
                    sTemp = "Autoplay to next red zone play"
                Case 9
                    sTemp = "Autoplay Next Possession"
                Case 1
                    sTemp = "Autoplay to end of quarter"
                Case 2
                    sTemp = "Autoplay to 2 mins in half"
                Case 3
                    sTemp = "Autoplay to end of half"
                Case 4
                    sTemp = "Autoplay to end of 3rd quarter"
                Case 5
                    sTemp = "Autoplay to 8 mins in 4th quarter"
                Case 6
                    sTemp = "Autoplay to 2 mins in 4th quarter"
                Case 7
                    sTemp = "Autoplay to end of 4th quarter"
                Case 8
                    sTemp = "Autoplay to end of game"
            End Select
            RooMessage("Confirm Auto Play", sTemp, "", 4, True)
            ' A return of 2 from the confirmation cancels before any game state is touched.
            If glGlobal.MessageReturn = 2 Then Exit Sub
        End If

        ClearPCGrid(False)
        glGame(glGlobal.RTSGame).APNo = iWhich
        ShowMenuNew(1, True)
        glSeasonW.stk_Menu.Refresh()
        e.Handled = True
        If glSeasonW.bdr_toss.Visibility = System.Windows.Visibility.Visible Then
            glSeasonW.bdr_toss.Visibility = Visibility.Collapsed
            glSeasonW.cnv_field.Visibility = Visibility.Visible
            glSeasonW.cnv_field.Refresh()
            glSeasonW.bdr_toss.Refresh()
        End If

        With glGame(glGlobal.RTSGame)
            .ForceAutoPlay = True
            ' Indexed by team, then 0 for offense and 1 for defense, so the human/AI split can be
            ' put back after the run.
            Dim bAIs(1, 1) As Boolean
            glSeasonW.bdr_toss.Visibility = Visibility.Collapsed
            bAIs(0, 0) = .Teams(0).AIOff
            bAIs(0, 1) = .Teams(0).AIDef
            bAIs(1, 0) = .Teams(1).AIOff
            bAIs(1, 1) = .Teams(1).AIDef

            ' Clock watching is off for both teams so no timeout prompt stops the simulated snaps.
            .ClockWatch(0) = False
            .ClockWatch(1) = False
            ' Next-possession autoplay gives the AI only the current offense and the opposing
            ' defense; every other choice makes all four units AI.
            If iWhich = 9 Then
                .Teams(.Poss).AIOff = True
                .Teams(1 - .Poss).AIDef = True
            Else
                .Teams(0).AIOff = True
                .Teams(0).AIDef = True
                .Teams(1).AIOff = True
                .Teams(1).AIDef = True
            End If
            .AutoPlay = True

            Dim iCurrQuarter As Integer = glGA(glGlobal.RTSGame).Quarter
            Dim GamePlaying As Boolean = False

            glRTS.RTSSnaps = 0

            AIOffense(0)
            AIDefense()
            SetSDCB()
            Dim bPressed As Boolean = False
            Do
                Snap()
                ' RTSSnaps, zeroed above, counts only snaps taken while a simulcast is in
                ' progress.
                If glRTS.InProgress Then glRTS.RTSSnaps += 1
                Select Case iWhich
                    ' Stops at YardLine 80 or more with no extra point pending, or when an extra
                    ' point is pending and the scoring offense is human, so the user calls the
                    ' try.
                    Case 10
                        '- Red Zone
                        If glGame(glGlobal.RTSGame).YardLine >= 80 And Not glGame(glGlobal.RTSGame).Play.NeedXP Then GamePlaying = True
                        If .Play.NeedXP Then
                            If Not .Teams(.Poss).AIOff Then
                                GamePlaying = True
                            End If
                        End If
                    ' Stops at the first snap with Quarter equal to 2; e.g. started in quarter 1,
                    ' it stops once the second quarter has begun.
                    Case 1
                        '- End of Quarter
                        If glGA(glGlobal.RTSGame).Quarter = 2 Then GamePlaying = True
                    ' Quarter 2 with 120 seconds or fewer; cases 5 and 6 apply the same test to
                    ' quarter 4 with 480 and 120 seconds.
                    Case 2
                        '- 2:00 Minute Warning
                        If glGA(glGlobal.RTSGame).Quarter = 2 And .Seconds <= 120 Then GamePlaying = True
                    Case 3
                        '- Half Time
                        If glGA(glGlobal.RTSGame).Quarter = 3 Then GamePlaying = True
                    Case 4
                        '- End 3rd
                        If glGA(glGlobal.RTSGame).Quarter = 4 Then GamePlaying = True
                    Case 5
                        '- 8 Minutes to Go
                        If glGA(glGlobal.RTSGame).Quarter = 4 And .Seconds <= 480 Then GamePlaying = True
                    Case 6
                        '- 2 Minutes to Go
                        If glGA(glGlobal.RTSGame).Quarter = 4 And .Seconds <= 120 Then GamePlaying = True
                    ' Also stops on reaching Quarter 5; case 8 plays on until AllOver.
                    Case 7
                        '- End Game
                        If .AllOver Or glGA(glGlobal.RTSGame).Quarter = 5 Then GamePlaying = True
                    Case 8
                        '- End Game
                        If .AllOver Then GamePlaying = True
                    ' Stops when Poss differs from the team of the second-to-last play-by-play
                    ' entry with no extra point pending, when ThisPlay is 6, or after a kickoff
                    ' that leaves Poss equal to OldPoss.
                    Case 9
                        '- Next Possession
                        If (.Poss <> glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 2).Team And Not glGame(glGlobal.RTSGame).Play.NeedXP) Or
                        .Play.ThisPlay = 6 Or (.JustKickedOff And .Poss = .OldPoss) Then GamePlaying = True
                        If .Play.NeedXP Then
                            If Not .Teams(.Poss).AIOff Then
                                GamePlaying = True
                            End If
                        End If
                End Select
                If .AllOver Then GamePlaying = True
            Loop Until GamePlaying = True
            glGame(glGlobal.RTSGame).APNo = 0
            .AutoPlay = False
            .ForceAutoPlay = False

            ' The short runs replay the last play-by-play entry as commentary, with ShowComm on
            ' only for that FireComm; longer runs wipe the commentary.
            If iWhich = 9 Or iWhich = 10 Then
                glSeasonW.stk_comm.Children.Clear()
                glSeasonW.sv_comm.ScrollToTop()
                ShowLastPBP()
                .ShowComm = True
                FireComm(False, False)
                .ShowComm = False
            Else
                .Comm.Clear()
                CommCLS()
            End If

            If glRTS.InProgress Then SnapRTS()
            If .AllOver Then
                UpdateStadium()
                ' GameOver finished the game while AutoPlay was on, so the summary is shown here
                ' (SnapRTS has shown it already in a simulcast).
                If Not glRTS.InProgress Then ShowStadiumSummary()
            Else
                ' ThisPlay is kept when an extra point is pending or it equals 6, the same values
                ' the next-possession test checks.
                If .Play.NeedXP = False And .Play.ThisPlay <> 6 Then
                    .Play.ThisPlay = 0
                End If
                ' With 240 seconds or fewer in quarter 2 or 4, or quarter 5 outside the playoffs,
                ' both teams watch the clock; e.g. 200 seconds in quarter 4 turns it on, in
                ' quarter 3 it does not.
                If .Seconds <= 240 Then
                    If glGA(glGlobal.RTSGame).Quarter Mod 2 = 0 Or (glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff) Then
                        .ClockWatch(0) = True
                        .ClockWatch(1) = True
                    End If
                End If

                ' The saved flags are restored only on this branch, when the game continues.
                .Teams(0).AIOff = bAIs(0, 0)
                .Teams(0).AIDef = bAIs(0, 1)
                .Teams(1).AIOff = bAIs(1, 0)
                .Teams(1).AIDef = bAIs(1, 1)
                FallThrough(False)
            End If
        End With
    End Sub

End Module
