''' <summary>
''' Applies the outcome of each finished play to the current game, reached through glGame and glGA
''' at index glGlobal.RTSGame. UpdateDown advances down and distance and tallies conversion stats.
''' AddScore routes a scoring play to AddTD, AddFG, AddSafety, AddXP or AddDefXP; each of these adds
''' points to the quarter and game rows of Pts, closes the latest GADrive entry, and sets or clears
''' the go-ahead MVP fields from the new margin. Each then replaces .Play and sets up the next snap.
''' UpdateFinalPC and SetInitialPCV5 count offensive and defensive calls by down-and-distance
''' bucket. All of them read the latest GAPBP and GADrive entries, so those must already hold the
''' current play and drive.
''' </summary>
Module Archive_Scoring
#Region "Updates"
    ''' <summary>
    ''' Moves the down marker after a non-scoring play and records third-down, fourth-down and
    ''' first-down stats. bKickOff forces a fresh first and ten, as a change of possession does.
    ''' Scoring plays and tries return early, so the scoring routines set up their own downs.
    ''' </summary>
    Public Sub UpdateDown(Optional ByVal bKickOff As Boolean = False)

        ' Set when ToGo was already zero or less before this play's yards are subtracted. That
        ' case is counted under gaTurnover rather than as a run or pass first down.
        Dim lFirstDown As Boolean

        With glGame(glGlobal.RTSGame)
            ' A new series starts when the ball changed hands during the play, when COP is set, or
            ' when the caller passes bKickOff. While a try is pending, the down is left as the
            ' scoring routine set it.
            If (.Poss <> .Play.OriginalPoss) Or (.Play.COP = True) Or bKickOff = True Then
                If .Play.NeedXP = False Then
                    .Down = 1
                    .ToGo = 10
                    ' A spiked play opens the new series at second down instead of first.
                    If .Play.Spiked = True Then .Down = 2
                End If
            Else
                ' A pending try is marked as down 5 with two to go, and the exit below leaves it
                ' there.
                If .Play.NeedXP = True Then
                    .Down = 5
                    .ToGo = 2
                End If
                ' Touchdowns, safeties, tries and field goals leave here before the down is
                ' incremented. AddTD therefore sees the down the play was run on (3 or 4), where
                ' this method sees 4 or 5.
                If .Play.TD = True Or .Play.NeedXP = True Or .Play.SAF = True Or .Play.ThisPlay = PlaysEnum.pFG Then Exit Sub
                ' Because the increment comes first, .Down now names the next down: 4 below means
                ' a third-down play was just run, and 5 means a fourth-down play.
                .Down += 1
                If .ToGo <= 0 Then lFirstDown = True

                ' Net gain is the return yards plus the latest play-by-play entry's fumble yards
                ' plus lateral yards. Example: third and 4 becomes Down 4, and a 6-yard gain
                ' leaves ToGo at -2, which is a first down.
                .ToGo = .ToGo - .Play.ReturnYds - glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).FumbleYds - .Play.LateralYds


                ' Calls for a measurement when the ball ends at 0 or 1 to go and YardAdded is set.
                If (.ToGo = 1 Or .ToGo = 0) And .Play.YardAdded = True Then ShowComm("Other\Measure", "Measurement", "", False, False)

                If .ToGo <= 0 Then ' firstdown
                    ' Down 4 here is a converted third down, so both the attempt and the
                    ' conversion are counted. The reset to down 1 below keeps the later down-4
                    ' check from counting this third down a second time.
                    If .Down = 4 Then
                        glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaThirdDown, .Poss) += 1
                        glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaThirdDownConv, .Poss) += 1
                    End If
                    ' A converted fourth down also feeds glTestPuntSuccess, indexed by the
                    ' starting yard line and by the distance capped at 20. For example, fourth and
                    ' 25 from the 40 is counted in column 20.
                    If .Down = 5 And .ToGo <> -100 Then
                        glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaFourthDown, .Poss) += 1
                        glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaFourthDownMade, .Poss) += 1

                        If .Play.OriginalToGo > 20 Then
                            glTestPuntSuccess(.Play.OriginalYardLine, 20) += 1
                        Else
                            glTestPuntSuccess(.Play.OriginalYardLine, .Play.OriginalToGo) += 1
                        End If
                    End If

                    ' FirstDownNo stores a negative running count so the play-by-play can tell the
                    ' kinds apart. It is -100 minus the gaTurnover tally here; otherwise it is
                    ' minus the team's good-run or good-pass tally, so a team's third running
                    ' first down stores -3.
                    If lFirstDown = True Then
                        glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaTurnover, .Poss) += 1
                        glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).FirstDownNo = -100 - glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaTurnover, .Poss)
                    Else
                        ' Artificial plays record no run or pass tally and leave FirstDownNo
                        ' unchanged, though the first down itself is still counted below.
                        Select Case .Play.PlayType
                            Case PlayTypeEnum.pArtificial
                            ' Run, draw and trick plays count as running first downs; every other
                            ' play type goes to the passing tally.
                            Case PlayTypeEnum.pRun, PlayTypeEnum.pDraw, PlayTypeEnum.pTrick
                                glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaGoodRun, .Poss) += 1
                                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).FirstDownNo = 0 - glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaGoodRun, .Poss)
                            Case Else
                                glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaGoodPass, .Poss) += 1
                                glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).FirstDownNo = 0 - glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaGoodPass, .Poss)
                        End Select
                    End If

                    glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaFirstDowns, .Poss) += 1

                    .Down = 1
                    .ToGo = 10
                    ' Marks the latest play-by-play entry as a first down; the penalty block
                    ' further down reads this flag.
                    glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).FirstDown = True

                    ' With more than ten yards left to the goal line, the plain first-down call
                    ' plays; otherwise CommDown is used. Example: YardLine 92 leaves 8, which is
                    ' not above 10, so CommDown plays.
                    If 100 - .YardLine > .ToGo Then
                        If .Play.ClutchOff = True Then ShowComm("Clutch\Clutch", "Off", "", False, False) '  different than other pc, I will be off the wrong way here, but that simulates the kind of situation I want.
                        CommDown1st()
                    Else
                        If .Play.ClutchOff = True Then ShowComm("Clutch\Clutch", "Off", "", False, False)
                        CommDown()
                    End If
                Else

                    ' Penalty 16 with a flag down skips the short-of-the-marker call and the down
                    ' display here. Its yardage is applied to ToGo later in this method, which
                    ' then shows the display itself.
                    If (.Play.PenNo = 16 And .Play.FlagDown = True) = False Then
                        If (.Play.YardAdded = True And .ToGo = 1) Then ShowComm("Other\Measure", "Short", "", False, False)
                        ' No down-and-distance display is shown when the clock reads zero in
                        ' quarter 2, 4 or 5, or after a fourth-down play (down 5).
                        If ((glGA(glGlobal.RTSGame).Quarter = 2 Or glGA(glGlobal.RTSGame).Quarter = 4 Or glGA(glGlobal.RTSGame).Quarter = 5) And .Seconds = 0) = False Then
                            If .Down <> 5 Then
                                ShowDDEnd()
                            End If
                        End If
                    End If
                End If

                ' A third down that fell short is counted as an attempt only. The converted case
                ' was already counted with down 4, before the reset to down 1.
                If .Down = 4 Then
                    If .Play.ClutchDef = True Then ShowComm("Clutch\Clutch", "Def", "", False, False)
                    glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaThirdDown, .Poss) += 1
                End If
                ' Down 5 outside a try means the fourth-down play failed. The drive closes as
                ' dDowns, with yards measured from where it began, and possession changes before
                ' the commentary plays.
                If .Down = 5 And .Play.NeedXP = False Then
                    glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaFourthDown, .Poss) += 1
                    glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).YardsGained = .YardLine - glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).DriveBegan
                    glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).Result = DriveEnum.dDowns
                    ChangePossession(True, True)
                    ShowComm("Other\Down", "Downs", "", False, False)
                End If

                ' Checked after any ChangePossession above, so the penalty yardage is applied only
                ' while the same side keeps the ball and the latest entry records no first down.
                If .Down <> 5 And .Play.NeedXP = False And .Poss = .OldPoss Then
                    If .Play.PenNo = 16 And .Play.FlagDown = True Then
                        If glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).FirstDown = False Then
                            ' ToGo shrinks by the penalty length on top of the play's gain before
                            ' the down display is shown.
                            .ToGo = .ToGo - .Play.PenLength
                            If .Down <> 5 Then ShowDDEnd()
                        End If
                    End If
                End If

                ' Plays its commentary line whenever IntoEZ is set, whatever the outcome above.
                If .Play.IntoEZ = True Then ShowComm("Incomplete\Inc-EzThrow", "EzThrow", "", False, False)

            End If
        End With
    End Sub

    ''' <summary>
    ''' Dispatches a scoring play to the matching routine and raises presentation flags. Each
    ''' routine replaces .Play with a new c_Play, so later blocks test the fresh play's fields.
    ''' Because the try block comes first, the try that AddTD sets up is not handled in this same
    ''' call.
    ''' </summary>
    Public Sub AddScore()
        With glGame(glGlobal.RTSGame)
            If .Play.NeedXP = True Then '  This includes Def kick return for TD and def 2pt - no broken plays added

                ' KickedXP records that a try was resolved. For pXP2, a good try goes to AddXP as
                ' 1 point and a miss as 0. For any other try play, a good one is 2 points and a
                ' miss is -1, which AddXP adds nothing for.
                .KickedXP = True
                If .Play.ThisPlay = PlaysEnum.pXP2 Then
                    If .Play.Good = True Then
                        ' A positive Pt2Def sends a good try to the defensive scoring path instead
                        ' of AddXP.
                        If .Play.Pt2Def > 0 Then
                            UpdateXPStatsDef()
                            AddDefXP()
                        Else
                            AddXP(1)
                        End If
                    Else
                        AddXP(0)
                    End If
                Else
                    If .Play.Good = True Then
                        If .Play.Pt2Def > 0 Then
                            UpdateXPStatsDef()
                            AddDefXP()
                        Else
                            AddXP(2)
                        End If
                    Else
                        AddXP(-1)
                    End If
                End If


                ' A commercial is requested only when the game is not on auto-play and the
                ' SoundCommFull option is on. It also requires that either no RTS run is in
                ' progress or this game is glRTS.ThisGame. The same test recurs for the fight song
                ' and for the other scores below.
                If .AutoPlay = False Then
                    If glUserOpt.SoundCommFull = True Then
                        If (glRTS.InProgress = False) Or (glGlobal.RTSGame = glRTS.ThisGame) Then .NeedCommercial = True
                    End If
                End If
            End If

            ' AddTD leaves a try pending on the new play object; JustScored is raised for the
            ' caller.
            If .Play.TD = True Then
                AddTD()
                ' NeedFight is raised when the College option is on or the scoring side is Poss 1,
                ' subject to the same auto-play and RTS checks.
                If (glUserOpt.College = True Or .Poss = 1) And .AutoPlay = False Then
                    If (glRTS.InProgress = False) Or (glGlobal.RTSGame = glRTS.ThisGame) Then .NeedFight = True
                End If
                .JustScored = True
            End If

            If .Play.SAF = True Then
                AddSafety()
                .JustScored = True
                If .AutoPlay = False Then
                    If glUserOpt.SoundCommFull = True Then
                        If (glRTS.InProgress = False) Or (glGlobal.RTSGame = glRTS.ThisGame) Then .NeedCommercial = True
                    End If
                End If
            End If

            ' A field goal requests the commercial whether it was made or missed.
            If .Play.ThisPlay = PlaysEnum.pFG Then
                If .Play.Good = True Then
                    AddFG(3)
                    If (glUserOpt.College = True Or .Poss = 1) And .AutoPlay = False Then
                        If (glRTS.InProgress = False) Or (glGlobal.RTSGame = glRTS.ThisGame) Then .NeedFight = True
                    End If
                    .JustScored = True
                Else
                    ' A missed kick closes the drive as dMissedFG, measuring yards gained to the
                    ' spot of the kick, and clears ScoringPts.
                    With glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1)
                        .YardsGained = glGame(glGlobal.RTSGame).Play.OriginalYardLine - .DriveBegan
                        .Result = DriveEnum.dMissedFG
                    End With

                    .ScoringPts = 0
                End If

                If .AutoPlay = False Then
                    If glUserOpt.SoundCommFull = True Then
                        If (glRTS.InProgress = False) Or (glGlobal.RTSGame = glRTS.ThisGame) Then .NeedCommercial = True
                    End If
                End If

            End If


            ' Runs after every path, whether points were scored or not.
            CheckClutchNew()
        End With
    End Sub

    ''' <summary>
    ''' Credits a try worth sPts, then sets up the following kickoff. An sPts of -1 adds nothing. An
    ''' sPts of 0 adds nothing but still goes through the one-point stats path. From AddScore, a
    ''' positive Pt2Def only arrives here on a failed try, because a good one goes to AddDefXP.
    ''' </summary>
    Public Sub AddXP(ByVal sPts As Integer)
        With glGame(glGlobal.RTSGame)
            ' With Pt2Def set, the points go to .Poss only when Pt2Def equals 3, and to the other
            ' side (1 - .Poss) otherwise. Only Pt2Def 1 records the defensive try stats.
            If .Play.Pt2Def > 0 Then
                If sPts > -1 Then
                    If .Play.Pt2Def = 3 Then
                        ' Pts row ScoringQtr holds the period total and row 0 the game total, so
                        ' every award updates both.
                        glGA(glGlobal.RTSGame).Pts(.ScoringQtr, .Poss) += sPts
                        glGA(glGlobal.RTSGame).Pts(0, .Poss) += sPts
                    Else
                        glGA(glGlobal.RTSGame).Pts(.ScoringQtr, 1 - .Poss) += sPts
                        glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) += sPts
                    End If
                End If
                If .Play.Pt2Def = 1 Then
                    UpdateXPStatsDef()
                End If
            Else

                If sPts > -1 Then
                    glGA(glGlobal.RTSGame).Pts(.ScoringQtr, .Poss) += sPts
                    glGA(glGlobal.RTSGame).Pts(0, .Poss) += sPts
                    ' A two-point try counts gaSuccess2pt and sets ScoringPts to 99.
                    If sPts = 2 Then
                        glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaSuccess2pt, .Poss) += 1
                        .ScoringPts = 99
                        ' A lead of 1 or 2 after this try copies the Last* values and the quarter
                        ' into the MVP fields. A lead above 8 clears them, and leads of 3 to 8
                        ' leave them untouched. Example: at 14-15, the try makes it 16-15, and
                        ' that is recorded.
                        If glGA(glGlobal.RTSGame).Pts(0, .Poss) > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                            If glGA(glGlobal.RTSGame).Pts(0, .Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) < 3 Then
                                glGA(glGlobal.RTSGame).MVP.GAFG = 0
                                glGA(glGlobal.RTSGame).MVP.GAQB = glGA(glGlobal.RTSGame).MVP.LastQB
                                glGA(glGlobal.RTSGame).MVP.GAQtr = glGA(glGlobal.RTSGame).Quarter
                                .NeedMVPTime = True
                                ' GASec here is .Seconds minus .LastTime, whereas AddTD and AddFG
                                ' store .Seconds alone.
                                glGA(glGlobal.RTSGame).MVP.GASec = .Seconds - .LastTime
                                glGA(glGlobal.RTSGame).MVP.DefTD = glGA(glGlobal.RTSGame).MVP.LastDef
                                glGA(glGlobal.RTSGame).MVP.STTD = glGA(glGlobal.RTSGame).MVP.LastST
                                glGA(glGlobal.RTSGame).MVP.GATD = glGA(glGlobal.RTSGame).MVP.LastTD
                                glGA(glGlobal.RTSGame).MVP.GASaf = 0
                            End If
                        End If
                        If glGA(glGlobal.RTSGame).Pts(0, .Poss) > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                            If glGA(glGlobal.RTSGame).Pts(0, .Poss) - 8 > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                                glGA(glGlobal.RTSGame).MVP.GAFG = 0
                                glGA(glGlobal.RTSGame).MVP.GAQB = 0
                                glGA(glGlobal.RTSGame).MVP.GAQtr = 0
                                glGA(glGlobal.RTSGame).MVP.GASec = 0
                                glGA(glGlobal.RTSGame).MVP.DefTD = False
                                glGA(glGlobal.RTSGame).MVP.STTD = False
                                glGA(glGlobal.RTSGame).MVP.GATD = 0
                                glGA(glGlobal.RTSGame).MVP.GASaf = 0
                            End If
                        End If
                    Else
                        ' One-point and zero-point tries record kicking stats, and only ever clear
                        ' the MVP fields, which happens when the lead exceeds 7.
                        UpdateXPStats()
                        If glGA(glGlobal.RTSGame).Pts(0, .Poss) > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                            If glGA(glGlobal.RTSGame).Pts(0, .Poss) - 7 > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                                glGA(glGlobal.RTSGame).MVP.GAFG = 0
                                glGA(glGlobal.RTSGame).MVP.GAQB = 0
                                glGA(glGlobal.RTSGame).MVP.GAQtr = 0
                                glGA(glGlobal.RTSGame).MVP.GASec = 0
                                glGA(glGlobal.RTSGame).MVP.DefTD = False
                                glGA(glGlobal.RTSGame).MVP.STTD = False
                                glGA(glGlobal.RTSGame).MVP.GATD = 0
                                glGA(glGlobal.RTSGame).MVP.GASaf = 0
                            End If
                        End If
                    End If
                End If

            End If

            ' A tie after the try wipes the MVP fields but leaves STTD as it was.
            If glGA(glGlobal.RTSGame).Pts(0, .Poss) = glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                glGA(glGlobal.RTSGame).MVP.GAFG = 0
                glGA(glGlobal.RTSGame).MVP.GAQB = 0
                glGA(glGlobal.RTSGame).MVP.GAQtr = 0
                glGA(glGlobal.RTSGame).MVP.GASec = 0
                glGA(glGlobal.RTSGame).MVP.DefTD = False
                glGA(glGlobal.RTSGame).MVP.GATD = 0
                glGA(glGlobal.RTSGame).MVP.GASaf = 0
            End If

            If .Play.Pt2Def = 3 Then
                Debug.Print(glScheduleDB(glGA(glGlobal.RTSGame).id).Week & ", " & glTeamDB(glScheduleDB(glGA(glGlobal.RTSGame).id).t(1)).Name)
            End If
            ' The finished play is discarded, and the flags below reset per-snap options for the
            ' kickoff that follows.
            .Play = New c_Play

            .PoochPunt = False
            .Play.PuntReturn = -1
            .PlayAction = False
            .Delay = False
            .IntSafety = False
            .OptionPlay = 0
            .POB = False
            .MaxP = False
            .Inside = False
            .Outside = False

            ' ShowStats.Score is 1-based (Poss 0 gives 1) and is set only when points were added.
            If sPts > 0 Then .Play.ShowStats.Score = .Poss + 1 'no def 2pt stat
            ' NeedXP stays true on the kickoff play object that replaces the try.
            .Play.NeedXP = True
            .Play.ThisPlay = PlaysEnum.pKR
            .KoType = 0
            ' The kickoff spot is set unless both the College option and overtime are on. Example:
            ' KOYL 1 with KickMod 0 gives 45 - 5 + 0 = 40, after which KickMod is consumed.
            If glUserOpt.College = False Or glGA(glGlobal.RTSGame).OT = False Then
                .YardLine = 45 - glSeasonRules.KOYL * 5 + .KickMod
                .KickMod = 0
            End If
        End With
    End Sub

    ''' <summary>
    ''' Credits a field goal worth sPts, closes the drive as dFG and sets up the kickoff. AddScore
    ''' passes 3; any other value clears ScoringPts.
    ''' </summary>
    Public Sub AddFG(ByVal sPts As Integer)
        Dim drive As c_BigDrive
        With glGame(glGlobal.RTSGame)
            ' Field-goal points go to .Poss in both the quarter row and the game row.
            glGA(glGlobal.RTSGame).Pts(.ScoringQtr, .Poss) += sPts
            glGA(glGlobal.RTSGame).Pts(0, .Poss) += sPts
            If sPts = 3 Then
                ' A nonzero D1 on the latest drive adds to gaFGDr1st.
                If glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).D1 <> 0 Then glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaFGDr1st, .Poss) += 1
            End If
            drive = glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1)
            ' Yards gained run from the drive start to the spot of the kick, not to the goal line.
            drive.YardsGained = glGame(glGlobal.RTSGame).Play.OriginalYardLine - drive.DriveBegan
            drive.Result = DriveEnum.dFG
            drive = Nothing
            If sPts = 3 Then
                ' A kick that leaves the team ahead by 1 to 3 is stored as the go-ahead score,
                ' with its length. A lead of 4 or more clears the MVP fields, as does a tie.
                ' Example: 17-19 becomes 20-19 and is recorded; 17-20 becomes a 20-20 tie and is
                ' cleared.
                If glGA(glGlobal.RTSGame).Pts(0, .Poss) > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                    If glGA(glGlobal.RTSGame).Pts(0, .Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) < 4 Then
                        glGA(glGlobal.RTSGame).MVP.GAFG = glGA(glGlobal.RTSGame).MVP.LastFG
                        glGA(glGlobal.RTSGame).MVP.GAQB = 0
                        glGA(glGlobal.RTSGame).MVP.MVPStats(EnumGA_MVP.mvpFGL) = .Play.FGLength
                        glGA(glGlobal.RTSGame).MVP.GAQtr = glGA(glGlobal.RTSGame).Quarter
                        .NeedMVPTime = True
                        glGA(glGlobal.RTSGame).MVP.GASec = .Seconds
                        glGA(glGlobal.RTSGame).MVP.DefTD = False
                        glGA(glGlobal.RTSGame).MVP.GATD = 0
                        glGA(glGlobal.RTSGame).MVP.GASaf = 0
                    End If
                End If
            End If
            If glGA(glGlobal.RTSGame).Pts(0, .Poss) > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                If glGA(glGlobal.RTSGame).Pts(0, .Poss) - 3 > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                    glGA(glGlobal.RTSGame).MVP.GAFG = 0
                    glGA(glGlobal.RTSGame).MVP.GAQB = 0
                    glGA(glGlobal.RTSGame).MVP.GAQtr = 0
                    glGA(glGlobal.RTSGame).MVP.GASec = 0
                    glGA(glGlobal.RTSGame).MVP.DefTD = False
                    glGA(glGlobal.RTSGame).MVP.STTD = False
                    glGA(glGlobal.RTSGame).MVP.GATD = 0
                    glGA(glGlobal.RTSGame).MVP.GASaf = 0
                End If
            End If
            If glGA(glGlobal.RTSGame).Pts(0, .Poss) = glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                glGA(glGlobal.RTSGame).MVP.GAFG = 0
                glGA(glGlobal.RTSGame).MVP.GAQB = 0
                glGA(glGlobal.RTSGame).MVP.GAQtr = 0
                glGA(glGlobal.RTSGame).MVP.GASec = 0
                glGA(glGlobal.RTSGame).MVP.DefTD = False
                glGA(glGlobal.RTSGame).MVP.GATD = 0
                glGA(glGlobal.RTSGame).MVP.GASaf = 0
            End If

            If sPts <> 3 Then
                .ScoringPts = 0
            End If
            .Play = New c_Play

            .PoochPunt = False
            .Play.PuntReturn = -1
            .PlayAction = False
            .Delay = False
            .OptionPlay = 0
            .IntSafety = False
            .POB = False
            .MaxP = False
            .Inside = False
            .Outside = False
            ' The next snap is a kickoff by player slot 1. Down and ToGo are zeroed because no
            ' series is active.
            .Play.ThisPlay = PlaysEnum.pKR
            .Play.ShowStats.Score = .Poss + 1
            .KoType = 0
            .Play.Player = 1

            If glUserOpt.College = False Or glGA(glGlobal.RTSGame).OT = False Then
                .YardLine = 45 - glSeasonRules.KOYL * 5 + .KickMod
                .KickMod = 0
            End If

            .Down = 0
            .ToGo = 0

        End With

    End Sub

    ''' <summary>
    ''' Adds six points, closes the drive, counts conversion stats for the scoring play, then
    ''' replaces .Play with a try at down 5. UpdateDown exits before incrementing on a touchdown, so
    ''' .Down here is still the down the play was run on.
    ''' </summary>
    Public Sub AddTD()
        With glGame(glGlobal.RTSGame)
            glGA(glGlobal.RTSGame).Pts(.ScoringQtr, .Poss) += 6
            glGA(glGlobal.RTSGame).Pts(0, .Poss) += 6

            .Play.ShowStats.Score = .Poss + 1

            ' The touchdown is recorded for MVP when it leaves a lead of 1 to 6, and the fields
            ' are cleared when the lead is 7 or more. A team still behind or level leaves them as
            ' they were. Example: 10-14 becomes 16-14, a lead of 2, so LastQB, LastDef, LastST and
            ' LastTD are copied.
            If glGA(glGlobal.RTSGame).Pts(0, .Poss) > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                If glGA(glGlobal.RTSGame).Pts(0, .Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) < 7 Then
                    glGA(glGlobal.RTSGame).MVP.GAFG = 0
                    glGA(glGlobal.RTSGame).MVP.GAQB = glGA(glGlobal.RTSGame).MVP.LastQB
                    glGA(glGlobal.RTSGame).MVP.GAQtr = glGA(glGlobal.RTSGame).Quarter
                    .NeedMVPTime = True
                    glGA(glGlobal.RTSGame).MVP.GASec = .Seconds
                    glGA(glGlobal.RTSGame).MVP.DefTD = glGA(glGlobal.RTSGame).MVP.LastDef
                    glGA(glGlobal.RTSGame).MVP.STTD = glGA(glGlobal.RTSGame).MVP.LastST
                    glGA(glGlobal.RTSGame).MVP.GATD = glGA(glGlobal.RTSGame).MVP.LastTD
                    glGA(glGlobal.RTSGame).MVP.GASaf = 0
                End If

            End If
            If glGA(glGlobal.RTSGame).Pts(0, .Poss) > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                If glGA(glGlobal.RTSGame).Pts(0, .Poss) - 6 > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                    glGA(glGlobal.RTSGame).MVP.GAFG = 0
                    glGA(glGlobal.RTSGame).MVP.GAQB = 0
                    glGA(glGlobal.RTSGame).MVP.GAQtr = 0
                    glGA(glGlobal.RTSGame).MVP.GASec = 0
                    glGA(glGlobal.RTSGame).MVP.DefTD = False
                    glGA(glGlobal.RTSGame).MVP.STTD = False
                    glGA(glGlobal.RTSGame).MVP.GATD = 0
                    glGA(glGlobal.RTSGame).MVP.GASaf = 0
                End If
            End If

            ' idx first indexes the latest drive; it is reused further down for the latest
            ' play-by-play entry.
            Dim idx As Integer = glGA(glGlobal.RTSGame).GADrive.Count - 1

            ' When the same side kept the ball, a kick or punt return is dReturnTD and anything
            ' else is dOffTD. Yards run to the goal line, so DriveBegan 25 gives 75. In overtime,
            ' a return touchdown also sets EndDrive to -1.
            If .Poss = .OldPoss Then
                If .Play.ThisPlay = PlaysEnum.pKR Or .Play.ThisPlay = PlaysEnum.pPR Then
                    If glGA(glGlobal.RTSGame).OT = True Then
                        .EndDrive = -1
                    End If
                    glGA(glGlobal.RTSGame).GADrive(idx).Result = DriveEnum.dReturnTD
                Else
                    glGA(glGlobal.RTSGame).GADrive(idx).Result = DriveEnum.dOffTD
                End If
                glGA(glGlobal.RTSGame).GADrive(idx).YardsGained = 100 - glGA(glGlobal.RTSGame).GADrive(idx).DriveBegan
            Else
                ' The ball changed hands during the play. Returns are still dReturnTD and other
                ' plays are dDefTD. Yards are measured to the play's starting spot, plus ReturnYds
                ' when the play-by-play entry at PBPNo records a fumble.
                If .Play.ThisPlay = PlaysEnum.pKR Or .Play.ThisPlay = PlaysEnum.pPR Then
                    If glGA(glGlobal.RTSGame).OT = True Then
                        .EndDrive = -1
                    End If
                    glGA(glGlobal.RTSGame).GADrive(idx).Result = DriveEnum.dReturnTD
                Else
                    glGA(glGlobal.RTSGame).GADrive(idx).Result = DriveEnum.dDefTD
                End If
                If glGA(glGlobal.RTSGame).GAPBP(.PBPNo).Fumble = True Then
                    glGA(glGlobal.RTSGame).GADrive(idx).YardsGained = .Play.OriginalYardLine + .Play.ReturnYds - glGA(glGlobal.RTSGame).GADrive(idx).DriveBegan
                Else
                    glGA(glGlobal.RTSGame).GADrive(idx).YardsGained = .Play.OriginalYardLine - glGA(glGlobal.RTSGame).GADrive(idx).DriveBegan
                End If

            End If

            ' Conversion stats count only for the side that had the ball at the snap. A touchdown
            ' on third or fourth down is a conversion, and fourth downs also feed
            ' glTestPuntSuccess with the distance capped at 20.
            If .Poss = .Play.OriginalPoss Then
                If glGA(glGlobal.RTSGame).GADrive(idx).D1 <> 0 Then
                    glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaTD1St, .Poss) += 1
                End If
                If .Down = 3 Then
                    glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaThirdDown, .Poss) += 1
                    glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaThirdDownConv, .Poss) += 1
                End If

                If .Down = 4 Then
                    glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaFourthDown, .Poss) += 1
                    glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaFourthDownMade, .Poss) += 1
                    If .Play.OriginalToGo > 20 Then
                        glTestPuntSuccess(.Play.OriginalYardLine, 20) += 1
                    Else
                        glTestPuntSuccess(.Play.OriginalYardLine, .Play.OriginalToGo) += 1
                    End If
                End If
            End If

            idx = glGA(glGlobal.RTSGame).GAPBP.Count - 1

            ' Unlike UpdateDown, QB plays join the running tally here and passes match only pPass.
            ' gaFirstDowns counts every touchdown kept by the same side, whatever the play type.
            If .Poss = .OldPoss Then
                Select Case .Play.PlayType
                    Case PlayTypeEnum.pRun, PlayTypeEnum.pDraw, PlayTypeEnum.pTrick, PlayTypeEnum.pQB
                        glGA(glGlobal.RTSGame).GAPBP(idx).FirstDown = True
                        glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaGoodRun, .Poss) += 1
                        glGA(glGlobal.RTSGame).GAPBP(idx).FirstDownNo = 0 - glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaGoodRun, .Poss)
                    Case PlayTypeEnum.pPass
                        glGA(glGlobal.RTSGame).GAPBP(idx).FirstDown = True
                        glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaGoodPass, .Poss) += 1
                        glGA(glGlobal.RTSGame).GAPBP(idx).FirstDownNo = 0 - glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaGoodPass, .Poss)
                End Select
                glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaFirstDowns, .Poss) += 1
            End If

            If glGA(glGlobal.RTSGame).OT = True Then
                .Poss = .Poss
            End If

            .Play = New c_Play

            .PoochPunt = False
            .Play.PuntReturn = -1
            .PlayAction = False
            .Delay = False
            .IntSafety = False
            .OptionPlay = 0
            .POB = False
            .MaxP = False
            .Inside = False
            .Outside = False

            .Play.ShowStats.Score = .Poss + 1

            .Play.NeedXP = True
            .Play.TD = True

            ' Down 5 marks the try. The College option places it at YardLine 97; otherwise it is
            ' at 98. Under KO2024, ToGo shrinks by KickMod, with a floor of 1, and YardLine is
            ' derived from it. Example: KickMod 1 gives ToGo 1 at YardLine 99.
            .Down = 5
            If glUserOpt.College = True Then
                .YardLine = 97
                .ToGo = 3
            Else
                .ToGo = 2
                .YardLine = 98
                If glSeasonRules.KO2024 = True Then
                    .ToGo -= .KickMod
                    If .ToGo < 1 Then .ToGo = 1
                    .YardLine = 100 - .ToGo
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Awards two points to the side without the ball, closes the drive as dSafety, and sets up a
    ''' free kick from YardLine 20 plus KickMod.
    ''' </summary>
    Public Sub AddSafety()
        With glGame(glGlobal.RTSGame)
            glGA(glGlobal.RTSGame).Pts(.ScoringQtr, 1 - .Poss) += 2
            glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) += 2

            Dim idx As Integer = glGA(glGlobal.RTSGame).GADrive.Count - 1
            ' Yards gained is the negative of the drive start, so DriveBegan 15 gives -15.
            glGA(glGlobal.RTSGame).GADrive(idx).YardsGained = 0 - glGA(glGlobal.RTSGame).GADrive(idx).DriveBegan
            glGA(glGlobal.RTSGame).GADrive(idx).Result = DriveEnum.dSafety

            ' Margins are measured from the scoring side. A lead of exactly 1 records the safety
            ' as the go-ahead score, with GASaf set to LastSAF, or to -1 when LastSAF is 0, so a
            ' recorded safety always leaves GASaf nonzero. A lead above 2 clears the fields, and a
            ' lead of exactly 2 leaves them unchanged.
            If glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) > glGA(glGlobal.RTSGame).Pts(0, .Poss) Then
                If glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) - glGA(glGlobal.RTSGame).Pts(0, .Poss) < 2 Then
                    glGA(glGlobal.RTSGame).MVP.GAFG = 0
                    glGA(glGlobal.RTSGame).MVP.GAQB = 0
                    glGA(glGlobal.RTSGame).MVP.GAQtr = glGA(glGlobal.RTSGame).Quarter
                    .NeedMVPTime = True
                    glGA(glGlobal.RTSGame).MVP.GASec = .Seconds - .LastTime
                    glGA(glGlobal.RTSGame).MVP.DefTD = False
                    glGA(glGlobal.RTSGame).MVP.GATD = 0
                    glGA(glGlobal.RTSGame).MVP.GASaf = glGA(glGlobal.RTSGame).MVP.LastSAF
                    If glGA(glGlobal.RTSGame).MVP.LastSAF = 0 Then glGA(glGlobal.RTSGame).MVP.GASaf = -1
                End If
            End If
            If glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) > glGA(glGlobal.RTSGame).Pts(0, .Poss) Then
                If glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) - 2 > glGA(glGlobal.RTSGame).Pts(0, .Poss) Then
                    glGA(glGlobal.RTSGame).MVP.GAFG = 0
                    glGA(glGlobal.RTSGame).MVP.GAQB = 0
                    glGA(glGlobal.RTSGame).MVP.GAQtr = 0
                    glGA(glGlobal.RTSGame).MVP.GASec = 0
                    glGA(glGlobal.RTSGame).MVP.DefTD = False
                    glGA(glGlobal.RTSGame).MVP.STTD = False
                    glGA(glGlobal.RTSGame).MVP.GATD = 0
                    glGA(glGlobal.RTSGame).MVP.GASaf = 0
                End If
            End If
            If glGA(glGlobal.RTSGame).Pts(0, .Poss) = glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                glGA(glGlobal.RTSGame).MVP.GAFG = 0
                glGA(glGlobal.RTSGame).MVP.GAQB = 0
                glGA(glGlobal.RTSGame).MVP.GAQtr = 0
                glGA(glGlobal.RTSGame).MVP.GASec = 0
                glGA(glGlobal.RTSGame).MVP.DefTD = False
                glGA(glGlobal.RTSGame).MVP.GATD = 0
                glGA(glGlobal.RTSGame).MVP.GASaf = 0
            End If
            ' A safety during a kickoff also sets Score and SafOnKO.
            If .Play.ThisPlay = PlaysEnum.pKR Then
                .Score = True
                .SafOnKO = True
            End If

            .Play = New c_Play

            .PoochPunt = False
            .Play.PuntReturn = -1
            .PlayAction = False
            .Delay = False
            .OptionPlay = 0
            .IntSafety = False
            .POB = False
            .MaxP = False
            .Inside = False
            .Outside = False

            ' ShowStats.Score names the scoring side, the one not in possession, in the same
            ' 1-based form: Poss 0 gives 2.
            .Play.ShowStats.Score = 1 - .Poss + 1
            .Play.ThisPlay = PlaysEnum.pKR
            .KoType = 0
            .Play.Player = 1
            ' Uses the same College-and-overtime exception as the other kickoff setups. Safety and
            ' FreeKick mark the next kick as a free kick, and gaSAF is credited to the scoring
            ' side.
            If (glUserOpt.College = False Or glGA(glGlobal.RTSGame).OT = False) Then
                .YardLine = 20 + .KickMod
                .KickMod = 0
            End If
            .Safety = True

            glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaSAF, 1 - .Poss) += 1
            .Down = 0
            .ToGo = 0
            .FreeKick = True
        End With
    End Sub

    ''' <summary>
    ''' Scores a good defensive try for the side .Poss holds when called, and marks the latest
    ''' play-by-play entry as Pt2Def. It then hands the ball over with ChangePossession(False,
    ''' False) and sets up a kickoff with NeedXP still set.
    ''' </summary>
    Public Sub AddDefXP()
        With glGame(glGlobal.RTSGame)
            glGA(glGlobal.RTSGame).Pts(.ScoringQtr, .Poss) += 2 'defensive XP always makes xp
            glGA(glGlobal.RTSGame).Pts(0, .Poss) += 2

            .Play.ShowStats.Score = .Poss + 1

            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Pt2Def = True
            glGA(glGlobal.RTSGame).GATeam(EnumGA_Team.gaSuccess2pt, .Poss) += 1
            .ScoringPts = 99
            ' Uses the same margins as a two-point try in AddXP: a lead of 1 or 2 records the MVP
            ' fields, and a lead above 8 clears them.
            If glGA(glGlobal.RTSGame).Pts(0, .Poss) > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                If glGA(glGlobal.RTSGame).Pts(0, .Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) < 3 Then
                    glGA(glGlobal.RTSGame).MVP.GAFG = 0
                    glGA(glGlobal.RTSGame).MVP.GAQB = 0
                    glGA(glGlobal.RTSGame).MVP.GAQtr = glGA(glGlobal.RTSGame).Quarter
                    .NeedMVPTime = True
                    glGA(glGlobal.RTSGame).MVP.GASec = .Seconds - .LastTime
                    glGA(glGlobal.RTSGame).MVP.DefTD = glGA(glGlobal.RTSGame).MVP.LastDef
                    glGA(glGlobal.RTSGame).MVP.STTD = glGA(glGlobal.RTSGame).MVP.LastST
                    glGA(glGlobal.RTSGame).MVP.GATD = glGA(glGlobal.RTSGame).MVP.LastTD
                    glGA(glGlobal.RTSGame).MVP.GASaf = 0
                End If
            End If
            If glGA(glGlobal.RTSGame).Pts(0, .Poss) > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                If glGA(glGlobal.RTSGame).Pts(0, .Poss) - 8 > glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss) Then
                    glGA(glGlobal.RTSGame).MVP.GAFG = 0
                    glGA(glGlobal.RTSGame).MVP.GAQB = 0
                    glGA(glGlobal.RTSGame).MVP.GAQtr = 0
                    glGA(glGlobal.RTSGame).MVP.GASec = 0
                    glGA(glGlobal.RTSGame).MVP.DefTD = False
                    glGA(glGlobal.RTSGame).MVP.STTD = False
                    glGA(glGlobal.RTSGame).MVP.GATD = 0
                    glGA(glGlobal.RTSGame).MVP.GASaf = 0
                End If
            End If

            ChangePossession(False, False)

            .Play = New c_Play

            .PoochPunt = False
            .Play.PuntReturn = -1
            .PlayAction = False
            .Delay = False
            .IntSafety = False
            .OptionPlay = 0
            .POB = False
            .MaxP = False
            .Inside = False
            .Outside = False
            .Play.NeedXP = True
            .Play.ThisPlay = PlaysEnum.pKR
            .KoType = 0
            If glUserOpt.College = False Or glGA(glGlobal.RTSGame).OT = False Then
                .YardLine = 45 - glSeasonRules.KOYL * 5 + .KickMod
                .KickMod = 0
            End If
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Counts the offensive call of the finished play in PlayCalling by down-and-distance bucket,
    ''' then hands off to SetInitialPCV5 for the defensive call. No-plays and tries are skipped.
    ''' </summary>
    Public Sub UpdateFinalPC()
        Dim downType As Integer
        Dim OffKey, OffDif, playerUID As Integer
        Dim trackOffense As Boolean

        With glGame(glGlobal.RTSGame)
            ' offPoss is the side with the ball at the snap, so a change of possession during the
            ' play does not move the count.
            Dim offPoss = .Play.OriginalPoss
            Dim pbpNo As Integer = glGA(glGlobal.RTSGame).GAPBP.Count - 1

            If glGA(glGlobal.RTSGame).GAPBP(pbpNo).NoPlay = True Then
                Exit Sub
            End If

            If .Play.NeedXP = True Then
                Exit Sub
            End If

            ' Offensive calls are tracked only for a side not run by AI, unless the AIPlayCalling
            ' option is on.
            trackOffense = .Teams(.Play.OriginalPoss).AIOff = False Or glUserOpt.AIPlayCalling = True

            'Calculate Down Type
            Select Case .Play.OriginalDown
                ' On first down, spots past the 95 and past the 90 get their own buckets before
                ' distance is checked. Otherwise ToGo 1-9, exactly 10, 11-19, and anything else
                ' (20 or more, or 0 and below) map to the next four buckets.
                Case 1
                    If .Play.OriginalYardLine > 95 Then
                        downType = DownTypeEnum.d1Goal
                    ElseIf .Play.OriginalYardLine > 90 Then
                        downType = DownTypeEnum.d825
                    Else
                        Select Case .Play.OriginalToGo
                            Case 1 To 9
                                downType = DownTypeEnum.d11024
                            Case 10
                                downType = DownTypeEnum.d1024
                            Case 11 To 19
                                downType = DownTypeEnum.d10_2024
                            Case Else
                                downType = DownTypeEnum.zdFar
                        End Select
                    End If
                ' Second down splits on the same yard-line ranges, then on distance 1-6, 7-10 and
                ' anything else.
                Case 2
                    If .Play.OriginalYardLine > 95 Then
                        downType = DownTypeEnum.d2024
                    ElseIf .Play.OriginalYardLine > 90 Then
                        downType = DownTypeEnum.d24825
                    Else
                        Select Case .Play.OriginalToGo
                            Case 1 To 6
                                downType = DownTypeEnum.d21024
                            Case 7 To 10
                                downType = DownTypeEnum.d7_1024
                            Case Else
                                downType = DownTypeEnum.d11_2024
                        End Select
                    End If
                ' Every other down, third and fourth alike, uses one bucket past the 79. Otherwise
                ' it buckets distance as 1, 2-3, 4-7, 8-19 or anything else. Example: third and 5
                ' at the 50 gives d4_7510.
                Case Else
                    If .Play.OriginalYardLine > 79 Then
                        downType = DownTypeEnum.d1720
                    Else
                        Select Case .Play.OriginalToGo
                            Case 1
                                downType = DownTypeEnum.d31024
                            Case 2 To 3
                                downType = DownTypeEnum.d2_35_10
                            Case 4 To 7
                                downType = DownTypeEnum.d4_7510
                            Case 8 To 19
                                downType = DownTypeEnum.d810_2024
                            Case Else
                                downType = DownTypeEnum.d3Far
                        End Select
                    End If
            End Select

            ' An OffKey of 0 means no offensive key has been found yet.
            OffKey = 0
            OffDif = 0

            Select Case glGA(glGlobal.RTSGame).GAPBP(pbpNo).Play
                Case PlaysEnum.pCatchUp
                    OffKey = PCOffEnum.pcOffCatchUp
                Case PlaysEnum.pQB
                    ' PlayNumber 3 of a QB call counts as a kneel. Otherwise, a QB play whose
                    ' current ThisPlay is pPunt counts as a spike.
                    If glGA(glGlobal.RTSGame).GAPBP(pbpNo).PlayNumber = 3 Then
                        OffKey = PCOffEnum.pcOffKneel
                    Else
                        If .Play.ThisPlay = PlaysEnum.pPunt Then
                            OffKey = PCOffEnum.pcOffSpike
                        Else
                            OffKey = PCOffEnum.pcOffQB
                        End If
                    End If
                Case PlaysEnum.pOnSide
                    OffKey = PCOffEnum.pcOffOnSide
                Case PlaysEnum.pHail
                    OffKey = PCOffEnum.pcOffHail
                Case PlaysEnum.pRun, PlaysEnum.pDraw, PlaysEnum.pTrick, PlaysEnum.pTrickPass
                    ' Run plays map by PlayNumber. 4 and 5-6 get fixed keys with difficulty 1 and
                    ' 2, and 7-10 derive both: 7 gives OffKey 10 with OffDif 3, and 10 gives 13
                    ' with 6. Other numbers leave OffKey at 0.
                    Select Case glGA(glGlobal.RTSGame).GAPBP(pbpNo).PlayNumber
                        Case 4 'HB smash
                            OffKey = PCOffEnum.pcOffHBSmash
                            OffDif = 1
                        Case 5 To 6 'HB dive
                            OffKey = PCOffEnum.pcOffHBDive
                            OffDif = 2
                        Case 7 To 10
                            OffKey = 3 + glGA(glGlobal.RTSGame).GAPBP(pbpNo).PlayNumber
                            OffDif = glGA(glGlobal.RTSGame).GAPBP(pbpNo).PlayNumber - 4
                    End Select
                    ' With no run key, or when the offense is not tracked, the play falls to
                    ' pcOffMisc. That nonzero key still lets the defensive call be tracked at the
                    ' end.
                    If OffKey > 0 And trackOffense = True Then
                        playerUID = .Players(.Play.OriginalPoss).Players(.Play.Player).UID
                        ' Call_IR keeps 20 slots per side: column 0 holds a player's UID and
                        ' column 1 a count, with Call_IRD counting by OffDif. The first slot
                        ' matching the UID, or else the first empty one (UID 0), takes the count.
                        ' If all 20 hold other players, the call goes unrecorded.
                        For r = 1 To 20
                            With glGA(glGlobal.RTSGame).PlayCalling
                                If .Call_IR(r, offPoss, 0) = playerUID Then
                                    .Call_IR(r, offPoss, 1) += 1
                                    .Call_IRD(r, offPoss, OffDif) += 1
                                    Exit For
                                Else
                                    If .Call_IR(r, offPoss, 0) = 0 Then
                                        .Call_IR(r, offPoss, 0) = playerUID
                                        .Call_IR(r, offPoss, 1) += 1
                                        .Call_IRD(r, offPoss, OffDif) += 1
                                        Exit For
                                    End If
                                End If
                            End With
                        Next
                    Else
                        OffKey = PCOffEnum.pcOffMisc
                    End If
                Case PlaysEnum.pPR
                    OffKey = PCOffEnum.pcOffPass
                Case PlaysEnum.pPassRB
                    OffKey = PCOffEnum.pcOffPassRB
                Case PlaysEnum.pKR, PlaysEnum.pPunt, PlaysEnum.pFG
                    OffKey = PCOffEnum.pcOffMisc
            End Select

            ' A fumbled snap with no other key counts as miscellaneous.
            If OffKey = 0 And glGA(glGlobal.RTSGame).GAPBP(pbpNo).FumbledSnap = True Then OffKey = PCOffEnum.pcOffMisc

            With glGA(glGlobal.RTSGame).PlayCalling
                ' Play action is counted as its own entry in addition to the play's key. Each call
                ' goes into the bucket's row and into row 0, which accumulates across all buckets.
                If (glGame(glGlobal.RTSGame).PlayAction = True) And trackOffense = True Then
                    .Call_Off(downType, PCOffEnum.pcOffPA, offPoss, 0) += 1
                    .Call_Off(0, PCOffEnum.pcOffPA, offPoss, 0) += 1
                End If

                If OffKey > 0 And trackOffense Then
                    .Call_Off(downType, OffKey, offPoss, 0) += 1
                    .Call_Off(0, OffKey, offPoss, 0) += 1
                End If
            End With

            ' Defensive calls are tracked only when the offense produced a key and the defending
            ' side (1 - OriginalPoss) is not AI-run or AIPlayCalling is on.
            If OffKey > 0 And (glGame(glGlobal.RTSGame).Teams(1 - .Play.OriginalPoss).AIDef = False Or glUserOpt.AIPlayCalling = True) Then
                SetInitialPCV5()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Counts the defensive call against the offense in PlayCalling, keyed by the same
    ''' down-and-distance buckets as UpdateFinalPC. It adds separate tallies for run key, pass key,
    ''' DC assignments and D2DB, plus per-player lists of who was keyed or covered.
    ''' </summary>
    Public Sub SetInitialPCV5()
        Dim downType, DefKey As Integer
        Dim playerUID, offPoss As Integer

        With glGame(glGlobal.RTSGame)

            If .Play.NeedXP = True Then
                Exit Sub
            End If

            ' Matches the bucketing in UpdateFinalPC; keeping the two copies in step keeps
            ' offensive and defensive counts in matching rows.
            Select Case .Play.OriginalDown
                Case 1
                    If .Play.OriginalYardLine > 95 Then
                        downType = DownTypeEnum.d1Goal
                    ElseIf .Play.OriginalYardLine > 90 Then
                        downType = DownTypeEnum.d825
                    Else
                        Select Case .Play.OriginalToGo
                            Case 1 To 9
                                downType = DownTypeEnum.d11024
                            Case 10
                                downType = DownTypeEnum.d1024
                            Case 11 To 19
                                downType = DownTypeEnum.d10_2024
                            Case Else
                                downType = DownTypeEnum.zdFar
                        End Select
                    End If
                Case 2
                    If .Play.OriginalYardLine > 95 Then
                        downType = DownTypeEnum.d2024
                    ElseIf .Play.OriginalYardLine > 90 Then
                        downType = DownTypeEnum.d24825
                    Else
                        Select Case .Play.OriginalToGo
                            Case 1 To 6
                                downType = DownTypeEnum.d21024
                            Case 7 To 10
                                downType = DownTypeEnum.d7_1024
                            Case Else
                                downType = DownTypeEnum.d11_2024
                        End Select
                    End If
                Case Else
                    If .Play.OriginalYardLine > 79 Then
                        downType = DownTypeEnum.d1720
                    Else
                        Select Case .Play.OriginalToGo
                            Case 1
                                downType = DownTypeEnum.d31024
                            Case 2 To 3
                                downType = DownTypeEnum.d2_35_10
                            Case 4 To 7
                                downType = DownTypeEnum.d4_7510
                            Case 8 To 19
                                downType = DownTypeEnum.d810_2024
                            Case Else
                                downType = DownTypeEnum.d3Far
                        End Select
                    End If
            End Select

            ' A defensive call not listed here leaves DefKey at 0, which is still counted in
            ' column 0 below.
            Select Case .Defense.DDefense
                Case PlaysEnum.dKickCounter
                    DefKey = PCDefEnum.pcDefKickCounter
                Case PlaysEnum.dRun, PlaysEnum.dTFL, PlaysEnum.dRunRB, PlaysEnum.dTFLRB
                    DefKey = PCDefEnum.pcDefGF
                Case PlaysEnum.dBallHawk
                    DefKey = PCDefEnum.pcDefBallHawk
                Case PlaysEnum.dAllPass
                    DefKey = PCDefEnum.pcDefAllPass
                Case PlaysEnum.dShovel
                    DefKey = PCDefEnum.pcDefShovel
                Case PlaysEnum.dPass, PlaysEnum.dPassRB, PlaysEnum.dBrokenRun
                    ' These three map by a fixed offset from the PlaysEnum value into PCDefEnum.
                    DefKey = .Defense.DDefense - 3
                Case PlaysEnum.dSpikeDef
                    DefKey = PCDefEnum.pcDefPunt12
                Case PlaysEnum.dBomb
                    DefKey = PCDefEnum.pcDefBomb
                Case PlaysEnum.dCatchUp
                    DefKey = PCDefEnum.pcDefCatchUp
                Case PlaysEnum.dOnSide
                    DefKey = PCDefEnum.pcDefOnSide
                Case PlaysEnum.dBlitz
                    DefKey = PCDefEnum.pcDefBlitz
                Case PlaysEnum.dPeek
                    DefKey = PCDefEnum.pcDefPeek
            End Select

            offPoss = .Play.OriginalPoss

            ' Rows are indexed by the offensive side, so the tallies describe the defenses that
            ' offense faced.
            With glGA(glGlobal.RTSGame).PlayCalling
                .Call_Def(downType, DefKey, offPoss) += 1
                .Call_Def(0, DefKey, offPoss) += 1

                If glGame(glGlobal.RTSGame).Defense.RunKey > 0 Then
                    .Call_Def(downType, PCDefEnum.pcDefRK, offPoss) += 1
                    .Call_Def(0, PCDefEnum.pcDefRK, offPoss) += 1
                End If

                ' Two DCs count once as pcDef2DC, and a first DC alone as pcDefDC. A second DC
                ' alone adds to neither summary, though the player list below still records it.
                If (glGame(glGlobal.RTSGame).Defense.DC(DefP.DC) > 0) And (glGame(glGlobal.RTSGame).Defense.DC(DefP.DC2) > 0) Then
                    .Call_Def(downType, PCDefEnum.pcDef2DC, offPoss) += 1
                    .Call_Def(0, PCDefEnum.pcDef2DC, offPoss) += 1
                ElseIf glGame(glGlobal.RTSGame).Defense.DC(DefP.DC) > 0 Then
                    .Call_Def(downType, PCDefEnum.pcDefDC, offPoss) += 1
                    .Call_Def(0, PCDefEnum.pcDefDC, offPoss) += 1
                End If

                If glGame(glGlobal.RTSGame).Defense.PassKey > 0 Then
                    .Call_Def(downType, PCDefEnum.pcDefPK, offPoss) += 1
                    .Call_Def(0, PCDefEnum.pcDefPK, offPoss) += 1
                End If

                If glGame(glGlobal.RTSGame).Defense.D2DB = True Then
                    .Call_Def(downType, PCDefEnum.pcDefD2DB, offPoss) += 1
                    .Call_Def(0, PCDefEnum.pcDefD2DB, offPoss) += 1
                End If

                ' RunKey, PassKey and the DC entries are slot numbers in the offensive roster
                ' Players(offPoss). Each is turned into a UID and counted in a 20-slot list, using
                ' the same find-or-claim search as Call_IR.
                If glGame(glGlobal.RTSGame).Defense.RunKey > 0 Then
                    playerUID = glGame(glGlobal.RTSGame).Players(offPoss).Players(glGame(glGlobal.RTSGame).Defense.RunKey).UID
                    For r = 1 To 20
                        If .Call_RK(r, offPoss, 0) = playerUID Then
                            .Call_RK(r, offPoss, 1) += 1
                            Exit For
                        Else
                            If .Call_RK(r, offPoss, 0) = 0 Then
                                .Call_RK(r, offPoss, 0) = playerUID
                                .Call_RK(r, offPoss, 1) += 1
                                Exit For
                            End If
                        End If
                    Next
                End If

                If glGame(glGlobal.RTSGame).Defense.PassKey > 0 Then
                    playerUID = glGame(glGlobal.RTSGame).Players(offPoss).Players(glGame(glGlobal.RTSGame).Defense.PassKey).UID
                    For r = 1 To 20
                        If .Call_PK(r, offPoss, 0) = playerUID Then
                            .Call_PK(r, offPoss, 1) += 1
                            Exit For
                        Else
                            If .Call_PK(r, offPoss, 0) = 0 Then
                                .Call_PK(r, offPoss, 0) = playerUID
                                .Call_PK(r, offPoss, 1) += 1
                                Exit For
                            End If
                        End If
                    Next
                End If

                If glGame(glGlobal.RTSGame).Defense.DC(DefP.DC) > 0 Then
                    playerUID = glGame(glGlobal.RTSGame).Players(offPoss).Players(glGame(glGlobal.RTSGame).Defense.DC(DefP.DC)).UID
                    For r = 1 To 20
                        If .Call_DC(r, offPoss, 0) = playerUID Then
                            .Call_DC(r, offPoss, 1) += 1
                            Exit For
                        Else
                            If .Call_DC(r, offPoss, 0) = 0 Then
                                .Call_DC(r, offPoss, 0) = playerUID
                                .Call_DC(r, offPoss, 1) += 1
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' Both DC slots share Call_DC, so a player covered by both gets two counts.
                If glGame(glGlobal.RTSGame).Defense.DC(DefP.DC2) > 0 Then
                    playerUID = glGame(glGlobal.RTSGame).Players(offPoss).Players(glGame(glGlobal.RTSGame).Defense.DC(DefP.DC2)).UID
                    For r = 1 To 20
                        If .Call_DC(r, offPoss, 0) = playerUID Then
                            .Call_DC(r, offPoss, 1) += 1
                            Exit For
                        Else
                            If .Call_DC(r, offPoss, 0) = 0 Then
                                .Call_DC(r, offPoss, 0) = playerUID
                                .Call_DC(r, offPoss, 1) += 1
                                Exit For
                            End If
                        End If
                    Next
                End If
            End With
        End With


    End Sub

End Module
