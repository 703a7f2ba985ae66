Imports System, System.Collections, System.Windows, System.Windows.Controls, System.Windows.Media, System.Windows.Shapes

Module AI_RunPass
#Region "Run"
    Function fGetRunChanceNew() As Integer
        Dim RunBase As Integer
        Dim TG As Integer
        Dim msgStr As String

        With glGame(glGlobal.RTSGame)
            TG = .ToGo
            ' TG limits ToGo to the yards left to the goal line. Example: YardLine 95 with ToGo 10
            ' gives TG 5.
            If TG > 100 - .YardLine Then TG = 100 - .YardLine
            TrackOffense(fGetTH(.Down) & " and " & Format(.ToGo) & " (" & Format(TG) & ")")

            'Find Run Chance prior to Situational adjustments
            'will not include 3rd Down or Red Zone adjustments

            'Get base adjustments
            '1) Team Rating
            '2) TT Adjustment
            'Note: Will do all situational adjustments later (baesd on ToGo not minus 100-YardLine)
            RunBase = .Teams(.Poss).RF - (.TTAdj(.Poss) * 2)
            msgStr = "Base: Team= " & Format(.Teams(.Poss).RF) & ", TTAdj= " & Format(-(.TTAdj(.Poss) * 2)) & " = " & RunBase
            'QB Run Sense
            Select Case .Players(.Poss).Players(.QB(.Poss)).OriginalRPG
                Case 2
                    RunBase = RunBase - 1
                    msgStr &= " : QB= -1"
                Case 3 To 5
                    RunBase = RunBase - 2
                    msgStr &= " : QB= -2"
                Case Is > 5
                    RunBase = RunBase - 3
                    msgStr &= " : QB= -3"
            End Select

            'HU/SHU
            If .Hurry(.Poss) Then
                ' Hurry only ever lowers a run chance above 50. NQHurry leaves it unchanged; RUN3
                ' teams are capped at 80, Type 5 at 65, and everyone else drops to 50.
                If RunBase > 50 Then
                    If .NQHurry(.Poss) Then
                        msgStr &= " : NO HUR=50 (NQHU)"
                    Else
                        If .Teams(.Poss).RUN3 Then
                            If RunBase > 80 Then
                                RunBase = 80
                                msgStr &= " : HUR=80"
                            End If
                        ElseIf .Teams(.Poss).Type = 5 Then
                            If RunBase > 65 Then
                                RunBase = 65
                                msgStr &= " : HUR=65"
                            End If
                        Else
                            RunBase = 50
                            msgStr &= " : HUR=50"
                        End If
                    End If
                End If
            End If

            'SD
            If .SlowDown(.Poss) Then
                ' Slow-down only raises the chance, to a floor of 50, in the last 180 seconds of
                ' the 4th quarter.
                If RunBase < 50 And glGA(glGlobal.RTSGame).Quarter = 4 And .Seconds <= 180 Then
                    RunBase = 50
                    msgStr &= " : SD=50"
                End If
            End If

            'Get Situation first
            Dim Situation As Integer
            Situation = GetSituation()

            If glGA(glGlobal.RTSGame).Quarter = 4 Then
                'All code for SDOffense if we are within two possessions
                Select Case .Seconds
                    Case Is <= 60
                        If Situation > 0 Then
                            .SDOffense = True
                        End If
                    Case Is <= 120
                        If Situation > 2 Then
                            .SDOffense = True
                        End If
                    Case Is <= 180
                        If Situation > 4 Then
                            .SDOffense = True
                        End If
                    Case Is <= 360
                        If Situation > 6 Then
                            .SDOffense = True
                        End If
                End Select
            End If

            TrackOffense(msgStr)

            ' On 1st or 2nd down this returns 95 straight away. That skips every later adjustment
            ' and also the 90 cap that non-Type-5 teams get further down.
            If .SDOffense Then
                If .Down = 1 Or .Down = 2 Then
                    'If we are in SDOffense AND 1st or 2nd Down:
                    '    Run Chance=95 regardless
                    RunBase = 95
                    TrackOffense("glSDOffense (1st or 2nd Down): RC=95.")
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).DefLine = 95
                    Return RunBase
                ElseIf .Down = 3 Then
                    'If 3rd Down:
                    '    ToGo>7 and AI Score -2 or less, Run Chance = +30
                    If TG > 7 And Situation > 2 Then
                        RunBase = RunBase + 30
                        TrackOffense("glSDOffense (3rd 8+): +30.")
                    End If
                End If
            End If

            ' This returns 0, below the floor of 10. The clamp only applies on the
            ' full-calculation path.
            If .sHurry(.Poss) Then
                '2) SHU = Force a Pass
                RunBase = 0
                TrackOffense("Super HU : Force a Pass.")
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).DefLine = 0
            Else
                ' Setting both flags means later calls in this game state take the sHurry branch
                ' above instead of calling ForcePass again.
                If AI_Hurry_Slow.ForcePass() Then
                    .sHurry(.Poss) = True
                    .Hurry(.Poss) = True
                    RunBase = 0
                    TrackOffense("New Routine : Force a Pass.")
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).DefLine = 0
                Else
                    If glGA(glGlobal.RTSGame).OT And glUserOpt.College Then
                        ' The Then branch is empty, so the college overtime check only acts when
                        ' both teams have the same OTPoss value.
                        If Not .OTPoss(.Poss) = .OTPoss(1 - .Poss) Then
                        Else
                            Dim GoesFor2Need As Integer
                            GoesFor2Need = glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) - glGA(glGlobal.RTSGame).Pts(0, .Poss)
                            If .Down < 4 Then
                                If GoesFor2Need < 3 Then
                                    If fGetFGRating(False, 0, False) > 90 Then
                                        .AIRunForce = True
                                        TrackOffense("College OT: Force a run.")
                                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).DefLine = 100
                                        ' The returned RunBase is only the partial value worked
                                        ' out so far. The forced run is carried by AIRunForce and
                                        ' DefLine = 100.
                                        Return RunBase
                                    End If
                                End If
                            End If
                        End If
                    End If
                    'NEW CODE HERE TO RUN/PASS - ONLY FOR PC4
                    If .SlowDown(.Poss) Or .Play.SlowDownPlay Then
                        'SLOW DOWN IMPLEMENTED, FORCE A RUN
                        '3rd and <60 - 1
                        If glGA(glGlobal.RTSGame).Quarter = 4 Then
                            If .Down = 3 Then
                                If .Seconds <= 60 And .TimeOuts(1 - .Poss) = 0 Then
                                    .AIRunForce = True
                                    TrackOffense("3rd Down Last minute, no def timeouts: Force a run.")
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).DefLine = 100
                                    ' As in the overtime case, the forced run is carried by
                                    ' AIRunForce and DefLine 100, not by the returned value. The
                                    ' three forcing windows grow with the down: 3rd down within 60
                                    ' seconds, 2nd within 80, 1st within 120, each only when the
                                    ' defence has no timeouts left.
                                    Return RunBase
                                End If
                            End If
                        End If
                        'NEW 2nd Down <80 force
                        If glGA(glGlobal.RTSGame).Quarter = 4 Then
                            If .Down = 2 Then
                                If .Seconds <= 80 And .TimeOuts(1 - .Poss) = 0 Then
                                    .AIRunForce = True
                                    TrackOffense("2nd Down <80 seconds, no def timeouts: Force a run.")
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).DefLine = 100
                                    Return RunBase
                                End If
                            End If
                        End If
                        'NEW 1st Down <120 force
                        If glGA(glGlobal.RTSGame).Quarter = 4 Then
                            If .Down = 1 Then
                                If .Seconds <= 120 And .TimeOuts(1 - .Poss) = 0 Then
                                    .AIRunForce = True
                                    TrackOffense("1st Down <120 seconds, no def timeouts: Force a run.")
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).DefLine = 100
                                    Return RunBase
                                End If
                            End If
                        End If
                    End If

                    'NEW CODE HERE TO RUN/PASS - END OF PC4 SECTION
                    Dim RunBaseAdj As Integer
                    ' fGetBaseAdjustments can set AIRunForce and still return a value, so the
                    ' calculation carries on after a forced run is flagged.
                    RunBaseAdj = fGetBaseAdjustments()
                    'NEW -  HERE TO FACTOR IN THE HILL EFFECT FOR THE AI WHO CAN'T WIN - MAKE AI RUN ON SUCH SITUATIONS BC OF THE ODDS DRAIN
                    If Not .sHurry(.Poss) And Not .Hurry(.Poss) Then
                        If .Teams(.Poss).MrHillOld > 0 Then
                            If .Poss = 1 Then
                                .Poss = 1
                            End If
                            ' Only applies outside hurry modes.
                            RunBaseAdj = RunBaseAdj + 45
                            TrackOffense("The Hill Factor +50.")
                        End If
                    End If
                    RunBase = RunBase + RunBaseAdj
                    ' Red-zone personnel only counts at YardLine 80 or more and on 1st or 2nd
                    ' down.
                    If .YardLine > 79 And .Down < 3 Then
                        RunBase = RunBase + fAdjustRZ()
                    End If
                    'Got all adjustments for everything except 3rd Down
                    'Will record that Run Chance and we will use it for the Pass section on 3rd Down.
                    .AIRunStop = RunBase

                    '3rd Down Adjustment
                    Select Case .Down
                        Case 1
                            RunBase = RunBase + fGetRunChanceD1()
                        Case 2
                            RunBase = RunBase + fGetRunChanceD2()
                        Case 3
                            RunBase = RunBase + fGetRunChanceD3()
                    End Select

                    Dim HurryMod As Integer = 0

                    If .Seconds > 0 Then
                        If .Hurry(.Poss) And glGA(glGlobal.RTSGame).Quarter = 4 Then
                            ' Situation / 2 and Seconds / 60 are floating-point divisions and the
                            ' result rounds to Integer on assignment. Example: Situation 4 with
                            ' 120 seconds left gives (2 / 2) * 80 = 80; Situation 6 with 10
                            ' seconds gives 1440, which the cap below cuts down. The Seconds > 0
                            ' guard keeps the division from producing an infinite value that
                            ' cannot convert to Integer.
                            HurryMod = ((Situation / 2) / (.Seconds / 60)) * 80
                        End If
                        If .SlowDown(.Poss) And glGA(glGlobal.RTSGame).Quarter = 4 Then
                            ' When Hurry and SlowDown are both set, this overwrites the Hurry
                            ' value with the same figure, so the modifier is never doubled.
                            HurryMod = ((Situation / 2) / (.Seconds / 60)) * 80
                        End If
                    End If

                    RunBase = RunBase + HurryMod
                    TrackOffense("Score/Time Adjust= " & Format(HurryMod))

                    'RunBase cannot go over 100
                    If .Teams(.Poss).Type = 5 Then
                        If RunBase > 95 Then
                            RunBase = 95
                        End If
                    Else
                        If RunBase > 90 Then
                            RunBase = 90
                        End If
                    End If

                    If RunBase < 10 Then
                        RunBase = 10
                    End If

                    'RECORD FINAL RUN STOP HERE
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).DefLine = RunBase
                    TrackOffense("Final Run Chance= " & Format(RunBase) & " (Prior Human=" & Format(.AIRunStop) & ")")


                End If
            End If
        End With

        Return RunBase
    End Function

    Function fAdjustRZ() As Integer
        With glGame(glGlobal.RTSGame)
            'Run adjust for RB1, RB2, RB3
            Dim RZRuns As Single
            Dim RZStr As String = ""
            Dim RZP As Single
            Dim INT As Single
            Dim RunAdj As Integer = 0
            'Add Red Zone Pass Chance for Run
            '  (reduce run, since they may pass)
            RZP = .Players(.Poss).Players(.QB(.Poss)).QB.RZP + FGetRZOpt(.YardLine)
            'Add/reduce for the qb interception rating vs Paggers Int Rat for the run we showed earlier
            INT = .Players(.Poss).Players(.QB(.Poss)).QB.Intercept - .Teams(1 - .Poss).Ratings.Intercept
            RZStr = "Red Zone: RZP= " & Format(RZP * -glOptions.RedZoneP, "#.00") & ", INT= " & Format((100 - INT) * glOptions.RedZoneI, "#.00")
            RunAdj = ((-glOptions.RedZoneP) * RZP)

            If glUserOpt.College And INT > 100 Then INT = 100 '4/18/10

            ' A QB intercept rating above the defence's rating makes 100 - INT smaller, so less is
            ' added.
            RunAdj = RunAdj + (100 - INT) * glOptions.RedZoneI

            ' Only healthy backs count. RatTD 1 is worth 1 and RatTD 2 is worth 0.5, so for
            ' example a 1 and a 2 give RZRuns 1.5. Index 0 of RBNos is not read.
            For x = 1 To .Teams(.Poss).RBNos.Count - 1
                With .Players(.Poss).Players(.Teams(.Poss).RBNos(x))
                    If Not .InjNew_Inj Then
                        If .RB.RatTD = 1 Then RZRuns += 1
                        If .RB.RatTD = 2 Then RZRuns += 0.5
                    End If
                End With
            Next x

            ' The back bonus only applies in college play. Its multiplier is College_20 beyond the
            ' 94, College_15 from 90 to 94, and College_10 otherwise.
            If glUserOpt.College Then
                If .YardLine > 94 Then
                    RunAdj = RunAdj + (RZRuns * glOptions.College_20)
                ElseIf .YardLine > 89 Then
                    RunAdj = RunAdj + (RZRuns * glOptions.College_15)
                Else
                    RunAdj = RunAdj + (RZRuns * glOptions.College_10)
                End If
            End If

            TrackOffense(RZStr)
            Return RunAdj
        End With
    End Function

    Function fGetRunChanceD1() As Integer
        With glGame(glGlobal.RTSGame)
            Dim a As Integer = 0
            Dim TG As Integer
            TG = .ToGo
            If TG > 100 - .YardLine Then TG = 100 - .YardLine
            ' a is still 0 here, so AIRunStop is unchanged.
            .AIRunStop = .AIRunStop + a
            ' The human-defence tendencies are only read when the defence is not AI controlled.
            If Not .Teams(1 - .Poss).AIDef Then
                Dim Sum As Integer
                Dim Idx As Integer

                'Decrease Run Chance if they ALOT of 1 PAs recently on defense when it is striking distance.
                Dim msgStr As String = ""
                If TG < 19 Then
                    ' The check needs all four Last4APRK slots filled, meaning no space in the
                    ' string.
                    If InStr(.Teams(1 - .Poss).Last4APRK, " ") = 0 Then
                        For Idx = 1 To 4
                            If Mid(.Teams(1 - .Poss).Last4APRK, Idx, 1) = "1" Then Sum += 1
                        Next Idx
                        'Switch to deplete faster
                        If .Hurry(.Poss) Or .sHurry(.Poss) Then Sum -= 1
                        If Sum > 2 Then
                            ' Example: Sum 4 gives a reduction of 3 * RCPA.
                            a -= (Sum - 1) * glOptions.RCPA
                            msgStr = "4APRK -" & Format((Sum - 1) * glOptions.RCPA) & " : "
                        End If
                    End If
                End If

                'Decrease Run Chance if they AREN'T getting many 1 PAPlay calls over the last 4 calls on DEFENSE (most))
                '1 sigifies a 1 PA value in the String.
                Dim CurPAVal As Integer  'Cur is player's original PA if defense, Oth is pagger's defense team PA.
                Idx = 1
                Do
                    ' Mid at 11 - Idx reads characters 10, 9, 8 and 7, which are the last four of
                    ' a ten-character history.
                    If Mid(.Teams(1 - .Poss).Last4D1RunDef, 11 - Idx, 1) = "1" Then CurPAVal += 1  '1 PA of Defense
                    Idx += 1
                Loop Until Idx = 5
                Dim ValCompare As Integer
                If CurPAVal > 2 Then ValCompare = -10
                Idx = 4
                ' Every trailing run of ones of length 4 to 10 subtracts another 10. Example: ten
                ' ones give -10 from the count check plus 7 * -10 here, for -80 in total.
                Do
                    If Right(.Teams(1 - .Poss).Last4D1RunDef, Idx) = Left("1111111111", Idx) Then
                        ValCompare = ValCompare - 10
                    End If
                    Idx += 1
                Loop Until Idx > 10
                If ValCompare <> 0 Then
                    msgStr = "Last4D1RunDef -" & Format(ValCompare) & " : "
                End If
                a = a + ValCompare
                If msgStr <> "" Then TrackOffense("Human D1: " & msgStr)
                msgStr = ""
            End If

            Return a
        End With
    End Function
    Function fGetRunChanceD2() As Integer
        With glGame(glGlobal.RTSGame)
            Dim a As Integer = 0
            Dim TG As Integer
            TG = .ToGo
            If TG > 100 - .YardLine Then TG = 100 - .YardLine
            .AIRunStop = .AIRunStop + a
            If Not .Teams(1 - .Poss).AIDef Then
                Dim msgStr As String = ""
                'Decrease Run Chance if they AREN'T getting many 1 PAPlay calls over the last 4 calls on DEFENSE (most))
                '1 sigifies a 1 PA value in the String.
                Dim Sum As Integer
                Dim Idx As Integer
                Idx = 1
                Do
                    If Mid(.Teams(1 - .Poss).Last4D2RunDef, 11 - Idx, 1) = "1" Then Sum += 1  '1 PA of Defense
                    Idx += 1
                Loop Until Idx = 5
                Dim ValCompare As Integer
                If Sum > 2 Then ValCompare = -10
                Idx = 4
                Do
                    If Right(.Teams(1 - .Poss).Last4D2RunDef, Idx) = Left("1111111111", Idx) Then
                        ValCompare = ValCompare - 10
                    End If
                    Idx += 1
                Loop Until Idx > 10
                If ValCompare <> 0 Then
                    msgStr = "Last4D2RunDef -" & Format(ValCompare) & " : "
                End If
                a = a + ValCompare
                If msgStr <> "" Then TrackOffense("Human D2: " & msgStr)
                msgStr = ""
            End If
            Return a
        End With
    End Function

    Function fGetRunChanceD3() As Integer
        With glGame(glGlobal.RTSGame)
            Dim TG As Integer
            Dim msgStr As String = ""
            Dim a As Integer = 0
            Dim Sum As Integer
            Dim ValCompare As Integer

            TG = .ToGo
            If TG > 100 - .YardLine Then TG = 100 - .YardLine

            '3rd Down Adjustments
            '1) Deep in own territory, ex. not Hurry Force a Run
            If Not .Hurry(.Poss) And .YardLine < 20 Then
                If TG > 7 Then
                    a = a + 20
                    msgStr &= "+20 (In own 20, 8+ togo, not Hurry)"
                End If
            End If
            '2) Situational
            '3) Make sure not HU (even if AI loses toa  2 score pt deficit)
            If glGA(glGlobal.RTSGame).Pts(0, .Poss) < glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                'Hurry, do not adjust
            Else
                If glGA(glGlobal.RTSGame).Pts(0, .Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) < 3 Then
                    If .YardLine < 20 Then
                        Dim Situation As Integer = GetSituation()
                        If Situation <= -2 And (TG > 7 And TG < 12) Then
                            a = a + 30
                            msgStr &= "+30 (Lead Less 3 (or Level) in own 20 +30)"
                        End If
                    End If
                End If
            End If

            If msgStr <> "" Then TrackOffense("D3: " & msgStr)
            msgStr = ""

            ' For 3rd and 3 to 5, RUN3 teams get +30, Type 5 +20 and Type 4 +10.
            If .Teams(.Poss).RUN3 Then
                '2) Run Chance at this point
                If TG > 2 And TG < 6 Then
                    msgStr = "+30 RUN3 3rd and 3-5"
                    a = a + 30
                End If
            ElseIf .Teams(.Poss).Type = 5 Then
                '2) Run Chance at this point
                If TG > 2 And TG < 6 Then
                    msgStr = "+20 RUN2 3rd and 3-5"
                    a = a + 20
                End If
            ElseIf .Teams(.Poss).Type = 4 Then
                '2) Run Chance at this point
                If TG > 2 And TG < 6 Then
                    msgStr = "+10 RUN1 3rd and 3-5"
                    a = a + 10
                End If
            End If

            If msgStr <> "" Then TrackOffense("D3: " & msgStr)

            ' This is recorded before the human-defence reduction, so AIRunStop never includes
            ' that reduction.
            .AIRunStop = .AIRunStop + a

            '4) 3rd down Hurry must complete Pass on the play!
            If Not .Teams(1 - .Poss).AIDef Then
                msgStr = ""
                Dim Idx As Integer
                'Decrease Run Chance if they AREN'T getting many 1 PAPlay calls over the last 4 calls on DEFENSE (most))
                '1 sigifies a 1 PA value in the String.
                Idx = 1
                Do
                    If Mid(.Teams(1 - .Poss).Last4D3RunDef, 11 - Idx, 1) = "1" Then Sum += 1  '1 PA of Defense
                    Idx += 1
                Loop Until Idx = 5
                If Sum > 2 Then ValCompare = -10
                Idx = 4
                Do
                    If Right(.Teams(1 - .Poss).Last4D3RunDef, Idx) = Left("1111111111", Idx) Then
                        ValCompare = ValCompare - 10
                    End If
                    Idx += 1
                Loop Until Idx > 10
                If ValCompare <> 0 Then
                    msgStr = "Last4D3RunDef -" & Format(ValCompare) & " : "
                End If
                If msgStr <> "" Then TrackOffense("Human D3: " & msgStr)
                msgStr = ""
            End If

            ' ValCompare stays 0 when the defence is AI controlled.
            a = a + ValCompare

            Return a
        End With
    End Function

    ''' <summary>
    ''' No return type is declared. MainAdjust is an Object holding the Double from Val, so the sums
    ''' are late bound and the caller converts them.
    ''' </summary>
    Function fGetBaseAdjustments()
        With glGame(glGlobal.RTSGame)
            Dim MainAdjust As Object
            Dim SecondAdjust As Integer
            Dim ToGo As Integer
            Dim PBP1 As Integer
            Dim BestTD As Integer
            Dim BestRZ As Integer
            Dim msgStr As String = ""
            Dim SitID As Integer
            'Default adjustment
            'Base Adjust on ToGo and Down
            ToGo = .ToGo
            '(Need to deduct 100-YardLine if ToGo is greater to find proper line to use)
            SitID = .Down
            If SitID = 5 Then SitID = 4
            If ToGo > 100 - .YardLine Then ToGo = 100 - .YardLine
            'Look for Goal Line Situation (1 to 3 ToGo within our 20, not Slow Down)
            If ToGo < 3 And .YardLine > 79 Then
                ' A lower RatTD is better. The search starts at 5 and keeps the lowest among
                ' healthy backs and the QB sneak.
                BestTD = 5  'Order to code for A, B and C TD RBs=1.
                BestRZ = 0  'Order to code for RZ rated wrs.
                ' Each AIRP entry is a string of three-character numeric fields. Characters 1-3
                ' hold the main adjustment, 4-6 the hurry or first extra value, 7-9 the slow-down
                ' or second, then 10-12, 13-15 and 16-18.
                MainAdjust = Val(Mid(glTables.AIRP(11, SitID), 1, 3))
                msgStr = "Main Adjustment= " & Format(MainAdjust)
                'Order to code for RBNos.  Want to find the best TD rating we have available
                Dim Obj As c_PlayerStats
                For x = 1 To .Teams(.Poss).RBNos.Count - 1
                    Obj = .Players(.Poss).Players(.Teams(.Poss).RBNos(x))
                    With Obj
                        If Not .InjNew_Inj Then
                            If .RB.RatTD < BestTD Then BestTD = .RB.RatTD
                        End If
                    End With
                Next
                'TD comes from the QBSneak if that's what we use
                If .Players(.Poss).Players(.QB(.Poss)).QBRB.Sneak < BestTD Then BestTD = .Players(.Poss).Players(.QB(.Poss)).QBRB.Sneak

                Dim Obj4 As c_PlayerStats
                For x = 1 To .Teams(.Poss).RecNos.Count - 1
                    Obj4 = .Players(.Poss).Players(.Teams(.Poss).RecNos(x))
                    With Obj4
                        If Not .InjNew_Inj Then
                            'Order to code for RZRat or RZPlus #s (unusual for WR only, usually 0 and 1)
                            If .Rec.RZRat > 0 Then
                                ' Any RZRat gives BestRZ 1, and RZPlus n raises it to n + 1 when
                                ' that is higher.
                                If BestRZ = 0 Then BestRZ = 1
                            End If
                            If .Rec.RZPlus > 0 Then
                                If BestRZ < .Rec.RZPlus + 1 Then BestRZ = .Rec.RZPlus + 1
                            End If
                        End If
                    End With
                Next x

                msgStr = msgStr & ". BestTD=" & Format(BestTD) & ", BestRZ=" & Format(BestRZ)

                'Get Second Adjustment
                If BestTD = 1 Then SecondAdjust = Val(Mid(glTables.AIRP(11, SitID), 4, 3))
                If BestTD = 2 Then SecondAdjust = Val(Mid(glTables.AIRP(11, SitID), 7, 3))
                If BestRZ = 1 Then SecondAdjust = SecondAdjust + Val(Mid(glTables.AIRP(11, SitID), 10, 3))
                If BestRZ = 2 Then SecondAdjust = SecondAdjust + Val(Mid(glTables.AIRP(11, SitID), 13, 3))
                If BestRZ = 3 Then SecondAdjust = SecondAdjust + Val(Mid(glTables.AIRP(11, SitID), 16, 3))
                If SecondAdjust <> 0 Then
                    msgStr = msgStr & ", Adj= " & Format(SecondAdjust)
                End If
                TrackOffense(msgStr)

                Return MainAdjust + SecondAdjust
            End If

            'Look for 1 to 2 ToGo within 20-YardLine Situation (1 to 3 ToGo within our 20, not Slow Down)
            If ToGo < 3 And .YardLine < 81 And SitID < 5 Then
                If .Down = 4 Then .Down = 4
                MainAdjust = Val(Mid(glTables.AIRP(12, SitID), 1, 3))
                msgStr = "Main Adjustment= " & Format(MainAdjust)
                TrackOffense(msgStr)

                Return MainAdjust + SecondAdjust
            End If

            '0) Complex routine for CLose To Goal, if Hu and Slow Down
            If .YardLine < 11 Then
                Select Case ToGo
                    Case 3 To 7
                        PBP1 = 5
                    Case 8 To 10
                        PBP1 = 6
                    Case Is > 10
                        PBP1 = 7
                End Select

                If .YardLine > 5 Then
                    PBP1 = PBP1 + 3
                End If

                MainAdjust = Val(Mid(glTables.AIRP(PBP1, SitID), 1, 3))
                msgStr = "Main Adjustment= " & Format(MainAdjust)

                If .Hurry(.Poss) Then
                    SecondAdjust = Val(Mid(glTables.AIRP(PBP1, SitID), 4, 3))
                    If .NQHurry(.Poss) Then
                        ' SecondAdjust is Integer, so halving rounds to the nearest even number on
                        ' a tie. Example: 5 gives 2 and 7 gives 4.
                        SecondAdjust = SecondAdjust / 2
                        msgStr = msgStr & ", Hurry= " & Format(SecondAdjust) & " (/2 NQHU)"
                    Else
                        msgStr = msgStr & ", Hurry= " & Format(SecondAdjust)
                    End If
                End If

                ' Slow-down replaces the hurry value rather than adding to it.
                If .SlowDown(.Poss) Then
                    SecondAdjust = Val(Mid(glTables.AIRP(PBP1, SitID), 7, 3))
                    msgStr = msgStr & ", SlowDown= " & Format(SecondAdjust)
                End If
                TrackOffense(msgStr)
                Return MainAdjust + SecondAdjust
            End If
            'END OF 0)

            Select Case ToGo
                Case 3 To 4
                    PBP1 = 1
                Case 5 To 7
                    PBP1 = 2
                Case 8 To 10
                    PBP1 = 3
                Case Is > 10
                    PBP1 = 4
            End Select

            '1) Standard Advanced Adjustments (not Red Zone, not Slow Down, not College 3 and out Bonus
            '   for Run chance if 3 and out is happening AI on Destroyer (might be able to apply this to all...)

            MainAdjust = Val(Mid(glTables.AIRP(PBP1, SitID), 1, 3))

            'Added code to account for RUN3's vs   AI area  12/29/07
            If SitID = 3 Or (SitID = 2 And PBP1 = 4) Then  '2nd and >10 OR 3rd
                If .Teams(.Poss).RUN3 Then
                    'Adjust to 1/3 the rate on this
                    MainAdjust = Int(MainAdjust / 3)
                    msgStr = msgStr & ", Main Adjustment/3 (RUN3 - 3rd, 2nd>10)"
                    TrackOffense(msgStr)
                ElseIf .Teams(.Poss).Type = 5 Then
                    MainAdjust = Int(MainAdjust / 2)
                    msgStr = msgStr & ", Main Adjustment/2 (RUN3 - 3rd, 2nd>10)"
                    TrackOffense(msgStr)
                End If
            End If
            'End new code

            msgStr = "Main Adjustment= " & Format(MainAdjust)

            'Get Second Adjustment
            If .Hurry(.Poss) Then
                SecondAdjust = Val(Mid(glTables.AIRP(PBP1, SitID), 4, 3))
                If .NQHurry(.Poss) Then
                    SecondAdjust = SecondAdjust / 2
                    msgStr = msgStr & ", Hurry= " & Format(SecondAdjust) & " (/2 NQHU)"
                Else
                    If .Teams(.Poss).RUN3 Then
                        SecondAdjust = SecondAdjust / 3
                        msgStr = msgStr & ", Hurry= " & Format(SecondAdjust) & " (/3 RUN3)"
                    ElseIf .Teams(.Poss).Type = 5 Then
                        SecondAdjust = SecondAdjust / 2
                        msgStr = msgStr & ", Hurry= " & Format(SecondAdjust) & " (/2 RUN2)"
                    Else
                        'Retain (no mod)
                        msgStr = msgStr & ", Hurry= " & Format(SecondAdjust)
                    End If
                End If
            End If

            ' If both modes are set, the slow-down column replaces the hurry value.
            If .SlowDown(.Poss) Then
                SecondAdjust = Val(Mid(glTables.AIRP(PBP1, SitID), 7, 3))
                msgStr = msgStr & ", SlowDown= " & Format(SecondAdjust)
            End If

            MainAdjust = MainAdjust + SecondAdjust

            'If Slow Hurry Up or Big Slow Hurry Up the AI must run the ball on this play
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).BigSlowHurryUp Or glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SlowHurryUp Then
                msgStr &= ", BSHU,SLHU= FORCERUN"
                ' The adjustment is still returned as usual. The forced run is carried only by
                ' AIRunForce.
                .AIRunForce = True
            End If
            TrackOffense(msgStr)

            Return MainAdjust
        End With
    End Function

#End Region
End Module
