''' <summary>
''' Chooses the computer offense's call for the current snap of the game at glGlobal.RTSGame,
''' writing the choice into that game's Play record and its per-possession flags. AIOffense is the
''' driver. It clears the per-play flags, then either honours an AIOverRide or runs a chain of
''' checks: overtime, hurry-up and slow-down, kneel, try after touchdown, fourth down, last play,
''' Hail Mary and fake punt. Each check may overwrite Play.ThisPlay, so the order of the calls
''' decides which rule wins. When the result is a scrimmage play (ThisPlay 0), it rolls run against
''' pass using a computed run chance and then picks a formation.
''' </summary>
Module AI_Offense

    ''' <summary>
    ''' Module-level flag; AIOffense sets it to False at the start of every call, before any play
    ''' decision is made.
    ''' </summary>
    Dim m50OK As Boolean


#Region "Call Offense Subs"

    ''' <summary>
    ''' Works on two records for the same game index: glGame (down, distance, yard line, clock,
    ''' possession) and glGA (quarter, score, play-by-play row). A kickoff (ThisPlay 6) leaves early
    ''' through GetAIKOType, so no run/pass roll or formation choice happens for it.
    ''' </summary>
    Public Sub AIOffense(Optional ByVal iOverRide As Integer = 0)
        Dim iSit As Integer, I As Integer, NewRan As Integer, NewRan2 As Integer
        Dim FG As Boolean
        Dim iYTG As Integer
        Dim iCheck As Integer

        ' The situation code is read once here. The pass-allowed table, the CheckSlow gate, the
        ' GFI2020 block and the 4th-quarter check below all use this value.
        iSit = Library_SAT.GetSituation()

        With glGame(glGlobal.RTSGame)
            iYTG = .ToGo
            ' Clears DefLine on the current play-by-play row so a value from an earlier snap is
            ' not shown for this one.
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).DefLine = -1
            ' Caps the distance needed at the yards left to 100. For example, ToGo 10 at YardLine
            ' 95 gives iYTG 5, so short-yardage rules below see 5, not 10.
            If .ToGo + .YardLine > 100 Then iYTG = 100 - .YardLine
            ' Tracing text is started only for a non-autoplay game where ThisPlay is 0 and the
            ' TrackAI option is on; Chr(13) ends each heading with a carriage return.
            If .AutoPlay = False Then
                If .Play.ThisPlay = 0 Then 'must be cptr tm
                    If glUserOpt.TrackAI = True Then
                        glTest.OffenseText = "OFFENSE" & Chr(13)
                        glTest.GFIText = "GFI" & Chr(13)
                    End If
                End If
            End If

            'Get Current Situation
            GetSituation()


            m50OK = False
            .NeedThrowOB = False
            ' Records the possession before any decision, for comparison by code that runs after
            ' the snap.
            .OldPoss = .Poss


            ' With no QB set (QB 0), the loop calls SubQBUP on the first uninjured entry of QBNos.
            ' It scans from index 1 to Count - 1, so entry 0 is never tried, and if every scanned
            ' QB is injured, QB stays 0.
            If .QB(.Poss) = 0 Then
                Dim T As Integer = .Teams(.Poss).QBNos.Count - 1
                For I = 1 To T
                    Dim P As Integer = .Teams(.Poss).QBNos(I)
                    If .Players(.Poss).Players(P).InjNew_Inj = False Then
                        SubQBUP(P)
                        Exit For
                    End If
                Next
            End If
            .TE3(.Poss) = False 'Must return to false first each play.
            .PlayAction = False
            .IntSafety = False
            .OptionPlay = 0
            .POB = False
            .WildCat = False

            ' These play-scoped flags are cleared on every call because the checks below only ever
            ' set them True; a value from the previous snap would otherwise carry into this one.
            .MaxP = False
            .Delay = False
            .Inside = False
            .Outside = False
            .Play.AIKneel = False

            ' Keeps the possession the play was called for, separate from Poss, which other code
            ' may change during the play.
            .Play.OriginalPoss = .Poss


            ' An override skips every situational check: 1 forces a scrimmage play, 2 a field-goal
            ' kick by the Kick player, and 3 a punt by the Punt player. AIOverRide is reset to 0
            ' after this block, so an override lasts for one call only.
            If .AIOverRide = 1 Then
                .Play.ThisPlay = 0
            ElseIf .AIOverRide = 2 Then
                .Play.ThisPlay = 7
                .Play.Player = .Kick(.Poss)
            ElseIf .AIOverRide = 3 Then
                .Play.Player = .Punt(.Poss)
                .Play.ThisPlay = 5
            Else

                ' In college overtime CheckAIOT makes the whole decision, and none of the hurry,
                ' kneel, try, fourth-down or last-play checks in the Else branch run.
                If glGA(glGlobal.RTSGame).OT And glUserOpt.College = True Then
                    CheckAIOT()
                Else 'NOT OT

                    ' QB substitution is skipped for kickoffs and tries.
                    If .Play.ThisPlay <> 6 And Not .Play.NeedXP Then
                        CheckSUBQB()
                    End If

                    ' Hurry comes from fGetHurry, and sHurry is cleared before GetNewHurry may set
                    ' it. A BigHurryUp mark on the play-by-play row forces sHurry on, and sHurry
                    ' then turns NQHurry off.
                    .Hurry(.Poss) = fGetHurry()
                    .sHurry(.Poss) = False
                    GetNewHurry()

                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).BigHurryUp Then .sHurry(.Poss) = True

                    If .sHurry(.Poss) Then
                        .NQHurry(.Poss) = False
                    End If


                    ' SlowDown is computed after the hurry flags and, when set, clears all three,
                    ' so slow-down always wins over hurry.
                    .SlowDown(.Poss) = fGetSlowDown()

                    If .SlowDown(.Poss) Then
                        .Hurry(.Poss) = False
                        .sHurry(.Poss) = False
                        .NQHurry(.Poss) = False
                    End If

                    ' CheckSlow runs only for situation codes 0 and -1, and only in the 4th
                    ' quarter or in quarter 5 outside the playoffs when both fNotSuddenDeath2022
                    ' and fNotSuddenDeath2010 return False.
                    If (iSit = 0 Or iSit = -1) And (glGA(glGlobal.RTSGame).Quarter = 4 Or (glGA(glGlobal.RTSGame).Quarter = 5 And glSeasonOpt.Playoff = False And fNotSuddenDeath2022() = False And fNotSuddenDeath2010() = False)) Then
                        CheckSlow()
                    End If


                    ' The return value is ignored; fGetOutSide works only through the .Outside
                    ' flag.
                    fGetOutSide()

                    If .Play.ThisPlay = 6 Then
                        GetAIKOType()
                        Exit Sub
                    End If


                    ' A non-try fourth down starts as a punt. The go-for-it, GFI2020, last-play
                    ' and overtime checks below may replace it.
                    If .Down = 4 And Not .Play.NeedXP Then
                        .Play.Player = .Punt(.Poss)
                        .Play.ThisPlay = 5
                    End If


                    ' Kneel checks run only when not hurrying, in the 2nd quarter or any quarter
                    ' after the 3rd, with under 120 seconds left.
                    If Not .Hurry(.Poss) Then
                        If (glGA(glGlobal.RTSGame).Quarter = 2 Or glGA(glGlobal.RTSGame).Quarter > 3) And .Seconds < 120 Then CheckKneel()  'Hail Mary is a no kneel play
                    End If

                    ' A try defaults to the PAT kicker (ThisPlay 8). When the PT2 rule is on,
                    ' Check2PT may switch it to 0, a scrimmage play.
                    If .Play.NeedXP Then
                        .Play.ThisPlay = 8 'enhanced 2000 XP code
                        .Play.Player = .PATKick(.Poss)
                        If glSeasonRules.PT2 Then Check2PT()
                    End If


                    ' CheckGoForItNew and CheckGoForItV7 run in turn. The second one acts only if
                    ' the first left the punt in place and no kneel was set.
                    If .Play.NeedXP = False And .Play.ThisPlay = 5 And .Play.AIKneel = False Then
                        If .Down = 4 Then
                            CheckGoForItNew()
                        End If
                    End If

                    If .Play.NeedXP = False And .Play.ThisPlay = 5 And .Play.AIKneel = False Then
                        If .Down = 4 Then
                            CheckGoForItV7()
                        End If
                    End If



                    ' Only in the first half with fewer than 3 yards needed does the situation
                    ' code limit passing. Codes 0, -1 and 2 allow it, the other listed codes
                    ' forbid it, and an unlisted code keeps True. Any overtime quarter re-allows
                    ' it on the next line.
                    Dim bCanPass As Boolean = True
                    If glGA(glGlobal.RTSGame).Quarter < 3 And iYTG < 3 Then

                        Select Case iSit
                            Case 0 : bCanPass = True
                            Case -1 : bCanPass = True
                            Case -2 : bCanPass = False
                            Case -4 : bCanPass = False
                            Case -3 : bCanPass = False
                            Case -5 : bCanPass = False
                            Case -6 : bCanPass = False
                            Case 1 : bCanPass = False
                            Case 2 : bCanPass = True
                            Case 3 : bCanPass = False
                            Case 4 : bCanPass = False
                            Case 5 : bCanPass = False
                            Case 6 : bCanPass = False
                        End Select
                    End If

                    If glGA(glGlobal.RTSGame).Quarter > 4 Then bCanPass = True
                    ' VB's And binds tighter than Or, so this reads as a punt, or a field-goal
                    ' kick with passing not allowed, that is not a try and not a kneel.
                    If .Play.NeedXP = False And (.Play.ThisPlay = 5 Or .Play.ThisPlay = 7 And bCanPass = False) And .Play.AIKneel = False Then
                        If glSeasonOpt.GFI2020 Then
                            ' The GFI2020 chance is skipped only when the situation code is 4 or
                            ' more in the 4th quarter or later.
                            If iSit < 4 Or glGA(glGlobal.RTSGame).Quarter < 4 Then
                                iCheck = 0
                                ' iCheck is the percent chance to go for it, set by yards needed
                                ' and yard line. For example, 2 to go at YardLine 53 gives 70, and
                                ' 1 to go short of YardLine 45 gives 0. An iYTG of 0 or less falls
                                ' to Case Else.
                                Select Case iYTG

                                    Case 1
                                        Select Case .YardLine
                                            Case 45 To 50 : iCheck = 80
                                            Case 51 To 55 : iCheck = 90
                                            Case Is > 55 : iCheck = 100
                                        End Select

                                    Case 2
                                        Select Case .YardLine
                                            Case 45 To 50 : iCheck = 50
                                            Case 51 To 55 : iCheck = 70
                                            Case 56 To 60 : iCheck = 90
                                            Case Is > 60 : iCheck = 100

                                        End Select

                                    Case 3
                                        Select Case .YardLine
                                            Case 45 To 50 : iCheck = 20
                                            Case 51 To 55 : iCheck = 40
                                            Case 56 To 60 : iCheck = 60
                                            Case 61 To 65 : iCheck = 80
                                            Case Is > 65 : iCheck = 100

                                        End Select

                                    Case 4
                                        Select Case .YardLine
                                            Case 51 To 55 : iCheck = 20
                                            Case 56 To 60 : iCheck = 40
                                            Case 61 To 65 : iCheck = 50
                                            Case 66 To 70 : iCheck = 90
                                            Case Is > 70 : iCheck = 100
                                        End Select

                                    Case Else
                                        Select Case .YardLine
                                            Case 56 To 60 : iCheck = 20
                                            Case 61 To 65 : iCheck = 40
                                            Case 66 To 70 : iCheck = 60
                                            Case 71 To 75 : iCheck = 80
                                            Case Is > 75 : iCheck = 100
                                        End Select

                                End Select

                                ' Late in the game with a situation code of -4 or lower, the
                                ' chance doubles, so 70 becomes 140 and 50 becomes 100.
                                If iSit <= -4 And glGA(glGlobal.RTSGame).Quarter > 3 Then
                                    iCheck *= 2
                                End If

                                If .Play.ThisPlay = 7 Then .Play.ThisPlay = 7
                                ' A roll at or under iCheck turns the punt or kick into a
                                ' scrimmage play.
                                If fRand(100, 0) <= iCheck Then
                                    .Play.ThisPlay = 0
                                End If
                            End If
                        End If
                    End If


                    ' CheckFinalPlay runs before CheckHailMary, so the Hail Mary check sees the
                    ' ThisPlay left by the last-play rules and acts only on 0 or 5.
                    If .Play.NeedXP = False Then
                        CheckFinalPlay()
                        CheckHailMary()
                    End If

                    ' Under the OT2022 rule, a team trailing by more than 3 cannot tie with a
                    ' field goal, so the play becomes a scrimmage play. Once both teams have had
                    ' an overtime possession and the score is level, CheckGoForFGOT2022 may set a
                    ' kick.
                    If glSeasonRules.OT2022 Then
                        If glGA(glGlobal.RTSGame).Quarter > 4 Then
                            If glGA(glGlobal.RTSGame).Pts(0, (1 - glGame(glGlobal.RTSGame).Poss)) - glGA(glGlobal.RTSGame).Pts(0, glGame(glGlobal.RTSGame).Poss) > 3 Then
                                .Play.ThisPlay = 0
                            End If

                            If glGame(glGlobal.RTSGame).OTPoss(0) > 0 And glGame(glGlobal.RTSGame).OTPoss(1) > 0 Then
                                If glGA(glGlobal.RTSGame).Pts(0, 1 - glGame(glGlobal.RTSGame).Poss) = glGA(glGlobal.RTSGame).Pts(0, glGame(glGlobal.RTSGame).Poss) Then
                                    CheckGoForFGOT2022()
                                End If
                            End If
                        End If
                    End If

                    If glGA(glGlobal.RTSGame).Quarter > 4 Then
                        If .Play.NeedXP Then

                            .Play.NeedXP = .Play.NeedXP
                        End If


                        ' In any overtime, a non-try play also passes through CheckGoForFGOT,
                        ' after the OT2022 checks, so it can override them.
                        If .Play.NeedXP = False Then CheckGoForFGOT()
                    End If
                End If

                ' This runs for the override path too. Leading by exactly 6 means a 2-point safety
                ' still leaves a 4-point lead.
                If .Play.ThisPlay = 5 Then
                    If glGA(glGlobal.RTSGame).Quarter = 4 And .Seconds < glOptions.SHU And .YardLine < 10 Then
                        If glGA(glGlobal.RTSGame).Pts(0, .Poss) - (glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss)) = 6 Then
                            'Chances are Punt will be a TB, so the Team with the ball will kill the clock (Intentional Safety) 
                            .IntSafety = True

                        End If
                    End If
                End If

                ' A punt from beyond the 65 is marked for a delay only while DOG is False. DOG is
                ' then set True, and this module never clears it.
                If .Play.ThisPlay = 5 And .IntSafety = False Then
                    If .YardLine > 65 Then
                        If .DOG = False Then
                            .Delay = True
                            .DOG = True
                        End If
                    End If
                End If

                ' The fake-punt roll comes last, so it sees the final punt decision of this
                ' branch.
                If .Play.ThisPlay = 5 Then AIFakePunt()

            End If


            ' Clears the override so the next call decides normally.
            .AIOverRide = 0

            ' Teams with a Year from 1 to 1939 may punt early on 2nd or 3rd down from short of
            ' their 30, unless they trail in the last 300 seconds of the 4th quarter. Each chance
            ' is a fRand roll equal to 1. On 3rd down that roll is fRand(2, 0) inside the 5 or
            ' with 15+ to go, and fRand(5, 0) with 11 to 14 to go.
            If .Play.ThisPlay = 0 Then
                If .YardLine < 70 Then

                    If .Teams(.Poss).Year > 0 And .Teams(.Poss).Year < 1940 Then
                        If Not (glGA(glGlobal.RTSGame).Quarter = 4 And .Seconds < 300 And glGA(glGlobal.RTSGame).Pts(0, .Poss) < glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss)) Then
                            If .Down = 3 Then
                                If .YardLine < 5 Then
                                    If fRand(2, 0) = 1 Then .Play.ThisPlay = 5

                                Else
                                    If .YardLine < 30 Then
                                        If .ToGo >= 15 Then
                                            If fRand(2, 0) = 1 Then .Play.ThisPlay = 5
                                        Else
                                            If .ToGo > 10 Then
                                                If fRand(5, 0) = 1 Then .Play.ThisPlay = 5
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            If .Down = 2 Then
                                If .YardLine < 3 Then
                                    If fRand(2, 0) = 1 Then .Play.ThisPlay = 5

                                Else
                                    If .YardLine < 30 Then
                                        If .ToGo >= 20 Then
                                            If fRand(5, 0) = 1 Then .Play.ThisPlay = 5
                                        End If
                                    End If
                                End If
                            End If


                        End If
                    End If

                    ' If fQBCanPooch allows, the punt is marked as a pooch by the ID from
                    ' fgetPoochPunter, and Play.Player is left unchanged; otherwise the regular
                    ' punter is set.
                    If .Play.ThisPlay = 5 Then
                        If fQBCanPooch() Then
                            .PoochPunt = True
                            .PoochPuntID = fgetPoochPunter()
                        Else
                            .Play.Player = .Punt(.Poss)
                            .Play.ThisPlay = 5
                        End If
                    End If

                End If
            End If

            ' Delay stays only on a punt or an intentional safety.
            If .Play.ThisPlay <> 5 And .IntSafety = False Then
                If .Delay = True Then .Delay = False
            End If

            ' Outside quarters 1 and 3, a punt with 6 or fewer seconds left becomes a scrimmage
            ' play, and AIRunForce makes the roll below pick a run.
            .AIRunForce = False
            If .Play.ThisPlay = 5 Then
                If Not glGA(glGlobal.RTSGame).Quarter = 1 And Not glGA(glGlobal.RTSGame).Quarter = 3 Then
                    If Not .Seconds > 6 Then
                        .Play.ThisPlay = 0
                        .AIRunForce = True
                    End If
                End If
            End If


            ' Tallies fourth-down scrimmage plays in glTestPuntNew by yard line and distance, with
            ' distance capped at 20; for example, 4th and 25 at the 40 adds to (40, 20).
            If .Play.ThisPlay = 0 Then
                If .Down = 4 Then
                    If .ToGo > 20 Then
                        glTestPuntNew(.YardLine, 20) += 1
                    Else
                        glTestPuntNew(.YardLine, .ToGo) += 1
                    End If
                End If

                If iSit = -4 And .YardLine < 50 And .Seconds < 60 And glGA(glGlobal.RTSGame).Quarter = 4 Then
                    .Play.ThisPlay = .Play.ThisPlay
                End If


                ' Cleared before the run chance is computed so a stale value cannot trigger the
                ' play-action test below.
                .AIRunStop = 0
                NewRan = fGetRunChanceNew ' How likely is it to run the ball?
                TrackOffense("RunChance= " & Format(NewRan))

                ' On 3rd and 8 or more with no hurry and no slow-down, the run chance is halved.
                ' The result is rounded into an Integer, so 45 becomes 22 under VB's banker's
                ' rounding.
                If .Hurry(.Poss) = False Then
                    If .sHurry(.Poss) = False Then
                        If .SlowDown(.Poss) = 0 Then
                            If .Down = 3 And .ToGo >= 8 Then
                                NewRan = NewRan / 2
                                TrackOffense("3rd 8+ RunChance= " & Format(NewRan))
                            End If
                        End If
                    End If
                End If

                If .Play.GoForEZ Then
                    .AIRunForce = False

                End If

                ' When a network game is connected, IRN is called with this label just before the
                ' roll.
                If glInternet.Connected Then IRN("AI Run Chance")
                NewRan2 = fRand(100, 0)

                TrackOffense("Random= " & Format(NewRan2))

                ' The roll is kept on the game so code run later in the play can see it.
                .AIRunRN = NewRan2


                ' Players are rested only when the Rest option is on and the game is not plain
                ' autoplay (forced autoplay or a running RTS also qualify).
                If .AutoPlay = False Or .ForceAutoPlay = True Or glRTS.InProgress Then
                    If glGlobalOpt.Rest Then RestPlayers()

                End If


                ' FG here means run. A roll at or under the run chance gives a run, and a kneel or
                ' a forced run also gives a run. A forced Hail Mary, a go-for-end-zone or a
                ' throw-out-of-bounds need gives a pass, and because these lines come later they
                ' win. For example, run chance 30 and roll 25 give a run, unless NeedThrowOB is
                ' set.
                FG = False
                If NewRan2 <= NewRan Then FG = True


                If .Play.AIKneel = True Or .AIRunForce = True Then FG = True
                If .Play.ForceHM Then FG = False

                If .Play.GoForEZ Then FG = False


                If .NeedThrowOB Then FG = False

                ' The penalty test options always force a pass, ignoring FG.
                If glUserOpt.Test_PenDefHold = True Or glUserOpt.Test_PenIllPass Then
                    AIPassTheBall()
                Else

                    If FG = True Then 'RUN PLAY
                        AIRunTheBall()
                    Else 'PASS PLAY

                        'Convert to a Play Action Pass since the defense FAKE LOW (RUN PLAY)
                        If .AIRunStop > NewRan Then
                            TrackOffense("Human Adjustment - PLAY-ACTION")
                            .PlayAction = True
                        End If

                        AIPassTheBall()
                    End If

                End If


                ' With the season's option-play setting on, run plays of type 1 or 2 may become
                ' option plays. PlayNumber 3 is left alone, as the trace text shows.
                If glSeasonOpt.OptionPlay Then
                    If .Play.ThisPlay = 2 Or .Play.ThisPlay = 1 Then
                        If Not .Play.PlayNumber = 3 Then
                            ConvertOptionPlay()
                        Else
                            TrackOffense("No Option Play - Draw")
                        End If

                    End If
                End If


                ' Types 1 and 10 are handed to SwaptoOptionPass after any option conversion.
                If .Play.ThisPlay = 1 Or .Play.ThisPlay = 10 Then
                    Engine_Pass_Option.SwaptoOptionPass()
                End If

                If .Play.ThisPlay = 0 Then .Play.ThisPlay = 0

                'Random ability to choose the Formation based on Teams Last 2 Plays
                '======================================================================

                AIFormation_V7()


                ' The formation is shown only when a human is watching: a non-autoplay game or one
                ' being viewed.
                If .AutoPlay = False Or .Viewing = True Then ShowTeam(.Poss, False, False) 'Show AIFormation

                ' In super hurry, Outside is forced on without a roll, except when 120 to 128
                ' seconds remain, the same window fGetOutSide skips.
                If .sHurry(.Poss) = True Then
                    If (.Seconds >= 120 And .Seconds <= 128) Then
                    Else
                        .Outside = True
                    End If
                End If
            End If

        End With
    End Sub
    ''' <summary>
    ''' Sets a field-goal kick only when fCanFG allows one and the rating is 95 or more; otherwise
    ''' ThisPlay stays as it was.
    ''' </summary>
    Public Sub CheckGoForFGOT2022()
        Dim bFG As Boolean = fCanFG()
        If bFG = True Then
            Dim iRating As Integer = fGetFGRating(False, 0, False)
            If iRating >= 95 Then
                glGame(glGlobal.RTSGame).Play.ThisPlay = 7
                glGame(glGlobal.RTSGame).Play.Player = glGame(glGlobal.RTSGame).Kick(glGame(glGlobal.RTSGame).Poss)
                TrackGFI("FG: 95% shot in OT to win")
            End If
        End If
    End Sub
    ''' <summary>
    ''' AIOffense calls this only when NeedXP is False, so from there it always returns early when
    ''' either fNotSuddenDeath function returns True.
    ''' </summary>
    Public Sub CheckGoForFGOT()
        Dim bFG As Boolean = fCanFG()

        If (fNotSuddenDeath2010() Or fNotSuddenDeath2022()) And Not glGame(glGlobal.RTSGame).Play.NeedXP Then Exit Sub

        If bFG = True Then
            Dim iRating As Integer = fGetFGRating(False, 0, False)
            If iRating >= 95 Then
                glGame(glGlobal.RTSGame).Play.ThisPlay = 7
                glGame(glGlobal.RTSGame).Play.Player = glGame(glGlobal.RTSGame).Kick(glGame(glGlobal.RTSGame).Poss)
                TrackGFI("FG: 95% shot in OT to win")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns a chosen run into an option play, with the QB's WH rating and QBRun value setting the
    ''' odds. Late in the 4th quarter with situation code 1 or 2, only a roll above 80 lets the
    ''' conversion go on.
    ''' </summary>
    Public Sub ConvertOptionPlay()
        Dim iSit As Integer = GetSituation()

        With glGame(glGlobal.RTSGame)
            Dim NewRN As Integer = fRand(100, 0)

            If glGA(glGlobal.RTSGame).Quarter = 4 And .Seconds < 120 Then
                If iSit = 1 Or iSit = 2 Then
                    If NewRN > 80 Then
                    Else
                        Exit Sub
                    End If
                End If
            End If

            ' WH passes through fAdjWH before use. The first NewRN was only for the late-game gate
            ' above, so it is rolled again here.
            Dim iWH As Integer = fAdjWH(.Players(.Poss).Players(.QB(.Poss)).RB.WH, .Poss, True)
            Dim iQB As Integer = .Players(.Poss).Players(.QB(.Poss)).QBRun
            NewRN = fRand(100, 0)

            Dim iPercent As Integer
            Dim iNewPer As Integer

            ' A WH above 3 or a QB with RPG 0 gets no option play. A WH of 0 or less passes these
            ' tests, but the Select then leaves both percentages at 0.
            If iWH > 3 Then
                TrackOffense("No Option chance (WH)")
                Exit Sub
            End If

            If .Players(.Poss).Players(.QB(.Poss)).RB.RPG = 0 Then
                TrackOffense("No Option chance (RPG=0)")
                Exit Sub
            End If

            ' WH 1 gives QBRun×5 and 90, WH 2 gives QBRun×4 and 80, and WH 3 gives QBRun×3 and 70.
            ' For example, WH 2 with QBRun 15 gives iPercent 60.
            Select Case iWH
                Case 1
                    iPercent = iQB * 5
                    iNewPer = 90

                Case 2
                    iPercent = iQB * 4
                    iNewPer = 80
                Case 3
                    iPercent = iQB * 3
                    iNewPer = 70

            End Select


            Dim sTrack As String
            Dim Pos As Integer
            ' For a type-2 run the QBRun-based percent is replaced by the fixed iNewPer, so WH 1
            ' gives a 90% chance of OptionPlay 1.
            If .Play.ThisPlay = 2 Then
                iPercent = iNewPer
                sTrack = "QB Run: %=" & Format(iPercent) & ": RN=" & Format(NewRN)
                If NewRN <= iPercent Then
                    ' QB INTENDED
                    .OptionPlay = 1 ' QB Intended (1)
                    .Play.PlayNumber = 2
                    sTrack &= ": Option Play - QB Intended"
                End If

            Else
                'RB INTENDED

                Pos = .Players(.Poss).Players(.Play.Player).RB.Pos
                If .Play.Player = .QB(.Poss) Then Pos = Pos
                ' Carriers with Pos under 3 can only be set to PlayNumber 1 (inside run) on a hit.
                ' Others get OptionPlay 2 on a hit. A miss in either branch sets PlayNumber
                ' straight from fRand(2, 0).
                If Pos < 3 Then
                    sTrack = "FB/BB Run: OCP=" & Format(iPercent) & ": RN=" & Format(NewRN)
                    If NewRN <= iPercent Then
                        ' RB INTENDED Inside Only FB/BB
                        .Play.PlayNumber = 1
                        sTrack &= ": Inside Run"
                    Else
                        'Play Inside 50%
                        sTrack &= ": 50% I/O"
                        .Play.PlayNumber = fRand(2, 0)
                    End If
                Else
                    sTrack = "RB/HB Run: OCP=" & Format(iPercent) & ": RN=" & Format(NewRN)
                    If NewRN <= iPercent Then
                        ' RB INTENDED Outside Only HB/SB
                        .OptionPlay = 2 'RB Intended (2)
                        .Play.PlayNumber = 2
                        sTrack &= ": Option Play - RB Intended"
                    Else
                        'Play Outside 50%
                        sTrack &= ": 50% I/O"
                        .Play.PlayNumber = fRand(2, 0)
                    End If
                End If
            End If

            TrackOffense(sTrack)
        End With
    End Sub

    ''' <summary>
    ''' Makes the whole college-overtime call. iDef is the opponent's points minus our own, and
    ''' OTPoss counts overtime possessions per side. If this side has had fewer possessions than the
    ''' opponent and is not on a try, nothing here changes ThisPlay.
    ''' </summary>
    Public Sub CheckAIOT()
        Dim iDef As Integer
        With glGame(glGlobal.RTSGame)

            iDef = glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) - glGA(glGlobal.RTSGame).Pts(0, .Poss)

            If .Play.NeedXP Then

                ' The try cap is 3 under OTC2019 and 2 under OTC2021. The later line wins when
                ' both rules are on, and with neither on the cap stays 0 and is skipped.
                Dim iOTMax As Integer = 0
                If glSeasonRules.OTC2019 Then iOTMax = 3
                If glSeasonRules.OTC2021 Then iOTMax = 2

                If .OTPoss(.Poss) >= iOTMax And iOTMax > 0 Then
                    .Play.ThisPlay = 0
                    Exit Sub
                End If

                ' With equal possessions, trailing by 2 or more after the touchdown means a
                ' scrimmage try; trailing by 1 or less means the PAT kick.
                If .OTPoss(.Poss) = .OTPoss(1 - .Poss) Then
                    If iDef > 1 Then
                        .Play.ThisPlay = 0
                    Else
                        .Play.ThisPlay = 8
                        .Play.Player = .PATKick(.Poss)
                    End If
                Else
                    .Play.ThisPlay = 8
                    .Play.Player = .PATKick(.Poss)
                End If
            Else
                ' When this side has had more possessions, only a 4th down can become a kick, and
                ' only if fCanFG allows it; every other case is a scrimmage play.
                If .OTPoss(.Poss) > .OTPoss(1 - .Poss) Then
                    If .Down = 4 Then
                        If fCanFG() Then
                            .Play.ThisPlay = 7
                            .Play.Player = .Kick(.Poss)
                        Else
                            .Play.ThisPlay = 0
                        End If
                    Else
                        .Play.ThisPlay = 0
                        Exit Sub
                    End If
                Else
                    If .OTPoss(.Poss) = .OTPoss(1 - .Poss) Then
                        iDef = glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) - glGA(glGlobal.RTSGame).Pts(0, .Poss)
                        ' With equal possessions on 4th down, a field goal is tried only when it
                        ' would not leave the team behind by more than 0 after 3 points (iDef 3 or
                        ' less). On 3rd down with iDef under 3, only a rating above 99 brings the
                        ' kick early.
                        If .Down = 4 Then
                            If iDef <= 3 And fCanFG() Then
                                .Play.ThisPlay = 7
                                .Play.Player = .Kick(.Poss)
                            Else
                                .Play.ThisPlay = 0
                                Exit Sub
                            End If
                        End If

                        If .Down = 3 Then
                            If iDef < 3 Then
                                Dim iPercent As Integer = fGetFGRating(False, 0, False)
                                If iPercent > 99 Then
                                    .Play.ThisPlay = 7
                                    .Play.Player = .Kick(.Poss)
                                End If
                            End If
                        End If
                    End If

                End If
            End If
        End With
    End Sub

#End Region


    ''' <summary>
    ''' Sets .Outside during super hurry when YardLine is under 97 and the clock is outside 120 to
    ''' 128 seconds. The function result is not set here. iOutSPer is the ten-sided threshold: a
    ''' fRand(10, 0) roll above it sets Outside.
    ''' </summary>
    Public Function fGetOutSide() As Boolean
        Dim iOutSPer As Integer
        Dim I As Integer
        Dim iTotal As Integer

        With glGame(glGlobal.RTSGame)

            If .sHurry(.Poss) And .YardLine < 97 Then
                If (.Seconds <= 128 And .Seconds >= 120) Then
                Else
                    ' Against a human defense, the five characters of Last5OUTDef are summed with
                    ' Val, so a non-digit counts 0. A total of 3 or 4 raises the threshold to 3,
                    ' and 5 raises it to 5. Against an AI defense on downs 1 and 2 the threshold
                    ' stays 0.
                    If Not .Teams(1 - .Poss).AIDef Then
                        'Check Last 5 Def Tend.
                        For I = 1 To 5
                            iTotal = iTotal + Val(Mid(.Teams(1 - .Poss).Last5OUTDef, I, 1))
                        Next I

                        iOutSPer = 1
                        If iTotal > 2 Then iOutSPer = 3
                        If iTotal = 5 Then iOutSPer = 5
                    End If

                    ' On 3rd and 4th down the threshold is 3 plus 2 per timeout left, replacing
                    ' the tendency value. For example, 2 timeouts gives 7, so only rolls of 8 or
                    ' more set Outside. With no timeouts and under 30 seconds it drops to 0.
                    If .Down > 2 Then
                        iOutSPer = 3 + (.TimeOuts(.Poss) * 2)

                        If .TimeOuts(.Poss) = 0 And .Seconds < 30 Then
                            iOutSPer = 0
                        End If
                    End If

                    If fRand(10, 0) > iOutSPer Then
                        .Outside = True
                    End If

                End If
            End If
        End With
    End Function
    ''' <summary>
    ''' Decides whether to kneel out the clock. iAdj counts the defense's timeouts, and iSecNeeded
    ''' is the time the remaining kneels can run off, less S36SD - 7 for each defensive timeout.
    ''' iKneels estimates how many snaps the clock still allows, with each timeout costing a
    ''' 7-second step. A kneel sets ThisPlay 12 under the Kneel rule, or AIKneel otherwise, and
    ''' marks SlowDown -1.
    ''' </summary>
    Public Sub CheckKneel()
        Dim iSecNeeded As Integer
        Dim iSit As Integer = GetSituation()
        Dim iAdj As Integer
        With glGame(glGlobal.RTSGame)
            iAdj = .TimeOuts(1 - .Poss)
            ' At situation code 5 or more the defense's timeouts are ignored.
            If iSit >= 5 Then iAdj = 0

            iSecNeeded = (4 - .Down) * glTiming.Kneel

            iSecNeeded = iSecNeeded - ((iAdj) * (glTiming.S36SD - 7))

            Dim iKneels As Integer
            ' For example, with 1 timeout and 40 seconds, iKneels is 1 + 33/Kneel, rounded into an
            ' Integer. A timeout count outside 0 to 3 leaves iKneels at 0.
            Select Case iAdj
                Case 0
                    iKneels = .Seconds / glTiming.Kneel
                Case 1
                    If .Seconds <= 7 Then
                        iKneels = 1
                    Else
                        iKneels = 1 + ((.Seconds - 7) / glTiming.Kneel)
                    End If
                Case 2
                    If .Seconds <= 7 Then
                        iKneels = 1
                    ElseIf .Seconds <= 14 Then
                        iKneels = 2
                    Else
                        iKneels = 2 + ((.Seconds - 14) / glTiming.Kneel)
                    End If
                Case 3
                    If .Seconds <= 7 Then
                        iKneels = 1
                    ElseIf .Seconds <= 14 Then
                        iKneels = 2
                    ElseIf .Seconds <= 21 Then
                        iKneels = 3
                    Else
                        iKneels = 3 + ((.Seconds - 21) / glTiming.Kneel)
                    End If

            End Select

            ' If more snaps are needed than the downs left allow, no kneel is set.
            If iKneels > 4 - .Down Then Exit Sub

            Dim iMin As Integer = 1
            If glUserOpt.College = True Then iMin = 2

            If .Play.NeedXP = False And .Down <> 4 Then
                If glGA(glGlobal.RTSGame).Quarter = 2 And iKneels < 2 Then
                    If .Seconds <= iSecNeeded Then
                        ' The yard-line limit allows iMin yards per planned kneel (2 in college,
                        ' otherwise 1). For example, college with 2 kneels needs YardLine 6 or
                        ' more.
                        If .YardLine < 40 And .YardLine > 1 + (iKneels * (iMin)) Then
                            If glSeasonRules.Kneel Then
                                .Play.ThisPlay = 12
                            Else
                                .Play.AIKneel = True
                            End If
                            .SlowDown(.Poss) = -1

                        End If
                    End If
                End If

                If glGA(glGlobal.RTSGame).Quarter = 4 And iSit > 0 Then
                    If .Seconds <= iSecNeeded Then
                        If .YardLine > 1 + (iKneels * iMin) Then
                            If glSeasonRules.Kneel Then
                                .Play.ThisPlay = 12
                            Else
                                .Play.AIKneel = True
                            End If
                            .SlowDown(.Poss) = -1
                        End If
                    End If
                End If

                ' With situation code 0 in the 4th quarter, a kneel happens only with under 8
                ' seconds left and short of the 30.
                If glGA(glGlobal.RTSGame).Quarter = 4 And iSit = 0 Then
                    If .Seconds <= iSecNeeded Then
                        If .YardLine > 1 + (iKneels * iMin) Then
                            If .Seconds < 8 And .YardLine < 30 Then
                                If glSeasonRules.Kneel Then
                                    .Play.ThisPlay = 12
                                Else
                                    .Play.AIKneel = True
                                End If
                                .SlowDown(.Poss) = -1
                            End If
                        End If
                    End If
                End If
            End If
        End With
    End Sub




#Region "2 Point Try Code "
    ''' <summary>
    ''' Decides between the PAT kick and a two-point scrimmage try (ThisPlay 0). iPD is our points
    ''' minus the opponent's. College overtime from the third possession on always goes for two, and
    ''' any other overtime keeps the kick.
    ''' </summary>
    Public Sub Check2PT()
        Dim iPD, iSec, iD, iRed, iYard, iScoreDiff As Integer

        With glGame(glGlobal.RTSGame)
            iPD = glGA(glGlobal.RTSGame).Pts(0, .Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss)

            If glGA(glGlobal.RTSGame).OT And glUserOpt.College = True Then
                If .OTPoss(.Poss) < 3 Then

                Else
                    .Play.ThisPlay = 0
                    Exit Sub
                End If

            End If

            If glGA(glGlobal.RTSGame).OT Then Exit Sub

            ' Outside a tie or a 1-point deficit in the last 300 seconds of the 4th quarter, a
            ' weak kicker may lead to a two-point try. If YardLine is short of 98 (97 in college,
            ' since -(True) is 1), iYard becomes 1000 and this never fires.
            If (iPD = 0 Or iPD = -1) And (glGA(glGlobal.RTSGame).Quarter = 4 And .Seconds < 300) Then

            Else
                If .Play.ThisPlay > 0 Then
                    iYard = .Players(.Poss).Players(.PATKick(.Poss)).K.XP

                    If .YardLine < 98 - (-(glUserOpt.College = True)) Then iYard = 1000
                    ' iRed is twice the sum of 35 and the opponent's YPP. For example, YPP 5 gives
                    ' 80, and a kicker XP of 70 gives iD 20, a 20-point roll.
                    iRed = CInt(((35.0F + CSng(.Teams(1 - .Poss).Ratings.YPP)) * 2))

                    If iRed > iYard Then


                        iD = (iRed - iYard) * 2
                        If fRand(100, 0) <= iD Then
                            .Play.ThisPlay = 0
                        End If
                    End If
                End If
            End If

            If glGA(glGlobal.RTSGame).Quarter < 3 Then Exit Sub

            'PAT ok in Q4
            If .Seconds = 0 And glGA(glGlobal.RTSGame).Quarter > 3 Then
                If iPD > 0 Then Exit Sub
            End If


            ' iSec is the regulation time left in 150-second units, rounded. For example, the 4th
            ' quarter with 450 seconds gives 3, and the 3rd quarter with 600 gives 10.
            iSec = System.Math.Round(((((4 - CDbl(glGA(glGlobal.RTSGame).Quarter)) * 900) + .Seconds) / 150), 0)

            ' Margins below -24 or above 12 keep the kick. Away from the usual try spot, only
            ' margins -2, 1, 5 and 12 with iSec of 2 or less go on.
            If iPD < -24 Then Exit Sub
            If iPD > 12 Then Exit Sub
            iScoreDiff = 98
            If glUserOpt.College Then iScoreDiff = 97

            If .YardLine < iScoreDiff Then
                If iSec > 2 Then Exit Sub
                If iPD <> -2 And iPD <> 1 And iPD <> 5 And iPD <> 12 Then Exit Sub
            End If

            ' Each margin goes for two when iSec is under its threshold; for example, iPD -2 with
            ' iSec 10 is below 16, so it goes for two. Margins -24, -16, -15 and -8 also need a
            ' roll at or under glOptions.AI2PT. For -13 and -9, iSec 11 and 9 also go for two.
            Select Case iPD
                Case -24, -16, -15
                    If glInternet.Connected Then IRN("AI 2PT Try")
                    If fRand(100, 0) <= glOptions.AI2PT Then
                        If iSec >= 9 Then
                        Else
                            .Play.ThisPlay = 0
                        End If
                    End If
                Case -12 'polish 2 pt
                    If iSec >= 13 Then
                    Else
                        .Play.ThisPlay = 0
                    End If
                Case -13 'polish 2 pt, ambig
                    If iSec >= 10 AndAlso iSec <> 11 Then
                    Else
                        .Play.ThisPlay = 0
                    End If
                Case -10 'polish 2 pt
                    If iSec >= 6 Then
                    Else
                        .Play.ThisPlay = 0
                    End If
                Case -9 'polish 2 pt, ambig
                    If iSec >= 8 AndAlso iSec <> 9 Then
                    Else
                        .Play.ThisPlay = 0
                    End If
                Case -8
                    If glInternet.Connected Then IRN("AI 2PT Try")
                    If fRand(100, 0) <= glOptions.AI2PT Then
                        If iSec >= 9 Then
                        Else
                            .Play.ThisPlay = 0
                        End If
                    End If

                Case -5 'polish 2 pt
                    If iSec >= 15 Then
                    Else
                        .Play.ThisPlay = 0
                    End If
                Case -2
                    If iSec >= 16 Then
                    Else
                        .Play.ThisPlay = 0
                    End If
                Case 5 'polish 2 pt
                    If iSec >= 16 Then
                    Else
                        .Play.ThisPlay = 0
                    End If
                Case 1 'polish 2 pt
                    If iSec >= 8 Then
                    Else
                        .Play.ThisPlay = 0
                    End If
                Case 12 'polish 2 pt
                    If iSec >= 14 Then
                    Else
                        .Play.ThisPlay = 0
                    End If
            End Select
        End With
    End Sub
#End Region
    ''' <summary>
    ''' Acts only when fGetLastPlay reports the last snap. It tries, in order: a shot at the end
    ''' zone, throwing out of bounds to save a field-goal try, and a field goal. Each step that sets
    ''' a scrimmage play returns at once, so earlier steps win. FGRateNew stays 0 when no field goal
    ''' is possible.
    ''' </summary>
    Public Sub CheckFinalPlay()
        Dim bLastPlay As Boolean
        Dim iSit As Integer = GetSituation()
        Dim FGRateNew As Integer
        Dim bFG As Boolean

        With glGame(glGlobal.RTSGame)
            bLastPlay = fGetLastPlay()
            If bLastPlay = True Then
                If .Seconds > 9 And .YardLine > 80 Then 'Foul Possible
                    ' With more than 9 seconds left beyond the 80, a shot at the end zone is
                    ' chosen for situation code -2, for -1 before 4th down, or in the 2nd quarter
                    ' before 4th down.
                    If (iSit = -1 And .Down < 4) Or (iSit = -2) Or (glGA(glGlobal.RTSGame).Quarter = 2 And .Down < 4) Then
                        .Play.GoForEZ = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).EZ = True
                        .Play.ThisPlay = 0
                        Exit Sub
                    End If
                End If

                bFG = fCanFG()
                If bFG = True Then FGRateNew = fGetFGRating(False, 0, False)

                ' In the 2nd quarter on 3rd down with over 20 seconds and a field goal in range,
                ' the offense throws to stop the clock and keep a kick for later.
                If .Seconds > 20 And glGA(glGlobal.RTSGame).Quarter = 2 And .Down = 3 And bFG = True Then
                    .NeedThrowOB = True
                    .Play.ThisPlay = 0
                    Exit Sub
                End If

                If (iSit = -1 Or iSit = 0) And glGA(glGlobal.RTSGame).Quarter = 4 Then 'trailing
                    If FGRateNew < 80 Then
                        If .Down = 3 Then
                            If .Seconds > 30 Then
                                .NeedThrowOB = True
                                .Play.ThisPlay = 0
                                Exit Sub
                            End If
                        End If
                    End If

                End If

                ' Precedence reads as the 2nd quarter, or quarter 5 with an even ActualQuarters;
                ' either kicks whenever fCanFG allowed.
                If glGA(glGlobal.RTSGame).Quarter = 2 Or glGA(glGlobal.RTSGame).Quarter = 5 And .ActualQuarters Mod 2 = 0 Then
                    If bFG Then
                        .Play.ThisPlay = 7
                        .Play.Player = .Kick(.Poss)
                    End If

                End If

                ' Situation code -2 beyond the 80 in the 4th quarter goes for the end zone unless
                ' a kick was set above.
                If .YardLine > 80 And iSit = -2 And glGA(glGlobal.RTSGame).Quarter = 4 Then 'trailing
                    If .Play.ThisPlay <> 7 Then
                        .Play.GoForEZ = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).EZ = True
                        .Play.ThisPlay = 0
                        Exit Sub
                    End If
                End If

                If iSit = -2 And glGA(glGlobal.RTSGame).Quarter = 4 Then
                    If .Down < 4 And .Seconds > 9 Then
                        .NeedThrowOB = True
                        .Play.ThisPlay = 0
                        Exit Sub
                    End If
                End If

                ' Late with situation code -1 or 0, a possible field goal is set as the kick and
                ' overrides earlier non-exiting choices.
                If glGA(glGlobal.RTSGame).Quarter > 3 Then 'trailing
                    If iSit = -1 Or iSit = 0 Then

                        If bFG = True Then
                            .Play.ThisPlay = 7
                            .Play.Player = .Kick(.Poss)
                        End If
                    End If

                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Only a scrimmage play or a punt on the last snap with 8 or fewer seconds is considered.
    ''' Situation codes -2 to 0 qualify, as does any 2nd-quarter snap.
    ''' </summary>
    Public Sub CheckHailMary()
        Dim iSit As Integer = GetSituation()

        With glGame(glGlobal.RTSGame)

            If .Play.ThisPlay = 0 Or .Play.ThisPlay = 5 Then


                If fGetLastPlay() And .Seconds <= 8 Then
                    If (iSit >= -2 And iSit <= 0) Or (glGA(glGlobal.RTSGame).Quarter = 2) Then

                        ' Between the 65 and 70 with a fGetWRL value above 18, ForceHM is set, and
                        ' the block below then skips because ForceHM is True.
                        If .YardLine > 65 And .YardLine < 70 Then
                            If fGetWRL(True) > 18 Then
                                .Play.ForceHM = True
                                .Play.ThisPlay = 0
                            End If
                        End If

                        ' From the 36 to the 69, the Hail Mary is flagged on the play-by-play row.
                        ' PassLength 1 and PlayNumber 10 are set, or 2 and 9 when the team has no
                        ' LPAvailable. The pass and formation are then set here directly.
                        If .YardLine > 35 And .YardLine < 70 Then
                            If .Play.ForceHM = False Then
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = True
                                .Play.PassLength = 1
                                .Play.PlayNumber = 10



                                If .Teams(.Poss).LPAvailable = False Then
                                    .Play.PassLength = 2
                                    .Play.PlayNumber = 9
                                End If

                                AIPassTheBall()
                                AIFormation_V7()
                            End If
                        End If

                    End If
                End If

            End If
        End With

    End Sub

    ''' <summary>
    ''' iPer is twice the yards past the 40, so YardLine 55 gives 30, and the 40 or less gives 0 or
    ''' below. It is 0 when the offense is level or ahead in the 4th quarter, or when the opponent's
    ''' Punt_Return is under 2, and halved when it is exactly 2 (30 becomes 15). A hit sets ThisPlay
    ''' 13 with the punter, but only when Trick is 0 and ToGo is under 10.
    ''' </summary>
    Public Sub AIFakePunt()
        Dim iPer As Integer
        With glGame(glGlobal.RTSGame)
            iPer = (.YardLine - 40) * 2
            If glGA(glGlobal.RTSGame).Pts(0, .Poss) >= glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                If glGA(glGlobal.RTSGame).Quarter = 4 Then
                    iPer = 0
                End If
            End If
            If .Teams(1 - .Poss).Punt_Return < 2 Then
                iPer = 0
            End If
            If .Teams(1 - .Poss).Punt_Return = 2 Then
                iPer = iPer / 2
            End If
            If fRand(100, 0) <= iPer Then
                If .Trick(.Poss) = 0 Then
                    If .ToGo < 10 Then
                        .Play.ThisPlay = 13
                        .Play.Player = .Punt(.Poss)
                    End If
                End If
            End If
        End With
    End Sub

End Module
