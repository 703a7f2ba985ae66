''' <summary>
''' Turns the latest play of the game selected by glGlobal.RTSGame into an entry in that game's
''' GAScoreline list: drive statistics, the running score for both sides and a readable description
''' of how the points were scored. GetScoreLine is the driver. It reads the last GAPBP play and the
''' glGame state, and it relies on the small name helpers above it, which all read that same last
''' play, so they must run before another play is appended. Extra point and two-point tries add no
''' new entry of their own and are appended to the text of the previous entry, except a successful
''' two-point try while overtime is being forced. In that case a separate entry marked PT2 is added,
''' and ExportForcePT2 appends the game's matchup to a text file. When a real-time session is
''' watching other games, the finished entry is also copied into glRTS.RTSScores.
''' </summary>
Module Engine_Scoreline

    ''' <summary>
    ''' Looks up the player by the identifier passed in and returns the name from glUIDDB with
    ''' surrounding spaces trimmed. The parameter is untyped, so any value that glUIDDB accepts as
    ''' an index is passed straight through.
    ''' </summary>
    Function fGetScorer(ByVal sPlayer) As String

        fGetScorer = Trim(glUIDDB(sPlayer).Name)

    End Function

    ''' <summary>
    ''' Reads the last element of GAPBP (index Count - 1) for the current game and returns the
    ''' trimmed name of that play's QB. The list must hold at least one play, or the index becomes
    ''' -1.
    ''' </summary>
    Function fGetQBSL() As String

        fGetQBSL = Trim(glUIDDB(glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).QB).Name)

    End Function

    ''' <summary>
    ''' Uses the same last-play lookup as fGetQBSL, but returns the trimmed name of the play's
    ''' Player field.
    ''' </summary>
    Function fGetPlayer() As String

        fGetPlayer = Trim(glUIDDB(glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Player).Name)

    End Function

    ''' <summary>
    ''' Uses the same last-play lookup, but returns the trimmed name of the defender recorded in
    ''' InterceptedBy.
    ''' </summary>
    Function fGetIntSL() As String

        fGetIntSL = Trim(glUIDDB(glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).InterceptedBy).Name)

    End Function

    ''' <summary>
    ''' Appends one line per call to a fixed text file in glUserPath, in the form "Week N - &lt;team
    ''' t(0)&gt; at &lt;team t(1)&gt;". GetScoreLine calls it each time its overtime-forcing test is
    ''' true, so one game can be written several times.
    ''' </summary>
    Sub ExportForcePT2()
        Dim sDesc, sPath As String

        sDesc = ""

        ' The schedule entry is found through the id of the current game's glGA record, not
        ' through RTSGame itself.
        With glScheduleDB(glGA(glGlobal.RTSGame).id)
            sDesc = "Week " & .Week & " - " & glTeamDB(.t(0)).Name & " at " & glTeamDB(.t(1)).Name
        End With

        sPath = glUserPath & "2022-Overtime.txt"

        ' FileMode.Append creates the file when it does not exist and otherwise writes at its end.
        ' Closing the writer before the stream flushes the line.
        Dim fsText As New System.IO.FileStream(sPath, IO.FileMode.Append)

        Dim sw As New IO.StreamWriter(fsText)

        sw.WriteLine(sDesc)

        sw.Close()

        fsText.Close()

    End Sub

    ''' <summary>
    ''' Builds or extends the score summary for the last play of the current game. It first decides
    ''' whether the entry gets new drive statistics. It then stores the score, and then picks a
    ''' description from a scoring code (G.ScoringPts) and a play code (PBP.Play). A description
    ''' that matches no case stays empty, and the entry then keeps its score but gains no text.
    ''' </summary>
    Sub GetScoreLine()
        Dim bForcingOT As Boolean
        Dim sDesc, sPlay As String
        Dim iScorer, iScoringTeam, iScoreNo As Integer
        Dim iYardNo As Integer
        Dim iNoOfDrives, iNoOfScoreLines As Integer
        Dim PBP As c_PBP
        Dim G As c_Game
        Dim SL As c_Scoreline

        sDesc = ""
        ' Only the most recent play is examined. GetScoreLine has to be called right after the
        ' scoring play is added and before the next one.
        PBP = glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1)

        G = glGame(glGlobal.RTSGame)

        ' Scorer, scoring team and points code come from the game state and not from the play
        ' record. A ScoringUID of 0 is treated below as "no individual scorer", and the team name
        ' is used instead.
        iScorer = G.ScoringUID
        iScoringTeam = G.ScoringTeam
        iScoreNo = G.ScoringPts

        If PBP.PT2 Then
            iScorer = iScorer
        End If

        ' Overtime is forced when any of the three tests is true, each one comparing the current
        ' side's overtime possession count with its own limit. For example, with only OTC2021 on
        ' and OTPoss(G.Poss) = 3, the 3 > 2 test sets the flag, while OTC2019 alone would need at
        ' least 6.
        bForcingOT = False

        If glSeasonRules.OTC2019 And G.OTPoss(G.Poss) > 5 Then
            bForcingOT = True
        End If

        If glSeasonRules.OTC2021 And G.OTPoss(G.Poss) > 2 Then
            bForcingOT = True
        End If

        If glUserOpt.ForceOT Then
            If G.OTPoss(G.Poss) > 1 Then
                bForcingOT = True
            End If
        End If

        ' The export runs on every call while the flag is set, including calls for ordinary
        ' touchdowns, and not only for two-point tries.
        If bForcingOT Then
            bForcingOT = bForcingOT
            ExportForcePT2()
        End If

        ' A play code other than 8 that is not a two-point try counts as a new score and gets a
        ' fresh c_Scoreline. DTime is always taken from the last drive, while Plays and Yds are
        ' only filled in when that drive's Result is not -1.
        If Not (PBP.Play = 8) And Not PBP.PT2 Then
            SL = New c_Scoreline
            With glGA(glGlobal.RTSGame)
                SL.DTime = .GADrive(.GADrive.Count - 1).TimePoss
                If .GADrive(.GADrive.Count - 1).Result <> -1 Then
                    SL.Plays = .GADrive(.GADrive.Count - 1).NoOfPlays
                    SL.DTime = .GADrive(.GADrive.Count - 1).TimePoss
                    SL.Yds = .GADrive(.GADrive.Count - 1).YardsGained
                End If
            End With
            ' Records the clock time used, as G.OldSeconds minus G.LastTime. For example, 600 and
            ' 540 give 60.
            SL.QTime = (G.OldSeconds - G.LastTime)

            SL.Qtr = glGA(glGlobal.RTSGame).Quarter
            SL.Team = iScoringTeam
            glGA(glGlobal.RTSGame).GAScoreline.Add(SL)
            iNoOfScoreLines = glGA(glGlobal.RTSGame).GAScoreline.Count - 1
        Else
            iNoOfScoreLines = glGA(glGlobal.RTSGame).GAScoreline.Count - 1
        End If

        ' The stored score is the first row of Pts for each side (index 0, then side 0 or 1).
        If bForcingOT Then
            ' A good two-point try while forcing overtime records the score on the previous entry
            ' with 2 taken off the scoring side. For example, with Pts(0, Poss) = 22 it stores 20,
            ' because the full 22 goes on the separate PT2 entry added further down.
            If PBP.PT2 And PBP.Good Then
                glGA(glGlobal.RTSGame).GAScoreline(iNoOfScoreLines).Score(G.Poss) = glGA(glGlobal.RTSGame).Pts(0, G.Poss) - 2
                glGA(glGlobal.RTSGame).GAScoreline(iNoOfScoreLines).Score(1 - G.Poss) = glGA(glGlobal.RTSGame).Pts(0, 1 - G.Poss)
            Else
                glGA(glGlobal.RTSGame).GAScoreline(iNoOfScoreLines).Score(0) = glGA(glGlobal.RTSGame).Pts(0, 0)
                glGA(glGlobal.RTSGame).GAScoreline(iNoOfScoreLines).Score(1) = glGA(glGlobal.RTSGame).Pts(0, 1)
            End If
        Else
            glGA(glGlobal.RTSGame).GAScoreline(iNoOfScoreLines).Score(0) = glGA(glGlobal.RTSGame).Pts(0, 0)
            glGA(glGlobal.RTSGame).GAScoreline(iNoOfScoreLines).Score(1) = glGA(glGlobal.RTSGame).Pts(0, 1)
        End If

        ' The scoring-play description is built only when a new entry was just added. Tries go to
        ' the parenthesised branch further down.
        If Not (PBP.Play = 8) And Not PBP.PT2 Then
            ' In the lost-fumble branch the default text is the scoring team's name, and it is
            ' replaced by the player's name when ScoringUID is above 0.
            If PBP.FumbleLost Then
                sDesc = glTeamDB(G.Teams(iScoringTeam).ID).Name
                If iScorer > 0 Then
                    sDesc = fGetScorer(iScorer)
                End If
                ' Code 9 produces "SAFETY" text. A fumbled snap on play 9 is credited to the other
                ' team's snap, and a negative FumbleYds means the recoverer was tackled rather
                ' than simply recovering in the end zone.
                If iScoreNo = 9 Then
                    If PBP.Play = 9 And PBP.FumbledSnap Then
                        sDesc = glTeamDB(G.Teams(1 - iScoringTeam).ID).Name & " snap went out of end zone - SAFETY"
                    Else
                        If PBP.FumbleYds < 0 Then
                            sDesc = "Fumble recovered by " & sDesc & " tackled in end zone - SAFETY"
                        Else
                            sDesc = "Fumble recovered by " & sDesc & " in end zone - SAFETY"
                        End If
                    End If
                Else
                    If PBP.FumbleYds = 1 Then
                        sPlay = "yard"
                    Else
                        sPlay = "yards"
                    End If
                    ' A FumbleYds of 0 or less is written as a recovery in the end zone. A
                    ' positive value such as 17 gives " 17 yard fumble return".
                    If PBP.FumbleYds <= 0 Then
                        sDesc = sDesc & " fumble recovered in end zone"
                    Else
                        sDesc = sDesc & " " & Format(PBP.FumbleYds) & " yard fumble return"
                    End If
                End If
                If sDesc = "" Then
                    sDesc = ""
                End If
            Else
                Select Case iScoreNo
                    Case 9
                        ' The first Select only names the player, QB or blocked kick involved.
                        ' When it sets text, the suffix added below depends on the play: play 5
                        ' gets "in end zone", plays 18 and 39 get "through end zone", and all
                        ' others get "tackled in end zone".
                        Select Case PBP.Play
                            Case 1, 6, 11, 12, 17
                                sDesc = fGetPlayer()
                            Case 5
                                sDesc = fGetQBSL() & " sacked"
                                If iScorer > 0 Then
                                    sDesc = sDesc & " by " & fGetScorer(iScorer)
                                End If
                            Case 21, 32, 36
                                sDesc = fGetPlayer() & " fake field goal"
                            Case 10, 28, 30
                                sDesc = fGetPlayer() & " fake punt"
                            Case 39
                                sDesc = "Blocked quick kick"
                            Case 18
                                sDesc = "Blocked punt"
                            Case 2, 23, 24
                                sDesc = fGetQBSL() & " to " & fGetPlayer()
                        End Select
                        If sDesc <> "" Then
                            If PBP.YardLine = 1 Then
                                sPlay = "yard"
                            Else
                                sPlay = "yards"
                            End If
                            If PBP.Play = 5 Then
                                sDesc = sDesc & " in end zone - SAFETY"
                            ElseIf PBP.Play = 18 Or PBP.Play = 39 Then
                                sDesc = sDesc & " through end zone - SAFETY"
                            Else
                                sDesc = sDesc & " tackled in end zone - SAFETY"
                            End If
                        Else
                            ' Play codes not matched above fall through to a second Select that
                            ' writes the whole safety sentence. ReturnYds is expected to be
                            ' negative here.
                            iYardNo = PBP.ReturnYds
                            If iYardNo = -1 Then
                                sPlay = "yard"
                            Else
                                sPlay = "yards"
                            End If
                            Select Case PBP.Play
                                Case 25
                                    sDesc = glTeamDB(G.Teams(1 - iScoringTeam).ID).AKA & " snap went out of end zone - SAFETY"
                                Case 0
                                    If PBP.FumbledSnap And PBP.Play = 9 Then
                                        sDesc = glTeamDB(G.Teams(1 - iScoringTeam).ID).AKA & " snap went out of end zone - SAFETY"
                                    End If
                                Case 9
                                    If PBP.FumbledSnap Then
                                        sDesc = glTeamDB(G.Teams(1 - iScoringTeam).ID).AKA & " snap went out of end zone - SAFETY"
                                    Else
                                        ' The loss is shown as the negated return yardage. For
                                        ' example, ReturnYds = -4 gives "for a loss of 4 yards",
                                        ' and -1 is the only value that gives the singular "yard".
                                        sDesc = "Punt return by " & Trim(glUIDDB(PBP.ReturnedBy).Name) & " for a loss of " & Format(-iYardNo) & " " & sPlay & " - SAFETY"
                                    End If
                                Case 39
                                    sDesc = "Blocked quick kick through the end zone - SAFETY"
                                Case 18
                                    sDesc = "Blocked punt through the end zone - SAFETY"
                                Case 4, 31, 35
                                    sDesc = fGetIntSL() & " tackled in end zone - SAFETY"
                                Case 3
                                    ' Play code 3 becomes a holding safety when PenNo is 4. With
                                    ' any other penalty number, the QB is named for intentional
                                    ' grounding.
                                    If PBP.PenNo = 4 Then
                                        sDesc = "Holding enforced in end zone - SAFETY"
                                    Else
                                        sDesc = fGetQBSL() & " intentional grounding enforced in own end zone - SAFETY"
                                    End If
                                ' Any other play code credits whoever is recorded in ReturnedBy as
                                ' tackled in the end zone.
                                Case Else
                                    sDesc = Trim(glUIDDB(PBP.ReturnedBy).Name) & " tackled in own end zone - SAFETY"
                            End Select
                        End If
                    ' For codes 1 and 2, the yardage shown is Yards plus FumbleYds. For example,
                    ' Yards = 12 and FumbleYds = 3 give "15 yard run" or "15 yard pass from <QB>",
                    ' depending on the play code.
                    Case 1, 2
                        Select Case PBP.Play
                            Case 1, 11, 17
                                sDesc = fGetScorer(iScorer) & " " & Format(PBP.Yards + PBP.FumbleYds) & " yard run"
                                If PBP.Yards + PBP.FumbleYds = 0 Then
                                    PBP.Yards = PBP.Yards
                                End If
                            Case 10, 30
                                sDesc = fGetScorer(iScorer) & " " & Format(PBP.Yards + PBP.FumbleYds) & " yard run"
                            Case 28
                                sDesc = fGetScorer(iScorer)
                                sDesc = sDesc & " " & Format(PBP.Yards + PBP.FumbleYds) & " yard pass from "
                                sDesc = sDesc & fGetQBSL()
                                If PBP.Yards + PBP.FumbleYds = 0 Then
                                    PBP.Yards = PBP.Yards
                                End If
                            Case 32
                                sDesc = fGetScorer(iScorer)
                                sDesc = sDesc & " " & Format(PBP.Yards + PBP.FumbleYds) & " yard pass from "
                                sDesc = sDesc & fGetQBSL()
                                If PBP.Yards + PBP.FumbleYds = 0 Then
                                    PBP.Yards = PBP.Yards
                                End If
                            Case 21, 36
                                sDesc = fGetScorer(iScorer) & " " & Format(PBP.Yards + PBP.FumbleYds) & " yard run"
                                If PBP.Yards + PBP.FumbleYds = 0 Then
                                    PBP.Yards = PBP.Yards
                                End If
                            Case 6
                                sDesc = fGetScorer(iScorer) & " " & Format(PBP.Yards + PBP.FumbleYds) & " yard run"
                            Case 12
                                sDesc = fGetScorer(iScorer) & " " & Format(PBP.Yards + PBP.FumbleYds) & " yard run"
                                If PBP.Yards + PBP.FumbleYds = 0 Then
                                    PBP.Yards = PBP.Yards
                                End If
                            ' When a lateral follows a completed pass, only LateralYds is shown,
                            ' the scorer is the lateral's receiver and PBP.Player is named as the
                            ' one who lateralled. Without a lateral, Yards plus FumbleYds is used
                            ' as for the other plays.
                            Case 2
                                If PBP.LateralWR > 0 Then
                                    sDesc = fGetScorer(iScorer)
                                    sDesc = sDesc & " " & Format(PBP.LateralYds) & " yard pass from "
                                    sDesc = sDesc & fGetQBSL()
                                    sDesc = sDesc & " on lateral from " & Trim(glUIDDB(PBP.Player).Name)
                                Else
                                    sDesc = fGetScorer(iScorer)
                                    sDesc = sDesc & " " & Format(PBP.Yards + PBP.FumbleYds) & " yard pass from "
                                    sDesc = sDesc & fGetQBSL()
                                End If
                        End Select
                        If PBP.Yards + PBP.FumbleYds = 0 Then
                            PBP.Yards = PBP.Yards
                        End If
                    ' Code 3 covers return touchdowns. iYardNo holds ReturnYds and is used by the
                    ' kick-return cases, while fumbles and interceptions use their own yardage
                    ' fields.
                    Case 3
                        iYardNo = PBP.ReturnYds
                        If iYardNo = 1 Then
                            sPlay = "yard"
                        Else
                            sPlay = "yards"
                        End If
                        ' The fumble return distance is FumbleYds minus FumbleYardsAdjust, with
                        ' the same rule in both the College and the non-College branch. For
                        ' example, 30 - 2 gives "28 yard fumble return", and any result of 0 or
                        ' less reads "fumble recovered in end zone".
                        If PBP.FumbleTD Then
                            If iScorer = 0 Then
                                sDesc = glTeamDB(G.Teams(iScoringTeam).ID).Name
                            Else
                                sDesc = fGetScorer(iScorer)
                            End If
                            If glUserOpt.College Then
                                If PBP.FumbleYds - PBP.FumbleYardsAdjust <= 0 Then
                                    sDesc = sDesc & " fumble recovered in end zone"
                                Else
                                    sDesc = sDesc & " " & Format(PBP.FumbleYds - PBP.FumbleYardsAdjust)
                                    sDesc = sDesc & " yard fumble return"
                                End If
                            Else
                                If PBP.FumbleYds - PBP.FumbleYardsAdjust <= 0 Then
                                    sDesc = sDesc & " fumble recovered in end zone"
                                Else
                                    sDesc = sDesc & " " & Format(PBP.FumbleYds - PBP.FumbleYardsAdjust)
                                    sDesc = sDesc & " yard fumble return"
                                End If
                            End If
                        Else
                            Select Case PBP.Play
                                Case 4, 31, 35
                                    ' When a positive LateralYds exists, the player who took the
                                    ' lateral (LateralInt) is credited with the return, and the
                                    ' interceptor is named after "on lateral from". Otherwise
                                    ' InterceptedYds plus LateralYds below 1 is written as an
                                    ' interception in the end zone.
                                    If PBP.LateralYds > 0 Then
                                        sDesc = Trim(glUIDDB(PBP.LateralInt).Name)
                                        sDesc = sDesc & " " & Format(PBP.LateralYds)
                                        sDesc = sDesc & " yard interception return"
                                        sDesc = sDesc & " on lateral from " & fGetIntSL()
                                    Else
                                        If PBP.InterceptedYds + PBP.LateralYds < 1 Then
                                            sDesc = fGetIntSL()
                                            sDesc = sDesc & " interception in end zone"
                                        Else
                                            sDesc = fGetIntSL()
                                            sDesc = sDesc & " " & Format(PBP.InterceptedYds + PBP.LateralYds)
                                            sDesc = sDesc & " yard interception return"
                                        End If
                                    End If
                                Case 9
                                    sDesc = fGetScorer(iScorer)
                                    sDesc = sDesc & " " & Format(iYardNo) & " yard punt return"
                                Case 18
                                    If iScorer = 0 Then
                                        sDesc = glTeamDB(G.Teams(iScoringTeam).ID).Name
                                    Else
                                        sDesc = fGetScorer(iScorer)
                                    End If
                                    ' For returns of blocked punts, blocked quick kicks and
                                    ' blocked field goals, a ReturnYds below 1 is written as a
                                    ' recovery in the end zone rather than as a distance.
                                    If iYardNo < 1 Then
                                        sDesc = sDesc & " recovers blocked punt in end zone"
                                    Else
                                        sDesc = sDesc & " " & Format(iYardNo) & " yard blocked punt return"
                                    End If
                                Case 39
                                    If iScorer = 0 Then
                                        sDesc = glTeamDB(G.Teams(iScoringTeam).ID).Name
                                    Else
                                        sDesc = fGetScorer(iScorer)
                                    End If
                                    If iYardNo < 1 Then
                                        sDesc = sDesc & " recovers blocked quick kick in end zone"
                                    Else
                                        sDesc = sDesc & " " & Format(iYardNo) & " yard blocked quick kick return"
                                    End If
                                Case 19
                                    If iScorer = 0 Then
                                        sDesc = glTeamDB(G.Teams(iScoringTeam).ID).Name
                                    Else
                                        sDesc = fGetScorer(iScorer)
                                    End If
                                    If iYardNo < 1 Then
                                        sDesc = sDesc & " recovers blocked field goal in end zone"
                                    Else
                                        sDesc = sDesc & " " & Format(iYardNo) & " yard blocked field goal return"
                                    End If
                                Case 7
                                    If iScorer = 0 Then
                                        sDesc = glTeamDB(G.Teams(iScoringTeam).ID).Name
                                    Else
                                        sDesc = fGetScorer(iScorer)
                                    End If
                                    sDesc = sDesc & " " & Format(iYardNo) & " yard missed field goal return"
                                ' A kickoff return is credited to LateralKOR only when both
                                ' LateralKOR and LateralYds are positive. If either is 0, the
                                ' scorer's name and the full ReturnYds are used.
                                Case 14, 15, 16, 27
                                    If PBP.LateralKOR > 0 And PBP.LateralYds > 0 Then
                                        sDesc = Trim(glUIDDB(PBP.LateralKOR).Name)
                                        sDesc = sDesc & " " & Format(PBP.LateralYds) & " yard kickoff return on lateral from "
                                        sDesc = sDesc & Trim(glUIDDB(PBP.ReturnedBy).Name)
                                    Else
                                        sDesc = fGetScorer(iScorer)
                                        sDesc = sDesc & " " & Format(iYardNo) & " yard kickoff return"
                                    End If
                            End Select
                        End If
                    ' Field goal text uses PBP.FGLength, not the play's yardage fields.
                    Case 8
                        sDesc = fGetScorer(iScorer) & " " & Format(PBP.FGLength) & " yard field goal"
                End Select
            End If

            ' The text is appended with &= rather than assigned, so a later try can extend the
            ' same Desc.
            glGA(glGlobal.RTSGame).GAScoreline(iNoOfScoreLines).Desc &= sDesc

            If sDesc = "" Then
                sDesc = ""
            End If
        Else
            'Give non scoring, add play to force OT.
            sDesc = " ( "
            ' When overtime is forced, the opening " ( " is dropped, so the text goes onto its own
            ' PT2 entry without parentheses.
            If bForcingOT Then
                sDesc = ""
            End If

            ' Play 8 with Pt2Def describes a blocked extra point returned by the defence. Any
            ' other non-two-point try is a kick, with " missed" added when PBP.Good is false. For
            ' example, a good kick becomes " ( <kicker> kick )" after the previous description.
            If PBP.Pt2Def And PBP.Play = 8 Then
                sDesc &= fGetScorer(iScorer) & " returned blocked XP for 2 Pts"
            ElseIf Not PBP.PT2 Then
                sDesc &= fGetScorer(iScorer) & " kick"
                If Not PBP.Good Then
                    sDesc &= " missed"
                End If
            Else
                ' Only a good two-point try while forcing overtime adds a second entry, SL2. It is
                ' marked PT2 and filled with drive statistics the same way as a new score.
                ' iNoOfScoreLines is then moved to it, so the description below lands on SL2.
                If bForcingOT And PBP.Good Then
                    Dim SL2 As c_Scoreline
                    SL2 = New c_Scoreline
                    sDesc = ""
                    SL2.PT2 = True
                    With glGA(glGlobal.RTSGame)
                        SL2.DTime = .GADrive(.GADrive.Count - 1).TimePoss
                        If .GADrive(.GADrive.Count - 1).Result <> -1 Then
                            SL2.Plays = .GADrive(.GADrive.Count - 1).NoOfPlays
                            SL2.DTime = .GADrive(.GADrive.Count - 1).TimePoss
                            SL2.Yds = .GADrive(.GADrive.Count - 1).YardsGained
                        End If
                    End With

                    SL2.QTime = (G.OldSeconds - G.LastTime)
                    SL2.Qtr = glGA(glGlobal.RTSGame).Quarter
                    SL2.Team = iScoringTeam
                    glGA(glGlobal.RTSGame).GAScoreline.Add(SL2)
                    iNoOfScoreLines = glGA(glGlobal.RTSGame).GAScoreline.Count - 1
                    ' SL2 gets the full current score, which completes the split started above,
                    ' where the previous entry was stored 2 points lower.
                    glGA(glGlobal.RTSGame).GAScoreline(iNoOfScoreLines).Score(0) = glGA(glGlobal.RTSGame).Pts(0, 0)
                    glGA(glGlobal.RTSGame).GAScoreline(iNoOfScoreLines).Score(1) = glGA(glGlobal.RTSGame).Pts(0, 1)
                End If

                ' A failed two-point try while forcing overtime adds no text at all. Every other
                ' try names the play, and " No good" is added when it failed.
                If Not (bForcingOT And Not PBP.Good) Then
                    Select Case PBP.Play
                        Case 1, 6, 11, 17
                            sDesc &= fGetPlayer() & " run"
                        Case 12
                            sDesc &= fGetPlayer() & " sneak"
                        Case 2
                            sDesc &= fGetQBSL() & " pass to "
                            sDesc &= fGetPlayer()
                        Case 4
                            sDesc &= fGetQBSL() & " pass to "
                            sDesc &= fGetPlayer()
                            If PBP.Pt2Def Then
                                sDesc &= " was intercepted by " & fGetScorer(iScorer) & " and returned for 2 Pts."
                            Else
                                sDesc &= " was intercepted."
                            End If
                        Case 3
                            sDesc &= fGetQBSL() & " pass to "
                            sDesc &= fGetPlayer()
                            sDesc &= " was Incomplete."
                        Case 5
                            sDesc &= fGetQBSL() & " tackled for a loss."
                    End Select

                    If Not PBP.Good Then
                        sDesc &= " No good"
                    End If
                End If
            End If
            ' The closing " )" is added only when the opening " ( " was.
            If Not bForcingOT Then
                sDesc &= " )"
            End If

            If Trim(sDesc) = "(  )" Then
                sDesc = sDesc
            End If

            ' Adds the try text to whichever entry iNoOfScoreLines points to: the scoring entry
            ' before it, or SL2.
            glGA(glGlobal.RTSGame).GAScoreline(iNoOfScoreLines).Desc &= sDesc
        End If

        iNoOfDrives = -1

        ' The live scoreboard is only updated for a game other than glRTS.ThisGame, which
        ' indexes games from 0 like RTSGame, and only with the RTSScore option on.
        If glRTS.InProgress And glRTS.ThisGame <> glGlobal.RTSGame And glUserOpt.RTSScore Then
            ' The last RTSScores item is reused when it belongs to the same game, so back-to-back
            ' scores in one game overwrite a single item. A new item is added only when the list
            ' is empty or its last item is for another game.
            If glRTS.RTSScores.Count > 0 Then
                If glRTS.RTSScores(glRTS.RTSScores.Count - 1).Game <> glGlobal.RTSGame Then
                    glRTS.RTSScores.Add(New c_RTSScores)
                End If
            Else
                glRTS.RTSScores.Add(New c_RTSScores)
            End If
            ' The copied Desc is the entry's full accumulated text, including any try just
            ' appended, and Sec is taken from the live game clock in glGame.
            With glRTS.RTSScores(glRTS.RTSScores.Count - 1)
                .Game = glGlobal.RTSGame
                .Team = iScoringTeam
                .Desc = glGA(glGlobal.RTSGame).GAScoreline(iNoOfScoreLines).Desc
                .Score(0) = glGA(glGlobal.RTSGame).Pts(0, 0)
                .Score(1) = glGA(glGlobal.RTSGame).Pts(0, 1)
                .QTR = glGA(glGlobal.RTSGame).Quarter
                .Sec = glGame(glGlobal.RTSGame).Seconds
            End With
        End If

        G = Nothing

    End Sub

End Module
