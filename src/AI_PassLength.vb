''' <summary>
''' Picks the pass depth for an AI-called pass play by shaping a five-slot weight table and then
''' rolling against it; per the module's own labels, slot 1 is long and slot 5 is short.
''' GetPassLengthNew drives the work. It loads the offense's weights into mBasePass and runs
''' situational stages in order. Each stage clears mAdj, writes per-slot deltas, logs them with
''' TrackPass, adds them with AddPass and repairs negative slots with ZeroandBalance. The scouting
''' helpers read the defense's recent blitz and play strings, and fGetScreenPass sets the screen
''' chance for slot 5. SetPlayAction reads the chosen PassLength while GetPassLengthNew reads
''' PlayAction, so each result depends on which of the two runs first.
''' </summary>
Module AI_PassLength
    ''' <summary>
    ''' Pending per-slot deltas, indices 1-5. The array is unallocated until GetPassLengthNew runs
    ''' ReDim mAdj(5), so TrackPass, AddPass, ZeroandBalance, NewD1Adj and NewD3Adj all need that to
    ''' have happened; each ReDim also resets every entry to zero.
    ''' </summary>
    Dim mAdj() As Integer
    ''' <summary>
    ''' Current weights in indices 1-5; index 0 is never used. Stages that force an outcome set
    ''' totals of 1000, matching the fRand(1000, 1) roll in GetPassLengthNew.
    ''' </summary>
    Dim mBasePass(5) As Integer


    ''' <summary>
    ''' Reads only mBasePass, so it can log before mAdj exists, as the "Base" entry does.
    ''' </summary>
    Public Sub TrackBasePass(ByVal sText As String)

        sText = sText + ": " + Format(mBasePass(1), "") + " - "
        sText = sText + Format(mBasePass(2), "") + " - "
        sText = sText + Format(mBasePass(3), "") + " - "
        sText = sText + Format(mBasePass(4), "") + " - "
        sText = sText + Format(mBasePass(5), "")
        TrackOffense(sText)

    End Sub
    ''' <summary>
    ''' A negative delta is shown as its magnitude in parentheses, so mAdj = {0, -30, 30, 0, 0} with
    ''' label "X" logs "X: 0 -  (30) -  30 -  0 -  0". It only logs; nothing changes until AddPass.
    ''' </summary>
    Public Sub TrackPass(ByVal sText As String)

        If mAdj(1) < 0 Then
            sText = sText + ": (" + Format(0 - mAdj(1), "") + ") - "
        Else : sText = sText + ": " + Format(mAdj(1), "") + " - "
        End If

        If mAdj(2) < 0 Then
            sText = sText + " (" + Format(0 - mAdj(2), "") + ") - "
        Else : sText = sText + " " + Format(mAdj(2), "") + " - "
        End If

        If mAdj(3) < 0 Then
            sText = sText + " (" + Format(0 - mAdj(3), "") + ") - "
        Else : sText = sText + " " + Format(mAdj(3), "") + " - "
        End If

        If mAdj(4) < 0 Then
            sText = sText + " (" + Format(0 - mAdj(4), "") + ") - "
        Else : sText = sText + " " + Format(mAdj(4), "") + " - "
        End If

        If mAdj(5) < 0 Then
            sText = sText + " (" + Format(0 - mAdj(5), "") + ")"
        Else : sText = sText + " " + Format(mAdj(5), "")
        End If
        TrackOffense(sText)

    End Sub
    ''' <summary>
    ''' Counts "1" characters among the first ten of Last10Blitz for the team at 1 - .Poss, the side
    ''' without the ball. Mid returns an empty string past the end, so a shorter string just yields
    ''' a lower count; "1101000010" gives 4.
    ''' </summary>
    Public Function fGetNoBlitzes() As Integer

        Dim mNo As Integer = 0

        With glGame(glGlobal.RTSGame)

            For mCount = 1 To 10
                If Mid(.Teams(1 - .Poss).Last10Blitz, mCount, 1) = "1" Then mNo += 1
            Next

            TrackOffense("Passlength: NoBlitzes=" + Format(mNo, "") + " (" + .Teams(1 - .Poss).Last10Blitz + ")")

        End With

        Return mNo

    End Function
    ''' <summary>
    ''' Counts "1" characters in the first four of Last4APRK, but returns 0 whenever the string
    ''' still holds a space. An offensive hurry-up takes one off, so "1101" gives 3 (2 under hurry)
    ''' and "0000" under hurry gives -1. Callers act only on values above 2.
    ''' </summary>
    Public Function fGetRK4() As Integer

        Dim mRK As Integer = 0

        With glGame(glGlobal.RTSGame)

            If InStr(.Teams(1 - .Poss).Last4APRK, " ") = 0 Then 'Not less than 4 plays yet

                For mCount = 1 To 4
                    If Mid(.Teams(1 - .Poss).Last4APRK, mCount, 1) = "1" Then mRK += 1
                Next

                If .Hurry(.Poss) Or .sHurry(.Poss) Then 'Possible change due to Hurry Up
                    mRK -= 1
                End If
            End If

            TrackOffense("Passlength: RK4=" + Format(mRK, "") + " (" + .Teams(1 - .Poss).Last4APRK + ")")

        End With

        Return mRK

    End Function
    ''' <summary>
    ''' Returns -1, the Integer form of True, so the Boolean sAP in GetPassLengthNew becomes True.
    ''' The threshold follows the offense's Type: 4 for Type 1, 5 for Types 2-3, 7 for Types 4-5.
    ''' For any other Type mTgt stays 0 and every non-negative APFreq sets the flag.
    ''' </summary>
    Public Function fGetAP() As Integer

        Dim mAP As Integer 'Zeros, since modified from zero when set
        Dim mTgt As Integer
        Dim mAPFlag As String = "False"

        With glGame(glGlobal.RTSGame)

            Select Case .Teams(.Poss).Type

                Case 1
                    mTgt = 4
                Case 2, 3
                    mTgt = 5
                Case 4, 5
                    mTgt = 7

            End Select

            If .Teams(1 - .Poss).APFreq >= mTgt Then

                mAP = -1
                mAPFlag = "True"

            End If

            TrackOffense("Passlength: APFlag=" + mAPFlag + " (TGT= " + Format(mTgt, "") + ", Count= " + Format(.Teams(1 - .Poss).APFreq, "") + ")")

        End With

        Return mAP

    End Function
    ''' <summary>
    ''' Same as fGetAP, but the count must exceed the threshold rather than reach it; for a Type 1
    ''' offense an APFreq of 4 sets AP but not AP1, while 5 sets both.
    ''' </summary>
    Public Function fGetAP1() As Integer

        Dim mAP1 As Integer 'Zeros, since modified from zero when set
        Dim mTgt As Integer
        Dim mAPFlag As String = "False"

        With glGame(glGlobal.RTSGame)

            Select Case .Teams(.Poss).Type

                Case 1
                    mTgt = 4
                Case 2, 3
                    mTgt = 5
                Case 4, 5
                    mTgt = 7

            End Select

            If .Teams(1 - .Poss).APFreq > mTgt Then

                mAP1 = -1
                mAPFlag = "True"

            End If

            TrackOffense("Passlength: AP1Flag=" + mAPFlag + " (TGT= " + Format(mTgt, "") + ", Count= " + Format(.Teams(1 - .Poss).APFreq, "") + ")")

        End With

        Return mAP1

    End Function
    ''' <summary>
    ''' Three-play version of fGetNoBlitzes, returning 0 to 3; GetPassLengthNew and fGetScreenPass
    ''' test the exact values 2 and 3.
    ''' </summary>
    Public Function fGetNo3Blitzes() As Integer

        Dim mNo As Integer = 0

        With glGame(glGlobal.RTSGame)

            For mCount = 1 To 3
                If Mid(.Teams(1 - .Poss).Last3Blitz, mCount, 1) = "1" Then mNo += 1
            Next

            TrackOffense("Passlength: No3Blitzes=" + Format(mNo, "") + " (" + .Teams(1 - .Poss).Last3Blitz + ")")

        End With

        Return mNo

    End Function
    ''' <summary>
    ''' Leaves mAdj intact. ZeroandBalance relies on that to decide whether to log, and it means a
    ''' second call would apply the same deltas again.
    ''' </summary>
    Public Sub AddPass()

        For mCount = 1 To 5
            mBasePass(mCount) += mAdj(mCount)
        Next

    End Sub
    ''' <summary>
    ''' Clears negative weights by pushing each deficit into a neighbour, keeping the five-slot sum
    ''' unchanged. The first sweep carries deficits toward slot 5 and the second carries them back
    ''' toward slot 1; {100, -30, 200, 0, 0} becomes {100, 0, 170, 0, 0}.
    ''' </summary>
    Public Sub ZeroandBalance()

        Dim mChange As Boolean

        For sCount = 1 To 4
            If mBasePass(sCount) < 0 Then
                mBasePass(sCount + 1) += mBasePass(sCount)
                mBasePass(sCount) = 0
                mChange = True
            End If
        Next

        For sCount = 5 To 2 Step -1
            If mBasePass(sCount) < 0 Then
                mBasePass(sCount - 1) += mBasePass(sCount)
                mBasePass(sCount) = 0
                mChange = True
            End If
        Next

        ' The log is keyed on mAdj, not on whether a slot moved, so this must run before mAdj is
        ' reset; every caller runs it straight after AddPass.
        If mAdj(1) <> 0 Or mAdj(2) <> 0 Or mAdj(3) <> 0 Or mAdj(4) <> 0 Or mAdj(5) <> 0 Then
            TrackBasePass("Zero and Balance")
        End If

    End Sub
    ''' <summary>
    ''' Moves a sixth of slot 3 into slot 4. The / operator yields a Double that is rounded when
    ''' stored as Integer, and both entries round the same magnitude, so they cancel: slot 3 = 200
    ''' gives -33 and +33.
    ''' </summary>
    Public Sub NewD1Adj(ByVal sToGo As Integer)

        mAdj(3) = (0 - mBasePass(3)) / 6
        mAdj(4) = mBasePass(3) / 6
        TrackPass("D1 NEW")
        AddPass()
        ZeroandBalance()

    End Sub
    ''' <summary>
    ''' For 1-2 to go, half of slot 2 moves to slot 4. For 9-12 to go, slot 4 is emptied, with three
    ''' quarters going to slot 3 and a quarter to slot 5; slot 4 = 90 gives +68, +22 and -90 after
    ''' half-to-even rounding. Other distances leave mAdj at zero.
    ''' </summary>
    Public Sub NewD3Adj(ByVal sToGo As Integer)

        Select Case sToGo

            Case 1 To 2 '3rd/4th and 1-2
                mAdj(4) = mBasePass(2) / 2
                mAdj(2) = (0 - mBasePass(2)) / 2
            Case 9 To 12 '3rd and 9-12
                mAdj(3) = mBasePass(4) * 0.75
                mAdj(5) = mBasePass(4) * 0.25
                mAdj(4) = 0 - mBasePass(4)

        End Select

        TrackPass("D3 NEW")
        AddPass()
        ZeroandBalance()

    End Sub
    ''' <summary>
    ''' Sets .Play.PassLength and .Play.PlayNumber. Later stages see the weights left by earlier
    ''' ones, so the order matters: base and pass mix, down stages, AP1, forced tables, slow
    ''' hurry-up, SDOffense, last play, red zone, then the roll and post-roll overrides. Passing
    ''' True for sSwitch skips fGetScreenPass and leaves mDest at 0.
    ''' </summary>
    Public Sub GetPassLengthNew(ByVal sSwitch As Boolean)

        Dim sToGo As Integer
        Dim sB10 As Integer
        Dim sAP As Boolean
        Dim sAP1 As Boolean
        Dim sRK4 As Integer
        Dim sB3 As Integer
        Dim sLast As Integer
        Dim sNoReturn As Boolean

        With glGame(glGlobal.RTSGame)

            'This code sets up -- game situation and playcall decisions

            sToGo = .ToGo
            ' Caps the distance at the yards left to the goal line; at YardLine 95 with 10 to go,
            ' sToGo becomes 5.
            If .YardLine + .ToGo > 100 Then sToGo = 100 - .YardLine

            ' Scouting runs only when the defending side is not AI-controlled and the offense is.
            ' Otherwise every value keeps its default of 0 or False and each stage that tests them
            ' stays inactive. sAP and sAP1 are set only on downs 1-2, so the AP1 stage can fire
            ' only there.
            If .Teams(1 - .Poss).AIDef = False And .Teams(.Poss).AIOff = True Then

                'Get Blitzes - Used for D1, D2, D3, D4
                sB10 = fGetNoBlitzes()

                'Get AP - Used for D1, D2
                If .Down < 3 Then sAP = fGetAP()

                'Get AP1 - Used for D1, D2, D3
                If .Down < 3 Then sAP1 = fGetAP1()

                'Get RK4 - Used for D1
                If .Down = 1 And sToGo < 19 Then sRK4 = fGetRK4()

                'Get B3 - Used for D3
                sB3 = fGetNo3Blitzes()

            End If

            'Start with base pass
            mBasePass(1) = CInt(.Teams(.Poss).Pass(1))
            mBasePass(2) = CInt(.Teams(.Poss).Pass(2))
            mBasePass(3) = CInt(.Teams(.Poss).Pass(3))
            mBasePass(4) = CInt(.Teams(.Poss).Pass(4))
            mBasePass(5) = CInt(.Teams(.Poss).Pass(5))

            'Take 20% Max of Long and move to Short Even
            If mBasePass(1) > 20 Then
                ' Each shift fires only when the slot holds more than the amount moved, so slot 1
                ' = 20 is left alone while 25 becomes 5 with +20 on slot 5.
                mBasePass(1) -= 20
                mBasePass(5) += 20
            End If

            'Take 10% Max of Medium Long and move to Medium Short
            If mBasePass(2) > 10 Then
                mBasePass(2) -= 10
                mBasePass(4) += 10
            End If

            ' The optional YPPAdj pass repeats the same shifts with smaller amounts; the loop runs
            ' exactly once.
            If glSeasonOpt.YPPAdj = True Then
                For mCount = 1 To 1

                    If mBasePass(1) > 10 Then
                        mBasePass(1) -= 10
                        mBasePass(5) += 10
                    End If

                    If mBasePass(2) > 5 Then
                        mBasePass(2) -= 5
                        mBasePass(4) += 5
                    End If

                Next
            End If

            TrackBasePass("Base")

            'Get Ready for Adjustments
            ReDim mAdj(5)

            'Use ZerosandBalance ONLY if zeroing mAdj, else call AddPass

            'Adjust for Pass Mix
            mAdj(5) = -10 * glOptions.PassMixAdj
            ' Takes 10 per PassMixAdj unit from slot 5 and splits it between slots 3 and 4, for a
            ' net of zero; PassMixAdj = 2 gives -20, +10, +10. A negative setting moves weight the
            ' other way, and ZeroandBalance absorbs any slot that goes below zero.
            mAdj(4) = 5 * glOptions.PassMixAdj
            mAdj(3) = 5 * glOptions.PassMixAdj
            TrackPass("New Pass Mix Adj")
            AddPass()
            ZeroandBalance()

            'D1
IsD1:       ReDim mAdj(5)

            ' The first-down blocks assign mAdj entries rather than add to them, so a later
            ' matching block overwrites the slots it sets; only the MS shift adds on top. If the
            ' RK4 block and the blitz block both fire, the blitz values replace every RK4 value.
            If .Down = 1 Then

' With sRK4 = 4 and PAMix = 10 this gives {+20, +20, 0, -20, -20}. This block and the next differ
' only in whether slot 1 is positive or zero.
IsD1A:          If sRK4 > 2 And mBasePass(1) > 0 Then
                    mAdj(1) = (sRK4 - 2) * glOptions.PAMix
                    mAdj(2) = (sRK4 - 2) * glOptions.PAMix
                    mAdj(4) = (0 - (sRK4 - 2)) * glOptions.PAMix
                    mAdj(5) = (0 - (sRK4 - 2)) * glOptions.PAMix
                    TrackPass("D1, RK4>2, L=0")
                End If

IsD1B:          If sRK4 > 2 And mBasePass(2) > 0 And mBasePass(1) = 0 Then
                    mAdj(2) = (sRK4 - 2) * glOptions.PAMix
                    mAdj(3) = (sRK4 - 2) * glOptions.PAMix
                    mAdj(4) = (0 - (sRK4 - 2)) * glOptions.PAMix
                    mAdj(5) = (0 - (sRK4 - 2)) * glOptions.PAMix
                    TrackPass("D1, RK4>2, L>0")
                End If

' Each blitz beyond three in the last ten moves 40 out of each of slots 1-3 and 60 into each of
' slots 4-5, net zero; sB10 = 5 gives {-80, -80, -80, +120, +120}. sNoReturn also feeds the Set
' Blitz section and fGetScreenPass.
IsD1C:          If sB10 > 3 Then
                    mAdj(1) = (0 - (sB10 - 3)) * 40
                    mAdj(2) = (0 - (sB10 - 3)) * 40
                    mAdj(3) = (0 - (sB10 - 3)) * 40
                    mAdj(4) = (sB10 - 3) * 60
                    mAdj(5) = (sB10 - 3) * 60
                    TrackPass("D1, B10>2")
                    sNoReturn = True
                End If

                ' Moves a quarter of slot 4 (NQHurry) or half of it into slot 3, replacing any
                ' slot 3 and 4 entries set above.
                If .Hurry(.Poss) Or .sHurry(.Poss) Then
                    If .NQHurry(.Poss) = True Then
                        mAdj(3) = mBasePass(4) / 4
                        mAdj(4) = (0 - mBasePass(4)) / 4
                        TrackPass("D1, Hurry NQHU")
                    Else
                        mAdj(3) = mBasePass(4) / 2
                        mAdj(4) = (0 - mBasePass(4)) / 2
                        TrackPass("D1, Hurry")
                    End If
                End If

                'MS Shift
                mAdj(4) += mBasePass(3) / 6
                ' Adds to whatever is already pending, and NewD1Adj then repeats the shift on the
                ' updated weights. With nothing else pending, slot 3 = 300 becomes 250 and then
                ' 208.
                mAdj(3) -= mBasePass(3) / 6
                TrackPass("D1, MS Shift")
                AddPass()
                ZeroandBalance()

            End If

            'D1
IsD1Z:      ReDim mAdj(5)
            If .Down = 1 Then NewD1Adj(sToGo)

            'D2
IsD2:       ReDim mAdj(5)

            If .Down = 2 Then

' At 1 to go, 20% of slots 1 and 2 moves to slot 3 (100 and 200 give -20, -40, +60). At 2-6
' nothing changes. At 7-10, slot 3 gains 20% of itself, taken half each from slots 4 and 5.
IsD2A:          Select Case sToGo

                    Case 1 '2nd and 1
                        mAdj(1) = (0 - mBasePass(1)) * 0.2
                        mAdj(2) = (0 - mBasePass(2)) * 0.2
                        mAdj(3) = 0 - mAdj(1) - mAdj(2)
                        TrackPass("D2 and 1")
                    Case 2 To 6 '2nd and 2-6
                    Case 7 To 10 '2nd and 7-10
                        mAdj(3) = mBasePass(3) * 0.2
                        mAdj(4) = (0 - mAdj(3)) / 2
                        mAdj(5) = (0 - mAdj(3)) / 2
                        TrackPass("D2 and 7-10")

                End Select

                ' Same blitz and hurry blocks as on first down; they again overwrite the
                ' distance-based entries for the slots they set.
                If sB10 > 3 Then
                    mAdj(1) = (0 - (sB10 - 3)) * 40
                    mAdj(2) = (0 - (sB10 - 3)) * 40
                    mAdj(3) = (0 - (sB10 - 3)) * 40
                    mAdj(4) = (sB10 - 3) * 60
                    mAdj(5) = (sB10 - 3) * 60
                    TrackPass("D2, B10>2")
                    sNoReturn = True
                End If

                If .Hurry(.Poss) Or .sHurry(.Poss) Then
                    If .NQHurry(.Poss) = True Then
                        mAdj(3) = mBasePass(4) / 4
                        mAdj(4) = (0 - mBasePass(4)) / 4
                        TrackPass("D2, Hurry NQHU")
                    Else
                        mAdj(3) = mBasePass(4) / 2
                        mAdj(4) = (0 - mBasePass(4)) / 2
                        TrackPass("D2, Hurry")
                    End If
                End If

                AddPass()
                ZeroandBalance()

            End If
IsD2Z:      ReDim mAdj(5)

            'D3
IsD3:       ReDim mAdj(5)

            ' Each case removes half of some deep slots and computes the last entry as the
            ' negative of the others, so rounding cannot change the slot sum. At 1 to go with
            ' slots 1-3 = 100, 200, 300: -50, -100, -150, then +100 on slot 4 and +200 on slot 5.
            If .Down = 3 Then

IsD3A:          Select Case sToGo

                    Case 1 '3rd and 1
                        mAdj(1) = (0 - mBasePass(1)) / 2
                        mAdj(2) = (0 - mBasePass(2)) / 2
                        mAdj(3) = (0 - mBasePass(3)) / 2
                        mAdj(4) = (0 - (mAdj(1) + mAdj(2) + mAdj(3))) / 3
                        mAdj(5) = 0 - (mAdj(4) + mAdj(3) + mAdj(2) + mAdj(1))
                        TrackPass("D3 and 1")

                    Case 2 To 3 '3rd and 2-3
                        mAdj(1) = (0 - mBasePass(1)) / 2
                        mAdj(2) = (0 - mBasePass(2)) / 2
                        mAdj(4) = 0 - (mAdj(1) + mAdj(2))
                        TrackPass("D3 and 2-3")

                    Case 4 To 7 '3rd and 4-7
                        mAdj(1) = (0 - mBasePass(1)) / 2
                        mAdj(2) = (0 - mBasePass(2)) / 2
                        mAdj(5) = (0 - mBasePass(5)) / 2
                        mAdj(3) = 0 - (mAdj(1) + mAdj(2) + mAdj(5))
                        TrackPass("D3 and 4-7")

                End Select

' With 9 or more to go, two or three blitzes in the last three plays pull weight out of slots 1-3,
' taking all of slot 1 at three blitzes, and close the sum in slot 5. Both set sNoReturn. With 8
' to go neither runs.
IsD3B3:         If sToGo >= 9 Then

                    If sB3 = 2 Then
IsD3B3A:                mAdj(1) = (0 - mBasePass(1)) / 2
                        mAdj(2) = (0 - mBasePass(2)) / 3
                        mAdj(3) = (0 - mBasePass(3)) / 4
                        mAdj(4) = (0 - (mAdj(1) + mAdj(2) + mAdj(3))) / 2
                        mAdj(5) = 0 - (mAdj(4) + mAdj(3) + mAdj(2) + mAdj(1))
                        sNoReturn = True
                        TrackPass("D3 B3=2")
                    End If

                    If sB3 = 3 Then
IsD3B3B:                mAdj(1) = 0 - mBasePass(1)
                        mAdj(2) = (0 - mBasePass(2)) * 2 / 3
                        mAdj(3) = (0 - mBasePass(3)) / 2
                        mAdj(4) = (0 - (mAdj(1) + mAdj(2) + mAdj(3))) / 2
                        mAdj(5) = 0 - (mAdj(4) + mAdj(3) + mAdj(2) + mAdj(1))
                        sNoReturn = True
                        TrackPass("D3 B3=3")
                    End If

                End If

' On third down only the B3 block can set sNoReturn, so these two shifts run exactly when it did
' not. At 8-12 to go, half of slot 5 moves to slot 3. Beyond 19, three quarters of slot 1 moves to
' slot 3 and three quarters of slot 5 moves to slot 4.
IsD33A:         If sToGo > 7 And sToGo < 13 And sNoReturn = False Then
                    mAdj(3) = mBasePass(5) / 2
                    mAdj(5) = (0 - mBasePass(5)) / 2
                    TrackPass("D3 8-12 No Blz")
                End If

                If sToGo > 19 And sNoReturn = False Then
                    mAdj(1) = (0 - mBasePass(1)) * 3 / 4
                    mAdj(3) = 0 - mAdj(1)
                    mAdj(4) = (mBasePass(5) * 3 / 4)
                    mAdj(5) = 0 - mAdj(4)
                    TrackPass("D3 20+ No Blz")
                End If

                ' Under hurry-up in the last 120 seconds of any quarter other than 1 and 3, fixed
                ' 60-point moves from slots 4-5 into slots 2-3 overwrite whatever those four
                ' entries held.
                If .Hurry(.Poss) = True And .Seconds < 120 And (glGA(glGlobal.RTSGame).Quarter <> 1 And glGA(glGlobal.RTSGame).Quarter <> 3) Then '< 2:00 left in half
                    mAdj(2) = 60
                    mAdj(3) = 60
                    mAdj(4) = -60
                    mAdj(5) = -60
                    TrackPass("D3 Hurry in 2 mins")
                End If

                AddPass()
                ZeroandBalance()

            End If

            ReDim mAdj(5)
            ' The fresh mAdj lets NewD3Adj act on the weights just balanced.
            If .Down = 3 Then NewD3Adj(sToGo)

            'D4
IsD4:       ReDim mAdj(5)

            If .Down = 4 Then

IsD4A:          Select Case sToGo

                    ' Uses the same split as third and 1. The 2-3 and 4-7 cases are empty, so
                    ' other distances get only the hurry block.
                    Case 1 '4th and 1
                        mAdj(1) = (0 - mBasePass(1)) / 2
                        mAdj(2) = (0 - mBasePass(2)) / 2
                        mAdj(3) = (0 - mBasePass(3)) / 2
                        mAdj(4) = (0 - (mAdj(1) + mAdj(2) + mAdj(3))) / 3
                        mAdj(5) = 0 - (mAdj(4) + mAdj(3) + mAdj(2) + mAdj(1))
                        TrackPass("D4 and 1")

                    Case 2 To 3 '4th and 2-3
                    Case 4 To 7 '4th and 4-7
                End Select

                If .Hurry(.Poss) = True And .Seconds < 120 And (glGA(glGlobal.RTSGame).Quarter <> 1 And glGA(glGlobal.RTSGame).Quarter <> 3) Then '< 2:00 left in half
                    mAdj(2) = 60
                    mAdj(3) = 60
                    mAdj(4) = -60
                    mAdj(5) = -60
                    TrackPass("D4 Hurry in 2 mins")
                End If

                AddPass()
                ZeroandBalance()

            End If
IsD4Z:      ReDim mAdj(5)

            'Set AP1
IsAP1:      If sAP1 = True And mBasePass(1) >= 5 Then
                ' Moves 100 out of slot 5, into slots 1 and 2 here, or into slots 2 and 3 when
                ' slot 1 holds under 5. Both checks read the same unchanged slot 1, so exactly one
                ' runs when sAP1 is set.
                mAdj(1) = 50
                mAdj(2) = 50
                mAdj(5) = -100
                TrackPass("AP1 Set and L>=5")
            End If

IsAP1Z:     If sAP1 = True And mBasePass(1) < 5 Then
                mAdj(2) = 50
                mAdj(3) = 50
                mAdj(5) = -100
                TrackPass("AP1 Set and L<5")
            End If

            AddPass()
            ZeroandBalance()

            'Set Blitz
IsSetBlitz: IRN("Set Blitz Off")
            ' sNoReturn reaches the forced tables only when fRand(2, 1) does not return 1.
            If sNoReturn = True And fRand(2, 1) = 1 Then sNoReturn = False
            ReDim mAdj(5)
' And binds tighter than Or, so this reads as (fourth down with sNoReturn False) or sHurry.
IsSetBlitzX: If .Down = 4 And sNoReturn = False Or .sHurry(.Poss) = True Then

' Each table writes target minus current weight, so after AddPass the slots equal targets that
' total 1000, such as 700/300/0/0/0. The next test reads as sToGo > 19 or (sHurry, more than 10 to
' go and fGetLastPlay()). Because And and Or evaluate every operand, fGetLastPlay() is called
' whenever that line runs.
IsSetBlitzA:     If mBasePass(1) > 0 Or .sHurry(.Poss) = True Then
                    If sToGo > 19 Or .sHurry(.Poss) = True And sToGo > 10 And fGetLastPlay() Then
                        mAdj(1) = 700 - mBasePass(1)
                        mAdj(2) = 300 - mBasePass(2)
                        mAdj(3) = 0 - mBasePass(3)
                        mAdj(4) = 0 - mBasePass(4)
                        mAdj(5) = 0 - mBasePass(5)
                        If .Down <> 4 Then TrackPass("SHU") Else TrackPass("D4 >19 L>0")
                    ElseIf sToGo > 12 And sToGo < 20 And .Down = 4 Or .sHurry(.Poss) = True Then
                        If .Down <> 4 Then
                            mAdj(1) = 200 - mBasePass(1)
                            mAdj(2) = 400 - mBasePass(2)
                            mAdj(3) = 200 - mBasePass(3)
                            mAdj(4) = 200 - mBasePass(4)
                            mAdj(5) = 0 - mBasePass(5)
                        Else
                            mAdj(1) = 200 - mBasePass(1)
                            mAdj(2) = 600 - mBasePass(2)
                            mAdj(3) = 200 - mBasePass(3)
                            mAdj(4) = 0 - mBasePass(4)
                            mAdj(5) = 0 - mBasePass(5)
                        End If
                        If .Down <> 4 Then TrackPass("SHU") Else TrackPass("D4 13-19 L>0")
                    End If
                End If

                ' With slot 1 empty, the targets move down a slot: 1000 on slot 2, or 800/200.
                ' These tests check only sToGo and overwrite slots 2-5 if a table above also
                ' matched.
                If mBasePass(1) = 0 Then

IsSetBlitzC:         If sToGo > 19 Then
                        mAdj(2) = 1000 - mBasePass(2)
                        mAdj(3) = 0 - mBasePass(3)
                        mAdj(4) = 0 - mBasePass(4)
                        mAdj(5) = 0 - mBasePass(5)
                        TrackPass("D4 >19 L=0")
                    End If

                    If sToGo > 12 And sToGo < 20 Then
                        mAdj(2) = 800 - mBasePass(2)
                        mAdj(3) = 200 - mBasePass(3)
                        mAdj(4) = 0 - mBasePass(4)
                        mAdj(5) = 0 - mBasePass(5)
                        TrackPass("D4 13-19 L=0")
                    End If

                End If

                AddPass()
                ZeroandBalance()

            End If

IsSetBlitzY: ReDim mAdj(5)

            ' Either slow hurry-up flag on the current play-by-play entry empties slot 1 into slot
            ' 3 and slot 2 into slot 4.
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).BigSlowHurryUp = True _
               Or glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SlowHurryUp = True Then

                ReDim mAdj(5)
                mAdj(1) = 0 - mBasePass(1)
                mAdj(2) = 0 - mBasePass(2)
                mAdj(3) = mBasePass(1)
                mAdj(4) = mBasePass(2)
                TrackPass("BSHU or SlHU")
                AddPass()
                ZeroandBalance()

            End If

' Slot 1's weight goes to slot 4, and slots 2 and 3 together go to slot 5.
Special:    If .SDOffense = True Then
                ReDim mAdj(5)
                mAdj(1) = 0 - mBasePass(1)
                mAdj(2) = 0 - mBasePass(2)
                mAdj(3) = 0 - mBasePass(3)
                mAdj(4) = mBasePass(1)
                mAdj(5) = mBasePass(2) + mBasePass(3)
                TrackPass("glSDOffense")
                AddPass()
                ZeroandBalance()
            End If

            ' When GetSituation returns 0 or -1, everything is forced onto slot 1, or onto slot 2
            ' if slot 1 is empty. Both tests read slot 1 before AddPass, so at most one fills
            ' mAdj. Other situation values leave the weights alone.
            If fGetLastPlay() Then
                sLast = GetSituation()

                Select Case sLast

                    Case 0, -1 'up or down by 1
                        If mBasePass(1) > 0 Then
                            ReDim mAdj(5)
                            mAdj(1) = 1000 - mBasePass(1)
                            mAdj(2) = 0 - mBasePass(2)
                            mAdj(3) = 0 - mBasePass(3)
                            mAdj(4) = 0 - mBasePass(4)
                            mAdj(5) = 0 - mBasePass(5)
                            TrackPass("Last Play L>0")
                        End If
                        'If L = 0, then <> is not prevented
                        If mBasePass(1) = 0 Then
                            ReDim mAdj(5)
                            mAdj(2) = 1000 - mBasePass(2)
                            mAdj(3) = 0 - mBasePass(3)
                            mAdj(4) = 0 - mBasePass(4)
                            mAdj(5) = 0 - mBasePass(5)
                            TrackPass("Last Play L=0")
                        End If
                        AddPass()
                        ZeroandBalance()
                End Select

            End If

inside30: 'Inside Opponents Thirty
            ' Past YardLine 70, slot 1 is emptied. A forced 1000 moves whole to slot 2; otherwise
            ' half goes to slot 2 and the remainder, found by subtraction, to slot 3, so 155 gives
            ' +78 and +77.
            If .YardLine > 70 Then
                If mBasePass(1) = 1000 Then
IsIop1000:          ReDim mAdj(5)
                    mAdj(1) = 0 - mBasePass(1)
                    mAdj(2) = 1000 - mBasePass(2)
                    TrackPass("Inside Opp 30 L=1000")
                Else
                    ReDim mAdj(5)
                    mAdj(1) = 0 - mBasePass(1)
                    mAdj(2) = mBasePass(1) / 2
                    mAdj(3) = 0 - mAdj(1) - mAdj(2)
                    TrackPass("Inside Opp 30 L<>1000")
                End If
                AddPass()
                ZeroandBalance()
            End If

IsLast10: 'Inside Opponents Ten
            ' Runs after the YardLine 70 block has already cleared slot 1, so moving slot 2 into
            ' slot 3 leaves both deep slots empty.
            If .YardLine > 90 Then
                ReDim mAdj(5)
                mAdj(2) = 0 - mBasePass(2)
                mAdj(3) = mBasePass(2)
                TrackPass("Inside Opp 10")
                AddPass()
                ZeroandBalance()

            End If

            'Calculate Totals
donefixing:
            Dim tTotal As Integer
IsTotal:    For tCount = 1 To 5
                tTotal += mBasePass(tCount)
            Next

            'Put BasePass values in Form
IsForm:     glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Form = Format(mBasePass(1), "") + "/"
            ' Stores the final weights as "w1/w2/w3/w4/w5" on the current play-by-play entry.
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Form += Format(mBasePass(2), "") + "/"
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Form += Format(mBasePass(3), "") + "/"
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Form += Format(mBasePass(4), "") + "/"
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Form += Format(mBasePass(5), "")

            Dim rnPass As Integer

            IRN("AI Pass Length")
            ' The loop below takes the first slot whose running total reaches this roll. With
            ' weights {100, 200, 300, 250, 150}, a roll of 350 passes totals 100 and 300 and lands
            ' on slot 3 at 600.
            rnPass = fRand(1000, 1)

            Dim mTotalPass As Integer
            Dim mDest As Integer
            Dim mScreenRN As Integer
            mTotalPass = 0

            ' Default used when the roll exceeds the sum of all weights.
            .Play.PassLength = 5

            For mCount = 1 To 5

                mTotalPass += mBasePass(mCount)

                If rnPass <= mTotalPass Then
                    .Play.PassLength = mCount
                    Exit For
                End If

            Next

            'NEW

            Dim mInc As Integer
            Dim mMML As Integer
            Dim mRoll As Integer
            Dim mChance As Single

' Play action can promote a slot 3-5 pick to slot 1, and to 2 when fRand(2, 1) returns 1, but only
' if slot 1 has weight. The chance mInc is (11 - MMLDiff) × 20, so MMLDiff 8 gives 60, and 6 or
' below gives 100 or more.
POA:        If .PlayAction = True Then
PALMM:          mMML = .Teams(.Poss).MMLDiff
                If mMML <= 10 Then

                    mInc = (11 - .Teams(.Poss).MMLDiff) * 20

PALX:               If mBasePass(1) > 0 Then
PAL:                    If .Play.PassLength > 2 Then
                            IRN("PLNew PAADJ")
                            If fRand(100, 1) <= mInc Then
                                .Play.PassLength = 1
                                IRN("PLNew PAADJ1")
                                If fRand(2, 1) = 1 Then .Play.PassLength = 2
                            End If
                        End If
                    End If
                End If
            End If

IsIntPL:    Dim mQB As Integer
            ' Only a positive StatID is read. Data(7) pulls deep picks shorter: at 2, slot 1
            ' becomes 3 on a roll of 50 or less; at 3 it always does; at 4, slot 2 also becomes 4
            ' on that same roll; at 5 or more, both always happen. A pick already moved to 3 skips
            ' the slot 2 checks.
            mQB = .Players(.Poss).Players(.QB(.Poss)).StatID

            If mQB > 0 Then
                IRN("AI-PLNew")
                mRoll = fRand(100, 1)
                mChance = glGA(glGlobal.RTSGame).GAStats(mQB).Data(7)

Is2:            If mChance = 2 Then
                    If .Play.PassLength = 1 Then
                        If mRoll <= 50 Then
                            .Play.PassLength = 3
                            TrackPass("INT Adj L to M")
                        End If
                    End If
                ElseIf mChance = 3 Then
                    If .Play.PassLength = 1 Then
                        .Play.PassLength = 3
                        TrackPass("INT Adj L to M")
                    End If
                ElseIf mChance = 4 Then
                    If .Play.PassLength = 1 Then
                        .Play.PassLength = 3
                        TrackPass("INT Adj L to M")
                    End If
                    If .Play.PassLength = 2 Then
                        If mRoll <= 50 Then
                            .Play.PassLength = 4
                            TrackPass("INT Adj ML to MS")
                        End If
                    End If
                ElseIf mChance >= 5 Then
                    If .Play.PassLength = 1 Then
                        .Play.PassLength = 3
                        TrackPass("INT Adj L to M")
                    End If
                    If .Play.PassLength = 2 Then
                        .Play.PassLength = 4
                        TrackPass("INT Adj ML to MS")
                    End If
                End If
            End If

' Outside quarters 1 and 3, with 20 seconds or less left, no extra point pending, GetSituation 0
' or -1 and fCanFG() True, any pick below 4 is raised to 4. This does not happen when GoForEZ,
' ForceHM or HailMary is set.
RNcheck:    If glGA(glGlobal.RTSGame).Quarter <> 1 And glGA(glGlobal.RTSGame).Quarter <> 3 Then
                If .Play.NeedXP = False Then
XPcheck:            If .Seconds <= 20 Then
                        Dim mSitt As Integer
                        mSitt = GetSituation()

                        If mSitt = 0 Or mSitt = -1 Then
                            If fCanFG() = True Then
                                If .Play.GoForEZ = False And .Play.ForceHM = False And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = False Then
                                    If .Play.PassLength < 4 Then .Play.PassLength = 4
                                End If
                            End If
                        End If
                    End If
                End If
            End If

' The caps chain: a slot 1 pick at YardLine 95 becomes 2 here and then 3 in the next check.
setPL:      If .Play.PassLength = 1 And .YardLine > 70 Then
                .Play.PassLength = 2
            End If

            If .Play.PassLength = 2 And .YardLine > 90 Then
                .Play.PassLength = 3
            End If

            ' PlayNumber is 11 minus PassLength for slots 1-4. Slot 5 starts at 0 and is treated
            ' as a screen only when mScreenRN is at or below mDest.
            Select Case .Play.PassLength

                Case 1
                    .Play.PlayNumber = 10
                Case 2
                    .Play.PlayNumber = 9
                Case 3
                    .Play.PlayNumber = 8
                Case 4
                    .Play.PlayNumber = 7
                Case 5
                    .Play.PlayNumber = 0
                    IRN("AI Screen") 'startSC
sc:                 If sSwitch = False Then
                        mDest = fGetScreenPass(sAP, sB3, sB10, sNoReturn)
                    End If
                    mScreenRN = fRand(100, 1)

                    ' With sAP set, the pass is redirected to slot 1 or 2 and renumbered by the
                    ' same 11 - PassLength rule; otherwise PlayNumber becomes 4. Without this
                    ' branch PlayNumber stays 0.
                    If mScreenRN <= mDest Then
                        If sAP = True Then
                            IRN("AI Screen2")
                            .Play.PassLength = fRand(2, 1)
                            ' Same field cap as setPL above, which has already run.
                            If .Play.PassLength = 1 And .YardLine > 70 Then .Play.PassLength = 2
                            .Play.PlayNumber = 11 - .Play.PassLength
                            TrackOffense("Screen to L/ML (AP Set)")
                        Else
                            .Play.PlayNumber = 4
                        End If
                    End If

            End Select

            TrackOffense("RN= " + Format(rnPass, "") + ", ScreenRN= " + Format(mScreenRN, "") + ", PassLength= " + Format(.Play.PassLength, "") + ", PlayNumber=" + Format(.Play.PlayNumber, ""))

        End With

    End Sub
    ''' <summary>
    ''' Returns a percentage that the caller compares with fRand(100, 1). Additive rules come first,
    ''' and later rules assign outright, so order decides: the 100 rules override the sums, third
    ''' and 9-12 then sets 90, and extra-point or inside-the-tens conditions force 0. Type 4, first
    ''' down at YardLine 40, sB3 = 2, sB10 = 5 gives 10 + 20 + 20 = 50.
    ''' </summary>
    Public Function fGetScreenPass(ByVal sAP As Boolean, ByVal sB3 As Integer, ByVal sB10 As Integer, ByVal sSetBlitz As Boolean) As Integer

        Dim mStr As String = ""
        Dim mTotal As Integer = 0
        Dim sToGo As Integer

        With glGame(glGlobal.RTSGame)

            sToGo = .ToGo
IsToGo:     If .ToGo + .YardLine > 100 Then sToGo = 100 - .YardLine

IstgmA:     If .Teams(.Poss).Type > 3 Then

IstgmA1:        If .Down < 3 Then 'Must be

IstgmA3:            If .YardLine > 10 And .YardLine < 90 Then
                        mStr += " + 10 (D1/2 outside 10s, PASS1/2)"
                        mTotal = 10
                    End If
                End If
            End If

IstgmB:     If sB3 = 2 Then
                mTotal += 20
                mStr += " + 20 (B3=2)"
            End If

            If sB3 = 3 Then
                mTotal += 30
                mStr += " + 30 (B3=3)"
            End If

' Recent blitzes are ignored on third down with 8 or more to go.
IstgmC:     If Not (.Down = 3 And sToGo >= 8) Then
                If sB10 > 3 Then
                    mTotal += 10 * (sB10 - 3)
                    mStr += " + " + Format(10 * (sB10 - 3), "") + " (B10>3)"
                End If
            End If

' sSetBlitz is the caller's sNoReturn after its coin flip; only when it is False does third down
' with more than 7 to go past YardLine 20 reach 100.
IstgmD:     If sSetBlitz = False Then
                If .Down = 3 And sToGo > 7 And .YardLine > 20 Then
                    mTotal = 100
                    mStr += " 100 3rd and >7 Out 20"
                End If
            End If

IstgmE:     If .Down = 3 And sToGo < 8 And sToGo > 3 And .YardLine > 20 Then
                mTotal = 100
                mStr += " 100 3rd and 4-7 Out 20"
            End If

' Tests only down and distance, so whenever BigHurryUp is off, third or fourth down with more than
' 3 to go reaches 100 at any field position.
IstgmF:     If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).BigHurryUp = False Then
                If .Down > 2 And sToGo > 3 Then
                    mTotal = 100
                    mStr += " 100 3/4 and >3 Out 20 BHU=false"
                End If
            End If

' Runs after the 100 rules and lowers third and 9-12 to 90, without adding to the log text.
IstgmG:     If .Down = 3 And sToGo > 8 And sToGo < 13 Then
                mTotal = 90
            End If

IstgmH:     If .Play.NeedXP = True Then
                mTotal = 0
                mStr += " 0 XP"
            End If

' Checked last, so inside either 10-yard line the chance is 0 whatever came before.
IstgmI:     If .YardLine < 10 Or .YardLine > 90 Then
                mTotal = 0
                mStr += " 0 Inside 10s"
            End If

            If mStr <> "" Then
                TrackOffense(mStr)
            End If

        End With

        Return mTotal

    End Function
    ''' <summary>
    ''' Apart from the final hurry check, which forces False, every rule can only set .PlayAction
    ''' True, so a True present on entry is kept. Rules that read .Play.PassLength see whatever
    ''' value is current when this runs.
    ''' </summary>
    Public Sub SetPlayAction()

        Dim sTgm As Integer
        Dim sRK4 As Integer
        Dim sCount As Integer
        Dim sBeg As Integer
        Dim rn As Integer
        Dim mStr As String = ""

        With glGame(glGlobal.RTSGame)

            'Don't do if Hail Mary!
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = True Then Exit Sub

            sTgm = .ToGo
            If 100 - .YardLine < sTgm Then sTgm = 100 - .YardLine

' Type above 3 gets the fRand(2, 0) = 1 check; Type 3 gets it only when PassLength is 1.
IstgmPa:    If (.Down = 1 And sTgm > 9 And sTgm < 20) Or (.Down = 2 And sTgm < 7) Then

IstgmPaA:       If .Teams(.Poss).Type > 3 Then
                    mStr = "PA (1st10-19, 2nd1-6) - Run1-3"
                    If fRand(2, 0) = 1 Then .PlayAction = True
                End If

IstgmPaB:       If .Teams(.Poss).Type = 3 Then
                    If .Play.PassLength = 1 Then

                        mStr = "PA (1st10-19, 2nd1-6) - Even L only"
                        If fRand(2, 0) = 1 Then .PlayAction = True

                    End If
                End If
            End If

' Reads as (third and 1) or (first or second down past YardLine 95), and always sets play action.
IstgmPb:    If .Down = 3 And sTgm = 1 Or .Down < 3 And .YardLine > 95 Then
                mStr = "PA (3rd&1, 1st/2ndIn5)"
                .PlayAction = True
            End If

' Type above 2 needs only fRand(100, 0) at 50 or below; lower Types also need PassLength 1.
IstgmPc:    If .Down = 3 And sTgm < 4 Or .Down < 3 And .YardLine > 90 Then

IstgmPcA:       If .Teams(.Poss).Type > 2 Then
                    If fRand(100, 0) <= 50 Then
                        .PlayAction = True
                        mStr = "PA (3rd<3, 1st/2ndIn10 Even/Run)"
                    End If
                Else
IstgmPcB:           If .Play.PassLength = 1 Then
                        If fRand(100, 0) <= 50 Then
                            .PlayAction = True
                            mStr = "PA (3rd<3, 1st/2ndIn10 Pass+Long)"
                        End If
                    End If
                End If
            End If

' Repeats the fGetRK4 count inline and turns counts above 2 into a target of 20 each. "1110" gives
' 3 and a target of 60, but under hurry it drops to 2 and the target stays 0.
IstmPd:     If .Down = 1 And sTgm < 19 And .Teams(1 - .Poss).AIDef = False Then

                If InStr(.Teams(1 - .Poss).Last4APRK, " ") = 0 Then 'Not less than 4 plays yet

IstmPdA:            For sCount = 1 To 4 '4 because need to count each play
                        If Mid(.Teams(1 - .Poss).Last4APRK, sCount, 1) = "1" Then
                            sRK4 += 1
                        End If
                    Next

                    If .Hurry(.Poss) = True Or .sHurry(.Poss) = True Then
                        sRK4 -= 1
                    End If

IstgmPdB:           If sRK4 > 2 Then sBeg = sRK4 * 20

                End If
            End If

            rn = fRand(100, 0)
            mStr += "PA RK4=" + Format(sRK4, "") + ", Tgt=" + Format(sBeg, "") + ", RN=" + Format(rn, "")
IstgmPdC:   If rn <= sBeg Then .PlayAction = True

            ' A nonzero SlowDown gives a separate fRand(2, 0) chance.
            If .SlowDown(.Poss) <> 0 Then
                If fRand(2, 0) = 1 Then
                    .PlayAction = True
                End If
            End If

            ' Hurry-up overrides every rule above.
            If .Hurry(.Poss) = True Then .PlayAction = False

        End With

    End Sub

End Module
