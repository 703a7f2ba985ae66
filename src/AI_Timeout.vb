''' <summary>
''' Runs once per play to decide whether an AI side calls a timeout or spikes the ball, and then
''' honours timeouts requested in Play.OffTO. The checks run in a fixed order: a non-college clock
''' exit, defensive timeouts by situation, offensive timeouts and spikes (bypassed when RunOutClock
''' is set), a defensive timeout against a late field goal, and last the two requested timeouts. The
''' local Timeouts flag records that a call was made in this pass and SkipAll records a spike; many
''' later checks test them so that one action usually ends the pass. Nearly every check also needs
''' the last play-by-play entry's Timeout to be 0.
''' </summary>
Module AI_Timeout
    Public Sub CheckTimeOut()
        'This Sub Checks to see if the Offense wants to call a Time Out

        Dim Timeouts As Boolean
        Dim SkipAll As Boolean
        Dim Hurry As Integer
        Dim TimeBefore As Integer
        Dim SkipHurryUp As Boolean
        Dim GotoEnd As Boolean
        Dim EndOfGame As Boolean
        Dim RunOutClock As Boolean

        With glGame(glGlobal.RTSGame)
            ' BPLast is taken once, before any CallTimeOut, so every Timeout test below reads the
            ' same entry index.
            Dim BPLast As Integer
            BPLast = glGA(glGlobal.RTSGame).GAPBP.Count - 1

            Dim Situation As Integer
            Situation = GetSituation()

            'Left Bias for Time Control
            Hurry = .ToGo
            If Hurry > 100 - .YardLine Then Hurry = 100 - .YardLine

            If .ActualQuarters Mod 2 = 0 Or (glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff) Then
                GotoEnd = True
                If Not glGA(glGlobal.RTSGame).Quarter = 2 Then
                    EndOfGame = True
                End If
            End If

            'If at the end of the game and can make a FG; let the clock run
            If Not .Play.COP Then
                ' With the AI offense in the final period, under 120 seconds but above 0,
                ' Situation 0 or -1, a makeable kick and a field-goal rating above 80, RunOutClock
                ' later bypasses every offensive timeout and spike; the defensive checks still
                ' run.
                If .Teams(.Poss).AIOff Then
                    If (glGA(glGlobal.RTSGame).Quarter = 4 Or (glGA(glGlobal.RTSGame).Quarter = 5 And .ActualQuarters Mod 4 = 0)) Then
                        If .Seconds < 120 Then
                            If Situation = 0 Or Situation = -1 Then
                                If fCanFG() Then
                                    If fGetFGRating(False, 0, False) > 80 Then
                                        If .Seconds > 0 Then
                                            RunOutClock = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' TimeBefore holds LastTime for the clock-at-0 offensive timeout (above 24) and for
            ' the spike tests against glTiming.S24.
            TimeBefore = .LastTime

            'If you are in a full game quarter, and the time is too big, don't call a Time Out
            If Not glUserOpt.College Then
                If .ActualQuarters Mod 2 = 0 Or (glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff) Then
                    If .Seconds + .LastTime > 120 Then
                        If Not .Seconds > 120 Then
                            If .Seconds + .LastTime < 129 Then Exit Sub
                        End If
                    End If
                End If
            End If

            'Defense Calls a Time Out Based Upon Their Situation
            If .Teams(1 - .Poss).AIDef And glGA(glGlobal.RTSGame).GAPBP(BPLast).Timeout = 0 And Not SkipAll Then
                SkipHurryUp = False
                ' Defensive timeouts are held back while more than 70 seconds remain and LastTime
                ' is under 30.
                If .Seconds > 70 And .LastTime < 30 Then SkipHurryUp = True
                ' For the second quarter, ActualQuarters Mod 4 = 2 or a non-playoff fifth quarter,
                ' the defense stops the clock under 120 seconds on fourth down with more than 5
                ' yards to gain, when Situation is below 6 and at least 0 (any value in the second
                ' quarter), but not when the offense can kick a field goal in the second quarter.
                If glGA(glGlobal.RTSGame).Quarter = 2 Or .ActualQuarters Mod 4 = 2 Or (glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff) Then
                    If .Seconds < 120 Then
                        If .Down = 4 And Hurry > 5 Then
                            If Situation < 6 And (Situation >= 0 Or glGA(glGlobal.RTSGame).Quarter = 2) And Not (glGA(glGlobal.RTSGame).Quarter = 2 And fCanFG()) Then
                                If .TimeOuts(1 - .Poss) > 0 And Not SkipHurryUp Then
                                    CallTimeOut(1 - .Poss, False, False)
                                    Timeouts = True
                                End If
                            End If
                        End If
                    End If
                End If
                ' Same periods, triggered on third or fourth down inside YardLine 40; the
                ' fifth-quarter branch also needs no timeout yet in this pass.
                If glGA(glGlobal.RTSGame).Quarter = 2 Or .ActualQuarters Mod 4 = 2 Or (glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff And Not Timeouts And glGA(glGlobal.RTSGame).GAPBP(BPLast).Timeout = 0) Then
                    If .Seconds < 120 Then
                        If .Down > 2 And .YardLine < 40 Then
                            If Situation < 6 And (Situation >= 0 Or glGA(glGlobal.RTSGame).Quarter = 2) Then
                                If .TimeOuts(1 - .Poss) > 0 And Not SkipHurryUp Then
                                    CallTimeOut(1 - .Poss, False, False)
                                    Timeouts = True
                                End If
                            End If
                        End If
                    End If
                End If
                ' In the final period, when nothing was called above, the defense also stops the
                ' clock on first down under 180 seconds with Situation 2 to 5, or on any down
                ' under 150 seconds with Situation 1 to 5.
                If Not Timeouts And (glGA(glGlobal.RTSGame).Quarter = 4 Or (glGA(glGlobal.RTSGame).Quarter = 5 And .ActualQuarters Mod 4 = 0) Or (glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff)) And .Seconds < 180 And .Down = 1 And Situation > 1 And Situation < 6 And glGA(glGlobal.RTSGame).GAPBP(BPLast).Timeout = 0 Then
                    If .TimeOuts(1 - .Poss) > 0 And Not SkipHurryUp Then
                        Timeouts = True
                        CallTimeOut(1 - .Poss, False, False)
                    End If
                End If
                If Not Timeouts And (glGA(glGlobal.RTSGame).Quarter = 4 Or (glGA(glGlobal.RTSGame).Quarter = 5 And .ActualQuarters Mod 4 = 0) Or (glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff)) And .Seconds < 150 And Situation > 0 And glGA(glGlobal.RTSGame).GAPBP(BPLast).Timeout = 0 And Situation < 6 And glGA(glGlobal.RTSGame).GAPBP(BPLast).Timeout = 0 Then
                    If .TimeOuts(1 - .Poss) > 0 And Not SkipHurryUp Then
                        Timeouts = True
                        CallTimeOut(1 - .Poss, False, False)
                    End If
                End If
            End If

            If Not RunOutClock Then
                'Offense Calls a Time Out Based Upon Their Situation
                If .Teams(.Poss).AIOff And glGA(glGlobal.RTSGame).GAPBP(BPLast).Timeout = 0 And Not SkipAll Then
                    ' With the clock at 0 and a kick possible, the offense spends a timeout on
                    ' fourth down in the second quarter, a fifth quarter with ActualQuarters Mod 4
                    ' = 2, or a later period at Situation -1 or 0.
                    If glGA(glGlobal.RTSGame).GAPBP(BPLast).Timeout = 0 And .Seconds = 0 Then
                        If Not Timeouts And (glGA(glGlobal.RTSGame).Quarter = 2 Or (glGA(glGlobal.RTSGame).Quarter = 5 And .ActualQuarters Mod 4 = 2) Or (glGA(glGlobal.RTSGame).Quarter > 3 And (Situation = -1 Or Situation = 0))) And .Down = 4 Then
                            If fCanFG() Then
                                If .TimeOuts(.Poss) > 0 Then
                                    Timeouts = True
                                    CallTimeOut(.Poss, False, False)
                                End If
                            End If
                        End If
                    End If
                    ' The same clock-at-0 case on any down: with more than one timeout and
                    ' TimeBefore above 24 it calls a plain timeout, otherwise it calls CallTimeOut
                    ' with the second argument True, as for the requested timeouts at the end.
                    If glGA(glGlobal.RTSGame).GAPBP(BPLast).Timeout = 0 And .Seconds = 0 And Not Timeouts Then
                        If glGA(glGlobal.RTSGame).Quarter = 2 Or (glGA(glGlobal.RTSGame).Quarter = 5 And .ActualQuarters Mod 4 = 2) Or (glGA(glGlobal.RTSGame).Quarter > 3 And (Situation = -1 Or Situation = 0)) Then
                            If fCanFG() Then
                                If .TimeOuts(.Poss) > 1 And TimeBefore > 24 Then
                                    CallTimeOut(.Poss, False, False)
                                    Timeouts = True
                                Else
                                    If .TimeOuts(.Poss) > 0 Then
                                        Timeouts = True
                                        CallTimeOut(.Poss, True, False)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' SkipHurryUp is recomputed for the offense, both cases needing LastTime under 30:
                ' with one timeout it is set above 60 seconds, with more only above 60 + LastTime.
                ' With two timeouts, 80 seconds and LastTime 15 gives 80 > 75, so the hurry-up
                ' timeout is skipped.
                SkipHurryUp = False
                If .TimeOuts(.Poss) = 1 Then
                    If .Seconds > 60 And .LastTime < 30 Then SkipHurryUp = True
                End If
                If .TimeOuts(.Poss) > 1 Then
                    If .Seconds > 60 + .LastTime And .LastTime < 30 Then SkipHurryUp = True
                End If

                ' Here Hurry(.Poss) is asked of fGetHurry only when it is not already True,
                ' SlowDown is 0 and the offense is AI.
                If Not .Hurry(.Poss) Then
                    If .SlowDown(.Poss) = 0 Then
                        If .Teams(.Poss).AIOff Then
                            .Hurry(.Poss) = AI_HurrySlow.fGetHurry()
                        End If
                    End If
                End If

                If .Hurry(.Poss) = True Then
                    If .Teams(.Poss).AIOff Then
                        'Time Out will be Offensive, only if necessary
                        If glGA(glGlobal.RTSGame).GAPBP(BPLast).Timeout = 0 Then
                            If Not Timeouts Then
                                If Not .Seconds > 120 Then
                                    If .TimeOuts(.Poss) > 0 Then
                                        ' In the second quarter or a fifth quarter with
                                        ' ActualQuarters Mod 4 = 2, the hurry-up timeout is not
                                        ' used on fourth down, nor on third down with more than 1
                                        ' yard to gain short of YardLine 50; it is also skipped on
                                        ' fourth down at Situation 0.
                                        If Not ((glGA(glGlobal.RTSGame).Quarter = 2 Or (glGA(glGlobal.RTSGame).Quarter = 5 And .ActualQuarters Mod 4 = 2)) And (.Down = 3 And Hurry > 1 And .YardLine < 50)) Then
                                            If Not ((glGA(glGlobal.RTSGame).Quarter = 2 Or (glGA(glGlobal.RTSGame).Quarter = 5 And .ActualQuarters Mod 4 = 2)) And .Down = 4) Then
                                                If Not SkipHurryUp Then
                                                    If Not (.Down = 4 And Situation = 0) Then
                                                        If .TimeOuts(.Poss) > 0 Then
                                                            Timeouts = True
                                                            CallTimeOut(.Poss, False, False)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        If Not .Play.COP Then
                            ' With no timeouts left, the spike is blocked in those same first-half
                            ' periods when YardLine is under 50 or on a third or fourth down with
                            ' more than 6 yards to gain, unless a field goal is possible.
                            If Not ((glGA(glGlobal.RTSGame).Quarter = 2 Or (glGA(glGlobal.RTSGame).Quarter = 5 And .ActualQuarters Mod 4 = 2)) And (.YardLine < 50 Or (Hurry > 6 And .Down > 2))) Or fCanFG() Then
                                If glGA(glGlobal.RTSGame).GAPBP(BPLast).Timeout = 0 Then
                                    If .TimeOuts(.Poss) = 0 Then
                                        If .Seconds < 120 Then
                                            If glGA(glGlobal.RTSGame).Quarter = 2 Or glGA(glGlobal.RTSGame).Quarter = 4 Or (glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff) Then
                                                ' Spike cases, tried in order: the second hurry play
                                                ' on first down under 60 seconds, a third or later
                                                ' hurry play on first or second down, any first down
                                                ' under 60 seconds, or the clock at 0 before fourth
                                                ' down in the listed periods and situations. Without
                                                ' the Spike season rule, each case also needs
                                                ' TimeBefore of at least glTiming.S24.
                                                If .HurryPlays = 2 And .Down = 1 And .Seconds < 60 Then
                                                    If glSeasonRules.Spike Then
                                                        SpikeBall()
                                                        ' SkipAll blocks the late defensive timeout and both
                                                        ' requested timeouts for this play.
                                                        SkipAll = True
                                                    Else
                                                        If Not TimeBefore < glTiming.S24 Then
                                                            SpikeBall()
                                                            SkipAll = True
                                                        End If
                                                    End If
                                                ElseIf .HurryPlays > 2 And .Down < 3 Then
                                                    If glSeasonRules.Spike Then
                                                        SpikeBall()
                                                        SkipAll = True
                                                    Else
                                                        If Not TimeBefore < glTiming.S24 Then
                                                            SpikeBall()
                                                            SkipAll = True
                                                        End If
                                                    End If
                                                ElseIf .Down = 1 And .Seconds < 60 Then
                                                    If glSeasonRules.Spike Then
                                                        SpikeBall()
                                                        SkipAll = True
                                                    Else
                                                        If Not TimeBefore < glTiming.S24 Then
                                                            SpikeBall()
                                                            SkipAll = True
                                                        End If
                                                    End If
                                                Else
                                                    If .Seconds = 0 Then
                                                        If glGA(glGlobal.RTSGame).Quarter = 2 Or (glGA(glGlobal.RTSGame).Quarter = 5 And .ActualQuarters Mod 4 = 2) Or (glGA(glGlobal.RTSGame).Quarter > 3 And (Situation = -1 Or Situation = -2 Or Situation = 0)) Then
                                                            If .Down < 4 Then
                                                                If glSeasonRules.Spike Then
                                                                    SpikeBall()
                                                                    SkipAll = True
                                                                Else
                                                                    If Not TimeBefore < glTiming.S24 Then
                                                                        SpikeBall()
                                                                        SkipAll = True
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If


            'Defense Calls a Time Out Based Upon Their Situation
            If Not .Play.COP Then
                ' Late in the final period, with the possessing team tied or trailing by 1 or 2,
                ' the defense calls a timeout before a makeable kick rated above 70 or with the
                ' clock at 0; Timeouts is set only if CallTimeOut returns True.
                If .Teams(1 - .Poss).AIDef And glGA(glGlobal.RTSGame).GAPBP(BPLast).Timeout = 0 And Not SkipAll Then
                    If glGA(glGlobal.RTSGame).Quarter = 4 Or (glGA(glGlobal.RTSGame).Quarter = 5 And .ActualQuarters Mod 4 = 0) Then
                        If .Seconds < 120 Then
                            If ((glGA(glGlobal.RTSGame).Pts(0, .Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss)) < 1) And ((glGA(glGlobal.RTSGame).Pts(0, .Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss)) > -3) Then
                                If fCanFG() Then
                                    If fGetFGRating(False, 0, False) > 70 Or .Seconds <= 0 Then
                                        If .TimeOuts(1 - .Poss) > 0 Then
                                            If CallTimeOut(1 - .Poss, False, False) Then
                                                Timeouts = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Requested timeouts come last, team 0 before team 1. Timeouts is set before the call,
            ' so a team-1 request is dropped whenever team 0's request or an AI call in this pass
            ' set it.
            If .Play.OffTO(0) = True Then
                If Not Timeouts Then
                    If Not SkipAll Then
                        Timeouts = True

                        CallTimeOut(0, True, False)
                    End If
                End If
            End If
            If .Play.OffTO(1) = True Then
                If Not Timeouts Then
                    If Not SkipAll Then
                        Timeouts = True

                        CallTimeOut(1, True, False)
                    End If
                End If
            End If
        End With
    End Sub
End Module
