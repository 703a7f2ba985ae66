''' <summary>
''' Resolves one randomized "UP" snap outcome for the team in possession in
''' glGame(glGlobal.RTSGame), writing each result both to the live play state (.Play, .YardLine) and
''' to the play-by-play record glGA(...).GAPBP(.PBPNo). fUPRun rolls the dice and dispatches on
''' .Dice(1) to branches that move the ball, set scoring flags and then call the shared routines
''' GetTackle, commentary, FumbleIt, Interception or IncompletePass before FinishPlay.
''' RunTheBallQBUP and RunTheBallQBUPFumble handle the short-loss outcomes, FindReceiverUP picks a
''' target through fGetGameWR and then fGetGameTE, and GetNewDist turns a pass length and a
''' long-gain value into yardage through the glTables.PComp table. The helpers rely on the dice,
''' yard line and player indexes that fUPRun has already set, so RollDice must run before any branch
''' is chosen.
''' </summary>
Module UP_Run
    ''' <summary>
    ''' Returns True when this routine resolved the whole play itself, and False for rolls 31 to 50,
    ''' 71 to 80 and 81 to 90, leaving the play to the caller. The first two of those ranges also
    ''' clear the record's UP flag before returning; 81 to 90 leaves it set. Passing sFumbledSnap =
    ''' True skips the random outcome and always lands in the 21 to 30 branch.
    ''' </summary>
    Public Function fUPRun(Optional ByVal sFumbledSnap As Boolean = False) As Boolean
        Dim dLG As Integer
        Dim bConnected As Boolean
        Dim bYardageDone As Boolean
        Dim bSack As Boolean, bToSideLine As Boolean
        Dim bLateraled As Boolean

        With glGame(glGlobal.RTSGame)
            ' The record is marked as an UP play up front so every branch starts from that state;
            ' only the False-returning branches clear it again.
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = True
            glGlobal.RollDiceTitle = "UP-Run"
            RollDice()

            ' A fumbled snap overrides the roll with 30, the top of the 21 to 30 range, so the
            ' handoff commentary and RunTheBallQBUPFumble path are taken.
            If sFumbledSnap = True Then .Dice(1) = 30

            fUPRun = True
            ' Rolls of 31 to 50 would normally hand the play back to the caller, but when
            ' .WR(.Poss, 1) is 0 the roll is rewritten to 52 so the lateral branch runs instead.
            ' Example: a roll of 40 with .WR(.Poss, 1) = 0 becomes 52.
            Select Case .Dice(1)
                Case Is >= 31
                    If Not .Dice(1) > 50 Then
                        If .WR(.Poss, 1) = 0 Then .Dice(1) = 52
                    End If
            End Select
            ' Stored after the overrides above, so UPNO holds the roll that actually decided the
            ' branch (30 for a fumbled snap, 52 for a redirected roll), not the raw dice.
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UPNO = .Dice(1)

            ShowDice("UP-Run", False)
            ' Each branch below is picked only by .Dice(1); the lateral branch then sub-dispatches
            ' on .Dice(2), and several branches size their yardage from .Dice(3).
            Select Case .Dice(1)
                ' Rolls 1 to 10 and 11 to 20 run identical code: trip commentary chosen by
                ' PlayNumber, then the fixed short loss in RunTheBallQBUP, which also calls
                ' FinishPlay.
                Case 1 To 10
                    Select Case .Play.PlayNumber
                        Case 1 To 2 : ShowComm("UP\Trip", "Trip", "", False, False)
                        Case 3 : ShowComm("UP\Trip", "TripDraw", "", False, False)
                    End Select
                    RunTheBallQBUP(True)

                Case 11 To 20
                    Select Case .Play.PlayNumber
                        Case 1 To 2 : ShowComm("UP\Trip", "Trip", "", False, False)
                        Case 3 : ShowComm("UP\Trip", "TripDraw", "", False, False)
                    End Select
                    RunTheBallQBUP(True)
                Case 21 To 30
                    ' Set before the commentary and the fumble routine in this branch, so they see
                    ' the new .UP value.
                    .UP = 1000
                    Select Case .Play.PlayNumber
                        Case 1 : ShowComm("Snap\Snap", "Run", "", False, False)
                        Case 2 : ShowComm("Snap\Snap", "Run", "", False, False)
                        Case 3 : ShowComm("Snap\Snap", "Draw", "", False, False)
                    End Select
                    ' The fumbled-snap entry and an ordinary roll of 21 to 30 share this branch
                    ' and differ only in this commentary line.
                    If sFumbledSnap = True Then
                        ShowComm("UP\Snap", "Handoff", "", False, False)
                    Else
                        ShowComm("UP\Trip", "Collide", "", False, False)
                    End If
                    ' The yardage, scoring flags, fumble handling and FinishPlay for this branch
                    ' all happen inside RunTheBallQBUPFumble.
                    RunTheBallQBUPFumble(True)

                Case 31 To 50
                    ' The record's UP flag is cleared before returning False so this play is not
                    ' logged as an UP outcome.
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = False
                    Return False

                ' The lateral branch records the lateraling player as Flea and the .QB(.Poss)
                ' player in the record, then splits on .Dice(2): 1 to 2 completes, 3 to 8 falls
                ' incomplete, 9 fumbles and 0 is intercepted; those cases cover every value 0
                ' through 9.
                Case 51 To 60
                    ' Run with Lateral Back
                    If .Players(.Poss).Players(.Play.Player).UID = 0 Then
                        .Players(.Poss).Players(.Play.Player).UID = 0
                    End If
                    ' Flea and QB are written before any sub-case runs, so all four sub-outcomes
                    ' keep them in the record.
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Flea = .Players(.Poss).Players(.Play.Player).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID

                    Select Case .Play.PlayNumber
                        Case 1 : ShowComm("Snap\Snap", "Run", "", False, False)
                        Case 2 : ShowComm("Snap\Snap", "Run", "", False, False)
                        Case 3 : ShowComm("Snap\Snap", "Draw", "", False, False)
                    End Select

                    ShowComm("UP\Lateral", "LateralBack", "", False, False)
                    Select Case .Dice(2)
                        Case 1 To 2
                            ' ThisPlay 3 marks the play as a pass for FindReceiverUP and the later
                            ' pass routines.
                            .Play.ThisPlay = 3 '' it was a pass
                            bConnected = False
                            '' Find receiver
                            FindReceiverUP()
                            ' The yard line picks the pass length and PlayNumber: above 90 gives 4
                            ' and 7, above 80 gives 3 and 8, above 70 gives 2 and 9, otherwise 1
                            ' and 10. Example: at YardLine 85 the first test fails and the second
                            ' matches, giving PassLength 3 and PlayNumber 8.
                            Select Case .YardLine
                                Case Is > 90
                                    .Play.PassLength = 4 : .Play.PlayNumber = 7
                                Case Is > 80
                                    .Play.PassLength = 3 : .Play.PlayNumber = 8
                                Case Is > 70
                                    .Play.PassLength = 2 : .Play.PlayNumber = 9
                                Case Else
                                    .Play.PassLength = 1 : .Play.PlayNumber = 10
                            End Select
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                            .Play.Complete = True
                            ' The dice are rolled again so GetNewDist reads fresh .Dice values for
                            ' the catch, separate from the roll that chose this branch.
                            glGlobal.RollDiceTitle = "UP Run-Comp"
                            RollDice()
                            ' Locate on Receiver
                            dLG = .Players(.Poss).Players(.Play.Player).Rec.LGR
                            GetNewDist(dLG + 3, 2)

                        Case 3 To 8
                            ' Run with Lateral Back
                            bConnected = False
                            ' No player selected when throwing back
                            ' Go to next available player
                            .Play.Player = 0
                            ' Find receiver
                            FindReceiverUP()

                            ' Same yard-line to pass-length mapping as the completion case, so the
                            ' record shows the same PlayNumber a completion from this spot would
                            ' show.
                            Select Case .YardLine
                                Case Is > 90
                                    .Play.PassLength = 4 : .Play.PlayNumber = 7
                                Case Is > 80
                                    .Play.PassLength = 3 : .Play.PlayNumber = 8
                                Case Is > 70
                                    .Play.PassLength = 2 : .Play.PlayNumber = 9
                                Case Else
                                    .Play.PassLength = 1 : .Play.PlayNumber = 10
                            End Select

                            .Play.ThisPlay = 3

                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False
                            If .Play.ThisPlay = 4 Then
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = True
                            End If
                            ' IncompletePass is handed the play with the receiver, QB and
                            ' PlayNumber already in the record.
                            IncompletePass(False)

                        Case 9
                            '' Lateral Fumble
                            .Play.ReturnYds = -(5 + .Dice(3))
                            .Play.FumbleYdsByOrig = 0
                            If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
                            If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = 0 - .YardLine
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Play.Player).UID

                            ShowComm("UP\Lateral", "LateralFumble", "", False, False)
                            ' The yard line is moved before FumbleIt runs, so the fumble is
                            ' handled from the spot of the loss; FumbleYdsByOrig was set to 0
                            ' because this loss is already applied here.
                            .YardLine = .YardLine + .Play.ReturnYds
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                            .Play.NoShowFumblePlay = True
                            .Play.NoShowFumble = True
                            FumbleIt(False, False, True, False, False, False, False)

                            ' Play is written as 1 after FumbleIt returns, so the record's play
                            ' type is whatever this line sets.
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 1 ' run

                            .Play.PlayType = 1 ' A run
                            FinishPlay(False)

                        Case 0
                            ' Lateral Intercepted
                            bConnected = False
                            ' No player selected when throwing back
                            ' Go to next available player
                            .Play.Player = 0
                            ' Find receiver
                            FindReceiverUP()

                            ' Same yard-line mapping again; PlayNumber must be set before it is
                            ' copied into the record and Interception runs.
                            Select Case .YardLine
                                Case Is > 90
                                    .Play.PassLength = 4 : .Play.PlayNumber = 7
                                Case Is > 80
                                    .Play.PassLength = 3 : .Play.PlayNumber = 8
                                Case Is > 70
                                    .Play.PassLength = 2 : .Play.PlayNumber = 9
                                Case Else
                                    .Play.PassLength = 1 : .Play.PlayNumber = 10
                            End Select
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False
                            .Play.ThisPlay = 3

                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                            ' Interception takes over from here once the receiver, QB and
                            ' PlayNumber are in the record.
                            Interception(True)
                    End Select
                Case 61 To 70
                    Select Case .Play.PlayNumber
                        Case 1 : ShowComm("Snap\Snap", "Run", "", False, False)
                        Case 2 : ShowComm("Snap\Snap", "Run", "", False, False)
                        Case 3 : ShowComm("Snap\Snap", "Draw", "", False, False)
                    End Select
                    ' A gain of .Dice(3) yards, clamped so the yard line stays within 0 to 100.
                    ' Example: at YardLine 95 with .Dice(3) = 8, ReturnYds is cut to 5 and the
                    ' ball reaches 100.
                    .Play.ReturnYds = .Dice(3)
                    If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
                    If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = 0 - .YardLine
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds

                    .YardLine = .YardLine + .Play.ReturnYds
                    ' Scoring check used by every ball-moving branch: reaching 100 sets Good when
                    ' NeedXP is True and TD plus RushTD otherwise; ending below 1 sets SAF.
                    If .YardLine >= 100 Then
                        If .Play.NeedXP = True Then
                            .Play.Good = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                        Else
                            .Play.TD = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                            .Play.RushTD = True
                        End If
                    Else
                        If .YardLine < 1 Then
                            .Play.SAF = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                        End If
                    End If

                    ' originalResult is captured before GetTackle and CommRun, which run after the
                    ' yardage and flags are final.
                    .Play.originalResult = .Play.ReturnYds
                    GetTackle(False)
                    CommRun(False, False, False)
                    ' A possible injury is checked only after the commentary, and before PlayType
                    ' is set and FinishPlay closes the play.
                    If fTOInj() Then RBInjury(True)

                    .Play.PlayType = 1 ' A run
                    FinishPlay(False)

                ' Like 31 to 50, the record's UP flag is cleared before handing the play back.
                Case 71 To 80
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = False
                    Return False
                ' Unlike the neighbouring ranges, the UP flag in the record stays True here.
                Case 81 To 90
                    Return False
                Case 91 To 94
                    Select Case .Play.PlayNumber
                        Case 1 : ShowComm("Snap\Snap", "Run", "", False, False)
                        Case 2 : ShowComm("Snap\Snap", "Run", "", False, False)
                        Case 3 : ShowComm("Snap\Snap", "Draw", "", False, False)
                    End Select

                    ' ThisPlay 1 marks a run for CommRun.
                    .Play.ThisPlay = 1 '' it was a run

                    ' Gains 10 plus .Dice(3) yards with the usual clamps. Example: at YardLine 50
                    ' with .Dice(3) = 6 the ball moves to 66.
                    .Play.ReturnYds = 10 + .Dice(3)
                    If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
                    If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = 0 - .YardLine
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds

                    .YardLine = .YardLine + .Play.ReturnYds
                    If .YardLine >= 100 Then
                        If .Play.NeedXP = True Then
                            .Play.Good = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                        Else
                            .Play.TD = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                            .Play.RushTD = True
                        End If
                    Else
                        If .YardLine < 1 Then
                            .Play.SAF = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                        End If
                    End If
                    GetTackle(False)

                    ' A penalty is flagged against the other team (1 - .Poss) after the run is
                    ' resolved. This branch does not call FinishPlay, just as GetNewDist skips
                    ' FinishPlay when FlagDown is set.
                    .Play.PlayType = 1
                    .Play.NoPens += 1
                    .Play.PenTeam = 1 - .Poss
                    .Play.PenNo = 23 'False Start
                    .Play.FlagDown = True
                    .Play.originalResult = .Play.ReturnYds

                    CommRun(False, False, False)

                Case 95 To 97
                    ' QB fumbled snap
                    ShowComm("Snap\Snap", "SnapOnly", "", False, False)

                    ' The record names the .QB(.Poss) player as both QB and Player and sets
                    ' FumbledSnap before any yardage is known.
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbledSnap = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 17 ' qb run

                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.QB(.Poss)).UID

                    .Play.ThisPlay = 2 '' qb run

                    ' Loses 10 plus .Dice(3) yards, clamped at the goal line. Example: at YardLine
                    ' 12 with .Dice(3) = 5 the loss would be -15, so it is clamped to -12, the
                    ' ball lands on 0 and SAF is set below.
                    .Play.ReturnYds = -(10 + .Dice(3))
                    If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
                    If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = 0 - .YardLine
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 17 ' qb run

                    .YardLine = .YardLine + .Play.ReturnYds
                    If .YardLine >= 100 Then
                        If .Play.NeedXP = True Then
                            .Play.Good = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                        Else
                            .Play.TD = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                            .Play.RushTD = True
                        End If
                    Else
                        If .YardLine < 1 Then
                            .Play.SAF = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                        End If
                    End If

                    GetTackle(False)
                    ' The SAF flag set just above decides which bobble commentary is shown, so the
                    ' scoring check must come first.
                    If .Play.SAF = True Then
                        ShowComm("UP\Bobble", "QBBobbleRunSAF", "", False, False)
                    Else
                        ShowComm("UP\Bobble", "QBBobbleRun", "", False, False)
                    End If

                    ' PlayType 10 rather than 1, as in the other .QB(.Poss) branches.
                    .Play.PlayType = 10 ' QB Run  SO different Down Play
                    FinishPlay(False)
                Case 98 To 99
                    ' Big Run
                    .Play.PlayNumber = 2
                    Select Case .Play.PlayNumber
                        Case 1 : ShowComm("Snap\Snap", "Run", "", False, False)
                        Case 2 : ShowComm("Snap\Snap", "Run", "", False, False)
                        Case 3 : ShowComm("Snap\Snap", "Draw", "", False, False)
                    End Select
                    ' The ball carrier's RB.LGR decides the path: 2 or more takes the long-gain
                    ' route with a possible lateral, lower values take a capped big run.
                    dLG = .Players(.Poss).Players(.Play.Player).RB.LGR

                    ''  LG run check

                    If dLG >= 2 Then
                        ' The gain is set to exactly the distance to 100, so the scoring check
                        ' below always sets TD or Good.
                        .Play.ReturnYds = 100 - .YardLine
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                        .YardLine = .YardLine + .Play.ReturnYds
                        If .YardLine >= 100 Then
                            If .Play.NeedXP = True Then
                                .Play.Good = True
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                            Else
                                .Play.TD = True
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                                .Play.RushTD = True
                            End If
                        End If
                        .Play.originalResult = .Play.ReturnYds
                        GetTackle(False)
                        CommRun(False, False, False)

                        ''  LG run Lateralled
                        bLateraled = True
                        ' On an odd .Dice(2), the long gain is replaced: the ball returns to
                        ' OriginalYardLine and gains 10 plus 3 times .Dice(2). Example: from 40
                        ' with .Dice(2) = 7 the gain is 31, the ball stops at 71 and the score
                        ' flags are cleared. If the sum would pass 99 it is clamped to reach
                        ' exactly 100 and the score stands. GetTackle and CommRun have already run
                        ' for the long gain; on an even .Dice(2) that result stands unchanged.
                        If .Dice(2) Mod 2 = 1 Then
                            .YardLine = .Play.OriginalYardLine
                            .Play.ReturnYds = 10 + (.Dice(2) * 3)  ' keep it close
                            If .Play.ReturnYds + .YardLine > 99 Then .Play.ReturnYds = 100 - .YardLine
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                            .YardLine = .YardLine + .Play.ReturnYds
                            If .YardLine < 100 Then
                                ShowComm("UP\StepOB", "RBStepOB", "", False, False)
                                .Play.Good = False
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = False
                                .Play.TD = False
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = False
                                .Play.RushTD = False
                            End If
                            bToSideLine = True
                        End If
                    Else

                        '' no LG run- continue as normal
                        .Play.ReturnYds = 10 + (.Dice(2) * 4) '  more of a big run.
                        ' Gains 10 plus 4 times .Dice(2), with the usual clamps. Example: at
                        ' YardLine 30 with .Dice(2) = 5 the ball moves to 60. This path sets no
                        ' SAF, since the gain is at least 10.
                        If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
                        If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = 0 - .YardLine
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds

                        .YardLine = .YardLine + .Play.ReturnYds
                        If .YardLine >= 100 Then
                            If .Play.NeedXP = True Then
                                .Play.Good = True
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                            Else
                                .Play.TD = True
                                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                                .Play.RushTD = True
                            End If
                        End If
                        GetTackle(False)
                    End If
                    ' bLateraled is always True after the long-gain path, which already called
                    ' CommRun, so commentary runs here only for the capped big run.
                    If bLateraled = False And bToSideLine = False Then
                        .Play.originalResult = .Play.ReturnYds
                        CommRun(False, False, False)
                    End If

                    .Play.PlayType = 1
                    FinishPlay(False)

                Case 100
                    ' The play is reassigned to the .QB(.Poss) player, who is also recorded as
                    ' FumblePlayer, before the fumble is processed.
                    ShowComm("UP\Pitchout", "Pitchout", "", False, False)
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbledHandOff = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                    .Play.Player = .QB(.Poss)
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.QB(.Poss)).UID
                    .Play.ReturnYds = -2
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.QB(.Poss)).UID

                    .Play.PlayType = 10
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 17

                    ' A fixed 2-yard loss is applied to the yard line, then ReturnYds and the
                    ' record's Yards are zeroed while FumbleYdsByOrig keeps -2 for FumbleIt.
                    ' Example: at YardLine 1 the clamp makes the loss -1 and the ball moves to 0.
                    If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
                    If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = 0 - .YardLine
                    .YardLine = .YardLine + .Play.ReturnYds
                    .Play.ReturnYds = 0
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = 0
                    .Play.FumbleYdsByOrig = -2
                    .Play.NoShowFumble = True
                    FumbleIt(False, False, False, True, True, False, False)
                    FinishPlay(False)
            End Select
        End With
    End Function
    ''' <summary>
    ''' Applies a fixed 3-yard loss to the .QB(.Poss) player, sets the scoring flags, picks the trip
    ''' commentary from SAF and calls FinishPlay as a PlayType 10 play. The sNoClear argument and
    ''' dPlayer are not read. Example: at YardLine 2 the loss is clamped to -2, the ball lands on 0
    ''' and TripSAF is shown.
    ''' </summary>
    Public Sub RunTheBallQBUP(Optional ByVal sNoClear As Boolean = False)
        Dim dPlayer As Integer

        With glGame(glGlobal.RTSGame)
            dPlayer = .QB(.Poss)

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 17
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.QB(.Poss)).UID

            ' The clamps below cap the loss at the goal line: ReturnYds + YardLine below 1 makes
            ' ReturnYds = -YardLine.
            .Play.ReturnYds = -3

            If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
            If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = 0 - .YardLine
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
            .YardLine = .YardLine + .Play.ReturnYds
            If .YardLine >= 100 Then
                If .Play.NeedXP = True Then
                    .Play.Good = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                Else
                    .Play.TD = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                    .Play.RushTD = True
                End If
            Else
                If .YardLine < 1 Then
                    .Play.SAF = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                End If
            End If

            GetTackle(False)
            ' SAF must already be set by the scoring check above for the commentary choice to be
            ' right.
            If .Play.SAF = True Then
                ShowComm("UP\Trip", "TripSAF", "", False, False)
            Else
                ShowComm("UP\Trip", "TripDowned", "", False, False)
            End If

            .Play.PlayType = 10 '  qbrun
            FinishPlay(False)
        End With
    End Sub

    ''' <summary>
    ''' Resolves a short loss for the .QB(.Poss) player, then hands the ball to FumbleIt and
    ''' FinishPlay. The order matters: yardage and scoring flags first, then FumblePlayer and
    ''' NoShowFumble, GetTackle, and finally FumbleIt before FinishPlay closes the play.
    ''' </summary>
    Public Sub RunTheBallQBUPFumble(Optional ByVal sNoClear As Boolean = False)
        Dim dPlayer As Integer

        With glGame(glGlobal.RTSGame)
            dPlayer = .QB(.Poss)

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 17
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.QB(.Poss)).UID
            .Play.PlayType = 10 '  qbrun

            ' IRN is called with this routine's name immediately before fRand draws the extra
            ' loss.
            IRN("RunQBUPFumble")
            ' The loss is 1 plus fRand(2, 1), passed through the same goal-line clamps as the
            ' other branches.
            .Play.ReturnYds = -1 - fRand(2, 1)
            If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine
            If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = 0 - .YardLine
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds

            .YardLine = .YardLine + .Play.ReturnYds
            If .YardLine >= 100 Then
                If .Play.NeedXP = True Then
                    .Play.Good = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Good = True
                Else
                    .Play.TD = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                    .Play.RushTD = True
                End If
            Else
                If .YardLine < 1 Then
                    .Play.SAF = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True
                End If
            End If

            ' The .QB(.Poss) player is recorded as the fumbler before FumbleIt reads the record.
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.QB(.Poss)).UID

            .Play.NoShowFumble = True
            GetTackle(False)
            FumbleIt(False, False, True, True, False, False, False)
            .Play.PlayType = 10 '  qbrun
            FinishPlay(False)

        End With

    End Sub

    ''' <summary>
    ''' Looks for a pass target, trying fGetGameWR first and fGetGameTE only if that returns 0; a
    ''' found player sets ThisPlay to 3. If .Play.Player is still 0 afterwards, the saved Player and
    ''' ThisPlay are restored, so a failed search leaves the play as it was.
    ''' </summary>
    Public Sub FindReceiverUP()
        ' Find Receiver
        Dim dPlayer As Integer, dThisPlay As Integer, dNewPlayer As Integer

        With glGame(glGlobal.RTSGame)
            dPlayer = .Play.Player
            dThisPlay = .Play.ThisPlay
            dNewPlayer = 0
            dNewPlayer = fGetGameWR()
            If dNewPlayer > 0 Then
                .Play.Player = dNewPlayer
                .Play.ThisPlay = 3
            Else
                dNewPlayer = fGetGameTE()
                If dNewPlayer > 0 Then
                    .Play.Player = dNewPlayer
                    .Play.ThisPlay = 3
                End If
            End If
            If .Play.Player = 0 Then
                .Play.Player = dPlayer
                .Play.ThisPlay = dThisPlay
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns the index of the first slot from 1 to .Formation(.Poss, 3) whose .WR entry is
    ''' nonzero, not flagged InjNew_Inj, has UID above 0, Rec.Pos 6 and Rec.CPG above 0, and is not
    ''' the current .Play.Player. Returns 0 when none qualify, including when the formation count is
    ''' 0 and the loop never runs.
    ''' </summary>
    Public Function fGetGameWR() As Integer
        Dim dWR As Integer, dCount As Integer

        With glGame(glGlobal.RTSGame)
            dWR = 0
            For dCount = 1 To .Formation(.Poss, 3)
                If .WR(.Poss, dCount) <> 0 And .Players(.Poss).Players(.WR(.Poss, dCount)).InjNew_Inj = False Then
                    If .Players(.Poss).Players(.WR(.Poss, dCount)).UID > 0 Then
                        If .Players(.Poss).Players(.WR(.Poss, dCount)).Rec.Pos = 6 Then
                            If .Players(.Poss).Players(.WR(.Poss, dCount)).Rec.CPG > 0 Then
                                If .Play.Player <> .WR(.Poss, dCount) Then
                                    ' Exit For makes this a first-match search in slot order, so
                                    ' slot 1 wins whenever it qualifies.
                                    dWR = .WR(.Poss, dCount)
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next dCount
        End With

        fGetGameWR = dWR
    End Function

    ''' <summary>
    ''' Same first-match search as fGetGameWR, over .TE slots 1 to .Formation(.Poss, 2), requiring
    ''' Rec.Pos 5 and also skipping any player whose trimmed sName is "Blocking TE". Returns 0 when
    ''' none qualify.
    ''' </summary>
    Public Function fGetGameTE() As Integer
        Dim dTE As Integer, dCount As Integer

        With glGame(glGlobal.RTSGame)
            dTE = 0
            For dCount = 1 To .Formation(.Poss, 2)
                If .TE(.Poss, dCount) <> 0 And .Players(.Poss).Players(.TE(.Poss, dCount)).InjNew_Inj = False Then
                    If .Players(.Poss).Players(.TE(.Poss, dCount)).UID > 0 Then
                        If .Players(.Poss).Players(.TE(.Poss, dCount)).Rec.Pos = 5 Then
                            If .Players(.Poss).Players(.TE(.Poss, dCount)).Rec.CPG > 0 Then
                                If Trim(.Players(.Poss).Players(.TE(.Poss, dCount)).sName) <> "Blocking TE" Then
                                    If .Play.Player <> .TE(.Poss, dCount) Then
                                        dTE = .TE(.Poss, dCount)
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next dCount
        End With

        fGetGameTE = dTE
    End Function
    ''' <summary>
    ''' Turns the current .Dice(1) into completion yardage through glTables.PComp, then sets the
    ''' pass flags, fills the record and runs the completion commentary. sLG sets a minimum roll for
    ''' each PassLength, and sUp moves the chosen table row toward row 1.
    ''' </summary>
    Public Sub GetNewDist(sLG As Integer, sUp As Integer)
        Dim dLine As Integer, dComp As Integer, dPL As Integer
        Dim sLine As String, sPl As String
        Dim dCount As Integer

        With glGame(glGlobal.RTSGame)
            ' dLine starts as the raw roll and is only ever raised by the floors below. Example:
            ' PassLength 3 with sLG 2 and a roll of 9 raises dLine to 15.
            dLine = .Dice(1)

            dPL = .Play.PassLength
            Select Case dPL
                Case 1 'short
                    If sLG < 5 And dLine < 25 Then dLine = 25
                Case 2 'medium
                    If sLG = 2 And dLine < 25 Then dLine = 25
                    If sLG = 3 And dLine < 10 Then dLine = 10
                    If sLG = 4 And dLine < 8 Then dLine = 8
                Case 3 'long
                    If sLG = 1 And dLine < 35 Then dLine = 35
                    If sLG = 2 And dLine < 15 Then dLine = 15
                    If sLG = 3 And dLine < 8 Then dLine = 8
                    If sLG = 4 And dLine < 6 Then dLine = 6
                Case 4 ' Bomb
                    If sLG = 1 And dLine < 15 Then dLine = 15
                    If sLG = 2 And dLine < 8 Then dLine = 8
                    If sLG = 3 And dLine < 4 Then dLine = 4
                Case 5 'bubble
                    If sLG = 0 And dLine < 35 Then dLine = 35
                    If sLG = 1 And dLine < 10 Then dLine = 10
                    If sLG = 2 And dLine < 6 Then dLine = 6
            End Select

            ' Each PComp row starts with a 3-character threshold; the first of rows 1 to 11 whose
            ' threshold is at least dLine is chosen. If none matches, dComp stays 0 and the clamp
            ' below lifts it to row 1.
            For dCount = 1 To 11
                If dLine <= Val(Left(glTables.PComp(dCount), 3)) Then
                    dComp = dCount : Exit For
                End If
            Next dCount
            '' Up!
            dComp = dComp - sUp
            ' Shifting by sUp can leave the range, so the row is kept within 1 to 12. Example: row
            ' 2 with sUp 2 becomes 0 and is clamped to 1.
            If dComp < 1 Then dComp = 1
            If dComp > 12 Then dComp = 12

            ' After the threshold, each PassLength owns a 3-character group: 2 characters of
            ' yardage and 1 code character. For PassLength 2 these are columns 7 to 8 and column
            ' 9.
            sLine = Mid(glTables.PComp(dComp), 4 + ((dPL - 1) * 3), 2)
            sPl = Mid(glTables.PComp(dComp), 6 + ((dPL - 1) * 3), 1)

            ' An "LG" entry means sLG times 10 yards. Example: sLG 4 gives 40 yards.
            If sLine = "LG" Then
                .Play.ReturnYds = sLG * 10
            Else
                .Play.ReturnYds = CInt(Val(sLine))
            End If
            SetRAdd(sPl, .Dice(3), .Dice(1))
            ' The gain is capped so the ball can reach 100 but not pass it; GetPassCatch then runs
            ' before the yard line is updated.
            If .YardLine + .Play.ReturnYds > 99 Then .Play.ReturnYds = 100 - .YardLine

            '' Lookup what happens on the receiver
            GetPassCatch()

            .YardLine = .YardLine + .Play.ReturnYds
            '' Touchdown!
            If .YardLine >= 100 Then
                .Play.TD = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                .Play.PassTD = True
            Else
                ' The roll also decides whether the play ends out of bounds: .Dice(1) equal to 2
                ' or 4, or ending in 5, 7 or 9, always does; ending in 1 or 3 does only when Hurry
                ' is set for the team in possession. Example: 37 sets OB, while 43 does so only
                ' with Hurry.
                If .Dice(1) = 4 Or .Dice(1) = 2 Or .Dice(1) Mod 10 = 5 Or .Dice(1) Mod 10 = 7 Or .Dice(1) Mod 10 = 9 Then
                    .Play.OB = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                    .Play.PlayOB = True
                ElseIf (.Dice(1) Mod 10 = 1 Or .Dice(1) Mod 10 = 3) And .Hurry(.Poss) = True Then
                    .Play.OB = True
                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                    .Play.PlayOB = True
                End If
            End If
            GetTackle(False)

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 2 ' pass
            ' The QB UID is filled only if the record has none yet, so a value written earlier in
            ' fUPRun is kept.
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = 0 Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False
            ' RBPass follows ThisPlay 4; the receiver's UID is written to the record on both
            ' paths.
            If .Play.ThisPlay = 4 Then
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
            Else
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID
            End If

            .Play.PlayType = 3 ' A pass play
            CommComplete(False)
            ' When CommComplete leaves a flag down, FinishPlay is not called here.
            If .Play.FlagDown = False Then FinishPlay(False)

        End With
    End Sub
End Module
