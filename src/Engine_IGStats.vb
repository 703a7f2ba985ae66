''' <summary>
''' Turns the current play's results into broadcast-style commentary and stat popups for the game in
''' glGame(glGlobal.RTSGame). After a play, ShowIGStats plays any scoring animation chosen by
''' Animate and calls ShowIGScore when ShowStats.Score names a scoring team. It then walks the
''' ShowStats milestone flags and sends each one through WhichA, which chooses between a text
''' commentary line and an animated popup. SetLeadChange and ShowIGScore both compare the margin
''' before the score, read from the last play-by-play record, with the current margin in Pts, so the
''' lead counter must be updated before ShowIGScore reads it. ShowLastDrive separately announces
''' what the team with the ball needs to win or tie.
''' </summary>
Module Engine_IGStats
    ''' <summary>
    ''' Picks a late-game remark from d, the margin of the team with the ball. A tie, or a deficit
    ''' of one or two, calls for a winning field goal, and a deficit of three for a tying one.
    ''' fCanFG only decides between the "IN" and "Need" forms of those keys. A lead, or any deficit
    ''' outside the bands below, produces no remark.
    ''' </summary>
    Friend Sub ShowLastDrive()
        With glGame(glGlobal.RTSGame)
            Dim d As Integer = glGA(glGlobal.RTSGame).Pts(0, .Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - .Poss)
            If d > 0 Then
            ElseIf d >= -2 AndAlso Not d > 0 Then
                If fCanFG() Then
                    ShowComm("Stats\WinScore", "INFGToWin", "", False, False)
                Else
                    ShowComm("Stats\WinScore", "NeedFGToWin", "", False, False)
                End If
            ElseIf d = -3 Then
                If fCanFG() Then
                    ShowComm("Stats\WinScore", "INFGToTie", "", False, False)
                Else
                    ShowComm("Stats\WinScore", "NeedFGToTie", "", False, False)
                End If
            ElseIf d >= 0 - (.TDValue - 1) AndAlso Not d > -4 Then
                ShowComm("Stats\WinScore", "NeedTDToWin", "", False, False)
            ElseIf d = 0 - .TDValue Then
                ShowComm("Stats\WinScore", "NeedTDToTie", "", False, False)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Counts how many times the scoring team has gone ahead. ShowStats.Score holds the scoring
    ''' team's index plus one, so zero means nothing was scored on this play. A lead is counted only
    ''' when the team was level or behind before the score and is ahead after it: trailing 10-14 and
    ''' then scoring a touchdown to lead 16-14 gives ScoreOld -4 and ScoreNew 2, and the count goes
    ''' up.
    ''' </summary>
    Friend Sub SetLeadChange()
        With glGame(glGlobal.RTSGame)
            If .Play.ShowStats.Score > 0 Then
                Dim ScoringTeam As Integer = .Play.ShowStats.Score - 1
                Dim ScoreOld As Integer
                ' The last play-by-play record stores points from the offense's side, so the sign
                ' is flipped when the scoring team is not OldPoss.
                If ScoringTeam = .OldPoss Then
                    ScoreOld = glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).OffPts - glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).DefPts
                Else
                    ScoreOld = glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).DefPts - glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).OffPts
                End If
                ' Using 1 - index to find the opponent relies on team indexes being only 0 and 1.
                Dim ScoreNew As Integer = glGA(glGlobal.RTSGame).Pts(0, ScoringTeam) - glGA(glGlobal.RTSGame).Pts(0, 1 - ScoringTeam)
                Dim ScorePts As Integer = ScoreNew - ScoreOld
                If ScoreOld <= 0 And ScoreNew > 0 Then
                    .Lead(ScoringTeam) += 1
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs once after a play to present everything the play flagged in .Play.ShowStats, then
    ''' clears those flags. The order matters: the scoring animation comes first, then the score
    ''' commentary, then the milestones. The receiving-yardage branches also switch off Catches
    ''' before the Catches check is reached, so the plain catch count is not shown alongside a
    ''' milestone.
    ''' </summary>
    Friend Sub ShowIGStats()
        Dim playerID As Integer

        With glGame(glGlobal.RTSGame)
            ' Animation codes 1 to 14 pick the popup. Each title lists stat labels separated by
            ' asterisks, and the paired string gives one three-digit stat index per label, so
            ' "ATT*YDS*TD" with "010011013" maps ATT to 010, YDS to 011 and TD to 013. Autoplay
            ' games skip this block.
            If Not .AutoPlay Then
                Select Case .Animate
                    Case 1
                        AnimatePTD()
                    Case 2
                        Animate(.AnimateP, .AnimateT, "ATT*YDS*TD", "010011013", "TOUCHDOWN", False)
                    Case 3
                        Animate(.AnimateP, .AnimateT, "REC*YDS*TD", "078079081", "TOUCHDOWN", False)
                    Case 4
                        Animate(.AnimateP, .AnimateT, "", "", "TOUCHDOWN", False)
                    Case 5
                        Animate(.AnimateP, .AnimateT, "RET*YDS*TD", "059060061", "TOUCHDOWN", False)
                    Case 6
                        Animate(.AnimateP, .AnimateT, "RET*YDS*TD", "063064065", "TOUCHDOWN", False)
                    Case 7
                        Animate(.AnimateP, .AnimateT, "INT*YDS*TD", "020021022", "TOUCHDOWN", False)
                    Case 8
                        Animate(.AnimateP, .AnimateT, "XPM*XPA", "049048", "EXTRA POINT", False)
                    Case 9
                        Animate(.AnimateP, .AnimateT, "XPM*XPA", "049048", "MISSED Extra Point", False)
                    Case 10
                        Animate(.AnimateP, .AnimateT, "FGM*FGA", "037036", "FIELD GOAL", False)
                    Case 11
                        Animate(.AnimateP, .AnimateT, "FGM*FGA", "037036", "MISSED Field Goal", False)
                    Case 12
                        Animate(.AnimateP, .AnimateT, "", "", "TOUCHDOWN", False)
                    Case 13
                        Animate(.AnimateP, .AnimateT, "", "", "BLOCKED PUNT", False)
                    Case 14
                        Animate(.AnimateP, .AnimateT, "SAF", "026", "SAFETY", False)
                End Select
            End If

            Dim ScoringTeam As String = Trim(glTeamDB(glGA(glGlobal.RTSGame).TeamID(.OldPoss)).AKA)
            Dim DefensiveTeam As String = Trim(glTeamDB(glGA(glGlobal.RTSGame).TeamID(1 - .OldPoss)).AKA)
            If .YearGame Then
                ScoringTeam = fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(.OldPoss), False, False)
                DefensiveTeam = fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(1 - .OldPoss), False, False)
            End If
            If .Teams(.OldPoss).NickAll Then ScoringTeam = Trim(glTeamDB(glGA(glGlobal.RTSGame).TeamID(.OldPoss)).Nickname)
            If .Teams(.OldPoss).NickAll Then DefensiveTeam = Trim(glTeamDB(glGA(glGlobal.RTSGame).TeamID(1 - .OldPoss)).Nickname)

            ' Score commentary runs after the animation and before any milestone messages.
            If .Play.ShowStats.Score > 0 Then
                ShowIGScore()
            End If

            Dim iPlayer As Integer = 0
            Dim sPlayer As String = ""
            Dim statPlayer As String = ""
            Dim picFile As String = ""
            Dim Top As Boolean = False
            Dim iStat As Integer

            ' Season milestones pass True for bSeason, which WhichA forwards to Animate; the
            ' single-game milestones leave it False. Passing milestones always read
            ' VeryOriginalQB, not .Play.Player.
            If .Play.ShowStats.YPass3000 Then WhichA("Passing", "3000Pass", "", .Players(.OldPoss).Players(.Play.VeryOriginalQB).UID, .OldPoss, "ATT*CMP*YDS*TD", "002003004006", "3,000 Yards Passing", True)
            If .Play.ShowStats.YPass4000 Then WhichA("Passing", "4000Pass", "", .Players(.OldPoss).Players(.Play.VeryOriginalQB).UID, .OldPoss, "ATT*CMP*YDS*TD", "002003004006", "4,000 Yards Passing", True)

            If .Play.ShowStats.YPass300 Then
                playerID = .Players(.OldPoss).Players(.Play.VeryOriginalQB).StatID

                ' The misc text joins Data(3) and Data(2) with a hyphen; by the index string these
                ' are the CMP and ATT slots, giving text such as "22-31".
                WhichA("Passing", "300Pass", Format(glGA(glGlobal.RTSGame).GAStats(playerID).Data(3), "") & "-" & Format(glGA(glGlobal.RTSGame).GAStats(playerID).Data(2), ""), .Players(.OldPoss).Players(.Play.VeryOriginalQB).UID, .OldPoss, "ATT*CMP*YDS*TD", "002003004006", "300 Yards Passing")
            End If
            If .Play.ShowStats.YPass400 Then
                playerID = .Players(.OldPoss).Players(.Play.VeryOriginalQB).StatID

                WhichA("Passing", "400Pass", Format(glGA(glGlobal.RTSGame).GAStats(playerID).Data(3), "") & "-" & Format(glGA(glGlobal.RTSGame).GAStats(playerID).Data(2), ""), .Players(.OldPoss).Players(.Play.VeryOriginalQB).UID, .OldPoss, "ATT*CMP*YDS*TD", "002003004006", "400 Yards Passing")
            End If
            If .Play.ShowStats.YPass500 Then
                playerID = .Players(.OldPoss).Players(.Play.VeryOriginalQB).StatID

                WhichA("Passing", "500Pass", Format(glGA(glGlobal.RTSGame).GAStats(playerID).Data(3), "") & "-" & Format(glGA(glGlobal.RTSGame).GAStats(playerID).Data(2), ""), .Players(.OldPoss).Players(.Play.VeryOriginalQB).UID, .OldPoss, "ATT*CMP*YDS*TD", "002003004006", "500 Yards Passing")
            End If

            ' Rushing and receiving milestones use the player in slot .Play.Player. StatID selects
            ' that player's GAStats row, and UID identifies the same player to the popup.
            If .Play.ShowStats.YRush1000 Then
                playerID = .Players(.OldPoss).Players(.Play.Player).StatID

                WhichA("Rushing", "1000R", Format(glGA(glGlobal.RTSGame).GAStats(playerID).Data(10), ""), .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss, "ATT*YDS*TD", "010011013", "1,000 Yards Rushing", True)
            End If
            If .Play.ShowStats.YRush2000 Then
                playerID = .Players(.OldPoss).Players(.Play.Player).StatID

                WhichA("Rushing", "2000R", Format(glGA(glGlobal.RTSGame).GAStats(playerID).Data(10), ""), .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss, "ATT*YDS*TD", "010011013", "2,000 Yards Rushing", True)
            End If

            If .Play.ShowStats.YRec1000 Then
                playerID = .Players(.OldPoss).Players(.Play.Player).StatID

                WhichA("Receiving", "1000Rec", Format(glGA(glGlobal.RTSGame).GAStats(playerID).Data(78), ""), .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss, "REC*YDS*TD", "078079081", "1,000 Yards Receiving", True)
                ' Clearing Catches here keeps the generic catch-count message further down from
                ' firing on the same play.
                .Play.ShowStats.Catches = False
            End If

            If .Play.ShowStats.YR100 Then
                playerID = .Players(.OldPoss).Players(.Play.Player).StatID

                WhichA("Rushing", "100R", Format(glGA(glGlobal.RTSGame).GAStats(playerID).Data(10), ""), .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss, "ATT*YDS*TD", "010011013", "100 Yards Rushing")
            End If
            If .Play.ShowStats.YR200 Then
                playerID = .Players(.OldPoss).Players(.Play.Player).StatID

                WhichA("Rushing", "200R", Format(glGA(glGlobal.RTSGame).GAStats(playerID).Data(10), ""), .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss, "ATT*YDS*TD", "010011013", "200 Yards Rushing")
            End If
            ' A quarterback's own rushing milestone reuses the 100R key but reads VeryOriginalQB's
            ' stats.
            If .Play.ShowStats.YRQB100 Then
                playerID = .Players(.OldPoss).Players(.Play.VeryOriginalQB).StatID

                WhichA("Rushing", "100R", Format(glGA(glGlobal.RTSGame).GAStats(playerID).Data(10), ""), .Players(.OldPoss).Players(.Play.VeryOriginalQB).UID, .OldPoss, "ATT*YDS*TD", "010011013", "100 Yards Rushing")
            End If
            ' Defensive stats belong to the other side, 1 - OldPoss, with the player slot taken
            ' from PlayerSack. A count of one uses the Sacks1 key and a count of zero shows
            ' nothing.
            If .Play.ShowStats.Sacks Then
                iStat = .Players(1 - .OldPoss).Players(.Play.PlayerSack).StatID

                Dim sacks As Integer = CInt(glGA(glGlobal.RTSGame).GAStats(iStat).Data(24))
                If sacks > 0 Then
                    If sacks = 1 Then
                        WhichA("Defense", "Sacks1", Format(sacks, ""), .Players(1 - .OldPoss).Players(.Play.PlayerSack).UID, 1 - .OldPoss, "SACKS", "024", "SACK")
                    Else
                        WhichA("Defense", "Sacks", Format(sacks, ""), .Players(1 - .OldPoss).Players(.Play.PlayerSack).UID, 1 - .OldPoss, "SACKS", "024", "SACK")
                    End If
                End If
            End If
            ' Interceptions follow the same pattern as sacks, using PlayerInt and stat slot 20.
            If .Play.ShowStats.Ints Then
                iStat = .Players(1 - .OldPoss).Players(.Play.PlayerInt).StatID

                Dim ints As Integer = CInt(glGA(glGlobal.RTSGame).GAStats(iStat).Data(20))
                If ints > 0 Then
                    If ints = 1 Then
                        WhichA("Defense", "Ints1", Format(ints, ""), .Players(1 - .OldPoss).Players(.Play.PlayerInt).UID, 1 - .OldPoss, "INT*YDS*TD", "020021022", "INTERCEPTION")
                    Else
                        WhichA("Defense", "Ints", Format(ints, ""), .Players(1 - .OldPoss).Players(.Play.PlayerInt).UID, 1 - .OldPoss, "INT*YDS*TD", "020021022", "INTERCEPTION")
                    End If
                End If
            End If

            If .Play.ShowStats.YRec100 Then
                iStat = .Players(.OldPoss).Players(.Play.Player).StatID

                WhichA("Receiving", "100Rec", Format(glGA(glGlobal.RTSGame).GAStats(iStat).Data(78), ""), .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss, "REC*YDS*TD", "078079081", "100 Yards Receiving")
                .Play.ShowStats.Catches = False
            End If
            If .Play.ShowStats.YRec200 Then
                iStat = .Players(.OldPoss).Players(.Play.Player).StatID

                WhichA("Receiving", "200Rec", Format(glGA(glGlobal.RTSGame).GAStats(iStat).Data(78), ""), .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss, "REC*YDS*TD", "078079081", "200 Yards Receiving")
                .Play.ShowStats.Catches = False
            End If
            If .Play.ShowStats.YRec300 Then
                iStat = .Players(.OldPoss).Players(.Play.Player).StatID

                WhichA("Receiving", "300Rec", Format(glGA(glGlobal.RTSGame).GAStats(iStat).Data(78), ""), .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss, "REC*YDS*TD", "078079081", "300 Yards Receiving")
                .Play.ShowStats.Catches = False
            End If
            ' Fires only if no receiving-yardage milestone above fired on this play. The header is
            ' built from the count, so 5 gives "5 Catches".
            If .Play.ShowStats.Catches Then
                iStat = .Players(.OldPoss).Players(.Play.Player).StatID

                WhichA("Receiving", "Catches", Format(glGA(glGlobal.RTSGame).GAStats(iStat).Data(78), ""), .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss, "REC*YDS*TD", "078079081", Format(glGA(glGlobal.RTSGame).GAStats(iStat).Data(78), "") & " Catches")
            End If
            ' The touchdown totals read the TD slot of each title's index string: 81 for
            ' receiving, 13 for rushing and 6 for passing.
            If .Play.ShowStats.WRTD Then
                iStat = .Players(.OldPoss).Players(.Play.Player).StatID

                WhichA("Receiving", "WRTD", Format(glGA(glGlobal.RTSGame).GAStats(iStat).Data(81), ""), .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss, "REC*YDS*TD", "078079081", Format(glGA(glGlobal.RTSGame).GAStats(iStat).Data(81), "") & " Touchdowns")
            End If
            If .Play.ShowStats.RBTD Then
                iStat = .Players(.OldPoss).Players(.Play.Player).StatID

                WhichA("Rushing", "RBTD", Format(glGA(glGlobal.RTSGame).GAStats(iStat).Data(13), ""), .Players(.OldPoss).Players(.Play.Player).UID, .OldPoss, "ATT*YDS*TD", "010011013", Format(glGA(glGlobal.RTSGame).GAStats(iStat).Data(13), "") & " Touchdowns")
            End If
            If .Play.ShowStats.QBTD Then
                iStat = .Players(.OldPoss).Players(.Play.VeryOriginalQB).StatID

                WhichA("Passing", "QBTD", Format(glGA(glGlobal.RTSGame).GAStats(iStat).Data(6), ""), .Players(.OldPoss).Players(.Play.VeryOriginalQB).UID, .OldPoss, "ATT*CMP*YDS*TD", "002003004006", Format(glGA(glGlobal.RTSGame).GAStats(iStat).Data(6), "") & " Touchdowns")

            End If

            ' Punt remarks apply only when possession changed. The under-10 check is independent
            ' of the forward checks, and over 60 takes the stronger key, so a YardLine of 50 gives
            ' PuntForward and 65 gives PuntForwardGreat.
            If .Play.ShowStats.Punt Then
                If .Poss <> .OldPoss Then
                    If .YardLine < 10 Then ShowComm("Stats\Punt", "PuntBack", "", False, False)
                    If .YardLine > 60 Then
                        ShowComm("Stats\Punt", "PuntForwardGreat", "", False, False)
                    ElseIf .YardLine > 45 Then
                        ShowComm("Stats\Punt", "PuntForward", "", False, False)
                    End If
                End If
            End If

            ' A fresh c_SHowStats clears every flag, Score included, so nothing is announced twice
            ' on the next call.
            .Play.ShowStats = New c_SHowStats
        End With
    End Sub

    ''' <summary>
    ''' Sends one milestone to either text commentary or a popup. sFile picks the folder under
    ''' Stats, sStats the message key and sMisc the value inserted into the message. The remaining
    ''' arguments go to Animate unchanged.
    ''' </summary>
    Friend Sub WhichA(ByVal sFile As String, ByVal sStats As String, ByVal sMisc As String, ByVal sID As Integer, ByVal sPoss As Integer, ByVal sTitle As String, ByVal sStatString As String, ByVal sHeader As String, Optional ByVal bSeason As Boolean = False)
        If sID = Nothing Then sID = 0
        With glGame(glGlobal.RTSGame)
            ' In autoplay nothing is shown unless the game is being viewed, or game film is on
            ' outside preview. For example, autoplay with game film off and no viewing exits here.
            If .AutoPlay And Not .Viewing And (Not glSeasonOpt.GameFilm Or glGlobal.Preview) Then Exit Sub

            ' Game film in autoplay always uses text commentary, never a popup.
            If .AutoPlay And glSeasonOpt.GameFilm Then
                ShowComm("Stats\" & sFile, sStats, sMisc, False, False)
            Else
                ' Otherwise the user's ShowPopups option selects exactly one of text or popup.
                If Not glUserOpt.ShowPopups Then
                    ShowComm("Stats\" & sFile, sStats, sMisc, False, False)
                End If

                If glUserOpt.ShowPopups Then
                    Animate(sID, sPoss, sTitle, sStatString, sHeader, bSeason)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Writes the commentary for a score: a drive summary for an offensive touchdown, a
    ''' first-score, lead or deficit remark, and then the resulting margin. It reads the scorer from
    ''' ShowStats.Score and the pre-score margin from the last GAPBP record, so GAPBP and GADrive
    ''' must each hold at least one entry. Quarters past 4 are skipped.
    ''' </summary>
    Friend Sub ShowIGScore()
        Dim bNick As Boolean
        If glGA(glGlobal.RTSGame).Quarter > 4 Then Exit Sub

        With glGame(glGlobal.RTSGame)
            Dim ScoringTeam As Integer = .Play.ShowStats.Score - 1
            Dim sScoringTeam As String = Trim(glTeamDB(glGA(glGlobal.RTSGame).TeamID(ScoringTeam)).AKA)
            If .YearGame Then sScoringTeam = fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(ScoringTeam), False, False)
            ' The nickname flag set here is passed to every ShowComm1 call below.
            If .Teams(ScoringTeam).NickAll Then
                sScoringTeam = Trim(glTeamDB(glGA(glGlobal.RTSGame).TeamID(ScoringTeam)).Nickname)
                bNick = True
            End If
            Dim ScoreOld As Integer
            If ScoringTeam = .OldPoss Then
                ScoreOld = glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).OffPts - glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).DefPts
            Else
                ScoreOld = glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).DefPts - glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).OffPts
            End If
            Dim ScoreNew As Integer = glGA(glGlobal.RTSGame).Pts(0, ScoringTeam) - glGA(glGlobal.RTSGame).Pts(0, 1 - ScoringTeam)
            ' ScorePts is the points just scored, measured as the change in margin: going from -3
            ' to 4 gives 7.
            Dim ScorePts As Integer = ScoreNew - ScoreOld

            If ScoreOld <= 0 And ScoreNew > 0 Then
            End If
            Dim outString As String
            ' A last play code of 15 suppresses the drive summary, which otherwise appears only
            ' for a six-point score while possession is unchanged.
            If glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Play <> 15 Then
                If ScorePts = 6 And .Poss = .OldPoss Then
                    ' The article follows English pronunciation, because 8, 11, 18 and 80 to 89
                    ' begin with a vowel sound: an 11-play drive reads "An 11" and a 9-play drive
                    ' reads "A 9".
                    Select Case glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).NoOfPlays
                        Case 8, 11, 18
                            outString = "An " & Format(glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).NoOfPlays, "")
                        Case 80 To 89
                            outString = "An " & Format(glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).NoOfPlays, "")
                        Case Else
                            outString = "A " & Format(glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).NoOfPlays, "")
                    End Select
                    ShowComm1("Score\Score", "Drive", outString, Format(glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).YardsGained, ""), fGetThisTime(glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).TimePoss), False, "")
                End If
            End If


            ' When the points just scored equal the team's total, these are its first points. If
            ' the margin also equals them, the opponent has none: 3-0 from 0-0 is the first score
            ' of the game, while 3-7 is only the team's first score.
            If ScorePts = glGA(glGlobal.RTSGame).Pts(0, ScoringTeam) Then
                If ScorePts = ScoreNew Then
                    ShowComm1("Score\Score", "FirstScoreOfGame", sScoringTeam, "", "", bNick, "")
                Else
                    ShowComm1("Score\Score", "FirstScore", sScoringTeam, "", "", bNick, "")
                End If
            Else
                ' Lead(ScoringTeam) = 1 marks the team's first lead only if SetLeadChange has
                ' already counted this score, so SetLeadChange must run before this method.
                If ScoreNew > 0 And .Lead(ScoringTeam) = 1 And ScoreOld <= 0 Then
                    ShowComm1("Score\Score", "FirstLead", sScoringTeam, "", "", bNick, "")
                ElseIf ScoreOld <= 0 And ScoreNew > 0 Then
                    ShowComm1("Score\Score", "RetakeLead", sScoringTeam, Format(ScoreNew, ""), "", bNick, "")
                Else
                    ' A score that ties the game (ScoreNew 0) gets no remark here, and neither
                    ' does a one-point score.
                    If ScoreNew <> 0 Then
                        If ScoreOld > 0 Then
                            If ScorePts <> 1 Then
                                ShowComm1("Score\Score", "IncreaseLead", sScoringTeam, Format(ScoreNew, ""), "", bNick, "")
                            End If
                        Else
                            If ScorePts <> 1 Then
                                ShowComm1("Score\Score", "ReduceDeficit", sScoringTeam, Format(ScoreNew, ""), "", bNick, "")
                            End If
                        End If
                    End If
                End If
            End If

            ' The margin is shown without its sign, with singular "Point" only for 1; a margin of
            ' -4 gives "4 pts" under a Trail key.
            outString = Format(Math.Abs(ScoreNew), "")
            If Math.Abs(ScoreNew) = 1 Then
                outString += " Point"
            Else
                outString += " pts"
            End If
            ' A one-point score selects the Lead1 or Trail1 key, and a zero margin gives Tie
            ' whatever was scored.
            If ScoreNew > 0 Then
                If ScorePts = 1 Then
                    ShowComm1("Score\Score", "Lead1", sScoringTeam, outString, "", bNick, "")
                Else
                    ShowComm1("Score\Score", "Lead", sScoringTeam, outString, "", bNick, "")
                End If
            ElseIf ScoreNew < 0 Then
                If ScorePts = 1 Then
                    ShowComm1("Score\Score", "Trail1", sScoringTeam, outString, "", bNick, "")
                Else
                    ShowComm1("Score\Score", "Trail", sScoringTeam, outString, "", bNick, "")
                End If
            Else
                ShowComm1("Score\Score", "Tie", sScoringTeam, "", "", bNick, "")
            End If
        End With
    End Sub
End Module
