''' <summary>
''' Resolves an unusual outcome on a field goal attempt against the current game in glGame and its
''' play-by-play and drive records in glGA. fUPFG takes one of two paths. On long attempts it plays
''' a short or missed kick that the defence returns. Otherwise it lets the first die pick a snap
''' fumble, a fake pass, a penalty, a kicker run or a punt from field goal formation. fGetRosterTE
''' supplies the receiver for fake passes, and FGPunt carries out the punt outcome. A True result
''' means the play was finished here, while False leaves only .UP set, or nothing, for the calling
''' code to act on.
''' </summary>
Module UP_FG

    ''' <summary>
    ''' Returns True when the play was fully resolved in this function. It returns False in the
    ''' 61–80 and 100 dice bands, and on fakes that find no receiver. RollDice must run before any
    ''' .Dice value is read, since all later branches depend on .Dice(1) to .Dice(3).
    ''' </summary>
    Function fUPFG() As Boolean

        fUPFG = False

        With glGame(glGlobal.RTSGame)

            Dim iDist As Integer

            ' The kick distance used to pick the branch, e.g. YardLine 70 and FGDist 17 give 100 -
            ' 53 = 47.
            iDist = 100 - (.YardLine - .FGDist)

            Dim iAdd As Integer

            iAdd = fGetLength()

            ' The play is flagged as unusual and tagged with the first die before either branch
            ' runs, so every outcome below is recorded with that die.
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = True

            glGlobal.RollDiceTitle = "UP-FG"
            RollDice()

            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UPNO = .Dice(1)

            Dim i As Integer
            Dim j As Integer

            j = .Players(.Poss).Players(.Play.Player).UID

            ' And binds tighter than Or, so this reads iDist >= 50 Or (LNG < 46 And iDist >= 45).
            ' For example, iDist 47 with a kicker LNG of 44 takes the return branch, while LNG 50
            ' falls to the dice table.
            If iDist >= 50 Or .Players(.Poss).Players(.Kick(.Poss)).K.LNG < 46 And iDist >= 45 Then


                ' Return branch: the kick ends short of or away from the goal and the defence
                ' returns it from iLOS. A negative iLOS means that many yards deep in the end
                ' zone.
                .JustKickedFG = True

                ShowComm("Kick\FG", "Up", "", False, False)

                .Play.ReturnYds = iDist

                Dim iLOS As Integer

                ' Under the GPBack rule the ball is always caught deep (negative iLOS). Otherwise
                ' a coin flip picks a short kick caught in the field (positive iLOS) or a miss
                ' returned from deep.
                If glSeasonRules.GPBack Then
                    IRN("UP_FG-Short")

                    iLOS = -fRand(9, 1)
                    ShowComm("Kick\FG", "FallShort", "", False, False)

                Else

                    IRN("UP_FG")

                    If fRand(2, 1) = 1 Then

                        IRN("UP_FG1")

                        iLOS = fRand(5, 1)
                        ShowComm("Kick\FG", "FallShort", "", False, False)

                    Else

                        ShowComm("Kick\FG", "NoGoodRet", "", False, False)

                        IRN("UP_FG2")

                        iLOS = -fRand(9, 1)

                    End If
                End If
                ' Possession passes to the returning team before the returner is chosen, so .Poss
                ' below refers to the defence.
                ChangePossession(False, True)

                SetFilmColor(-5)
                .NewSpeech = 2

                ' Picks the first healthy player with punt-return attempts as returner, skipping
                ' index 0. If none qualifies, .Play.Player keeps its earlier value.
                For i = 1 To .Players(.Poss).Players.Count - 1

                    If .Players(.Poss).Players(i).PR.PR_Att > 0 Then
                        If Not .Players(.Poss).Players(i).InjNew_Inj Then
                            .Play.Player = i

                            Exit For
                        End If
                    End If

                Next

                .Play.RetYL = iLOS

                .YardLine = iLOS

                .Play.FG = True

                .Play.PlayType = 7

                Dim sText As String
                sText = Trim(.Players(.Poss).Players(.Play.Player).cName) & " " & Trim(.Players(.Poss).Players(.Play.Player).sName)

                ' Builds the catch text, e.g. iLOS -3 gives "3 yards deep", -1 the singular
                ' "yard", and 4 gives "at the 4".
                Select Case iLOS

                    Case -9, -8, -7, -6, -5, -4, -3, -2
                        sText = sText & " " & Format(-iLOS) & " yards deep"
                    Case -1
                        sText = sText & " " & Format(-iLOS) & " yard deep"
                    Case Else
                        sText = sText & " at the " & Format(iLOS)

                End Select


                ShowComm("Kick\FG", "Return", sText, False, False)

                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).InterceptedYds = iLOS
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnedBy = .Players(.Poss).Players(.Play.Player).UID

                IRN("UPFG")
                Dim iYard As Integer

                ' ReturnYds is measured from iLOS, so the ball always ends at iYard. E.g. iLOS -3
                ' with iYard 25 gives ReturnYds 28, and -3 + 28 = 25. Case 4 uses 100 - iLOS so
                ' the ball ends at 100 for a touchdown.
                Select Case fRand(4, 1)

                    Case 1
                        IRN("UPFG1")

                        iYard = 5 + fRand(14, 1)
                        .Play.ReturnYds = iYard - iLOS
                        ShowComm("Kick\FG", "ReturnBad", "", False, False)

                    Case 2
                        IRN("UPFG1")

                        iYard = 20 + fRand(9, 1)
                        .Play.ReturnYds = iYard - iLOS
                        ShowComm("Kick\FG", "ReturnOK", "", False, False)

                    Case 3
                        IRN("UPFG1")

                        iYard = 40 + fRand(9, 1)
                        .Play.ReturnYds = iYard - iLOS
                        ShowComm("Kick\FG", "ReturnGood", "", False, False)

                    Case 4

                        .Play.ReturnYds = 100 - iLOS
                        ShowComm("Kick\FG", "ReturnTD", Format(100 - iLOS), False, False)
                        .Play.TD = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True
                        .Play.RushTD = True
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnTD = True
                End Select

                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = True

                ' YardLine was set to iLOS above, so this lands on the chosen spot.
                .YardLine = .YardLine + .Play.ReturnYds

                If .Play.ReturnYds + .YardLine < 1 Then
                    .Play.ReturnYds = -.YardLine
                End If

                ' Closes the current drive (the last GADrive entry) with result code 15. Gained
                ' yards are counted from the spot where the play began.
                glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).YardsGained = .Play.OriginalYardLine - glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).DriveBegan
                glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).Result = 15
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ReturnYds = .Play.ReturnYds

                ' Marks the drive as ended before FinishPlay runs.
                .EndDrive = -1

                FinishPlay(False)

                fUPFG = True

            Else

                Dim bFake As Boolean
                Dim iToE As Integer
                Dim iStoreID As Integer

                ' Dice table for shorter attempts, in bands of the first die: 1–40 snap fumble,
                ' 41–60 situational fake, 61–70 and 100 only set .UP, 71–80 penalty, 81–90 fake
                ' pass, 91–95 kicker run, 96–99 punt.
                Select Case .Dice(1)

                    Case 1 To 40 ' Snapped Over Punter's Head

                        fUPFG = True

                        .UP = 1

                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbledSnap = True

                        ShowComm("UP\Snap", "FGSnap", "", False, False)

                        ' Loss of 5 plus the third die, e.g. Dice(3) = 4 gives -9. It is stored as
                        ' the fumbling team's yardage and ReturnYds is reset so FumbleIt starts
                        ' from zero.
                        .Play.ReturnYds = -5 - .Dice(3)

                        .YardLine = .YardLine + .Play.ReturnYds ' Fumbeling Teams Own yardage

                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
                        .Play.FumbleYdsByOrig = .Play.ReturnYds
                        .Play.ReturnYds = 0


                        ' The center is charged with the fumble.
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.Teams(.Poss).Center).UID


                        ' Scans from the end of the roster for the last healthy QB and makes him
                        ' the player on the play.
                        For i = .Players(.Poss).Players.Count - 1 To 1 Step -1

                            If .Players(.Poss).Players(i).QB.IsQB Then


                                If Not .Players(.Poss).Players(i).InjNew_Inj Then


                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(i).UID


                                    .Play.Player = i
                                    .Play.OriginalQB = i
                                    .Play.VeryOriginalQB = i

                                    Exit For

                                End If

                            End If
                        Next


                        ' The Player field records the team's designated QB slot, which need not
                        ' be the QB found by the scan above.
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.QB(.Poss)).UID

                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).UP = True
                        .Play.NoShowFumble = True
                        FumbleIt(False, False, True, False, False, False, False)
                        FinishPlay(False)


                    Case 41 To 60 ' Fake FG, type of dice


                        bFake = False

                        ' The 41–60 fake only runs when the situation value is below 3 and the
                        ' team's AIOff flag is set. It is also skipped late in the game (overtime,
                        ' or the 4th quarter with under 300 seconds) when the situation is 0 or
                        ' -1. Any other case sets .UP = 2 and returns False.
                        Dim iSit As Integer = GetSituation()

                        If iSit < 3 And .Teams(.Poss).AIOff Then

                            If Not ((iSit = 0 Or iSit = -1) And (glGA(glGlobal.RTSGame).Quarter > 4 Or glGA(glGlobal.RTSGame).Quarter = 4 And .Seconds < 300)) Then

                                bFake = True

                                iToE = 0

                                ' Get HB and QB for this play

                                For i = .Players(.Poss).Players.Count - 1 To 1 Step -1

                                    If .Players(.Poss).Players(i).QB.IsQB Then

                                        If Not .Players(.Poss).Players(i).InjNew_Inj Then

                                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(i).UID

                                            .Play.OriginalQB = i
                                            .Play.VeryOriginalQB = i

                                            iStoreID = .Players(.Poss).Players(i).UID

                                            Exit For

                                        End If

                                    End If
                                Next


                                ' When the healthy QB found is the team's starting QB, the
                                ' punter's roster slot is used as the passer instead.
                                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID Then

                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.Punt(.Poss)).UID

                                    .Play.OriginalQB = .Punt(.Poss)

                                    .Play.VeryOriginalQB = .Punt(.Poss)

                                    iStoreID = .Players(.Poss).Players(.Punt(.Poss)).UID

                                End If

                                ' A result of 0 means no eligible receiver. The fake is then
                                ' dropped to .UP = 2 with the kicker as player, and the function
                                ' returns False.
                                iToE = fGetRosterTE(iStoreID)

                                If iToE = 0 Then 'No eligible player

                                    .Play.Player = .Kick(.Poss)
                                    .UP = 2

                                Else

                                    .Play.ThisPlay = 3

                                    bFake = True


                                    fUPFG = True


                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FakeFG = True

                                    .Play.ThisPlay = 3

                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False

                                    .Play.Player = iToE

                                    ' A negative VeryOriginalQB holds a roster index as -(index +
                                    ' 1000), e.g. -1003 points to player 3.
                                    If .Play.VeryOriginalQB < 0 Then

                                        ShowComm("UP\Snap", "FakeFG", Trim(.Players(.Poss).Players(-.Play.VeryOriginalQB - 1000).cName) & " " & Trim(.Players(.Poss).Players(-.Play.VeryOriginalQB - 1000).sName), False, False)

                                    Else
                                        ShowComm("UP\Snap", "FakeFG", Trim(.Players(.Poss).Players(.Play.VeryOriginalQB).cName) & " " & Trim(.Players(.Poss).Players(.Play.VeryOriginalQB).sName), False, False)
                                    End If

                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(iToE).UID

                                    .Play.PassLength = 4
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = 7

                                    ' An odd second die makes the pass incomplete. On an even die
                                    ' the dice are rolled again and the gain is based on the
                                    ' receiver's LGR plus 2, passed to GetNewDist.
                                    If .Dice(2) Mod 2 = 1 Then

                                        ' Incomplete Pass
                                        IncompletePass(False)

                                    Else


                                        .Play.Complete = True

                                        glGlobal.RollDiceTitle = "UP-FG Comp"
                                        RollDice()

                                        Dim iLength As Integer

                                        iLength = .Players(.Poss).Players(.Play.Player).Rec.LGR + 2


                                        GetNewDist(iLength, 2)

                                    End If

                                End If

                            Else

                                .UP = 2

                            End If

                        Else

                            .UP = 2

                        End If

                    Case 61 To 70
                        .UP = 2

                    ' The penalty is charged to the defending side (1 - .Poss) and .UP = 3 is left
                    ' for the caller to handle.
                    Case 71 To 80 'Roughing the Kicker
                        .Play.NoPens += 1
                        .Play.PenTeam = 1 - .Poss
                        .Play.PenNo = 26
                        .Play.FlagDown = True
                        .UP = 3

                    Case 81 To 90 'Fake Field Goal
                        ' Get HB and QB for this play

                        iToE = 0
                        ' In this band the kicker is the passer. Without an eligible receiver the
                        ' function exits with False and leaves .UP unchanged.
                        iStoreID = .Players(.Poss).Players(.Kick(.Poss)).UID


                        iToE = fGetRosterTE(iStoreID)

                        If iToE = 0 Then

                            .Play.Player = .Kick(.Poss)
                            Exit Function

                        Else

                            .Play.ThisPlay = 3

                            bFake = True


                            fUPFG = True


                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FakeFG = True

                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.Kick(.Poss)).UID

                            .Play.OriginalQB = .Play.Player
                            .Play.VeryOriginalQB = .Play.Player

                            .Play.ThisPlay = 3

                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False

                            .Play.Player = iToE

                            ' PassCatch starts at 3 plus the third die and is recomputed on a
                            ' completion.
                            .PassCatch = 3 + .Dice(3)
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(iToE).UID

                            .Play.PassLength = 4

                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = 7

                            ShowComm("UP\Snap", "BobbledSnap", "", False, False)

                            ' The second die decides the fake: 1 or 2 complete, 3 to 8 incomplete,
                            ' 9 or 0 intercepted.
                            Select Case .Dice(2)

                                Case 1, 2
                                    'QB hits TE with Bobbled Snap
                                    IRN("UP Bobbled Snap")

                                    .PassCatch = (.Dice(3) * 2) + fRand(3, 1) - 2
                                    .Play.Complete = True

                                    ' The gain is four times the third die, e.g. Dice(3) = 6 gives
                                    ' 24. That falls under "> 20" and sets PassLength 2 and
                                    ' PlayNumber 9. The Case order matters because each test only
                                    ' catches values that the higher tests did not.
                                    .Play.ReturnYds = .Dice(3) * 4

                                    SetPassCatch()

                                    Select Case .Play.ReturnYds


                                        Case Is > 25
                                            .Play.PassLength = 1
                                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = 10

                                        Case Is > 20
                                            .Play.PassLength = 2
                                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = 9

                                        Case Is > 15
                                            .Play.PassLength = 3
                                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = 8
                                        Case Else

                                            .Play.PassLength = 4
                                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = 7

                                    End Select

                                    .YardLine = .YardLine + .Play.ReturnYds

                                    If .YardLine >= 100 Then

                                        .Play.TD = True
                                        .Play.PassTD = True
                                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True

                                    ' With the first die in 81–90, 85, 87 and 89 end the play out
                                    ' of bounds, and 81 or 83 do so only when the offence is
                                    ' hurrying. A touchdown takes priority over both.
                                    ElseIf .Dice(1) = 4 Or .Dice(1) = 2 Or .Dice(1) Mod 10 = 5 Or .Dice(1) Mod 10 = 7 Or .Dice(1) Mod 10 = 9 Then

                                        .Play.OB = True
                                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                                        .Play.PlayOB = True

                                    ElseIf (.Dice(1) Mod 10 = 1 Or .Dice(1) Mod 10 = 3) And .Hurry(.Poss) Then

                                        .Play.OB = True
                                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                                        .Play.PlayOB = True

                                    End If
                                    CommComplete(False)
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds

                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 2

                                    If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = 0 Then
                                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
                                    End If

                                    ' The PlayNumber set from the pass length above is replaced
                                    ' here by the play's own PlayNumber.
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PlayNumber = .Play.PlayNumber
                                    glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = False
                                    If .Play.ThisPlay = 4 Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).RBPass = True

                                    .Play.PlayType = 3
                                    ' FinishPlay is skipped when a flag is down, leaving the
                                    ' penalty to be dealt with first.
                                    If .Play.FlagDown = False Then
                                        FinishPlay(False)
                                    End If

                                Case 3 To 8
                                    ' Incomplete
                                    IncompletePass(False)

                                Case 9, 0
                                    ' Interception
                                    Interception(True)
                            End Select


                        End If
                    Case 91 To 95
                        fUPFG = True
                        ' Kicker run after a bobbled snap. The gain is 4 times the second die plus
                        ' the third.
                        .Play.PlayType = 15
                        ShowComm("UP\Snap", "BobbledSnap", "", False, False)

                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 21

                        .Play.Player = .Kick(.Poss)

                        .Play.ReturnYds = .Dice(2) * 4 + .Dice(3)

                        ' Clamps the run to the field, e.g. YardLine 80 with a 31-yard roll is cut
                        ' to 20, reaching 100 for a touchdown. The lower clamp stops at 0, which
                        ' is then scored as a safety.
                        If .Play.ReturnYds + .YardLine > 100 Then .Play.ReturnYds = 100 - .YardLine

                        If .Play.ReturnYds + .YardLine < 1 Then .Play.ReturnYds = -.YardLine

                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds

                        .YardLine = .YardLine + .Play.ReturnYds

                        If .YardLine >= 100 Then

                            .Play.TD = True
                            .Play.RushTD = True

                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TD = True

                        ElseIf .YardLine < 1 Then

                            .Play.SAF = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SAF = True

                        ElseIf .Dice(1) Mod 10 = 7 Then

                            .Play.OB = True
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = True
                            .Play.PlayOB = True
                        End If
                        ShowComm("UP\Snap", "BobbledSnapRun", "", False, False)


                        CommKickerRun()

                        FinishPlay(False)


                    Case 96 To 99
                        fUPFG = True
                        .Play.ThisPlay = 5
                        FGPunt()

                    ' Top roll: only sets .UP = 8 and returns False.
                    Case 100

                        .UP = 8

                End Select

            End If

        End With
    End Function
    ''' <summary>
    ''' Returns the first healthy roster entry, from index 1 upward, with Rec.Pos 5, a surname other
    ''' than "Blocking TE" and CPG above 0. It returns 0 when none is found, and callers treat 0 as
    ''' having no receiver.
    ''' </summary>
    Function fGetRosterTE(ByVal sUID As Integer) As Integer

        fGetRosterTE = 0

        Dim i As Integer


        With glGame(glGlobal.RTSGame)

            For i = 1 To .Players(.Poss).Players.Count - 1

                With .Players(.Poss).Players(i)

                    If .InjNew_Inj = False Then

                        If .Rec.Pos = 5 And .sName <> "Blocking TE" Then
                            If .Rec.CPG > 0 Then
                                fGetRosterTE = i
                                Exit For
                            End If
                        End If

                    End If

                End With

            Next

        End With

    End Function

    ''' <summary>
    ''' Punts from field goal formation, using the third die for distance. It hands the ball over
    ''' and finishes the play, with .Play.Player taken as the punter.
    ''' </summary>
    Sub FGPunt()

        With glGame(glGlobal.RTSGame)

            ShowComm("UP\Snap", "FGPunt", "", False, False)


            ' Punt length is 10 plus three times the third die, e.g. Dice(3) = 5 gives 25.
            .Play.ReturnYds = 10 + .Dice(3) * 3

            ' A punt past the 99 becomes a touchback shortened to reach 100. For example, YardLine
            ' 80 with 22 yards gives 102, so ReturnYds becomes 20. Any other punt is treated as
            ' going out of bounds.
            If .Play.ReturnYds + .YardLine > 99 Then

                .Play.ReturnYds = 100 - .YardLine
                .Play.TB = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TB = True

            Else

                .Play.PuntOB = True
                .Play.OB = True
                .Play.PlayOB = True
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PuntOB = True
            End If


            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 22


            .Play.PuntLength = .Play.ReturnYds


            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Player = .Players(.Poss).Players(.Play.Player).UID


            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Yards = .Play.ReturnYds
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).TB = .Play.TB
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OB = .Play.OB

            .Play.Punter = .Play.Player


            ' The new spot is set before ChangePossession. A touchback puts the ball at 20 and
            ' clears the out-of-bounds flags. Otherwise the spot is mirrored for the receiving
            ' side, e.g. 70 + 25 = 95 gives 5.
            If .Play.TB Then

                .YardLine = 20

                .Play.OB = False
                .Play.PlayOB = False

            Else

                .YardLine = 100 - (.YardLine + .Play.ReturnYds)

            End If

            .Play.PlayType = 11


            CommPunt(0)


            ' Possession changes before FinishPlay, as in the return branch of fUPFG.
            ChangePossession(False, True)

            FinishPlay(False)

        End With

    End Sub

End Module
