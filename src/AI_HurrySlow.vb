''' <summary>
''' Makes the clock-management calls for the team in possession: whether to hurry, whether to slow
''' down, and which slow-down flags to set on the current play. Each decision reads GetSituation
''' together with the quarter, seconds left, score, timeouts and field position. fGetHurry also
''' records a separate no-quarter hurry flag for the team.
''' </summary>
Module AI_HurrySlow
    Public Function fGetHurry() As Boolean


        Dim lTD As Integer
        Dim redTD As Integer


        fGetHurry = False

        Dim lSit As Integer
        lSit = GetSituation()

        With glGame(glGlobal.RTSGame)
            ' Cleared on every call, so it stays True only when the under-ten-minutes rule fires
            ' and no stop rule undoes it.
            .NQHurry(.Poss) = False

            ' Positive when the team in possession leads.
            lTD = glGA(glGlobal.RTSGame).Pts(0, .Poss) - glGA(glGlobal.RTSGame).Pts(0, (1 - .Poss))

            ' And binds tighter than Or here: the fourth quarter always qualifies, the fifth only
            ' outside the playoffs.
            If glGA(glGlobal.RTSGame).Quarter = 4 Or glGA(glGlobal.RTSGame).Quarter = 5 And Not glSeasonOpt.Playoff Then

                If glOptions.StopHurry = 1 Then
                    '//  Stopping AI hurry when PB can get back into field position
                    If .Down < 4 Then
                        ' Exit returns False at once and skips every later rule.
                        If lSit = -6 And .Seconds < 120 Then Exit Function
                    End If
                End If

                If .Seconds < 300 Then
                    ' with Punt & FG Back Check
                    If lSit < -2 Then fGetHurry = True
                End If

                If .Seconds < 180 Then
                    ' with Punt & FG Back Check
                    If lSit <= 0 Then fGetHurry = True
                End If


                If .Seconds < 600 Then
                    If Not fGetHurry Then
                        If lSit < -3 Then
                            ' Starts hurrying on a large deficit only while it is within four
                            ' touchdowns: with TDValue 7, lTD must be above -28.
                            If lTD > (-.TDValue * 4) Then
                                .NQHurry(.Poss) = True
                                fGetHurry = True
                            End If
                        End If
                    End If
                End If

                '// Now checks to stop hurry

                If (.Seconds + .TimeOuts(.Poss) * 10) < 60 Then
                    ' With less than a minute, counting each timeout as 10 seconds, situation 0
                    ' inside the own 30 stops hurrying.
                    If lSit = 0 Then
                        If .YardLine < 30 Then
                            fGetHurry = False
                            .NQHurry(.Poss) = False
                        End If
                    End If
                End If


                If .Seconds < 300 Then
                    ' With TDValue 7, a deficit beyond 28 stops hurrying under five minutes, and
                    ' one beyond 21 under two minutes.
                    If lTD < (-.TDValue * 4) Then
                        fGetHurry = False
                        .NQHurry(.Poss) = False
                    End If
                End If

                If .Seconds < 120 Then
                    If lTD < (-.TDValue * 3) Then
                        fGetHurry = False
                        .NQHurry(.Poss) = False
                    End If
                End If

            End If


            ' Second quarter, or the fifth when ActualQuarters is even.
            If glGA(glGlobal.RTSGame).Quarter = 2 Or glGA(glGlobal.RTSGame).Quarter = 5 And .ActualQuarters Mod 2 = 0 Then

                If .Seconds <= 120 Then
                    redTD = .TimeOuts(.Poss)
                    ' Rough plays left: one per timeout plus one per 15 of the remaining seconds.
                    ' Two timeouts with 60 seconds give 2 + 40/15 = 4.67, stored as 5.
                    redTD = redTD + (.Seconds - redTD * 10) / 15

                    If redTD >= 2 Then
                        If lSit < 0 Then
                            If .YardLine > 20 Then fGetHurry = True

                        Else
                            If .YardLine > 30 Then fGetHurry = True
                        End If
                    End If
                End If

                ' Third and long in the own half drops the hurry; past the 50 in the last minute
                ' forces it; exactly at the 50 neither rule applies.
                If .YardLine < 50 Then
                    If .Down = 3 Then
                        If .ToGo > 5 Then fGetHurry = False
                    End If
                End If
                If .YardLine > 50 Then
                    If .Seconds <= 60 Then
                        If .Down < 4 Then fGetHurry = True
                    End If
                End If

            End If

        End With

    End Function
    ''' <summary>
    ''' Each rule can only turn the result on, so any matching rule makes it True.
    ''' </summary>
    Public Function fGetSlowDown() As Boolean

        Dim lRtn As Boolean
        Dim lSD As Integer


        fGetSlowDown = False

        Dim lSit As Integer
        lSit = GetSituation()

        With glGame(glGlobal.RTSGame)

            lSD = 0
            If glUserOpt.College Then lSD = 180

            If glGA(glGlobal.RTSGame).Quarter = 3 And glUserOpt.College = False Then
                If .Seconds < (450 - lSD) Then
                    If lSit = 6 Then lRtn = True
                End If
            End If

            If glGA(glGlobal.RTSGame).Quarter = 4 Then
                If glUserOpt.College = False Then
                    If .Seconds < (420 - lSD) And lSit > 3 Then lRtn = True
                    If .Seconds < (360 - lSD) And lSit > 2 Then lRtn = True
                    If .Seconds < (240 - lSD) And lSit > 0 Then lRtn = True
                    If lSit > 5 Then lRtn = True
                    If lSit > 4 And .Seconds < (660 - lSD) Then lRtn = True
                Else

                    ' In college, situations 1 to 3 slow down from four minutes, and any positive
                    ' situation does from two minutes.
                    If lSit <= 3 Then

                        If .Seconds <= 240 And lSit > 0 Then lRtn = True

                    End If
                    If .Seconds <= 120 And lSit > 0 Then lRtn = True

                End If


            End If

            ' Under a minute before half, slows down when the ball is inside the own 25.
            If glGA(glGlobal.RTSGame).Quarter = 2 Then
                If .Seconds < 60 Then
                    Select Case .YardLine
                        Case Is < 25
                            lRtn = True
                    End Select
                End If
            End If

        End With
        fGetSlowDown = lRtn

    End Function

    ''' <summary>
    ''' Under two minutes with a makeable kick, a rating above 80 sets SlowDownPlay and 95 or more
    ''' also sets SlowDownTiming; neither flag is ever cleared here.
    ''' </summary>
    Public Sub CheckSlow()

        Dim lFG As Integer
        Dim lFGOK As Boolean

        With glGame(glGlobal.RTSGame)


            lFGOK = fCanFG()
            If lFGOK Then
                lFG = fGetFGRating(False, 0, False)
                If lFG > 80 Then
                    If .Seconds < 120 Then .Play.SlowDownPlay = True
                End If
                If lFG >= 95 Then
                    If .Seconds < 120 Then .Play.SlowDownTiming = True
                End If
            End If

        End With

    End Sub

End Module
