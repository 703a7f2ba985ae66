' Runs the current real-time game unattended. AW_Click hands both teams to the AI and plays snaps
' until the game ends or AW_Stop raises the StopViewing flag, then restores each team's coaching
' settings. The flag is checked only after each snap, so a stop takes effect once the play in
' progress is done.
Imports System.Windows

Module Engine_AutoWatch

    Public Sub AW_Click()
        glGame(glGlobal.RTSGame).APNo = 10 'Should be two minutes of game time
        glGame(glGlobal.RTSGame).Viewing = True
        glGame(glGlobal.RTSGame).StopViewing = False
        ShowMenuNew(1, True)
        glSeasonW.stk_Menu.Refresh()

        If glSeasonW.bdr_toss.Visibility = Visibility.Visible Then
            glSeasonW.bdr_toss.Visibility = Visibility.Collapsed
            glSeasonW.cnv_field.Visibility = Visibility.Visible
            glSeasonW.cnv_field.Refresh()
            glSeasonW.bdr_toss.Refresh()
        End If

        With glGame(glGlobal.RTSGame)
            ShowTeam(.Poss, True, False)

            ' Holds each team's AI flags, indexed by team and then 0 for offence and 1 for
            ' defence, so they can be put back after the run.
            Dim CoachingSettings(1, 1) As Boolean

            glSeasonW.bdr_toss.Visibility = Visibility.Collapsed

            CoachingSettings(0, 0) = .Teams(0).AIOff
            CoachingSettings(0, 1) = .Teams(0).AIDef
            CoachingSettings(1, 0) = .Teams(1).AIOff
            CoachingSettings(1, 1) = .Teams(1).AIDef

            .ClockWatch(0) = False
            .ClockWatch(1) = False

            .Teams(0).AIOff = True
            .Teams(0).AIDef = True
            .Teams(1).AIOff = True
            .Teams(1).AIDef = True

            Dim StoredQuarter As Integer = glGA(glGlobal.RTSGame).Quarter
            Dim TimeOut As Boolean = False

            ' Each pass makes the AI play choices before Snap runs the play.
            Do
                AIOffense(0)
                AIDefense()
                SetSDCB()
                Snap()
                TimeOut = glGame(glGlobal.RTSGame).StopViewing

                If .AllOver = True Then TimeOut = True
            Loop Until TimeOut = True

            glGame(glGlobal.RTSGame).APNo = 0
            .AutoPlay = False
            .Viewing = False

            ' When the game has ended, the routine returns here and skips restoring the coaching
            ' settings and the call to FallThrough.
            If .AllOver = True Then Exit Sub

            ' The selected play is cleared unless an extra point is pending or play code 6 is set.
            If .Play.NeedXP = False And .Play.ThisPlay <> 6 Then
                .Play.ThisPlay = 0
            End If

            ' Clock watching is switched back on when Seconds is 240 or less in an even quarter,
            ' or in quarter 5 outside the playoffs.
            If .Seconds <= 240 And (glGA(glGlobal.RTSGame).Quarter Mod 2 = 0 Or (glGA(glGlobal.RTSGame).Quarter = 5 And glSeasonOpt.Playoff = False)) Then
                .ClockWatch(0) = True 'reset clock watch
                .ClockWatch(1) = True 'reset clock watch
            End If

            .Teams(0).AIOff = CoachingSettings(0, 0)
            .Teams(0).AIDef = CoachingSettings(0, 1)
            .Teams(1).AIOff = CoachingSettings(1, 0)
            .Teams(1).AIDef = CoachingSettings(1, 1)

            FallThrough(False)
        End With
    End Sub

    Public Sub AW_Stop()
        glGame(glGlobal.RTSGame).StopViewing = True
    End Sub

End Module
