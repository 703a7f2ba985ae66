''' <summary>
''' Sets the AI's clock-management choices from the quarter, the clock, field position, the score
''' and the value returned by GetSituation, which each routine reads once at its start.
''' fGetSlowDownDef and ForcePass return yes/no answers, AIGetBigHurryDef estimates whether the
''' offense needs its fastest tempo, and GetNewHurry writes BigHurryUp, SlowHurryUp and
''' BigSlowHurryUp onto the current entry GAPBP(.PBPNo). Both time estimates use one formula: one
''' plus the whole 20-yard blocks to the 79 (Situation 0 or -1) or the 99 yard line, times seconds
''' per block, less 20 seconds per remaining offensive timeout.
''' </summary>
Module AI_Hurry_Slow
    ''' <summary>
    ''' Only the fourth quarter can return True, and any one matching rule is enough. Outside
    ''' college rules, Situation 3 with 300 seconds left fails the 420 rule (needs above 3) but
    ''' meets the 360 rule, so it returns True. Under college rules the same case returns False,
    ''' because Situation 1 to 3 qualifies only from 240 seconds down and higher values only from
    ''' 120.
    ''' </summary>
    Public Function fGetSlowDownDef() As Boolean
        Dim ReturnValue As Boolean
        ReturnValue = False

        Dim Situation As Integer
        Situation = GetSituation()

        With glGame(glGlobal.RTSGame)
            If glGA(glGlobal.RTSGame).Quarter = 4 Then
                If Not glUserOpt.College Then
                    If .Seconds < 420 And Situation > 3 Then ReturnValue = True
                    If .Seconds < 360 And Situation > 2 Then ReturnValue = True
                    If .Seconds < 240 And Situation > 0 Then ReturnValue = True
                    If Situation > 4 And .Seconds < 660 Then ReturnValue = True
                Else
                    If Not Situation > 3 Then
                        If .Seconds <= 240 And Situation > 0 Then ReturnValue = True
                    End If
                    If .Seconds <= 120 And Situation > 0 Then ReturnValue = True
                End If
            End If
        End With

        Return ReturnValue
    End Function

    Public Sub GetNewHurry()
        'The purpose of this Sub is to get a new hurry up situation only if it is not caused by scoring

        Dim Situation As Integer
        Situation = GetSituation()

        Dim FGRange As Boolean
        Dim LagAmt As Integer
        Dim SecondsLeft As Integer
        Dim YardsToFG As Integer
        With glGame(glGlobal.RTSGame)
            'If not end of the first or third quarter -- we are not dealing with a two minute warning theae
            If glGA(glGlobal.RTSGame).Quarter = 1 Or glGA(glGlobal.RTSGame).Quarter = 3 Or .Seconds >= 120 Then Exit Sub

            'If they can make a field goal; let's give the offense some time to kick it
            If Situation = 0 Or Situation = -1 Then
                FGRange = True
            End If

            ' Outside the second quarter, the flags are set only when the possessing team is tied
            ' or trails by no more than three times TDValue.
            If Not glGA(glGlobal.RTSGame).Quarter = 2 Then
                Select Case (glGA(glGlobal.RTSGame).Pts(0, .Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss))
                    Case Is < 0 - (.TDValue * 3)
                        Exit Sub
                    Case Is > 0
                        Exit Sub
                End Select
            End If

            'If it is 4th and Goal -- do not Do anything
            If glGA(glGlobal.RTSGame).Quarter = 4 Then
                If .Down = 4 Then
                    If Situation = 0 Then Exit Sub
                End If
            End If

            ' Int(3.5) is 3, so Situation -4 gives a lag of 100 + 4*30 = 220 seconds and -3 gives
            ' 190; a deficit beyond twice TDValue replaces either with 520.
            If Situation = -4 Then
                LagAmt = 100 + ((1 + Int(3.5)) * 30)
            End If
            If Situation = -3 Then
                LagAmt = 100 + ((1 + Int(2.5)) * 30)
            End If

            If (glGA(glGlobal.RTSGame).Pts(0, .Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss)) < (0 - .TDValue * 2) Then LagAmt = 200 + ((1 + Int(3.0)) * 80)

            If FGRange = True Then
                ' From YardLine 39 outside range, (99-39)/20 = 3 blocks, so 4*30 = 120 seconds;
                ' Int rounds down, so a position past the target line gives 0.
                SecondsLeft = (1 + Int((79 - .YardLine) / 20)) * 30
            Else
                SecondsLeft = (1 + Int((99 - .YardLine) / 20)) * 30
            End If

            'If it is the end of the Game Do not make lag times
            If glGA(glGlobal.RTSGame).Quarter = 4 And FGRange = False Then
                If .Seconds < 60 Then
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).BigHurryUp = True
                    Exit Sub
                End If
            End If

            'Do Not have two minute lag time in first half or quarter value will be zero in first half
            If glGA(glGlobal.RTSGame).Quarter = 2 Or (glGA(glGlobal.RTSGame).Quarter = 5 And .ActualQuarters Mod 2 = 0) Then LagAmt = 0

            ' Example: fourth quarter, Situation -3, YardLine 39 outside range, 2 timeouts gives
            ' 120 + 190 - 40 = 270, at least any Seconds below 120, so BigHurryUp is set.
            SecondsLeft = SecondsLeft + LagAmt - (20 * .TimeOuts(.Poss))

            If SecondsLeft >= .Seconds Then
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).BigHurryUp = True
            End If

            ' Only Situation 0 is adjusted here. Each passing check clears BigHurryUp, and the 75
            ' check runs second, so when both pass BigSlowHurryUp stays set and SlowHurryUp is
            ' cleared.
            If FGRange = True And Situation = 0 Then
                YardsToFG = 100 - .YardLine
                If Not (fGetFGPct(50) < YardsToFG) Then
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).BigHurryUp = False
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SlowHurryUp = True
                End If
                If Not (fGetFGPct(75) < YardsToFG) Then
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).BigHurryUp = False
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).BigSlowHurryUp = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SlowHurryUp = False
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Same estimate as GetNewHurry but at 40 seconds per block with no lag, and only for Situation
    ''' -4 to 0 in the fourth quarter or later under 120 seconds. From YardLine 60 in range,
    ''' (79-60)/20 rounds down to 0, giving 40; with one timeout that is 20, so True only at 20
    ''' seconds or fewer, unless a field-goal check vetoes it, which here also covers Situation -1.
    ''' </summary>
    Public Function AIGetBigHurryDef() As Boolean
        Dim ReturnValue As Boolean
        ReturnValue = False

        Dim FGRange As Boolean
        Dim SecondsLeft As Integer
        Dim YardsToFG As Integer
        Dim Situation As Integer
        Situation = GetSituation()

        With glGame(glGlobal.RTSGame)
            If Situation = 0 Or Situation = -1 Then FGRange = True
            If Situation >= -4 And Situation <= 0 Then
                If glGA(glGlobal.RTSGame).Quarter >= 4 And .Seconds < 120 Then
                    If Not FGRange And .Seconds < 60 Then
                        ReturnValue = True
                    Else
                        If FGRange = True Then
                            SecondsLeft = (1 + Int((79 - .YardLine) / 20)) * 40
                        Else
                            SecondsLeft = (1 + Int((99 - .YardLine) / 20)) * 40
                        End If
                        SecondsLeft = SecondsLeft - (20 * .TimeOuts(.Poss))
                        If SecondsLeft >= .Seconds Then ReturnValue = True

                        If FGRange = True Then
                            YardsToFG = 100 - .YardLine
                            If Not (fGetFGPct(50) < YardsToFG) Then ReturnValue = False
                            If Not (fGetFGPct(75) < YardsToFG) Then ReturnValue = False
                        End If
                    End If
                End If
            End If
        End With

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Returns True only in the last 60 seconds with no offensive timeouts left: in the second
    ''' quarter for Situation -3 to 2 past YardLine 35, or in the fourth quarter for Situation -2 to
    ''' 0.
    ''' </summary>
    Public Function ForcePass() As Boolean
        Dim Situation As Integer
        Situation = GetSituation()

        With glGame(glGlobal.RTSGame)
            If Not .Seconds <= 60 Then Return False

            If glGA(glGlobal.RTSGame).Quarter = 2 Then
                If Situation < -3 Or Situation > 2 Then Return False
            End If
            If glGA(glGlobal.RTSGame).Quarter = 4 Then
                If Situation < -2 Or Situation > 0 Then Return False
            End If
            If glGA(glGlobal.RTSGame).Quarter = 1 Or glGA(glGlobal.RTSGame).Quarter = 3 Or glGA(glGlobal.RTSGame).Quarter > 4 Then Return False

            If glGA(glGlobal.RTSGame).Quarter = 2 Then
                If .YardLine > 35 Then
                    If .TimeOuts(.Poss) = 0 Then
                        Return True
                    End If
                End If
            End If

            If glGA(glGlobal.RTSGame).Quarter = 4 Then
                If .TimeOuts(.Poss) = 0 Then
                    Return True
                End If
            End If

        End With

        Return False
    End Function
End Module
