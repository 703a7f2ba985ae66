' Runs a single snap of a simulated football game and prepares the next one, working on the
' current game record glGame(glGlobal.RTSGame) and its play-by-play list in glGA. Snap first
' clears per-play state and records the pre-snap situation. It then updates tendency histories and
' rolls for a forced timeout or a fumbled snap. If neither happens, it dispatches on Play.ThisPlay
' to the play routine, fires the commentary and, unless a penalty, ClockWatch or network wait is
' pending, calls SetForNextPlay. SetForNextPlay appends the next play-by-play entry through
' SetPBP_Snap, which GetForcedTO may later remove, and FallThrough runs ClearQuarter at a new
' period and sets up the next play's display.
Imports System.Windows

Module Engine_Snap
''' <summary>
''' Play code captured in Snap before the play routine runs, because the routine can change
''' Play.ThisPlay; AddOFFNew reads this copy afterwards.
''' </summary>
Private mOldPlay As Integer
''' <summary>
''' Play number captured alongside mOldPlay for the same reason; AddOFFNew uses it to grade the run
''' or pass it records.
''' </summary>
Private mOldPlayNumber As Integer
''' <summary>
''' Entry point for one snap. The order matters: ClearBeforeSnap must run before any play routine so
''' that OldPoss and the Original* fields hold the pre-snap situation. AddDef, AddOFFNew and the
''' fumbled-snap drive accounting all read those fields.
''' </summary>
Public Sub Snap()
    With glGame(glGlobal.RTSGame)
        If .Play.ThisPlay = 0 Then .Play.ThisPlay = 0
        Animation_OffFormation.ShowOffFormation()
        Animation_OffFormation.ShowDefFormation()
        ' Resets per-play flags and copies possession, down, distance, yard line and QB into the
        ' Original* fields while they still describe the situation at the snap.
        ClearBeforeSnap()
        UpdateInternet_Snap()
        UpdateSnapshot_Snap()
        ' Sounds are stopped in every case except an RTS run in progress for a different game than
        ' the one being shown.
        If glRTS.InProgress = True And glGlobal.RTSGame <> glRTS.ThisGame Then
            'do nothing
        Else
            StopSnapSounds()
        End If
        ' Set after the sound handling; FallThrough checks Started = False to decide whether to
        ' give the opening commentary.
        glGame(glGlobal.RTSGame).Started = True
        If .AutoPlay = False Then
            AI_PlayCall.ClearTrackAI()
            glSeasonW.bdr_AICall.Visibility = Visibility.Collapsed
        End If
        If .Play.NeedXP = True Then
            ' When an extra point is pending but the chosen play is not code 8 (KickXP), the
            ' current play-by-play entry gets its PT2 flag.
            If .Play.ThisPlay <> 8 Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).PT2 = True
        End If
        If .ShowComm = True Then
            Stadium_Tables.HideTable()
            Game_ToGame.DisplayScoreboard(True)
        End If
        ' A team whose AIOff flag is set gets its AdjustAI slot cleared; the second index is 0 for
        ' the team with the ball and 1 for the defending team.
        If .Teams(.Poss).AIOff = True Then .AdjustAI(.Poss, 0) = False
        If .Teams(1 - .Poss).AIOff = True Then .AdjustAI(1 - .Poss, 1) = False
        If glSeasonOpt.GameFilm = True And glGlobal.Preview = False Then Engine_GameFilm.SetGameFilmHeader()
        If .ShowComm = True Then
            Library_SAT.GetSituation()
        End If
        SetIORun_Snap()
        Engine_Pass_Switch.SetSDCB()
        ' PassFreq drifts with the call: codes 1, 2, 9, 10, 11 and 12 (all handled by run or kneel
        ' routines below) lower it by 4, floored at 0, and codes 3 and 4 raise it by 1. For
        ' example, 3 after a run gives -1, which is clamped to 0.
        Select Case .Play.ThisPlay
            Case 1, 2, 9, 10, 11, 12
                .Teams(.Poss).PassFreq -= 4
                If .Teams(.Poss).PassFreq < 0 Then .Teams(.Poss).PassFreq = 0
            Case 3, 4
                .Teams(.Poss).PassFreq += 1
        End Select
        SetLastMan_Snap()
        ' The game is saved only when a user is watching (not AutoPlay, or Viewing) and this
        ' machine is not an internet client; the BlockSave option can still suppress it.
        If (.AutoPlay = False Or .Viewing = True) And Not (glInternet.Connected = True And glInternet.AmIClient = True) Then
            If glUserOpt.BlockSave = False Then File_Load_Save.SaveGame(glGA(glGlobal.RTSGame).id, glGlobal.RTSGame)
        End If
        ' Last5OUTDef is a rolling history: the last four characters are kept and the newest flag
        ' is appended. For example, "01101" followed by an outside defense becomes "11011". A
        ' shorter string grows until it reaches five characters.
        If .Defense.Outside = True Then
            .Teams(.Poss).Last5OUTDef = Right(.Teams(.Poss).Last5OUTDef, 4) & "1"
        Else
            .Teams(.Poss).Last5OUTDef = Right(.Teams(.Poss).Last5OUTDef, 4) & "0"
        End If
        ' For a Hail Mary, AIPassTheBall runs here before the timeout and fumble rolls, and
        ' HailMary itself runs later in place of the normal dispatch.
        If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = True Then AIPassTheBall()
        If .Viewing = True Then
            ' While viewing, fourteen blank commentary entries are queued with delays of 0.1
            ' divided by their position (0.1, 0.05, down to about 0.007). They are fired, and then
            ' both the list and the commentary display are cleared.
            For i = 1 To 14
                .Comm.Add(New c_CommDetail)
                .Comm(.Comm.Count - 1).Delay = 0.1 / i
            Next
            Comm_Fire.FireComm(False, False)
            .Comm.Clear()
            Comm_Game.CommCLS()
        End If
        If .AutoPlay = False Then ClearComm()
        ' Sound 19 plays on fourth down unless the play is code 13, 7 or 5 (FakePuntNew, KickFG or
        ' the punt routines); it plays only when a user is watching.
        If .Down = 4 And .Play.ThisPlay <> 13 And .Play.ThisPlay <> 7 And .Play.ThisPlay <> 5 Then
            If .AutoPlay = False Or .Viewing = True Then PlaySound(19)
        End If
        If .Down = 3 And .ToGo = 1 Then
            If .AutoPlay = False Or .Viewing = True Then PlaySound(19)
        End If
        ' bFumbledSnap stays False unless it is rolled, and it is rolled only when no forced
        ' timeout was taken, so at most one of the two can happen on a snap.
        Dim bForcedTO As Boolean, bFumbledSnap As Boolean
        bForcedTO = GetForcedTO()
        If bForcedTO = False Then
            bFumbledSnap = GetFumbledSnap()
        End If
        .JustKickedOff = False
        .JustKickedFG = False
        ' Captured before the dispatch below; see mOldPlay.
        mOldPlay = .Play.ThisPlay
        mOldPlayNumber = .Play.PlayNumber
        ' No play routine runs after a forced timeout or a fumbled snap. Those paths already
        ' resolved the snap, so the Else branch only sends the play to the client and fires
        ' commentary.
        If bFumbledSnap = False And bForcedTO = False Then
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).LastQB = .Players(.Poss).Players(.QB(.Poss)).UID
            'select add here, either Hail mary, kickoff, etc...
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).HailMary = True Then
                HailMary()
            Else
                ' OldPoss equals Poss here because ClearBeforeSnap set it, so 1 - OldPoss is the
                ' defending team; its tendencies are recorded only when a user, not the AI, chose
                ' the defense.
                If .Teams(1 - .OldPoss).AIDef = False Then AddDef()
                Select Case .Play.ThisPlay
                    Case 6
                        .Play.SpecialTeam = True
                        Kickoff()
                        ' If the kickoff routine changed the play code away from 6, FreeKick is
                        ' cleared.
                        If .Play.ThisPlay <> 6 Then .FreeKick = False
                    Case 12 'Take a Knee
                        Kneel()
                    Case 1, 2
                        AddRed()
                        ' The argument tells RunTheBall whether the ball carrier is the
                        ' quarterback.
                        RunTheBall(.Play.Player = .QB(.Poss))
                    Case 13
                        .Play.SpecialTeam = True
                        FakePuntNew()
                    Case 15
                        .Play.SpecialTeam = True
                        FakeFieldGoalNew()
                    Case 9
                        AddRed()
                        RunTheBallEA(False)
                    Case 19
                        AddRed()
                        OptionPass()
                    Case 11
                        AddRed()
                        ' Same as codes 1 and 2, except that any option play is also run as a
                        ' quarterback carry.
                        RunTheBall(.OptionPlay > 0 Or .Play.Player = .QB(.Poss))
                    Case 10  'Qb Sneak
                        AddRed()
                        RunTheBallSneak()
                    Case 5 'Punt
                        .Play.SpecialTeam = True
                        If .PoochPunt = True Then
                            PoochPunt()
                        Else
                            If .IntSafety = True Then
                                PuntIS()
                            Else
                                Punt()
                            End If
                        End If
                    Case 8
                        .Play.SpecialTeam = True
                        KickXP()
                    Case 7
                        .Play.SpecialTeam = True
                        KickFG()
                    Case 3, 4
                        AddRed()
                        PassTheBallNew()
                    Case Else
                        glGame(glGlobal.RTSGame).Play.ThisPlay = glGame(glGlobal.RTSGame).Play.ThisPlay
                End Select
            End If
            ' NeedQBRun, when set by the play routine, adds a quarterback run after the dispatched
            ' play.
            If .NeedQBRun = True Then
                RunTheBall(True)
            End If
            ' Records the offensive call against OldPoss, so it is credited to the team that
            ' snapped the ball even if possession changed during the play.
            AddOFFNew()
            ' The film header added at the top of this snap gets the play's table result.
            If glSeasonOpt.GameFilm = True And glGlobal.Preview = False Then SetGFTable()
            If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 0 Then glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Play = 0
            ' After a change of possession, the inside/outside defensive memory for both teams is
            ' reset.
            If .OldPoss <> .Poss Then
                .DefIO(0) = False
                .DefIO(1) = False
                .Outside = False
            End If
            ' Penalties flagged on a kick play (KickPen) skip the penalty display and go straight
            ' to commentary. FlagDown is tested again after ShowPenalty, so the stadium penalty
            ' screen appears only if the flag is still down.
            If .Play.FlagDown = True And glGA(glGlobal.RTSGame).GAPBP(.PBPNo).KickPen = False Then
                ShowPenalty()
                If .Play.FlagDown = True Then Stadium_Penalty.ShowPenaltyNew()
            Else
                ' On an internet server, the play result is sent before the commentary is fired.
                If glInternet.Connected = True And glInternet.AmIServer = True Then SendPlay(False)
                Comm_Fire.FireComm(False, False)
            End If
        Else
            If glInternet.Connected = True And glInternet.AmIServer = True Then SendPlay(False)
            Comm_Fire.FireComm(False, False)
        End If
        If .ShowComm = True And glUserOpt.Sound = True Then PlaySound(6)
        ' ClockWatch is checked only when no penalty display is up; it is told whether this snap
        ' was a forced timeout.
        If .PenShowing = False Then CheckClockwatch(bForcedTO)
        ' NeedCommercial can be set by GetForcedTO during this snap; it is reset after use so the
        ' commercial plays only once.
        If .NeedCommercial = True Then Commercial()
        .NeedCommercial = False
        ' UpdateInternet_Snap set NeedClockwatch to True on every snap, but this wait applies only
        ' when connected. SetForNextPlay runs only when there is no network wait (NeedClockwatch
        ' or WaitingFor 7) and neither a penalty nor a ClockWatch display is showing.
        If glInternet.Connected = True And glInternet.NeedClockwatch = True Then
            'it's an Internet game and we need to stop until a ClockWatch was
            'able to be met
        Else
            If glInternet.Connected = True And glInternet.WaitingFor = 7 Then
                'do nothing
            Else
                If .PenShowing = False And .CWShowing = False Then
                    SetForNextPlay()
                Else
                    glInternet.WaitingFor = glInternet.WaitingFor
                End If
            End If
        End If
    End With
End Sub

''' <summary>
''' Stops the game intro and fight sounds for a user-watched game. If a commercial is playing, it
''' resumes the background sound and, with the SoundCommStop option, stops the commercial.
''' </summary>
Public Sub StopSnapSounds()
    With glGame(glGlobal.RTSGame)
        If .AutoPlay = False Or .Viewing = True Then
            StopGameIntroSound()
            StopFightSound()
        End If
        If .AutoPlay = False Or .Viewing = True Then
            If glGlobal.CommercialPlaying = True Then ResumeBackGround()
            If glUserOpt.SoundCommStop = True Then
                If glGlobal.CommercialPlaying = True Then StopCommercial()
            End If
        End If
    End With
End Sub

''' <summary>
''' Fills the glLUD scoreboard snapshot. Scores come from column 0 of Pts, then timeouts, then a
''' time string of the form "time - period" and a down-and-distance string.
''' </summary>
Public Sub UpdateSnapshot_Snap()
    With glGame(glGlobal.RTSGame)
        glLUD.Score(0) = glGA(glGlobal.RTSGame).Pts(0, 0)
        glLUD.Score(1) = glGA(glGlobal.RTSGame).Pts(0, 1)
        glLUD.Timeout(0) = .TimeOuts(0)
        glLUD.Timeout(1) = .TimeOuts(1)
        glLUD.TimeString = Library_SAT.fGetTime() & " - "
        If .YardLine >= 80 And .Play.NeedXP = False Then
            If glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).D1 = 0 Then
                glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).D1 = 1
                glGA(glGlobal.RTSGame).GATeam(161, .Poss) += 1
            End If
        End If
        ' Quarter 5 is shown as "OT"; other quarters use the text from fGetTH.
        If glGA(glGlobal.RTSGame).Quarter = 5 Then
            glLUD.TimeString &= "OT"
        Else
            glLUD.TimeString &= fGetTH(glGA(glGlobal.RTSGame).Quarter)
        End If
        glLUD.DownString = fGetYL(.YardLine)
        ' No down text is shown while an extra point is pending or on a kickoff (code 6).
        If .Play.NeedXP = True Or .Play.ThisPlay = 6 Then
            glLUD.DownString = ""
        Else
            Dim sGoal As String = ""
            ' When the line to gain is at or past the goal line, "Goal" replaces the distance. For
            ' example, YardLine 95 with ToGo 10 gives 105, so the text reads "Goal" plus the
            ' yard-line text. Otherwise ToGo is converted to its number text.
            If .YardLine + .ToGo >= 100 Then
                sGoal = "Goal"
            Else
                sGoal = .ToGo
            End If
            glLUD.DownString = fGetTH(.Down) & " & " & sGoal & "   " & glLUD.DownString
        End If
    End With
End Sub
''' <summary>
''' Resets the per-snap network exchange state. The random-number arrays are cut to one element on
''' the server only, while the other fields are reset for every game, connected or not.
''' </summary>
Public Sub UpdateInternet_Snap()
    IRN("Offensive Play=" & Format(glGame(glGlobal.RTSGame).Play.ThisPlay, ""))
    With glGame(glGlobal.RTSGame)
        glInternet.ServerHuddle = False
        glInternet.ClientHuddle = False
        If glInternet.Connected = True Then glInternet.NoUpdate = True
        If glInternet.Connected = True And glInternet.AmIServer = True Then
            ReDim glInternet.Random1(0)
            ReDim glInternet.Random2(0)
        End If
        ' A play code of 0 in a connected game means the offensive call was not set locally, so it
        ' is taken from the call received in glInternet.Offense.
        If glInternet.Connected = True And .Play.ThisPlay = 0 Then ParseOffPlay(glInternet.Offense)
        glInternet.RandomNo1 = 0
        glInternet.RandomNo2 = 0
        glInternet.Penalty = -1
        glInternet.InHuddle = False
        glInternet.ClientClockwatch = -1
        glInternet.ServerClockwatch = -1
        ' Set on every snap; Snap's later wait on it also requires Connected, so offline games are
        ' not held up.
        glInternet.NeedClockwatch = True
        glInternet.CWDecision = -1
    End With
End Sub
''' <summary>
''' Clears per-play fields before the play routine runs and records the pre-snap situation that
''' later code compares against.
''' </summary>
Public Sub ClearBeforeSnap()
    With glGame(glGlobal.RTSGame)
        .InjuryTeam = -1
        .AIOverRide = 0
        .AIPenDecision = 0 ' Entertainment (3=no, 2=Yes)
        .AnimateP = 0
        .AnimateP1 = 0
        'we must wipe the dice
        .DiceToggle = False
        .ReturnFG = 0
        .QBAlreadyInjured = False
        .Play.SafToDef = False
        .NewSpeech = 0
        ' Penalty spot marking is cleared only when a user is watching, matching the ShowComm rule
        ' below.
        If .AutoPlay = False Or .Viewing = True Then ClearPenaltySpot()
        .PlayDice.Clear()
        .ForcedTO = False
        ' Keeps the previous play's pass length before the new play can overwrite PassLength.
        .Play.OldLength = .Play.PassLength
        .SDOffense = False
        .Animate = 0
        .NoEndDrive = False
        .NeedToss = False
        ' Set True here and cleared in FallThrough once the next play is set up.
        .PlayInProgress = True
        .ShowComm = False ' not glUserOpt.Sounds
        ' Commentary is on only for games a user is watching (not AutoPlay, or Viewing).
        If .AutoPlay = False Or .Viewing = True Then .ShowComm = True
        If .ShowComm = True Then
            If glSeasonW.bdr_DefEffects.Visibility = Visibility.Visible Then glSeasonW.bdr_DefEffects.Visibility = Visibility.Collapsed
        End If
        If .ShowComm = True Then Display_Menu_New.ShowMenuNew(1, True)
        ' Snapshot of the clock before the play runs it down.
        .OldSeconds = .Seconds
        ' IntSafety, POB and MaxP are kept only when the play is code 5, so a punt routine can
        ' still read them; any other call clears them.
        If .Play.ThisPlay <> 5 Then
            .IntSafety = False
            .POB = False
            .MaxP = False
        End If
        ' OSK survives only into a kickoff (code 6).
        If .Play.ThisPlay <> 6 Then .OSK = False
        ' Once the game is over, the last table result is left in place instead of being reset.
        If .AllOver = False Then
            .Table = 0
            .TableRes = New c_TableDes
            .TableRes.OrigRat_Return = -1
        End If
        glGlobal.DiceLines(1) = ""
        glGlobal.DiceLines(2) = ""
        glGlobal.DiceLines(3) = ""
        glGlobal.DiceLines(4) = ""
        .EndDrive = 0
        .KickedXP = False
        .UP = 0
        ' OldPoss is the possession at the snap; AddDef, AddOFFNew and the possession-change reset
        ' in Snap rely on it.
        .OldPoss = .Poss
        If .Play.COP = True Then .Play.COP = False
        .Play.OriginalPoss = .Poss
        ' VeryOriginalQB and OriginalQB both start as the snapping team's quarterback.
        .Play.VeryOriginalQB = .QB(.Poss)
        .Play.OriginalYardLine = .YardLine
        .Play.OriginalToGo = .ToGo
        .Play.OriginalDown = .Down
        .Play.OriginalQB = .QB(.Poss)
    End With
    glGlobal.TempTime = 0
End Sub
Public Sub SetIORun_Snap()
    With glGame(glGlobal.RTSGame)
        If .sHurry(.Poss) = True Or fOutRun() = True Then
            If .Play.ThisPlay = 1 Then
                If .Play.PlayNumber = 2 Then .Outside = True
            End If
        End If
        If .Teams(.Poss).AIOff = False Then
            If .Hurry(.Poss) = False And .SlowDown(.Poss) = 0 And fOutRun() = False Then
                ' YardLine < 6 and YardLine > 5 split every whole yard line between these two
                ' tests, and the first sets PlayNumber to 1, so at most one of them fires.
                If .Play.ThisPlay = 1 And .YardLine < 6 And .Play.PlayNumber = 2 Then
                    IRN("Inside/Outside")
                    .Play.PlayNumber = 1
                End If
                If .Play.ThisPlay = 1 And .YardLine > 5 And .Play.PlayNumber = 2 Then
                    IRN("Inside/Outside")
                    .Play.PlayNumber = fRand(2, 1)
                End If
            End If
        End If
    End With
End Sub
''' <summary>
''' Counts consecutive carries by the same player on the same play code, using position 2 for code 1
''' and position 3 for code 9. For example, the same player on code 1 three snaps in a row gives
''' LastManTired 1, 2, 3; a switch to code 9 restarts at 1 with position 3.
''' </summary>
Public Sub SetLastMan_Snap()
    With glGame(glGlobal.RTSGame)
        ' A change of possession restarts the count for the new offense.
        If .LastManTeam <> .Poss Then
            .LastManTeam = .Poss
            .LastManTired = 0
        End If
        ' A kickoff also restarts the count; play codes other than 1 and 9 leave it unchanged.
        If .Play.ThisPlay = 6 Then .LastManTired = 0
        Select Case glGame(glGlobal.RTSGame).Play.ThisPlay
            Case 1
                If .Play.Player = .LastManStanding Then
                    If .LastManStandingPos = 2 Then
                        .LastManTired += 1
                    Else
                        .LastManStandingPos = 2
                        .LastManTired = 1
                        .LastManStanding = .Play.Player
                    End If
                Else
                    .LastManStandingPos = 2
                    .LastManTired = 1
                    .LastManStanding = .Play.Player
                End If
            Case 9
                If .Play.Player = .LastManStanding Then
                    If .LastManStandingPos = 3 Then
                        .LastManTired += 1
                    Else
                        .LastManStandingPos = 3
                        .LastManTired = 1
                        .LastManStanding = .Play.Player
                    End If
                Else
                    .LastManStandingPos = 3
                    .LastManTired = 1
                    .LastManStanding = .Play.Player
                End If
        End Select
    End With
End Sub
''' <summary>
''' Appends a fresh play-by-play entry for the coming snap and makes PBPNo its index. Nothing is
''' appended once the game is over. GetForcedTO removes this entry again if a timeout is forced.
''' </summary>
Public Sub SetPBP_Snap()
    With glGame(glGlobal.RTSGame)
        If .AllOver = True Then Exit Sub
        glGA(glGlobal.RTSGame).GAPBP.Add(New c_PBP)
        .PBPNo = glGA(glGlobal.RTSGame).GAPBP.Count - 1
        If .PBPNo > 0 Then If glGA(glGlobal.RTSGame).GAPBP(.PBPNo - 1).Play = 0 Then .PBPNo = .PBPNo
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).YardLine = .YardLine
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Hurry = .Hurry(.Poss)
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).BigHurryUp = .sHurry(.Poss)
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).SlowDown = .SlowDown(.Poss)
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Team = .Poss
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Time = .Seconds
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Qtr = glGA(glGlobal.RTSGame).Quarter
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Defense = .Defense.DDefense
        If .OT1stPlay = True Then
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OT1stPlay = True
            .OT1stPlay = False
        End If
        ' Down and distance are stored only for scrimmage plays. The distance is capped at the
        ' distance to the goal: YardLine 96 with ToGo 10 stores 4.
        If .Play.ThisPlay <> 6 And .Play.ThisPlay <> 8 And .Play.NeedXP = False Then
            If .ToGo + .YardLine >= 100 Then
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ToGo = 100 - .YardLine
            Else
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ToGo = .ToGo
            End If
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Down = .Down
        End If
        ' A college overtime series that starts with play code 6 still has its down and distance
        ' stored.
        If .Play.ThisPlay = 6 And glUserOpt.College = True And glGA(glGlobal.RTSGame).Quarter > 4 Then
            If .ToGo + .YardLine >= 100 Then
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ToGo = 100 - .YardLine
            Else
                glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ToGo = .ToGo
            End If
            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Down = .Down
        End If
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OffT = fGetYearNameS(.Teams(.Poss).ID)
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).DefT = fGetYearNameS(.Teams(1 - .Poss).ID)
        ' Points come from column 0 of Pts, indexed by the offense and the defense.
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).OffPts = glGA(glGlobal.RTSGame).Pts(0, .Poss)
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).DefPts = glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss)
        If .Play.NeedXP = True And .Play.ThisPlay <> 8 Then
        End If
    End With
End Sub
''' <summary>
''' Rolls whether a timeout is forced before the snap. It applies only with more than 59 seconds
''' left, on a scrimmage play (not codes 6, 13, 15, 5, 7, 12 or 8), with the defense not in a
''' hurry-up and FullPlay set. The offense is tried first; the defense is tried only if the offense
''' did not call one.
''' </summary>
Public Function GetForcedTO() As Boolean
    Dim bRes As Boolean = False
    With glGame(glGlobal.RTSGame)
        If .Seconds > 59 Then
            If .Play.ThisPlay <> 6 And .Play.ThisPlay <> 13 Then
                If .Play.ThisPlay <> 15 Then
                    If .Play.ThisPlay <> 5 Then
                        If .Play.ThisPlay <> 7 Then
                            If .Play.ThisPlay <> 12 Then
                                If .Play.ThisPlay <> 8 Then
                                    'Make sure the defense isn't in a Hurry-up
                                    If fGetHurryDef() = False Then
                                        If .FullPlay = True Then
                                            ' The offense's roll uses glTiming.ForcedTO, shifted
                                            ' by ClutchDiff clamped to -3..3 times 10. The shift
                                            ' is added when the offense is the ClutchTeam and
                                            ' subtracted otherwise. For example, a ClutchDiff of 5
                                            ' is clamped to 3 and moves i by 30.
                                            Dim i As Integer = glTiming.ForcedTO
                                            Dim No As Integer = .ClutchDiff
                                            If .TimeOuts(.Poss) > 0 Then
                                                IRN("Off Forced TO")
                                                If No > 3 Then No = 3
                                                If No < -3 Then No = -3
                                                If .ClutchTeam = .Poss Then
                                                    i += No * 10
                                                Else
                                                    i -= No * 10
                                                End If
                                                If fRand(i, 1) = 1 Then
                                                    .FullPlay = False
                                                    ' Because And binds tighter than Or, this reads as
                                                    ' ShowComm or (GameFilm and not Preview).
                                                    If .ShowComm = True Or glSeasonOpt.GameFilm = True And glGlobal.Preview = False Then
                                                        ShowDD()
                                                        If .Teams(.Poss).NickAll = True Then
                                                            ShowComm("Other\Timeout", "ForcedTON", "", False, False)
                                                        Else
                                                            ShowComm("Other\Timeout", "ForcedTO", "", False, False)
                                                        End If
                                                    End If
                                                    If .AutoPlay = False Then
                                                        If glUserOpt.SoundComm = True Then
                                                            ' The commercial is queued unless an RTS run is in
                                                            ' progress for a different game.
                                                            If glRTS.InProgress = False Or glGlobal.RTSGame = glRTS.ThisGame Then
                                                                .NeedCommercial = True
                                                            Else
                                                                'do nothing
                                                            End If
                                                        End If
                                                    End If
                                                    ' The entry SetPBP_Snap created for this snap is
                                                    ' discarded. The timeout goes on the entry that is
                                                    ' now last, coded as team + 1 (1 or 2), and PBPNo
                                                    ' steps back to match.
                                                    .TimeOuts(.Poss) = .TimeOuts(.Poss) - 1
                                                    glGA(glGlobal.RTSGame).GAPBP.RemoveAt(.PBPNo)
                                                    glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Timeout = .Poss + 1
                                                    .PBPNo -= 1
                                                    .LastTime = 0
                                                    bRes = True
                                                    .ForcedTO = True
                                                End If
                                            End If
                                            If .TimeOuts(1 - .Poss) > 0 And bRes = False Then
                                                IRN("Def Forced TO")
                                                ' The defensive roll uses glTiming.ForcedTODef with
                                                ' a step of 20 per clutch point, added when the
                                                ' defense is the ClutchTeam.
                                                i = glTiming.ForcedTODef
                                                No = .ClutchDiff
                                                If No > 3 Then No = 3
                                                If No < -3 Then No = -3
                                                If .ClutchTeam = 1 - .Poss Then
                                                    i += No * 20
                                                Else
                                                    i -= No * 20
                                                End If
                                                If fRand(i, 1) = 1 Then
                                                    .FullPlay = False
                                                    If .ShowComm = True Or glSeasonOpt.GameFilm = True Then
                                                        ShowDD()
                                                        If .Teams(1 - .Poss).NickAll = True Then
                                                            ShowComm("Other\Timeout", "ForcedTODefN", "", False, False)
                                                        Else
                                                            ShowComm("Other\Timeout", "ForcedTODef", "", False, False)
                                                        End If
                                                    End If
                                                    If .AutoPlay = False Then
                                                        If glUserOpt.SoundComm = True Then .NeedCommercial = True
                                                    End If
                                                    ' The same bookkeeping as the offensive timeout; the
                                                    ' stored code is the defending team + 1.
                                                    .TimeOuts(1 - .Poss) -= 1
                                                    glGA(glGlobal.RTSGame).GAPBP.RemoveAt(.PBPNo)
                                                    glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Timeout = 1 - .Poss + 1
                                                    .PBPNo -= 1
                                                    .LastTime = 0
                                                    .ForcedTO = True
                                                    bRes = True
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
    End With
    Return bRes
End Function
''' <summary>
''' Rolls for a fumbled snap on the same scrimmage play codes as GetForcedTO, with no clock limit,
''' and returns True when one happens. Option plays where fOptionPitch is true use the option
''' variant.
''' </summary>
Public Function GetFumbledSnap() As Boolean
    Dim bRes As Boolean = False
    With glGame(glGlobal.RTSGame)
        'Check for fumbled snap
        If .Play.ThisPlay <> 6 Then
            If .Play.ThisPlay <> 13 Then
                If .Play.ThisPlay <> 5 Then
                    If .Play.ThisPlay <> 7 Then
                        If .Play.ThisPlay <> 15 Then
                            If .Play.ThisPlay <> 12 Then
                                If .Play.ThisPlay <> 8 Then
                                    IRN("Fumble Snap")
                                    ' The fumble is taken when fRand(glOptions.FumbledSnap, 1)
                                    ' returns 1.
                                    If fRand(glOptions.FumbledSnap, 1) = 1 Then
                                        IRN("Yes - Fumble Snap")
                                        'Fumbled snap!
                                        If .OptionPlay > 0 Then
                                            If fOptionPitch() = True Then
                                                OptionFumbledSnap()
                                            Else
                                                FumbledSnap()
                                            End If
                                        Else
                                            FumbledSnap()
                                        End If
                                        bRes = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End With
    Return bRes
End Function
''' <summary>
''' Prepares the ball for a period's first play: a kickoff by default. College overtime places the
''' ball for a series instead, and at the first overtime (or the start of the game) the toss may
''' need to be shown. When no toss is needed, FinaliseToss applies the placement.
''' </summary>
Public Sub ClearQuarter()
    'stuff before ANY kickoff
    With glGame(glGlobal.RTSGame)
        'Return the ball!
        .Play.ThisPlay = 6 'Kickoff
        .KoType = 0
        .ClockWatch(0) = False
        .ClockWatch(1) = False
        .FreeKick = False
        ' The kickoff spot is 45 minus 5 yards per KOYL step; for example, a KOYL of 2 gives 35.
        .YardLine = 45 - glSeasonRules.KOYL * 5
        .Play.Player = 1
        .Down = 1
        .ToGo = 10
        If glUserOpt.College = True Then
            If glGA(glGlobal.RTSGame).Quarter > 4 Then
                ' With no overtime series counted yet, the play code is cleared and a toss is
                ' requested when it will be seen (commentary on, or AutoPlay modes 7 or 99).
                If .OTPoss(0) + .OTPoss(1) = 0 Then
                    .Play.ThisPlay = 0
                    If .ShowComm = True Or (.AutoPlay = True And (.APNo = 7 Or .APNo = 99)) Then
                        If .OTPoss(.Poss) > 0 Then 'we decided to do a toss in SetOTPoss , Misc_RTS_Fake
                        End If
                        .NeedToss = True
                    End If
                End If
                If glGA(glGlobal.RTSGame).OT = True And glUserOpt.College = True Then
                    ' The series starts at 75, shifted by KickMod in favour of the team that had
                    ' the last play-by-play entry and against the other, and never beyond 87. For
                    ' example, KickMod 15 for the same team gives 90, which is capped to 87.
                    If .Poss = glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Team Then
                        .YardLine = 75 + .KickMod
                    Else
                        .YardLine = 75 - .KickMod
                    End If
                    If .YardLine > 87 Then .YardLine = 87
                    ' Any enabled rule whose series count is exceeded switches to the
                    ' extra-point-only series: OTC2019 above 5, OTC2021 above 2, ForceOT above 1.
                    ' Later checks can set bOT2 but never clear it.
                    Dim bOT2 As Boolean = False
                    If glSeasonRules.OTC2019 = True Then
                        If .OTPoss(.Poss) > 5 Then bOT2 = True
                    End If
                    If glSeasonRules.OTC2021 = True Then
                        If .OTPoss(.Poss) > 2 Then bOT2 = True
                    End If
                    If glUserOpt.ForceOT = True Then
                        If .OTPoss(.Poss) > 1 Then bOT2 = True
                    End If
                    If bOT2 = True Then
                        If .Poss = glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Team Then
                            ' The extra-point-only series starts at 97 with the same KickMod
                            ' shift, capped at 98, and sets NeedXP.
                            .YardLine = 97 + .KickMod
                        Else
                            .YardLine = 97 - .KickMod
                        End If
                        If .YardLine > 98 Then .YardLine = 98
                        .Play.NeedXP = True
                    End If
                    glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).DriveBegan = .YardLine
                    If .ShowComm = True Then glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).Team = .Poss
                    .KickMod = 0
                    ' College overtime series carry no timeouts, and play resumes at first and 10.
                    .TimeOuts(0) = 0
                    .TimeOuts(1) = 0
                    .Play.ThisPlay = 0
                    .Down = 1
                    .ToGo = 10
                    With glGame(glGlobal.RTSGame)
                        ' The current play-by-play entry is rewritten with the new spot. The
                        ' distance is capped at the goal: YardLine 97 with ToGo 10 stores 3.
                        If .ToGo + .YardLine >= 100 Then
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ToGo = 100 - .YardLine
                        Else
                            glGA(glGlobal.RTSGame).GAPBP(.PBPNo).ToGo = .ToGo
                        End If
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Down = .Down
                        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).YardLine = .YardLine
                    End With
                End If
            End If
        Else
            ' Outside college rules, only quarter 5 asks for a toss, and only when it will be
            ' seen.
            If glGA(glGlobal.RTSGame).Quarter = 5 Then
                If .ShowComm = True Or (.AutoPlay = True And (.APNo = 7 Or .APNo = 99)) Then
                    .NeedToss = True
                End If
            End If
        End If
        ' Quarter 5 outside the playoffs gives 2 timeouts each; all other periods give 3.
        If glGA(glGlobal.RTSGame).Quarter = 5 And glSeasonOpt.Playoff = False Then
            .TimeOuts(0) = 2
            .TimeOuts(1) = 2
        Else
            .TimeOuts(0) = 3 'We do a timeout adjuster in Timing for End of Half
            .TimeOuts(1) = 3
        End If
        'Get rid of time outs in OT
        If glUserOpt.College = True Then
            If glGA(glGlobal.RTSGame).OT = True Then
                .TimeOuts(0) = 0
                .TimeOuts(1) = 0
            End If
        End If
        'Give away the toss
        If .ActualQuarters = 3 Or .ActualQuarters = 7 And glUserOpt.College = False Then 'if in RTS, we don;t want to show the toss
            If .Viewing = False And (.ShowComm = True Or (.AutoPlay = True And (.APNo = 3 Or .APNo = 99))) Then
                .NeedToss = True
            Else
                ' Without a visible toss, the team that did not kick off receives. Field direction
                ' follows the wind: for WindD 1 to 4, Toss 0 puts team 0 on the left; for other
                ' directions, Toss 1 does.
                .Poss = 1 - .KickOff
                Select Case fGetGameWeather(0).WindD
                    Case 1 To 4
                        If glGA(glGlobal.RTSGame).Toss = 0 Then
                            .Left(0) = True
                            .Left(1) = False
                        Else
                            .Left(1) = True
                            .Left(0) = False
                        End If
                    Case Else
                        If glGA(glGlobal.RTSGame).Toss = 1 Then
                            .Left(0) = True
                            .Left(1) = False
                        Else
                            .Left(1) = True
                            .Left(0) = False
                        End If
                End Select
            End If
        End If
        ' When a toss will be shown, the spot is reset here and the college overtime placement is
        ' done without counting the first series. In this branch the start is 75 for either team,
        ' while the extra-point-only series still uses KickMod.
        If .NeedToss = False Then
            'Continue with post-toss cleanup stuff
            FinaliseToss()
        Else
            .YardLine = 45 - glSeasonRules.KOYL * 5
            If glGA(glGlobal.RTSGame).OT = True And glUserOpt.College = True Then
                If .Poss = glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Team Then
                    .YardLine = 75
                Else
                    .YardLine = 75
                End If
                If .YardLine > 87 Then .YardLine = 87
                Dim bOT2 As Boolean = False
                If glSeasonRules.OTC2019 = True Then
                    If .OTPoss(.Poss) > 5 Then bOT2 = True
                End If
                If glSeasonRules.OTC2021 = True Then
                    If .OTPoss(.Poss) > 2 Then bOT2 = True
                End If
                If glUserOpt.ForceOT = True Then
                    If .OTPoss(.Poss) > 1 Then bOT2 = True
                End If
                If bOT2 = True Then
                    If .Poss = glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Team Then
                        .YardLine = 97 + .KickMod
                    Else
                        .YardLine = 97 - .KickMod
                    End If
                    If .YardLine > 98 Then .YardLine = 98
                    .Play.NeedXP = True
                End If
                glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).DriveBegan = .YardLine
                If .ShowComm = True Then glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).Team = .Poss
                .KickMod = 0
                .TimeOuts(0) = 0
                .TimeOuts(1) = 0
                .Play.ThisPlay = 0
                .Down = 1
                .ToGo = 10
            End If
            .KickMod = 0
        End If
        ' Cleared so FallThrough does not call ClearQuarter again until another period starts.
        .NewQTR = False
    End With
End Sub
''' <summary>
''' Applies the post-toss setup: the kickoff spot, or for college overtime the same placement rules
''' as ClearQuarter. The first college overtime series is counted here, once the toss has given
''' the ball; SetOTPoss counts the later ones.
''' </summary>
Public Sub FinaliseToss()
    ' Reaches the same placement as ClearQuarter's college overtime branch, but counts the first
    ' series first.
    With glGame(glGlobal.RTSGame)
        .YardLine = 45 - glSeasonRules.KOYL * 5
        If glGA(glGlobal.RTSGame).OT = True And glUserOpt.College = True Then
            ' The first series is counted as 1 before the bOT2 tests. With ForceOT, a count of 1
            ' does not exceed 1, so the first series is never extra-point-only.
            If .OTPoss(0) + .OTPoss(1) = 0 Then .OTPoss(.Poss) = 1
            If .Poss = glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Team Then
                .YardLine = 75 + .KickMod
            Else
                .YardLine = 75 - .KickMod
            End If
            If .YardLine > 87 Then .YardLine = 87
            Dim bOT2 As Boolean = False
            If glSeasonRules.OTC2019 = True Then
                If .OTPoss(.Poss) > 5 Then bOT2 = True
            End If
            If glSeasonRules.OTC2021 = True Then
                If .OTPoss(.Poss) > 2 Then bOT2 = True
            End If
            If glUserOpt.ForceOT = True Then
                If .OTPoss(.Poss) > 1 Then bOT2 = True
            End If
            If bOT2 = True Then
                If .Poss = glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Team Then
                    .YardLine = 97 + .KickMod
                Else
                    .YardLine = 97 - .KickMod
                End If
                If .YardLine > 98 Then .YardLine = 98
                .Play.NeedXP = True
            End If
            glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).DriveBegan = .YardLine
            If .ShowComm = True Then glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).Team = .Poss
            .KickMod = 0
            .TimeOuts(0) = 0
            .TimeOuts(1) = 0
            .Play.ThisPlay = 0
            .Down = 1
            .ToGo = 10
        End If
        .KickMod = 0
        .NewQTR = False
    End With
End Sub
''' <summary>
''' Resolves a fumbled snap. It shows the defense and commentary, marks the play-by-play entry, and
''' makes the quarterback both the player and the fumbler with PlayType 10. It then hands off to
''' FumbleIt and finishes the play.
''' </summary>
Public Sub FumbledSnap()
    With glGame(glGlobal.RTSGame)
        Comm_Game.ShowDD()
        Engine_Defense.GetDefense()
        CommDefense()
        'Show it!
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbledSnap = True
        ShowComm("UP\Snap", "FumbleSnap", "", False, False)
        .Play.ReturnYds = 0
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.QB(.Poss)).UID
        .Play.NoShowFumble = True
        .Play.PlayType = 10
        .Play.Player = .QB(.Poss)
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
        Engine_Fumble.FumbleIt(False, False, True, False, False, False, False)
        ' If the fumble changed possession, the drive is closed with result 5. Yards gained are
        ' measured from the drive's start to the snap spot: a drive begun at 25 and snapped at 40
        ' gains 15. EndDrive is set to -1.
        If .Poss <> .Play.OriginalPoss Then
            With glGA(glGlobal.RTSGame)
                Dim i As Integer = .GADrive.Count - 1
                .GADrive(i).YardsGained = glGame(glGlobal.RTSGame).Play.OriginalYardLine - .GADrive(i).DriveBegan
                .GADrive(i).Result = 5
            End With
            With glGame(glGlobal.RTSGame)
                .EndDrive = -1
            End With
        End If
        FinishPlay(False)
    End With
End Sub
''' <summary>
''' Same flow as FumbledSnap, with only the commentary key differing ("OptionFumbleSnap").
''' </summary>
Public Sub OptionFumbledSnap()
    With glGame(glGlobal.RTSGame)
        Comm_Game.ShowDD()
        Engine_Defense.GetDefense()
        CommDefense()
        'Show it!
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumbledSnap = True
        ShowComm("UP\Snap", "OptionFumbleSnap", "", False, False)
        .Play.ReturnYds = 0
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).FumblePlayer = .Players(.Poss).Players(.QB(.Poss)).UID
        .Play.NoShowFumble = True
        .Play.PlayType = 10
        .Play.Player = .QB(.Poss)
        glGA(glGlobal.RTSGame).GAPBP(.PBPNo).QB = .Players(.Poss).Players(.QB(.Poss)).UID
        Engine_Fumble.FumbleIt(False, False, True, False, False, False, False)
        If .Poss <> .Play.OriginalPoss Then
            With glGA(glGlobal.RTSGame)
                Dim i As Integer = .GADrive.Count - 1
                .GADrive(i).YardsGained = glGame(glGlobal.RTSGame).Play.OriginalYardLine - .GADrive(i).DriveBegan
                .GADrive(i).Result = 5
            End With
            With glGame(glGlobal.RTSGame)
                .EndDrive = -1
            End With
        End If
        FinishPlay(False)
    End With
End Sub
''' <summary>
''' Appends flags to the rolling defensive history strings of the defending team (1 - Poss) from the
''' chosen defense and the snap's down and original distance. Each update drops the oldest
''' character, appends "0", then overwrites the new last place. The overwritten position is the
''' appended character once the string is at full length.
''' </summary>
Public Sub AddDef()
    With glGame(glGlobal.RTSGame)
        ' Last10Blitz keeps ten flags. For example, "0000000000" with defense 9 becomes
        ' "0000000001".
        .Teams(1 - .Poss).Last10Blitz = Right(.Teams(1 - .Poss).Last10Blitz, 9) & "0"
        Select Case .Defense.DDefense
            Case 8, 9, 10
                Mid(.Teams(1 - .Poss).Last10Blitz, 10, 1) = "1"
            Case Else
                Mid(.Teams(1 - .Poss).Last10Blitz, 10, 1) = "0"
        End Select
        If .Down = 1 Then
            ' Last4D1RunDef also keeps ten characters, despite its name; defenses 2, 12, 13 and 14
            ' count here.
            .Teams(1 - .Poss).Last4D1RunDef = Right(.Teams(1 - .Poss).Last4D1RunDef, 9) & "0"
            If .Defense.DDefense = 2 Or .Defense.DDefense = 12 Or .Defense.DDefense = 13 Or .Defense.DDefense = 14 Then
                Mid(.Teams(1 - .Poss).Last4D1RunDef, 10, 1) = "1"
            Else
                Mid(.Teams(1 - .Poss).Last4D1RunDef, 10, 1) = "0"
            End If
            ' Last4APRK keeps four characters and sets its new flag only when one of these
            ' defenses also has a run key; otherwise the appended "0" stays.
            If .Play.OriginalToGo < 15 Then
                .Teams(1 - .Poss).Last4APRK = Right(.Teams(1 - .Poss).Last4APRK, 3) & "0"
                If (.Defense.DDefense = 2 Or .Defense.DDefense = 3 Or .Defense.DDefense = 12 Or .Defense.DDefense = 13 Or .Defense.DDefense = 14) And .Defense.RunKey > 0 Then Mid(.Teams(1 - .Poss).Last4APRK, 4, 1) = "1"
            End If
        End If
        If .Down = 2 And .Play.OriginalToGo < 7 Then
            .Teams(1 - .Poss).Last4D2RunDef = Right(.Teams(1 - .Poss).Last4D2RunDef, 9) & "0"
            If .Defense.DDefense = 2 Or .Defense.DDefense = 12 Or .Defense.DDefense = 13 Or .Defense.DDefense = 14 Then
                Mid(.Teams(1 - .Poss).Last4D2RunDef, 10, 1) = "1"
            Else
                Mid(.Teams(1 - .Poss).Last4D2RunDef, 10, 1) = "0"
            End If
        End If
        If .Down > 2 And .Play.OriginalToGo = 1 Then
            ' Last231Pass keeps two characters: the previous flag and the new one.
            .Teams(1 - .Poss).Last231Pass = Right(.Teams(1 - .Poss).Last231Pass, 1) & "0"
            If .PlayAction = True And (.Play.ThisPlay = 3 Or .Play.ThisPlay = 4) Then
                Mid(.Teams(1 - .Poss).Last231Pass, 2, 1) = "1"
            Else
                Mid(.Teams(1 - .Poss).Last231Pass, 2, 1) = "0"
            End If
        End If
        If .Down = 1 Then
            ' Unlike the others, Last5Draw is kept for the offense (Poss), on first down only, and
            ' flags defenses 4, 6, 7, 15 and 16.
            .Teams(.Poss).Last5Draw = Right(.Teams(.Poss).Last5Draw, 4) & "0"
            Select Case .Defense.DDefense
                Case 4, 6, 7, 15, 16
                    Mid(.Teams(.Poss).Last5Draw, 5, 1) = "1"
                Case Else
                    Mid(.Teams(.Poss).Last5Draw, 5, 1) = "0"
            End Select
        End If
        If .Down = 3 And .Play.OriginalToGo < 4 Then
            .Teams(1 - .Poss).Last4D3RunDef = Right(.Teams(1 - .Poss).Last4D3RunDef, 9) & "0"
            If .Defense.DDefense = 2 Or .Defense.DDefense = 13 Or .Defense.DDefense = 14 Then
                Mid(.Teams(1 - .Poss).Last4D3RunDef, 10, 1) = "1"
            Else
                Mid(.Teams(1 - .Poss).Last4D3RunDef, 10, 1) = "0"
            End If
        End If
        ' On first and second down, APFreq rises by 1.5 for defenses 1, 2 and 14 and by 1 for
        ' defense 3. It stays the same for 13 and falls by 1 for all others.
        If .Down < 3 Then
            Select Case .Defense.DDefense
                Case 1, 2, 14
                    .Teams(1 - .Poss).APFreq += 1.5
                Case 3
                    .Teams(1 - .Poss).APFreq += 1
                Case 13
                Case Else
                    .Teams(1 - .Poss).APFreq -= 1
            End Select
        End If
        ' Last3Blitz uses the current ToGo rather than OriginalToGo; AddDef runs before the play,
        ' so the two still match.
        If .Down > 2 And .ToGo > 7 Then
            .Teams(1 - .Poss).Last3Blitz = Right(.Teams(1 - .Poss).Last3Blitz, 2) & "0"
            Select Case .Defense.DDefense
                Case 7, 8, 9, 10
                    Mid(.Teams(1 - .Poss).Last3Blitz, 3, 1) = "1"
                Case Else
                    Mid(.Teams(1 - .Poss).Last3Blitz, 3, 1) = "0"
            End Select
        End If
    End With
End Sub
''' <summary>
''' Sets up the next snap after a play has finished. It checks the period end, then appends the
''' play-by-play entry for the coming snap, then hands off to FallThrough. RTS processing runs first
''' for user games.
''' </summary>
Public Sub SetForNextPlay()
    Dim bSetPBP As Boolean = False
    CheckEndOfPeriod()
    SetPBP_Snap()
    With glGame(glGlobal.RTSGame)
        ' A "Table" button is added to the dice panel when this play used a table and a user is
        ' playing.
        If .Table > 0 And .AutoPlay = False Then glSeasonW.stk_dice.Children.Add(AddButton("Table", "", 5, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, True, False, 1, ""))
        If .AllOver = False Then
            If glGame(glGlobal.RTSGame).AutoPlay = False Then
                SnapRTS()
                bSetPBP = True
            End If
            ' Before a kickoff, the change-of-possession flag is cleared and the original
            ' possessor is reset to the current one.
            If .Play.ThisPlay = 6 Then
                .Play.COP = False
                .Play.OriginalPoss = .Poss
            End If
            FallThrough(bSetPBP)
            If .ShowComm = True Then
                If glUserOpt.BlockSave = False Then File_Load_Save.SaveGame(glGA(glGlobal.RTSGame).id, glGlobal.RTSGame)
            End If
        End If
    End With
End Sub
''' <summary>
''' Records the offensive call in the offense's rolling histories. It uses mOldPlay, mOldPlayNumber
''' and OldPoss, so the snap-time call is credited even if the play routine changed them.
''' OffNew(iDef) and OffNew(0) both get the same flag.
''' </summary>
Public Sub AddOFFNew()
    Dim iDef As Integer = fWhichDef()
    With glGame(glGlobal.RTSGame)
        Select Case mOldPlay
            Case 1, 2, 9, 11
                ' Play code 1 also logs inside/outside: "2" for play number 2, otherwise "1".
                If mOldPlay = 1 Then
                    If mOldPlayNumber = 2 Then
                        .Teams(.OldPoss).Last5RunInside = Right(.Teams(.OldPoss).Last5RunInside, 4) & "2"
                    Else
                        .Teams(.OldPoss).Last5RunInside = Right(.Teams(.OldPoss).Last5RunInside, 4) & "1"
                    End If
                End If
                ' Runs append "0" and then overwrite it with "1". Passes overwrite it with a grade
                ' from the play number: 4 gives 2, 5 to 7 give 3, 8 gives 4, and 9 to 10 give 5.
                ' Any other pass number leaves "0".
                .Teams(.OldPoss).OffNew(iDef) = Right(.Teams(.OldPoss).OffNew(iDef), 4) & "0"
                .Teams(.OldPoss).OffNew(0) = Right(.Teams(.OldPoss).OffNew(0), 4) & "0"
                Mid(.Teams(.OldPoss).OffNew(iDef), 5, 1) = "1"
                Mid(.Teams(.OldPoss).OffNew(0), 5, 1) = "1"
                .Teams(.OldPoss).Last5Run = Right(.Teams(.OldPoss).Last5Run, 4) & "1"
                ' These down-and-distance histories read Down and ToGo as they stand after the
                ' play routine has run.
                If .Down = 1 And .ToGo < 11 Then .Teams(.OldPoss).Last5Run1 = Right(.Teams(.OldPoss).Last5Run1, 4) & "1"
                If .Down = 2 And .ToGo < 7 Then .Teams(.OldPoss).Last5Run2 = Right(.Teams(.OldPoss).Last5Run2, 4) & "1"
                If .Down = 2 And .ToGo > 6 And .ToGo < 11 Then .Teams(.OldPoss).Last5Run3 = Right(.Teams(.OldPoss).Last5Run3, 4) & "1"
            Case 3, 4
                .Teams(.OldPoss).OffNew(iDef) = Right(.Teams(.OldPoss).OffNew(iDef), 4) & "0"
                .Teams(.OldPoss).OffNew(0) = Right(.Teams(.OldPoss).OffNew(0), 4) & "0"
                .Teams(.OldPoss).Last5Run = Right(.Teams(.OldPoss).Last5Run, 4) & "0"
                If .Down = 1 And .ToGo < 11 Then .Teams(.OldPoss).Last5Run1 = Right(.Teams(.OldPoss).Last5Run1, 4) & "0"
                If .Down = 2 And .ToGo < 7 Then .Teams(.OldPoss).Last5Run2 = Right(.Teams(.OldPoss).Last5Run2, 4) & "0"
                If .Down = 2 And .ToGo > 6 And .ToGo < 11 Then .Teams(.OldPoss).Last5Run3 = Right(.Teams(.OldPoss).Last5Run3, 4) & "0"
                Select Case mOldPlayNumber
                    Case 4
                        Mid(.Teams(.OldPoss).OffNew(iDef), 5, 1) = "2"
                        Mid(.Teams(.OldPoss).OffNew(0), 5, 1) = "2"
                    Case 5, 6, 7
                        Mid(.Teams(.OldPoss).OffNew(iDef), 5, 1) = "3"
                        Mid(.Teams(.OldPoss).OffNew(0), 5, 1) = "3"
                    Case 8
                        Mid(.Teams(.OldPoss).OffNew(iDef), 5, 1) = "4"
                        Mid(.Teams(.OldPoss).OffNew(0), 5, 1) = "4"
                    Case 9, 10
                        Mid(.Teams(.OldPoss).OffNew(iDef), 5, 1) = "5"
                        Mid(.Teams(.OldPoss).OffNew(0), 5, 1) = "5"
                End Select
        End Select
        ' For play types 3 and 4, the target's Intended count is increased at the index of the
        ' pass length.
        If .Play.PlayType = 4 Or .Play.PlayType = 3 Then
            .Players(.OldPoss).Players(.Play.Player).Intended(.Play.PassLength) += 1
        End If
    End With
End Sub
''' <summary>
''' Returns the screen from the preview view to the commentary view and refreshes the dice and
''' scoreboard.
''' </summary>
Public Sub MakeSureNoPreview()
    With glSeasonW
        .g_Preview2.Visibility = Visibility.Collapsed
        .sv_comm.Visibility = Visibility.Visible
        Game_ToGame.SetDiceDisplay()
        Game_ToGame.DisplayScoreboard(False)
    End With
End Sub
''' <summary>
''' Prepares the next play's screen and calls. It runs ClearQuarter at a new period, shows the toss
''' if one is needed, gives the opening commentary once, and lets the AI choose any AI-controlled
''' calls.
''' </summary>
Public Sub FallThrough(Optional ByVal bRTS As Boolean = False)
    With glGame(glGlobal.RTSGame)
        ' With RTSClick on and RTS scores to show, it returns early and leaves PlayInProgress set.
        ' In that case nothing below runs here, including ClearQuarter.
        If bRTS = True And glGame(glGlobal.RTSGame).AutoPlay = False Then
            ShowRTSScores()
            If glRTS.RTSScores.Count > 0 Then
                If glUserOpt.RTSClick = True Then
                    Exit Sub
                End If
            End If
        End If
        If .NewQTR = True Then ClearQuarter()
        .PlayInProgress = False
        If .AutoPlay = False Then
            ' The stadium is not redrawn while the opening toss of quarter 1 is pending.
            If .NeedToss = True And glGA(glGlobal.RTSGame).Quarter = 1 Then
                'no update
            Else
                UpdateStadium()
            End If
        End If
        ' The toss screen is skipped only while viewing without StopViewing.
        If .NeedToss = True And Not (.Viewing = True And .StopViewing = False) Then
            Stadium_Toss.ShowToss()
        Else
            If .AutoPlay = False Then MakeSureNoPreview()
            ' The opening commentary fires once per offline game: before the first snap, with
            ' OpeningComm as the guard. The welcome text is added only at quarter 1 with a full
            ' quarter on the clock.
            If .Started = False And .AutoPlay = False Then
                If .OpeningComm = False Then
                    If glInternet.Connected = False Then
                        .ShowComm = True
                        .OpeningComm = True
                        ClearComm()
                        If glGA(glGlobal.RTSGame).Quarter = 1 And glGame(glGlobal.RTSGame).Seconds = GetQuarterLength(1) Then
                            If glSeasonOpt.Exhibition = True Then
                                ShowWelcomeEX()
                            ElseIf glSeasonOpt.Playoff = True Then
                                ShowWelcomePS()
                            Else
                                ShowWelcomeV4()
                            End If
                        End If
                        Comm_Fire.FireComm(False, False)
                    End If
                End If
            End If
            Animation_OffFormation.ClearDefFormation()
            ' An AI offense picks its play first, then an AI defense responds, and SetSDCB is
            ' applied to the result. A human offense only gets the team display.
            If .Teams(.Poss).AIOff = True Then
                AIOffense(0)
                If .Teams(1 - .Poss).AIDef = True Then Engine_Defense.AIDefense()
                Engine_Pass_Switch.SetSDCB()
                If .AutoPlay = False Then
                    Dim bShowFirst As Boolean = False
                    ' For codes 7, 15, 18, 8 and 6, and for 5, 13 and 17 unless it is a pooch
                    ' punt, the offense's team display is shown first, as it is when the AI chose
                    ' the defense. Otherwise the user gets the defense selection screen.
                    Select Case .Play.ThisPlay
                        Case 7, 15, 18 'field goal fake
                            bShowFirst = True
                        Case 5, 13, 17 'safety kick
                            If .PoochPunt = False Then bShowFirst = True
                        Case 8
                            bShowFirst = True
                        Case 6
                            bShowFirst = True
                    End Select
                    If .Teams(1 - .Poss).AIDef = True Or bShowFirst = True Then
                        Stadium_ShowTeam.ShowTeam(.Poss, True, True)
                        Animation_OffFormation.ShowDefFormation()
                    Else
                        Stadium_Defense.ShowDefense()
                        Animation_OffFormation.ShowDefFormation()
                    End If
                Else
                    'do nothing
                End If
            Else
                Stadium_ShowTeam.ShowTeam(.Poss, False, False)
            End If
            Animation_OffFormation.ShowOffFormation()
        End If
        ' The stadium summary appears only for a finished game that a user is playing.
        If glGame(glGlobal.RTSGame).AllOver = True And glGame(glGlobal.RTSGame).AutoPlay = False Then ShowStadiumSummary()
    End With
End Sub

End Module
