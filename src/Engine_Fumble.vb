''' <summary>
''' Decides whether a play ends in a fumble, whether the ball is kept or lost, who recovers it and
''' how far the recovery is advanced, then writes the result to the current game and its
''' play-by-play record. FumbleIt drives the whole path: it rolls dice against team or runner
''' ratings, calls fFumbleOB and one of the recovery pickers, and then scores a touchdown, safety,
''' touchback or out-of-bounds spot before calling the commentary routines. The pickers read the
''' game selected by glGlobal.RTSGame and record their choice only in FumblePlayerRec, where 0 means
''' nobody is chosen yet and -1 means out of bounds. Every picker draws from the .Poss roster, so
''' ChangePossession must run before a picker when the ball is lost.
''' </summary>
Module Engine_Fumble
    ''' <summary>
    ''' The optional flags shape the outcome: sUp and sUP1 force the fumble whatever the roll, sUP1
    ''' and sUP2 force a lost ball unless FLYC is set, sUP2 sends a lost ball all the way back
    ''' unless the play was slapped, sReturn applies the minimum return gate, sRun lets the
    ''' carrier's own rating replace the team rating, and sMuff cancels any advance after a loss.
    ''' </summary>
    Public Sub FumbleIt(Optional ByVal sReturn As Boolean = False, Optional ByVal sSnap As Boolean = False, Optional ByVal sUp As Boolean = False, Optional ByVal sUP1 As Boolean = False, Optional ByVal sUP2 As Boolean = False, Optional ByVal sRun As Boolean = False, Optional ByVal sMuff As Boolean = False)
        '---this sub determines if a player fumbles on a play
        Dim tFumbOB As Boolean, bCentFumb As Boolean, i As Integer, r As Integer, w As Integer, stfumb As Integer
        Dim tFumbYL As Integer, tFR As Integer, FumbLoc As Integer, FPRN As Integer
        Dim tFumbOBChance As Integer, FLYC As Boolean
        With glGame(glGlobal.RTSGame)
            ' Dead plays, penalty returns and plays already out of bounds cannot fumble.
            If .Play.NoPlay Then Exit Sub
            If .Play.PenReturn Then Exit Sub
            If .Play.OB Then Exit Sub 'new
            ' FLYC marks play type 4 carrying a penalty; later it forces the ball to be kept
            ' whatever the second roll says.
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 4 Then If .Play.PenNo > 0 Then FLYC = True
            ' Returns only risk a fumble once they are long enough: at least 8 yards when ThisPlay
            ' is 5, at least 20 otherwise; forced calls through sUp or sUP1 skip this gate.
            If sReturn And Not sUp And Not sUP1 Then
                If .Play.ThisPlay = 5 Then
                    If .Play.ReturnYds < 8 Then Exit Sub
                Else
                    If .Play.ReturnYds < 20 Then Exit Sub
                End If
            End If
            '----------------------------------------------------------------------
            If .Play.NeedXP Then Exit Sub
            '---------------------------------------------------------------------------
            tFumbOB = False
            ' stfumb keeps the side that had the ball before any change of possession, so the
            ' safety and touchback tests and the commentary can still refer to the fumbling team
            ' after ChangePossession.
            stfumb = .Poss
            '--------------------------
            glGlobal.RollDiceTitle = "Fumble"
            Call RollDice()
            '----------------------------------
            If glGlobalOpt.IndFumble Then
                ' tFR is a threshold on Dice(1): offensive fumble rating plus the team's database
                ' adjustment plus the defense's rating plus the weather term Weather(6, 0).
                ' Example: 4 + 1 + 3 + 2 gives 10, so a Dice(1) of 10 or less is a fumble.
                tFR = fRoundMe0(.Teams(.Poss).Ratings.OffFumb + glTeamDB(.Teams(.Poss).ID).FumbleAdj + .Teams(1 - .Poss).Ratings.DefFumb + .Weather(6, 0))
                ' On a run whose carrier has a fumble record (RB.Fumble above -1), the carrier's
                ' FumbRat replaces both the team rating and the team adjustment.
                If sRun Then If .Players(.Poss).Players(.Play.Player).RB.Fumble > -1 Then tFR = fRoundMe0(.Players(.Poss).Players(.Play.Player).RB.FumbRat + .Teams(1 - .Poss).Ratings.DefFumb + .Weather(6, 0))
            Else
                tFR = fRoundMe0(.Teams(.Poss).Ratings.OffFumb + .Teams(1 - .Poss).Ratings.DefFumb + .Weather(6, 0))
            End If
            '----------------------------------
            If .Clutch Then If .Poss = .ClutchTeam Then tFR = tFR - (.ClutchDiff * glOptions.ClutchFumbMult) Else tFR = tFR + (.ClutchDiff * glOptions.ClutchFumbMult)
            Call ShowDice("Fumble", False)
            '------------------------------------------
            If .Dice(1) <= tFR Or sUp Or sUP1 Then
                'fumble
                If Not sUp And Not sUP1 And glSeasonOpt.Weather Then If .Dice(1) > tFR - .Weather(6, 0) Then If fGetGameWeather(0).Rain > 1 Or fGetGameWeather(0).sNoW > 1 Then .Play.Weather_Fumble = True
                ' The fumble spot is saved before the yard line moves, both for this play and for
                ' the play-by-play entry.
                .Play.TOYL = .YardLine
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleSpot = .YardLine
                '-----------------------------------------------
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble = True
                ' A second threshold, from the lost-fumble ratings with the same clutch shift and
                ' then lowered by 3, decides whether the ball is kept.
                tFR = fRoundMe0(.Teams(.Poss).Ratings.OffFumbL + .Teams(1 - .Poss).Ratings.DefFumbL)
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleTeam = stfumb
                If .Clutch Then If .Poss = .ClutchTeam Then tFR = tFR - (.ClutchDiff * glOptions.ClutchFumbMult) Else tFR = tFR + (.ClutchDiff * glOptions.ClutchFumbMult)
                tFR = tFR - 3
                ' And binds tighter than Or, so FLYC alone keeps the ball; otherwise Dice(2) * 10
                ' + Dice(3) must reach tFR and neither sUP1 nor sUP2 may be set. Example: a rating
                ' total of 40 becomes 37, and dice 4 and 2 give 42, so the ball is kept.
                If FLYC Or (.Dice(2) * 10 + .Dice(3)) >= tFR And Not sUP1 And Not sUP2 Then
                    'yds, random, up to 15
                    If .Poss = .Play.OriginalPoss Then
                        ' An out-of-bounds fumble has no recoverer; the -1 also caps the later
                        ' advance at the 99.
                        If fFumbleOB() Then
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = -1
                        Else
                            If .Play.ThisPlay = 6 Or .Play.ThisPlay = 5 Then 'if kickoff or punt
                                GetFumbleRecST()
                            Else
                                IRN("Fumble Own Rec")
                                ' The fumbler falls on his own ball once in w tries, 1 in 30 on
                                ' play type 5 and 1 in 1000 otherwise; the rest go to the
                                ' offensive picker.
                                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 5 Then w = 30 Else w = 1000
                                If fRand(w, 1) = 1 Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer Else GetFumbleRecOff()
                            End If
                        End If
                    Else
                        GetFumbleRecDef()
                    End If
                    ' Only a real recoverer gets an advance roll; an out-of-bounds ball keeps
                    ' tFumbYL at 0.
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec > -1 Then
                        glGlobal.RollDiceTitle = "Fumble Rec"
                        Call RollDice()
                        Call ShowDice("FumRec", False)
                        .Play.FumbYL = .YardLine
                        IRN("Fumble No Return")
                        ' A coin flip chooses between the Dice(1) table and a short formula. In
                        ' the table, Dice(1) 1 with Dice(3) 3 gives 20 + 27 = 47 yards, and
                        ' Dice(1) above 20 gives 0.
                        FPRN = fRand(2, 1)
                        If FPRN = 1 Then
                            Select Case .Dice(1)
                                Case 1
                                    tFumbYL = 20 + (9 * .Dice(3))
                                Case 2 To 3
                                    tFumbYL = 10 + .Dice(3)
                                Case 4 To 5
                                    tFumbYL = 5 + .Dice(3)
                                Case 6 To 20
                                    tFumbYL = .Dice(3)
                                Case Else
                                    tFumbYL = 0
                            End Select
                        Else
                            ' Int truncates, so a Dice(3) of 5 gives 1 + 1 - 2 = 0 and a Dice(3)
                            ' below 5 gives -1, which the next line clamps to 0.
                            tFumbYL = 1 + Int(.Dice(3) / 5) - 2
                        End If
                        If tFumbYL < 0 Then tFumbYL = 0
                        ' Muffs and fair catches allow no advance.
                        If .Play.Muff Or .Play.FC Then tFumbYL = 0
                        ' When a teammate rather than the fumbler recovers, any advance is wiped
                        ' out on fourth down and in the last 120 seconds of the second and fourth
                        ' quarters, and of Quarter 5 outside the playoffs.
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec <> glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer Then 'stop players expansive returns in last mins
                            If .Down = 4 Or (glGA(glGlobal.RTSGame).Quarter = 2 And .Seconds <= 120) Or (glGA(glGlobal.RTSGame).Quarter = 4 And .Seconds <= 120) Or (glGA(glGlobal.RTSGame).Quarter = 5 And .Seconds <= 120 And Not glSeasonOpt.Playoff) Then
                                If tFumbYL > 0 Then tFumbYL = 0
                            End If
                        End If
                        '-----------------------
                        'now for penalties along with fumble etc
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 5 Then
                            ' On play type 5 a kept fumble is never advanced; the line after this
                            ' zeroes it whoever recovers.
                            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(.QB(.Poss)).UID Then If tFumbYL > 0 Then tFumbYL = 0
                            tFumbYL = 0
                        End If
                    End If
                    ' A fumbled snap is never advanced.
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbledSnap Then tFumbYL = 0
                    '---------------------
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = -1 Then
                        ' An out-of-bounds ball cannot reach the end zone: from the 95 an advance
                        ' of 10 becomes 4, ending at the 99.
                        If tFumbYL + .YardLine > 99 Then tFumbYL = 99 - .YardLine
                    End If
                    ' Otherwise the advance is cut to end exactly at 100, which the scoring step
                    ' treats as a touchdown; from the 95 an advance of 10 becomes 5.
                    If tFumbYL + .YardLine > 99 Then tFumbYL = 100 - .YardLine
                    ' Reached only when YardLine is already below 1; the clamp keeps the advance
                    ' from being negative.
                    If tFumbYL + .YardLine < 1 Then
                        tFumbYL = 0 - .YardLine
                        If tFumbYL < 0 Then tFumbYL = 0
                    End If
                    ' FX keeps the fumbler's own advance; a positive FX later lets a kept-ball
                    ' touchdown be typed as a rushing, passing or interception score.
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer Then .Play.FX = tFumbYL : If tFumbYL > 0 Then tFumbYL = tFumbYL
                    ' The adjustment is reset to 0 and stored with the final advance in the
                    ' play-by-play entry.
                    .Play.FumbleYardsAdjust = 0
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYardsAdjust = .Play.FumbleYardsAdjust
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds = tFumbYL
                Else
                    '-------------------
                    Select Case .Play.PenNo
                        ' On a lost fumble, penalty numbers 11, 12, 15 and 16 are removed from the
                        ' play together with their flag fields, by setting each to Nothing.
                        Case 11 To 12, 15 To 16
                            .Play.FlagDown = False
                            .Play.PenTeam = Nothing
                            .Play.NoPens = Nothing
                            .Play.PenNo = Nothing
                            .Play.NewFlagWhen = Nothing
                        Case Else
                    End Select
                    '-------------------------------
                    If .Play.NeedXP And (glUserOpt.College And glSeasonRules.XPTD Or Not glUserOpt.College And glSeasonRules.Pat2015) Then
                        ' do nothing at XPTD, as other code adjusted for this at FumbleTD var below
                    End If
                    ' FumbleLost is what later blocks touchdown typing and enables the
                    ' dummy-fumble commentary.
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleLost = True
                    Select Case glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play
                        ' For play types 4, 9, 18 and 39 the last GADrive entry is closed before
                        ' possession changes: yards gained run from DriveBegan to
                        ' OriginalYardLine, the result is 6, or 4 for play type 4, and EndDrive
                        ' becomes -1.
                        Case 4, 9, 18, 39 'if recovered by other team and on ret or punt and int then end drive
                            glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).YardsGained = .Play.OriginalYardLine - glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).DriveBegan
                            glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).Result = 6
                            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 4 Then glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).Result = 4
                            .EndDrive = -1
                    End Select
                    ' Possession changes before the recoverer is picked because every picker reads
                    ' the .Poss roster. After the change, Poss equal to OriginalPoss means the
                    ' team that had the ball at the snap gets it back.
                    Call ChangePossession(False, False)
                    If .Play.SpecialTeam Then
                        GetFumbleRecST()
                    Else
                        If .Poss = .Play.OriginalPoss Then
                            GetFumbleRecOff()
                        Else
                            GetFumbleRecDef()
                        End If
                    End If
                    ' The spot is mirrored into the recovering team's direction, so a fumble at
                    ' the 30 becomes the 70 and 100 is still their goal.
                    .YardLine = 100 - .YardLine
                    .Play.FumbYL = .YardLine
                    tFumbYL = 0
                    ' At 100 or beyond there is nothing to return and tFumbYL stays 0.
                    If .YardLine < 100 Then
                        glGlobal.RollDiceTitle = "Fumble Rec"
                        Call RollDice()
                        Call ShowDice("FumRec", False)
                        ' sUP2 carries the recoverer all the way to the end zone unless the play
                        ' was slapped.
                        If sUP2 And Not .Play.Slapped Then
                            tFumbYL = 100 - .YardLine
                            If tFumbYL < 0 Then tFumbYL = 0
                        Else
                            ' Play type 5 and sUp fumbles use a table with long returns on low
                            ' rolls: Dice(1) of 1 or 2 reaches the end zone, 3 to 10 gives 50 plus
                            ' 3 per Dice(3), 26 to 95 gives nothing, and above 95 can go negative
                            ' before the clamp.
                            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 5 Or sUp Then
                                Select Case .Dice(1)
                                    Case 1 To 2
                                        tFumbYL = 100 - .YardLine
                                    Case 3 To 10
                                        tFumbYL = 50 + (3 * .Dice(3))
                                    Case 11 To 15
                                        tFumbYL = 20 + (3 * .Dice(3))
                                    Case 16 To 20
                                        tFumbYL = 10 + .Dice(3)
                                    Case 21 To 25
                                        tFumbYL = .Dice(3)
                                    Case 26 To 95
                                        tFumbYL = 0
                                    Case Else
                                        tFumbYL = -5 + .Dice(3)
                                End Select
                            Else
                                ' Other plays use a shorter table: Dice(1) 7 with Dice(3) 4 gives
                                ' 14 yards, and any Dice(1) above 20 gives 0.
                                Select Case .Dice(1)
                                    Case 1
                                        tFumbYL = 50 + (6 * .Dice(3))
                                    Case 2 To 5
                                        tFumbYL = 20 + (3 * .Dice(3))
                                    Case 6 To 8
                                        tFumbYL = 10 + .Dice(3)
                                    Case 9 To 15
                                        tFumbYL = 5 + .Dice(3)
                                    Case 16 To 20
                                        tFumbYL = .Dice(3)
                                    Case Else
                                        tFumbYL = 0
                                End Select
                            End If
                        End If
                        '----------------------------
                        If tFumbYL < 0 Then tFumbYL = 0
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbledSnap Then tFumbYL = 0 'new
                        If .Play.LateralFumbled And Not glSeasonRules.LateralRet Then tFumbYL = 0
                        If sMuff Or .Play.FC Or .Play.Muff Then tFumbYL = 0
                        ' In college play, FumbleRet 1 bans fumble returns and 2 allows one only
                        ' when ReturnYds is positive; other values leave the roll alone.
                        If glUserOpt.College Then
                            Select Case glSeasonRules.FumbleRet
                                Case 1
                                    tFumbYL = 0
                                Case 2
                                    If .Play.ReturnYds <= 0 Then tFumbYL = 0
                                Case Else
                            End Select
                        End If
                        ' In college overtime, a recovering team already ahead on Pts(0, ...) gets
                        ' no advance.
                        If glUserOpt.College And glGA(glGlobal.RTSGame).OT Then If glGA(glGlobal.RTSGame).Pts(0, .Poss) > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then tFumbYL = 0
                        ' Same end-zone cap as on a kept ball; reaching exactly 100 scores.
                        If tFumbYL + .YardLine > 99 Then tFumbYL = 100 - .YardLine
                        ' A spot below 1 is pulled to 0 by making the advance -YardLine.
                        If tFumbYL + .YardLine < 1 Then tFumbYL = 0 - .YardLine
                        .Play.FumbleYardsAdjust = 0
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYardsAdjust = .Play.FumbleYardsAdjust
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleYds = tFumbYL
                    End If
                End If
                ' Both branches meet here with YardLine in the terms of whoever holds the ball
                ' now, so 100 or more is their touchdown and below 1 is their own end zone.
                .YardLine = .YardLine + tFumbYL
                If .YardLine >= 100 Then
                    ' During a try, reaching the end zone counts as a good conversion credited to
                    ' the recoverer instead of a touchdown.
                    If Not .Play.NeedXP Then
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleTD = True
                        .Play.TD = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                        .Play.SAF = False
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = False
                        ' CheckExcessive runs only when no flag is already down.
                        If .Play.FlagDown = False Then CheckExcessive()
                    Else
                        .Play.Good = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PT2Player = glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec
                    End If
                ' Below 1 the outcome depends on who holds the ball: the fumbling side stfumb
                ' gives up a safety, the other side gets a touchback.
                ElseIf .Poss = stfumb And .YardLine < 1 Then
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleSaf = True
                    .Play.SAF = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                ElseIf Not .Poss = stfumb And .YardLine < 1 Then
                    .Play.TB = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TB = True
                Else
                    ' Otherwise the ball may end out of bounds: on a non-UP play, a Dice(1) of 2
                    ' or 4, or one ending in 7 or 9 (7, 9, 17, 19 and so on), sets all three
                    ' out-of-bounds flags.
                    If Not glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP And (.Dice(1) = 4 Or .Dice(1) = 2 Or .Dice(1) Mod 10 = 7 Or .Dice(1) Mod 10 = 9) Then
                        .Play.OB = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleOB = True
                    End If
                    If tFumbYL >= 10 And .Dice(2) = 0 And Not .Play.OB Then bCentFumb = True
                End If
                ' The play's own commentary is replayed in fumble mode, chosen by play type; some
                ' types skip it when laterals, a slap, NoShowFumblePlay or certain UP values
                ' apply.
                Select Case glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play
                    Case 14, 15, 16, 27
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralKOR = 0 Then Call CommKOReturn(True)
                    Case 1
                        If Not sUP1 And Not .Play.NoShowFumblePlay Then Call CommRun(True, False, False)
                    Case 11
                        If Not sUP1 And Not .Play.NoShowFumblePlay Then Call CommRun(True, False, True)
                    Case 12
                        Call CommSneak(True)
                    Case 6, 17
                        If Not .UP = 1000 And Not glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbledHandOff Then Call CommRun(True, True, False)
                    Case 5
                        If Not .Play.NoShowFumblePlay Then Call ShowComm("Pass\Sack-F", "Sack", "", False, False)
                    Case 2
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralWR = 0 And Not .Play.Slapped Then Call CommComplete(True)
                    Case 10
                        Call CommFakePunt(True)
                    Case 4
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LateralInt = 0 Then
                            ' PlayerInt may be stored negative; its absolute value is the roster
                            ' index of the interceptor on the stfumb side.
                            If .Play.PlayerInt > 0 Then Call CommReturn(.Players(stfumb).Players(.Play.PlayerInt).sName, True) Else Call CommReturn(.Players(stfumb).Players(-(.Play.PlayerInt)).sName, True)
                        End If
                    Case 9, 22
                        If Not .UP = 1 And Not .UP = -1 And Not .UP = -7 And Not .UP = -8 Then Call CommPuntReturn(.Players(stfumb).Players(.Play.Player).sName, True)
                End Select
                ' A touchdown is typed only when the ball was not lost, and outside college play
                ' only if the fumbler himself advanced it (FX above 0).
                If Not .YardLine < 100 Then
                    If Not glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleLost And (.Play.FX > 0 Or glUserOpt.College) Then
                        Select Case glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play
                            Case 1, 5, 6, 10, 11, 12, 14, 15, 16, 17, 18, 19, 21, 22, 27, 39
                                .Play.RushTD = True
                            Case 2, 23, 24
                                .Play.PassTD = True
                            Case 4
                                .Play.RushTD = True : .Play.IntTD = True
                        End Select
                    End If
                End If
                ' Fumble commentary runs after all spots are final because it is given the final
                ' advance.
                Comm_Fumble.CommFumble(tFumbYL)
                Comm_Fumble.CommFumbleReturn()
                ' On an ordinary lost fumble with no advance and no forcing flags, a
                ' 1-in-DummyFumbleYes roll adds two extra commentary lines.
                If Not sUp And Not sUP1 And Not sUP2 And .UP = 0 Then
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbleLost And tFumbYL = 0 And Not glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbledSnap Then
                        IRN("Fumble-DummyFumble")
                        If fRand(glOptions.DummyFumbleYes, 1) = 1 Then
                            Call ShowComm("Fumble\Fumble", "DummyYes1", "", False, False)
                            Call ShowComm("Fumble\Fumble", "DummyYes", "", False, False)
                        End If
                    End If
                End If
                ' A touchback puts the ball at the 20.
                If .Play.TB Then
                    .YardLine = 20
                    If glSeasonRules.TB25 Then
                    End If
                End If
                ' CommFumbleOYDS runs on every fumble, after the touchback spot is set.
                Call CommFumbleOYDS()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Picks an offensive recoverer through a chain of random draws whose odds depend on how the
    ''' fumble happened; Formation(.Poss, 1), (.Poss, 2) and (.Poss, 3) are the counts used to index
    ''' the RB, TE and WR slots. Later steps test FumblePlayerRec for 0, so an earlier pick is kept.
    ''' </summary>
    Sub GetFumbleRecOff()
        Dim FRR As Integer
        With glGame(glGlobal.RTSGame)
            ' FRR, a random RB slot, is drawn up front; it stays 0 when the formation has no RB
            ' and is then not used.
            If .Formation(.Poss, 1) > 0 Then
                IRN("Fumble rec RB")
                FRR = fRand(.Formation(.Poss, 1), 1)
            End If
            ' Fumbled snap: a coin flip gives the first RB slot when it is filled; otherwise PQ,
            ' drawn first, chooses between the weighted lineman pick and the QB.
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbledSnap Then
                IRN("fFumbleOB Rec Off NewRN")
                Dim PQ As Integer, FP As Integer, FQ As Integer
                PQ = fRand(2, 1)
                IRN("Fumble rec Off1")
                FQ = .RB(.Poss, 1)
                If fRand(2, 1) = 1 And FQ > 0 Then
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(FQ).UID
                ElseIf PQ = 1 Then
                    IRN("Fumble rec Off **")
                    Call GetFumbleRecOffLine()
                Else
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(.QB(.Poss)).UID
                End If
            Else
                ' Long plays (ReturnYds above 10): 1 in 4 the pre-drawn RB, else 1 in 4 a random
                ' TE, then a random WR, or a random RB when there are no WRs.
                If .Play.ReturnYds > 10 Then
                    Dim t As Integer
                    IRN("Fumble rec Off2")
                    If fRand(4, 1) = 1 And .Formation(.Poss, 1) > 0 Then
                        t = .RB(.Poss, FRR)
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(t).UID
                    Else
                        IRN("Fumble rec Off3")
                        If fRand(4, 1) = 1 And .Formation(.Poss, 2) > 0 Then
                            Dim Z As Integer
                            IRN("Fumble rec Off4")
                            Z = .TE(.Poss, fRand(.Formation(.Poss, 2), 1))
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(Z).UID
                        End If
                        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = 0 Then
                            If .Formation(.Poss, 3) > 0 Then
                                Dim Z As Integer
                                IRN("Fumble rec Off5")
                                Z = .WR(.Poss, fRand(.Formation(.Poss, 3), 1))
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(Z).UID
                            Else
                                If .Formation(.Poss, 1) > 0 Then
                                    Dim Z As Integer
                                    IRN("Fumble rec Off6")
                                    Z = .RB(.Poss, fRand(.Formation(.Poss, 1), 1))
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(Z).UID
                                End If
                            End If
                        End If
                    End If
                ' Short plays (under 3 yards): 1 in 3 a lineman; if still open, 1 in 3 the first
                ' RB; otherwise 1 in 3 the QB, and then FP (0 or 1) picks a random RB when 1 and a
                ' lineman when 0.
                ElseIf .Play.ReturnYds < 3 Then
                    Dim FP As Integer
                    IRN("Fumble rec Off6")
                    If fRand(3, 1) = 1 Then Call GetFumbleRecOffLine()
                    IRN("Fumble rec Off7a")
                    If fRand(3, 1) = 1 And .Formation(.Poss, 1) > 0 And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = 0 Then
                        IRN("Fumble rec Off7b")
                        Dim RR As Integer
                        RR = .RB(.Poss, 1)
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(RR).UID
                    ElseIf glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = 0 Then
                        IRN("Fumble Rec Off Frand(2)=1")
                        FP = fRand(2, 1) - 1
                        IRN("Fumble rec Off8")
                        If fRand(3, 1) = 1 Then
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(.QB(.Poss)).UID
                        ElseIf FP = 1 And .Formation(.Poss, 1) > 0 Then
                            Dim Z As Integer
                            IRN("Fumble rec Off2 **")
                            Z = .RB(.Poss, fRand(.Formation(.Poss, 1), 1))
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(Z).UID
                        Else
                            Call GetFumbleRecOffLine()
                        End If
                    End If
                Else
                    ' Middle plays (3 to 10 yards): 1 in 3 a random TE, then a coin flip between a
                    ' random RB and a lineman.
                    IRN("Fumble rec Off9")
                    If fRand(3, 1) = 1 And .Formation(.Poss, 2) > 0 Then
                        Dim Z As Integer
                        IRN("Fumble rec Off10")
                        Z = .TE(.Poss, fRand(.Formation(.Poss, 2), 1))
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(Z).UID
                    End If
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = 0 Then
                        IRN("Fumble rec Off11")
                        If fRand(2, 1) = 1 And .Formation(.Poss, 1) > 0 Then
                            Dim Z As Integer
                            IRN("Fumble rec Off12")
                            Z = .RB(.Poss, fRand(.Formation(.Poss, 1), 1))
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(Z).UID
                        Else
                            Call GetFumbleRecOffLine()
                        End If
                    End If
                End If
                ' Last resort when every draw missed: a random WR, or with no WRs the last RB slot
                ' with a positive UID, since later slots overwrite earlier ones.
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = 0 Then
                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = 0 Then
                        If .Formation(.Poss, 3) > 0 Then
                            Dim Z As Integer
                            IRN("Fumble rec Off13")
                            Z = .WR(.Poss, fRand(.Formation(.Poss, 3), 1))
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(Z).UID
                        Else
                            If .Formation(.Poss, 1) > 0 Then
                                Dim HF As Integer
                                IRN("Fumble rec Off14")
                                For HF = 1 To .Formation(.Poss, 1)
                                    Dim Z As Integer
                                    Z = .RB(.Poss, HF)
                                    If .Players(.Poss).Players(Z).UID > 0 Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(Z).UID
                                Next HF
                            End If
                        End If
                    End If
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Weighted draw among non-injured players with an offensive position: weight is Games minus
    ''' InjRat plus 50 times Starter(0). A roll from fRand(FtR, 1) is matched against running
    ''' totals; with weights 60, 10 and 30 (total 100), a roll of 65 passes 60 and stops at 70,
    ''' choosing the second player.
    ''' </summary>
    Sub GetFumbleRecOffLine()
        ' FR rows 1 to 80 hold the candidates, column 1 the roster index and column 2 the weight;
        ' OLT counts them and FtR sums the weights.
        Dim V As Integer, FR(80, 2) As Integer, PPy As Integer, OLT As Integer, FtR As Integer, RTC As Integer
        With glGame(glGlobal.RTSGame)
            ' Roster index 0 is never a candidate; the loop starts at 1.
            For V = 1 To .Players(.Poss).Players.Count - 1
                If .Players(.Poss).Players(V).Def.OffPos > 0 And Not .Players(.Poss).Players(V).InjNew_Inj Then
                    OLT += 1
                    FR(OLT, 1) = V
                    FR(OLT, 2) = .Players(.Poss).Players(V).Games - .Players(.Poss).Players(V).InjRat + (50 * .Players(.Poss).Players(V).Def.Starter(0))
                    FtR += FR(OLT, 2)
                End If
            Next V
            IRN("Fumble rec Off Line")
            RTC = fRand(FtR, 1)
            For V = 1 To OLT
                PPy += FR(V, 2)
                If RTC <= PPy Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(FR(V, 1)).UID : Exit For
            Next V
        End With
    End Sub
    ''' <summary>
    ''' Same weighted draw as the lineman pick, but from non-injured players with DefPos above 20,
    ''' weighted with Starter(1), leaving out the players in CommSackPlayerUID and CommSackDummyUID.
    ''' </summary>
    Sub GetFumbleRecST()
        Dim V As Integer, FR(80, 2) As Integer, PPy As Integer, OLT As Integer, FtR As Integer, RTC As Integer
        With glGame(glGlobal.RTSGame)
            For V = 1 To .Players(.Poss).Players.Count - 1
                If .Players(.Poss).Players(V).Def.DefPos > 20 Then
                    If Not .Players(.Poss).Players(V).InjNew_Inj Then
                        If Not .Players(.Poss).Players(V).UID = glGame(glGlobal.RTSGame).Play.CommSackPlayerUID Then
                            If Not .Players(.Poss).Players(V).UID = glGame(glGlobal.RTSGame).Play.CommSackDummyUID Then
                                OLT += 1
                                FR(OLT, 1) = V
                                FR(OLT, 2) = .Players(.Poss).Players(V).Games - .Players(.Poss).Players(V).InjRat + (50 * .Players(.Poss).Players(V).Def.Starter(1))
                                FtR += FR(OLT, 2)
                            End If
                        End If
                    End If
                End If
            Next V
            IRN("Fumble rec ST")
            RTC = fRand(FtR, 1)
            For V = 1 To OLT
                PPy += FR(V, 2)
                If RTC <= PPy Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(FR(V, 1)).UID : Exit For
            Next V
            IRN("Fumble rec ST1")
            ' When ThisPlay is 5 and the return passed 25 yards, 1 in 8 the player in the Punt
            ' slot replaces the weighted pick.
            If fRand(8, 1) = 1 And .Play.ThisPlay = 5 And .Play.ReturnYds > 25 Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(.Punt(.Poss)).UID
            ' No pick (0) falls back to EmergencyFumble.
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = 0 Then Call EmergencyFumble()
        End With
    End Sub
    ''' <summary>
    ''' Fallback pick: first any non-injured player with DefPos above 0 except the sack players,
    ''' with the same 1-in-8 Punt-slot override; if that still leaves 0, a second pass over players
    ''' with an RB or receiver position, weighted by Games minus InjRat with no starter bonus.
    ''' </summary>
    Sub EmergencyFumble()
        Dim V As Integer, FR(80, 2) As Integer, PPy As Integer, OLT As Integer, FtR As Integer, RTC As Integer
        With glGame(glGlobal.RTSGame)
            For V = 1 To .Players(.Poss).Players.Count - 1
                If .Players(.Poss).Players(V).Def.DefPos > 0 And Not .Players(.Poss).Players(V).InjNew_Inj Then
                    If Not .Players(.Poss).Players(V).UID = glGame(glGlobal.RTSGame).Play.CommSackPlayerUID Then
                        If Not .Players(.Poss).Players(V).UID = glGame(glGlobal.RTSGame).Play.CommSackDummyUID Then
                            OLT += 1
                            FR(OLT, 1) = V
                            FR(OLT, 2) = .Players(.Poss).Players(V).Games - .Players(.Poss).Players(V).InjRat + (50 * .Players(.Poss).Players(V).Def.Starter(1))
                            FtR += FR(OLT, 2)
                        End If
                    End If
                End If
            Next V
            ' Here the labelled IRN calls are made only when glInternet.Connected.
            If glInternet.Connected Then IRN("Fumble rec ST")
            RTC = fRand(FtR, 1)
            For V = 1 To OLT
                PPy += FR(V, 2)
                If RTC <= PPy Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(FR(V, 1)).UID : Exit For
            Next V
            If glInternet.Connected Then IRN("Fumble rec EMER")
            If fRand(8, 1) = 1 And .Play.ThisPlay = 5 And .Play.ReturnYds > 25 Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(.Punt(.Poss)).UID
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = 0 Then
                'give it to any player
                FtR = 0
                For V = 1 To .Players(.Poss).Players.Count - 1
                    If .Players(.Poss).Players(V).RB.Pos > 0 Or .Players(.Poss).Players(V).Rec.Pos > 0 Then
                        If Not .Players(.Poss).Players(V).InjNew_Inj Then
                            OLT += 1
                            FR(OLT, 1) = V
                            FR(OLT, 2) = .Players(.Poss).Players(V).Games - .Players(.Poss).Players(V).InjRat
                            FtR += FR(OLT, 2)
                        End If
                    End If
                Next V
                If glInternet.Connected Then IRN("Fumble rec EMER")
                RTC = fRand(FtR, 1)
                For V = 1 To OLT
                    PPy += FR(V, 2)
                    If RTC <= PPy Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(FR(V, 1)).UID : Exit For
                Next V
            End If
        End With
    End Sub
    ''' <summary>
    ''' Recoverer from the team now holding the ball, with the pool set by ReturnYds: above 8 yards
    ''' DefPos 21 and up, 4 to 8 yards DefPos 18 to 20, otherwise DefPos 1 to 20. Weights and the
    ''' draw match GetFumbleRecST, with EmergencyFumble when nobody is chosen.
    ''' </summary>
    Sub GetFumbleRecDef()
        Dim V As Integer, FR(80, 2) As Integer, PPy As Integer, OLT As Integer = 0, FtR As Integer, RTC As Integer
        With glGame(glGlobal.RTSGame)
            For V = 1 To .Players(.Poss).Players.Count - 1
                If Not .Players(.Poss).Players(V).InjNew_Inj Then
                    If Not .Players(.Poss).Players(V).UID = glGame(glGlobal.RTSGame).Play.CommSackPlayerUID Then
                        If Not .Players(.Poss).Players(V).UID = glGame(glGlobal.RTSGame).Play.CommSackDummyUID Then
                            ' Dim with an initializer inside the loop runs on every pass, so Pos
                            ' starts False for each player.
                            Dim Pos As Boolean = False
                            Select Case glGame(glGlobal.RTSGame).Play.ReturnYds
                                Case Is > 8 '9+
                                    If .Players(.Poss).Players(V).Def.DefPos > 20 Then Pos = True
                                Case Is > 3 '4-8
                                    If .Players(.Poss).Players(V).Def.DefPos > 17 And .Players(.Poss).Players(V).Def.DefPos < 21 Then Pos = True
                                Case Else
                                    If .Players(.Poss).Players(V).Def.DefPos < 21 And .Players(.Poss).Players(V).Def.DefPos > 0 Then Pos = True
                            End Select
                            If Pos Then
                                OLT += 1
                                FR(OLT, 1) = V
                                FR(OLT, 2) = .Players(.Poss).Players(V).Games - .Players(.Poss).Players(V).InjRat + (50 * .Players(.Poss).Players(V).Def.Starter(1))
                                FtR += FR(OLT, 2)
                            End If
                        End If
                    End If
                End If
            Next V
            IRN("Fumble rec Def")
            RTC = fRand(FtR, 1)
            For V = 1 To OLT
                PPy += FR(V, 2)
                If RTC <= PPy Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = .Players(.Poss).Players(FR(V, 1)).UID : Exit For
            Next V
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayerRec = 0 Then Call EmergencyFumble()
        End With
    End Sub
    ''' <summary>
    ''' Decides whether a kept offensive fumble goes straight out of bounds. UP plays never do; play
    ''' 1 on PlayNumber 2, play 2 thrown outside, and plays 9 and 14 with ReturnSide set go out on a
    ''' roll of 75 or less from fRand(100, 1); every other play type returns False.
    ''' </summary>
    Public Function fFumbleOB() As Boolean
        fFumbleOB = False
        With glGame(glGlobal.RTSGame)
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP Then
            Else
                Select Case glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play
                    Case 1
                        If .Play.PlayNumber = 2 Then
                            IRN("FumbleOB")
                            If Not fRand(100, 1) > 75 Then fFumbleOB = True
                        End If
                    Case 2
                        If .Play.PassOutside Then
                            IRN("FumbleOB1")
                            If Not fRand(100, 1) > 75 Then fFumbleOB = True
                        End If
                    Case 9, 14
                        If .Play.ReturnSide Then
                            IRN("FumbleOB2")
                            If Not fRand(100, 1) > 75 Then fFumbleOB = True
                        End If
                End Select
            End If
        End With
    End Function
End Module
