''' <summary>
''' Chooses between punting, kicking a field goal and going for it on fourth down, and writes the
''' choice into the current play: ThisPlay 7 with the kicker for a field goal, 0 for going for it.
''' There are two routes. CheckGoForItNew takes the first matching row of a "*"-separated rule
''' table. CheckGoForItV7 scores each option with fGetPuntHGF, fGetGFIHGF and fGetFGHGF and picks
''' the best. fGetPuntHGF also stores its base value in mVsGFI, which CheckGoForItV7 reads, so the
''' punt must be valued first; an optional sNoShow flag on the scoring functions turns off their
''' tracking output.
''' </summary>
Module AI_GFI
    ''' <summary>
    ''' Base punt value from fGetPuntHGF, taken before the fourth-quarter bonus and the no-time
    ''' override; it is only current for this play after fGetPuntHGF has run.
    ''' </summary>
    Private mVsGFI As Single
    ''' <summary>
    ''' Cleared at the start of each CheckGoForItV7 decision and set by fPuntBackNoTime when the
    ''' offense is judged to lack time to get the ball back and score.
    ''' </summary>
    Private mNoTime As Boolean

    ''' <summary>
    ''' The first table row that matches the situation, quarter, clock, distance and field position
    ''' decides; if no row matches, the play is left as it was.
    ''' </summary>
    Public Sub CheckGoForItNew()

        Dim lsGFI As String = ""

        Dim lToGo, i As Integer
        Dim lsGFIOK As Boolean
        Dim lsFGOK As Boolean
        Dim lFG As Integer
        Dim lFGOK As Boolean

        Dim sTxt(0) As String

        With glGame(glGlobal.RTSGame)

            lToGo = .ToGo
            ' Caps the distance at the yards left to the goal line, so goal-to-go downs use the
            ' real distance: at the 97 with 10 to go, lToGo becomes 3.
            If (100 - .YardLine) < .ToGo Then lToGo = 100 - .YardLine


            Dim lSit As Integer
            '// Get Opposite Situation #... Reverse since they consider AI offense to be plus
            lSit = GetSituation()


            ' Row 0 is skipped. Row fields are situation (99 matches any), quarter, minimum and
            ' maximum seconds, maximum yards to go, minimum yard line, field goal base rating,
            ' per-yard reduction, and a flag where 1 allows only the field goal.
            For i = 1 To glTables.GoForIt.Count - 1

                sTxt = Split(glTables.GoForIt(i), "*")

                '// 99 refers to any
                If lSit = Val(sTxt(0)) Or Val(sTxt(0)) = 99 Then

                    If glGA(glGlobal.RTSGame).Quarter = Val(sTxt(1)) Then
                        If .Seconds <= Val(sTxt(3)) Then
                            If .Seconds >= Val(sTxt(2)) Then
                                If lToGo <= Val(sTxt(4)) Then
                                    If .YardLine >= Val(sTxt(5)) Then
                                        If Val(sTxt(8)) = 0 Then lsGFIOK = True
                                        If Val(sTxt(6)) > 0 Then
                                            lFGOK = fCanFG()
                                            If lFGOK Then
                                                lFG = fGetFGRating(False, 0, False)
                                                ' The kicker must beat a threshold that falls with
                                                ' distance: base 80, reduction 5 and 3 yards to go
                                                ' give 80 - 15 = 65, so a rating of 70 kicks.
                                                If lFG > Val(sTxt(6)) - Val(sTxt(7)) * lToGo Then lsFGOK = True
                                            End If
                                        End If
                                        ' Exiting leaves sTxt holding the matching row, which the
                                        ' summary text below reads; without the exit, later rows
                                        ' would overwrite it.
                                        If lsGFIOK Or lsFGOK Then Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' The FG figure in this text is the same distance-adjusted threshold tested in the
            ' loop.
            If lsFGOK Or lsGFIOK Then
                lsGFI = "Q= " & Format(sTxt(1), "")
                lsGFI = lsGFI & ", Sec>= " & Format(sTxt(2), "")
                lsGFI = lsGFI & ", Sec<= " & Format(sTxt(3), "")
                lsGFI = lsGFI & ", YTG<= " & Format(sTxt(4), "")
                lsGFI = lsGFI & ", YL>= " & Format(sTxt(5), "")
                If Val(sTxt(6)) > 0 Then lsGFI = lsGFI & ", FG<= " & Format(Val(sTxt(6)) - Val(sTxt(7)) * lToGo, "")
                If sTxt(8) = 1 Then lsGFI = lsGFI & " (FG only)"
            End If

            ' The field goal wins when both flags are set.
            If lsFGOK Then
                .Play.ThisPlay = 7
                .Play.Player = .Kick(.Poss)
                TrackOffense("FG: Global GFI - " & lsGFI)
            Else
                If lsGFIOK Then
                    TrackOffense("GFI: Global GFI - " & lsGFI)
                    .Play.ThisPlay = 0
                End If
            End If

        End With

    End Sub
    '*******************************************************************
    '// GFI Module
    '//
    '// Compares the punt, field goal and go for it values and picks the best
    '******************************************************************
    Public Sub CheckGoForItV7()
        '------------------------------------------------------------------
        ' Offensive and defensive philosophy are no longer used here.
        '------------------------------------------------------------------

        Dim sNp As Single
        Dim sNfg As Single
        Dim sNg4 As Single

        ' Reset here so a flag from an earlier play does not carry over; fPuntBackNoTime, reached
        ' through fGetPuntHGF, may set it again.
        mNoTime = False

        With glGame(glGlobal.RTSGame)

            ' The punt is valued first because this call also stores mVsGFI, which the comparison
            ' below uses.
            sNp = fGetPuntHGF()
            sNg4 = fGetGFIHGF()
            sNfg = fGetFGHGF()

            ' A punt needs its base value above the GFI value and its adjusted value above the FG
            ' value. At the own 40, the punt base is 0.88 and GFI is -100; with no kick possible,
            ' FG is also -100, so the team punts.
            If mVsGFI > sNg4 And sNp > sNfg Then

                TrackGFI("Will Punt")

            Else
                ' The field goal must be strictly greater than both other values; ties and all
                ' remaining cases fall through to going for it, which also clears the assigned
                ' player.
                If sNfg > sNp And sNfg > sNg4 Then
                    TrackGFI("Will kick the FG")
                    .Play.ThisPlay = 7
                    .Play.Player = .Kick(.Poss)
                Else

                    TrackGFI("Will GFI")
                    .Play.ThisPlay = 0
                    .Play.Player = 0
                End If

            End If


        End With

    End Sub
    ''' <summary>
    ''' Estimates the seconds needed to regain the ball and score what is trailed, then returns True
    ''' when that meets or exceeds the game time left.
    ''' </summary>
    Public Function fPuntBackNoTime(ByVal sNoShow As Boolean) As Boolean

        Dim mLag As Integer
        Dim nLag As Integer
        Dim sSub As Integer
        Dim n1stDnLag As Integer
        Dim n2ndDnLag As Integer
        Dim mNeed As Integer
        Dim mStart As Integer
        Dim mEnd As Integer
        Dim mTimed As Integer

        Dim mTrack As String

        Dim lSit As Integer

        lSit = GetSituation()

        fPuntBackNoTime = False

        With glGame(glGlobal.RTSGame)
            ' Only situations -1 to -4 are evaluated; every other value returns False.
            If lSit >= 0 Or lSit < -4 Then Exit Function

            Select Case lSit
                Case -1
                    n2ndDnLag = 1 '(1 TD at end of quarter)
                Case -2
                    n1stDnLag = 1 '(1 TD at start of quarter)
                Case -3
                    n1stDnLag = 1 '(1 TD at start of quarter)
                    n2ndDnLag = 1 '(1 TD at end of quarter)
                Case -4
                    n1stDnLag = 2
                    n2ndDnLag = 0
                Case -5
                    n1stDnLag = 2
                    n2ndDnLag = 1
            End Select

            '//Add TOs for estimated time to get back
            mLag = 140 - .TimeOuts(.Poss) * 30

            ' Game seconds left, counting 900 per quarter: the third quarter with 200 seconds
            ' showing gives 900 + 200 = 1100.
            mTimed = (4 - glGA(glGlobal.RTSGame).Quarter) * 900 + .Seconds
            ' With over two minutes left, the wait for the next possession shrinks by up to 30
            ' seconds. Two timeouts give mLag 80; with 300 seconds left, nLag 220 is capped to 30,
            ' so mLag becomes 50.
            If mTimed > (120) Then
                nLag = mTimed - mLag

                If nLag > 0 Then
                    If nLag > 30 Then nLag = 30  '// 30 sec Max Savings

                    mLag = mLag - nLag
                End If
            End If

            mTrack = "Next Opp Poss=" & Format(mLag, "")
            ' How long to score
            mStart = .YardLine - 10
            ' With n2ndDnLag set, the drive only needs to reach the yard line given by
            ' fGetFGPct(30) instead of the goal line; mEnd never falls below mStart, so the drive
            ' time is never negative.
            If n2ndDnLag > 0 Then
                mEnd = fGetFGPct(30)
            Else
                mEnd = 100
            End If
            If mEnd < mStart Then mEnd = mStart
            ' About 10 seconds per 15 yards, rounded to an Integer: from the 40, mStart is 30, so
            ' (100 - 30) / 15 * 10 = 46.67, stored as 47.
            sSub = (mEnd - mStart) / 15 * 10
            mTrack = mTrack & ", To Score=" & Format(sSub, "")

            mLag = mLag + sSub

            ' Without n2ndDnLag, one counted touchdown is the drive already timed above, so it is
            ' removed before 257 seconds are added for each further one.
            If n2ndDnLag = 0 Then
                n1stDnLag = n1stDnLag - 1
            End If

            mNeed = 257
            mLag = mLag + mNeed * n1stDnLag

            mTrack = mTrack & ", Addn TDs=" & Format(mNeed * n1stDnLag, "")
            mTrack = mTrack & ", Time Needed=" & Format(mLag, "")

            ' Situations -1 and -2 give up on punting whenever time is short; -3 and -4 do so only
            ' beyond the 30 with exactly 1 yard to go.
            If mLag >= mTimed Then

                'Can't Score even 2 times so hope stopped
                If lSit >= -2 Then
                    fPuntBackNoTime = True
                    mNoTime = True
                Else

                    If .YardLine > 30 And .ToGo = 1 Then
                        fPuntBackNoTime = True
                        mNoTime = True
                    End If
                End If
            End If

            If Not sNoShow Then TrackOffense(mTrack)

        End With

    End Function
    ''' <summary>
    ''' Punt value from field position, plus a late big-lead bonus, replaced by -150 when
    ''' fPuntBackNoTime finds no time left.
    ''' </summary>
    Public Function fGetPuntHGF(Optional ByVal sNoShow As Boolean = False) As Single

        Dim lSit As Integer
        lSit = GetSituation()


        fGetPuntHGF = 0

        With glGame(glGlobal.RTSGame)

            ' Below the 50 the value is a flat 0.88 and past the 70 it is -100; between them
            ' HGFPunt is read at entries 1 to 21, so the 60 reads entry 11.
            If .YardLine < 50 Then
                fGetPuntHGF = 0.88
                mVsGFI = fGetPuntHGF
            ElseIf .YardLine > 70 Then
                fGetPuntHGF = -100
                mVsGFI = fGetPuntHGF
            Else
                fGetPuntHGF = glTables.HGFPunt(.YardLine - 49)
                mVsGFI = fGetPuntHGF
            End If


            If glGA(glGlobal.RTSGame).Quarter = 4 Then
                If lSit >= 4 Then
                    '// Big lead in the 4th favours the punt
                    fGetPuntHGF = fGetPuntHGF + 0.5
                    If Not sNoShow Then TrackGFI("Punt + 0.5, BigLead 4th ")
                End If
            End If

            '// Test for No Time....
            If fPuntBackNoTime(sNoShow) Then
                ' -150 sits below the -100 an impossible field goal gets, so the adjusted punt
                ' cannot beat even that in CheckGoForItV7.
                If Not sNoShow Then TrackGFI("To -150, No Time Left ")
                fGetPuntHGF = -150
            End If


            If Not sNoShow Then TrackGFI("Punt: " & Format(fGetPuntHGF, "##0.00"))
        End With

    End Function
    ''' <summary>
    ''' Going for it is only valued from midfield on with at most 6 yards to go; otherwise it gets
    ''' -100.
    ''' </summary>
    Public Function fGetGFIHGF(Optional ByVal sNoShow As Boolean = False) As Single

        Dim lToGo As Integer

        fGetGFIHGF = 0

        With glGame(glGlobal.RTSGame)

            lToGo = .ToGo
            ' Uses the same goal-line cap as CheckGoForItNew.
            If (.ToGo + .YardLine) > 100 Then lToGo = (100 - .YardLine)

            '// If MORE THAN 6 to Go - Never GFI.......
            If lToGo > 6 Then
                fGetGFIHGF = -100
            Else
                If .YardLine < 50 Then
                    fGetGFIHGF = -100
                Else
                    ' HGFGFI rows run from 1 at the 50 to 51 at the 100, and columns are the
                    ' capped distance.
                    fGetGFIHGF = glTables.HGFGFI(.YardLine - 49, lToGo)
                End If

            End If

            If Not sNoShow Then TrackGFI("GFI: " & Format(fGetGFIHGF, "##0.00"))

        End With

    End Function
    ''' <summary>
    ''' Starts from the kick's expected points, subtracts a miss cost, a long-kick cost and a
    ''' low-attempt cost, then adds the bonus picked by lCrit.
    ''' </summary>
    Public Function fGetFGHGF(Optional ByVal sNoShow As Boolean = False) As Single

        Dim lSit As Integer

        lSit = GetSituation()


        fGetFGHGF = 0

        With glGame(glGlobal.RTSGame)

            Dim lFGOK As Boolean
            Dim lFGPct As Single
            Dim lFGMiss As Single

            lFGOK = fCanFG()
            If Not lFGOK Then
                fGetFGHGF = -100
            Else
                lFGPct = fGetFGRating(False, 0, False) / 100
                ' Success chance times three points: a rating of 80 gives 2.40.
                fGetFGHGF = lFGPct * 3
                If Not sNoShow Then TrackGFI("FG Good: " & Format(fGetFGHGF, "##0.00"))


                Dim lFG As Integer

                ' Any FGYL setting other than 1 to 3 leaves lFG at 0.
                Select Case glSeasonRules.FGYL
                    Case 1
                        lFG = 20
                    Case 2
                        lFG = 100 - .YardLine
                    Case 3
                        lFG = 100 - .YardLine + 7
                End Select


                ' The cost grows with lFG above 25 and with the miss chance: lFG 30 and a rating
                ' of 80 give 5 * 0.08 * 0.2 = 0.08. When lFG is under 25, the term is negative and
                ' raises the value.
                lFGMiss = (lFG - 25) * 0.08 * (1 - lFGPct)

                If Not sNoShow Then TrackGFI("FG Miss: " & Format(lFGMiss, "##0.00"))

                fGetFGHGF = fGetFGHGF - lFGMiss

                Dim lFGD As Integer


                lFGD = 100 - (.YardLine - .FGDist)

                If lFGD >= 50 Then
                    fGetFGHGF = fGetFGHGF - 0.1
                    If Not sNoShow Then TrackGFI("-0.1 for 50+ FGA")
                End If

                Dim lCrit As Integer

                ' lCrit selects which glOptions.Critical bonus is added at the end; 0 adds none.
                Select Case lSit
                    Case -3, -5, 2, 4
                        If glGA(glGlobal.RTSGame).Quarter > 2 Then
                            lCrit = 3
                        End If
                    Case -1, 0
                        '// If not critical and even
                        If glGA(glGlobal.RTSGame).Quarter > 2 Then
                            lCrit = 2
                        Else
                            lCrit = 3
                        End If
                End Select

                ' Late in the fourth quarter, a close situation (-1 to 1) under six minutes
                ' overrides lCrit to 1.
                If glGA(glGlobal.RTSGame).Quarter > 3 Then
                    If lSit >= -1 And lSit <= 1 Then
                        If .Seconds < (300 + 60) Then
                            lCrit = 1
                        End If
                    End If
                End If

                ' These run in order so the shortest clock wins: at 45 seconds lCrit is set to 3,
                ' then to 2.
                If glGA(glGlobal.RTSGame).Quarter = 2 And .Seconds < 120 Then lCrit = 3   '2 minute warning
                If glGA(glGlobal.RTSGame).Quarter = 2 And .Seconds < 60 Then lCrit = 2   '2 minute warning
                If glGA(glGlobal.RTSGame).Quarter = 2 And .Seconds < 30 Then lCrit = 1   '2 minute warning


                ' Professional overtime overrides every earlier setting: 2, or 1 for a kicker of
                ' 90% or better.
                If glGA(glGlobal.RTSGame).OT And Not glUserOpt.College Then
                    lCrit = 2
                    If lFGPct >= 0.9 Then lCrit = 1
                End If

                Dim lCnt As Integer
                Dim lA As Integer
                Dim lAtt As Integer
                Dim lGP As Single
                Dim lthisFG As Single
                '-------------------------------------
                ' Diminish FG when low for a kicker
                '-------------------------------------
                lCnt = glTeamDB(.Teams(.Poss).ID).win + glTeamDB(.Teams(.Poss).ID).Loss + glTeamDB(.Teams(.Poss).ID).Tie
                '// Just in case 0 games or not set....
                If lCnt = 0 Then
                    ' With no games recorded, the season length is used, at least 12, which also
                    ' keeps the division below from using zero.
                    lCnt = glSeasonOpt.GamesPT
                    If lCnt < 12 Then lCnt = 12
                End If

                ' Adds the season attempts of every kicker listed from index 1.
                For lA = 1 To .Teams(.Poss).KickNos.Count - 1
                    lAtt += .Players(.Poss).Players(.Teams(.Poss).KickNos(lA)).K.FG_Att
                Next
                '-------------------------------------------
                ' Find the FGPG
                '-------------------------------------------
                lGP = lAtt / lCnt

                '-------------------------------------------
                ' If FG attempts per game are lower than the
                ' threshold, subtract the shortfall
                '-------------------------------------------
                If .Teams(.Poss).Year > 0 And .Teams(.Poss).Year < 1950 Then
                    ' Teams with Year 1 to 1949 need 2 attempts per game and all others 1.5; the
                    ' shortfall is subtracted and lCrit 3 drops to 0. With 18 attempts over 12
                    ' games, 1.5 costs nothing under the later rule but 0.5 under the earlier one.
                    If lGP < 2 Then
                        If lCrit = 3 Then lCrit = 0
                        lthisFG = 2 - lGP
                        fGetFGHGF = fGetFGHGF - lthisFG
                        If Not sNoShow Then TrackGFI("KicksPG - " & Format(lthisFG, "##0.00"))
                    End If
                Else
                    If lGP < 1.5 Then
                        If lCrit = 3 Then lCrit = 0
                        lthisFG = 1.5 - lGP
                        fGetFGHGF = fGetFGHGF - lthisFG
                        If Not sNoShow Then TrackGFI("KicksPG - " & Format(lthisFG, "##0.00"))
                    End If
                End If
                Select Case lCrit
                    Case 1
                        fGetFGHGF = fGetFGHGF + glOptions.Critical1
                        If Not sNoShow Then TrackGFI("Critical1 + " & Format(glOptions.Critical1, "##0.00"))
                    Case 2
                        fGetFGHGF = fGetFGHGF + glOptions.Critical2
                        If Not sNoShow Then TrackGFI("Critical2 + " & Format(glOptions.Critical2, "##0.00"))
                    Case 3
                        fGetFGHGF = fGetFGHGF + glOptions.Critical3
                        If Not sNoShow Then TrackGFI("Critical3 + " & Format(glOptions.Critical3, "##0.00"))
                    Case 0
                End Select


                If Not sNoShow Then TrackGFI("FG: " & Format(fGetFGHGF, "##0.00"))

            End If

        End With

    End Function

End Module
