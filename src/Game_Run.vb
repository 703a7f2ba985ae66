' Starts and runs a game on the shared slot glGame(glGlobal.RTSGame) and its companion
' glGA(glGlobal.RTSGame), either for interactive play or as a full AI simulation. RunGame chooses
' the path. An interactive game either continues via fLoadGame, or is reset, tossed and set up,
' and is then handed to ToGame locally or to the internet huddle. An AI game is reset, played to
' the end by AIGame and then finished. New games run OriginalSetup, which ends by calling OKtoGo,
' and OKtoGo applies the strength-of-schedule change before the QB hurry change because the latter
' reads the opponent Sack rating that SetSOS alters.
Imports System.Windows.Input

Module Game_Run
    Public Sub RunGame(ByVal bAI As Boolean)

        If Not bAI Then
            ' When fLoadGame returns True, no reset, toss or OriginalSetup runs on this path.
            If fLoadGame() Then


                LoadTime(glSeasonRules.SlowTime)
                glGame(glGlobal.RTSGame).AutoPlay = False

                If Not (glInternet.Connected And glInternet.AmIClient) Then
                    If glGame(glGlobal.RTSGame).InternetUpdate Or glSeasonOpt.InternetUpdate Then
                        ' The wait cursor is cleared while the question is shown and restored
                        ' afterwards.
                        Mouse.OverrideCursor = Nothing
                        RooMessage("Live Internet Update", "Do you wish to post internet updates during the game?", "", 4, True)
                        Mouse.OverrideCursor = Cursors.Wait
                        If glGlobal.MessageReturn = 1 Then SetupInternetUpdate()
                    End If
                End If

                ' On a connection this side marks ServerHuddle and calls InternetToGame only if
                ' ClientHuddle is already set.
                If glInternet.Connected Then
                    glInternet.WaitingFor = 8
                    SendInternetGame(True)
                    glInternet.ServerHuddle = True
                    If glInternet.ClientHuddle Then InternetToGame()
                Else
                    ToGame()
                    DoEvents()
                    glSeasonW.Refresh()
                    FallThrough(False)
                    UpdateStadium()
                End If
            Else
                ResetGame(False)
                SetPlayers()
                GetWeatherForecast()

                ' The toss result is copied into glGA so both objects agree. NeedToss leaves the
                ' toss open, unlike AIGame, which settles kickoff itself.
                glGame(glGlobal.RTSGame).Toss = fRand(2, 0) - 1
                glGA(glGlobal.RTSGame).Toss = glGame(glGlobal.RTSGame).Toss

                glGame(glGlobal.RTSGame).NeedToss = True

                OriginalSetup()
                GetGamePreviewRatings()
                SetPBP_Snap()

                If Not glInternet.Connected Then
                    With glGA(glGlobal.RTSGame)
                        ' Offline, when exactly one side has ControlNew, the other side is handed
                        ' to the AI for offense, defense and toss. When both or neither have it,
                        ' the AI flags are left as they are.
                        If glTeamDB(.TeamID(0)).ControlNew And Not glTeamDB(.TeamID(1)).ControlNew Then
                            glGame(glGlobal.RTSGame).Teams(1).AIDef = True
                            glGame(glGlobal.RTSGame).Teams(1).AIOff = True
                            glGame(glGlobal.RTSGame).Teams(1).AIToss = True
                        End If
                        If glTeamDB(.TeamID(1)).ControlNew And Not glTeamDB(.TeamID(0)).ControlNew Then
                            glGame(glGlobal.RTSGame).Teams(0).AIDef = True
                            glGame(glGlobal.RTSGame).Teams(0).AIOff = True
                            glGame(glGlobal.RTSGame).Teams(0).AIToss = True
                        End If
                    End With

                End If


                If Not (glInternet.Connected And glInternet.AmIClient) Then
                    If glGame(glGlobal.RTSGame).InternetUpdate Or glSeasonOpt.InternetUpdate Then
                        RooMessage("Live Internet Update", "Do you wish to post internet updates during the game?", "", 1, True)
                        If glGlobal.MessageReturn = 1 Then SetupInternetUpdate()
                    End If
                End If


                If glInternet.Connected Then
                    SendInternetGame(False)
                    glInternet.ServerHuddle = True
                    If glInternet.ClientHuddle Then InternetToGame()
                Else
                    ToGame()
                End If
            End If

        Else
            ResetGame(True)
            SetPlayers()
            GetWeatherForecast()
            AIGame()
            ' Injuries from the simulated game are cleared once AIGame returns.
            ClearGameInjuries()

            ' The result is finished here only when glRTS.InProgress is False. The finish screen
            ' appears only with GameFilm on and outside Preview.
            If Not glRTS.InProgress Then
                FinishMatch(False)
                If glSeasonOpt.GameFilm And Not glGlobal.Preview Then ShowFinish()
            End If
            glGlobal.StopWatch.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Derives each side's weather modifier, optionally recalculates defenses and applies the extra
    ''' point adjustment, then calls OKtoGo, so callers need only this one call.
    ''' </summary>
    Public Sub OriginalSetup()
        Dim cGame As c_Game

        cGame = glGame(glGlobal.RTSGame)
        ' 0.2 / 4 * 10 makes this half of -Weather(1,3) times the side's NoRatt, rounded with
        ' Math.Round's default to-even rule. Example: Weather(1,3) = 4 and NoRatt = 3 give -6.
        cGame.WeatherR(0) = CSng(Math.Round(0.2 * (-cGame.Weather(1, 3)) * cGame.NoRatt(0) / 4 * 10, 0))
        cGame.WeatherR(1) = CSng(Math.Round(0.2 * (-cGame.Weather(1, 3)) * cGame.NoRatt(1) / 4 * 10, 0))

        If glGlobalOpt.RecalcDef Then AdjustDefenses()

        Adjust2015XP()

        cGame = Nothing

        OKtoGo()


    End Sub

    ''' <summary>
    ''' Resets per-game AI state, applies the strength-of-schedule and QB hurry changes, settles the
    ''' clutch team and builds offense and defense profiles for both sides.
    ''' </summary>
    Sub OKtoGo()
        Dim cGame As c_Game

        cGame = glGame(glGlobal.RTSGame)

        cGame.LastManTeam = -1

        cGame.AdjustAI(0, 0) = True
        cGame.AdjustAI(1, 0) = True
        cGame.AdjustAI(0, 1) = True
        cGame.AdjustAI(1, 1) = True

        ' SetSOS must precede SetQBHurryAdj because it changes each team's Ratings.Sack, which
        ' SetQBHurryAdj reads as the opposing pass rush.
        SetSOS(False)
        SetQBHurryAdj()

        ' The side with the higher CGF becomes ClutchTeam, and a tie goes to side 1. ClutchDiff is
        ' the gap rounded to one decimal, so 82.34 against 79.1 gives 3.2.
        cGame.ClutchTeam = 1
        If cGame.Teams(0).Ratings.CGF > cGame.Teams(1).Ratings.CGF Then
            cGame.ClutchTeam = 0
        End If

        cGame.ClutchDiff = Math.Round(Math.Abs(cGame.Teams(cGame.ClutchTeam).Ratings.CGF - cGame.Teams(1 - cGame.ClutchTeam).Ratings.CGF), 1)
        CheckClutchNew()

        'from tradedraft stuff

        SetYearGame()
        GetProfile(0)
        GetProfile(1)
        GetDefenseProfile(0)
        GetDefenseProfile(1)

        cGame = Nothing
    End Sub

    ''' <summary>
    ''' Sets Clutch only when the CGF option is on and the game is in the fourth quarter or later;
    ''' the earlier exits leave Clutch unchanged.
    ''' </summary>
    Sub CheckClutchNew()

        Dim i As Integer

        If Not glGlobalOpt.CGF Then Exit Sub
        i = glOptions.ClutchPts
        If glSeasonRules.PT2 Then i += 1

        If glGA(glGlobal.RTSGame).Quarter < 4 Then Exit Sub
        ' The allowed margin is ClutchPts, plus one under PT2. Example: with ClutchPts 7 and PT2,
        ' a 21-14 score has a gap of 7, which is within 8, so Clutch becomes True.
        If Math.Abs(glGA(glGlobal.RTSGame).Pts(0, 0) - glGA(glGlobal.RTSGame).Pts(0, 1)) > i Then
            glGame(glGlobal.RTSGame).Clutch = False
        Else
            glGame(glGlobal.RTSGame).Clutch = True
        End If

    End Sub

    ''' <summary>
    ''' Shifts ratings toward the side with the higher schedule strength plus home bonus, using one
    ''' row of glTables.SOSCollege picked by the scaled gap. sProfile reads SAGSOS regardless of the
    ''' season option and gives the 3-point home bonus to side 1.
    ''' </summary>
    Sub SetSOS(Optional ByVal sProfile As Boolean = False)
        Dim tSOS(1) As Single
        Dim tDiff As Single
        Dim tTeam As Integer
        Dim cGame As c_Game

        cGame = glGame(glGlobal.RTSGame)

        If glSeasonOpt.SOS Or sProfile Then
            tSOS(0) = glTeamDB(cGame.Teams(0).ID).SAGSOS
            tSOS(1) = glTeamDB(cGame.Teams(1).ID).SAGSOS
        End If

        ' In college mode a zero on either side zeroes both, so only the home bonus can create a
        ' gap.
        If glUserOpt.College Then
            If tSOS(0) = 0 Or tSOS(1) = 0 Then
                tSOS(0) = 0
                tSOS(1) = 0
            End If
        End If

        If fOverrideHFA() Then
            If sProfile Then
                tSOS(1) += 3
            Else
                With cGame
                    ' Each side whose stadium matches the scheduled game's stadium gets 3, so both
                    ' sides or neither can gain.
                    If glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium = glTeamDB(.Teams(0).ID).Stadium Then tSOS(0) += 3
                    If glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium = glTeamDB(.Teams(1).ID).Stadium Then tSOS(1) += 3
                End With
            End If
        End If

        tDiff = Math.Abs(tSOS(0) - tSOS(1))

        tTeam = 0
        If tSOS(1) > tSOS(0) Then tTeam = 1
        ' Example: values 10 and 4 with SOSAdj 2 give tDiff 12 and SOSTeam 0. A zero gap exits
        ' before SOSTeam and SOSDiff are written, so they keep earlier values, and the cap keeps
        ' the row index at 60 or below.
        tDiff = Math.Round(CSng(tDiff * glOptions.SOSAdj), 0)
        If tDiff = 0 Then Exit Sub
        If tDiff > 60 Then tDiff = 60

        cGame.SOSTeam = tTeam
        cGame.SOSDiff = CInt(tDiff)

        ' The row is read as three-character numeric fields. Fields 1-3 and 4-6 raise PC and lower
        ' Sack for the favored and the other side, 7-9 and 10-12 adjust RunDef, and 19-21 and
        ' 22-24 adjust Intercept.
        With cGame.Teams(tTeam).Ratings
            .PC += Val(Mid$(glTables.SOSCollege(CInt(Math.Round(tDiff, 0))), 1, 3))
            .RunDef += Val(Mid$(glTables.SOSCollege(CInt(Math.Round(tDiff, 0))), 7, 3))
            .Sack -= Val(Mid$(glTables.SOSCollege(CInt(Math.Round(tDiff, 0))), 1, 3))
            .Intercept += Val(Mid$(glTables.SOSCollege(CInt(Math.Round(tDiff, 0))), 19, 3))
        End With

        With cGame.Teams(1 - tTeam).Ratings
            .PC += Val(Mid$(glTables.SOSCollege(CInt(Math.Round(tDiff, 0))), 4, 3))
            .RunDef += Val(Mid$(glTables.SOSCollege(CInt(Math.Round(tDiff, 0))), 10, 3))
            .Sack -= Val(Mid$(glTables.SOSCollege(CInt(Math.Round(tDiff, 0))), 4, 3))
            .Intercept += Val(Mid$(glTables.SOSCollege(CInt(Math.Round(tDiff, 0))), 22, 3))
        End With

        cGame = Nothing
    End Sub

    ''' <summary>
    ''' Adjusts each quarterback's HUR and Sack against the opposing team's Sack rating. The first
    ''' values seen are cached in QBHurOrig and QBSackOrig, so repeat calls start from the originals
    ''' instead of compounding.
    ''' </summary>
    Sub SetQBHurryAdj()

        Dim t As Integer, k As Integer
        Dim tQB As Single
        Dim tL1 As Integer
        Dim tH1 As Single, tH2 As Single
        Dim tH3 As Integer
        Dim cGame As c_Game

        cGame = glGame(glGlobal.RTSGame)

        For t = 0 To 1
            ' QB slots are read from index 1 of QBNos.
            For k = 1 To cGame.Teams(t).QBNos.Count - 1
                With cGame.Players(t).Players(glGame(glGlobal.RTSGame).Teams(t).QBNos(k))
                    'If the original Hurry has not been set, set it and store it
                    If glGame(glGlobal.RTSGame).QBHurOrig(k, t) = 0 Then
                        'Get the QB hurry rating
                        tQB = .QB.HUR
                        glGame(glGlobal.RTSGame).QBHurOrig(k, t) = CInt(tQB)
                    Else
                        tQB = glGame(glGlobal.RTSGame).QBHurOrig(k, t)
                    End If

                    ' Sack is cached the same way and is also restored from the cache on later
                    ' calls. A stored 0 counts as unset, so a 0 rating is re-read each time.
                    If glGame(glGlobal.RTSGame).QBSackOrig(k, t) = 0 Then
                        glGame(glGlobal.RTSGame).QBSackOrig(k, t) = CInt(.QB.Sack)
                    Else
                        .QB.Sack = glGame(glGlobal.RTSGame).QBSackOrig(k, t)
                    End If
                    'get difference from 99 hurry/sack
                    tL1 = CInt(101 - .QB.Sack)
                    tH1 = cGame.Teams(1 - t).Ratings.Sack
                    ' tH3 scales the opposing Sack rating by how far the original HUR sits below
                    ' 101. HUR then drops by tH3 from its original value and is capped at 99.
                    tH3 = CInt(Math.Round((tH1 * (101 - tQB) / 100), 0))
                    .QB.HUR = glGame(glGlobal.RTSGame).QBHurOrig(k, t) - tH3
                    If .QB.HUR > 99 Then .QB.HUR = 99


                    ' These steps reduce to ((101 - tQB) * tL1 + 20 * tH1) / (101 - tQB + tH3),
                    ' minus tL1 and rounded, then minus tH1. Example: HUR 81, Sack 71 and opposing
                    ' Sack 10 give tL1 30, tH3 2 and new HUR 79, and 800 / 22 - 30 rounds to 6, so
                    ' tH2 = -4.
                    tH2 = (101 - tQB) * tL1
                    tH2 = tH2 / 20
                    tH2 = tH2 / 500
                    tH2 = tH2 + (tH1 / 500)
                    tH2 = tH2 * 500
                    tH2 = tH2 * 20
                    If ((101 - tQB) + tH3) > 0 Then
                        tH2 = tH2 / ((101 - tQB) + tH3)
                        tH2 = CSng(Math.Round(tH2 - tL1, 0))
                    Else
                        tH2 = CSng(tH1)
                    End If
                    tH2 = tH2 - tH1

                    ' Continuing the example, Sack becomes 71 + 4 + (85 - 79) / 5 = 76.2 plus
                    ' Hur_SackAdj before the clamp below.
                    .QB.Sack = .QB.Sack - tH2
                    .QB.Sack = .QB.Sack + glOptions.Hur_SackAdj
                    .QB.Sack = .QB.Sack + (85 - .QB.HUR) / 5
                    ' Keeps Sack less the opponent's Sack rating (the sack line Engine_Pass reads)
                    ' within 2 to 98.
                    If .QB.Sack - tH1 < 2 Then .QB.Sack = 2 + tH1
                    If .QB.Sack - tH1 > 98 Then .QB.Sack = 98 + tH1

                End With
            Next

        Next

        cGame = Nothing
    End Sub

    'True while AIGame plays a game through, whose caller then finishes it (see GameOver)
    Public InAIGame As Boolean

    ''' <summary>
    ''' Plays a game from toss to final snap with no user input and leaves the finish to the caller.
    ''' </summary>
    Sub AIGame()
        InAIGame = True
        OriginalSetup()
        LoadTime(glSeasonRules.SlowTime)
        glGame(glGlobal.RTSGame).Toss = fRand(2, 0) - 1
        glGA(glGlobal.RTSGame).Toss = glGame(glGlobal.RTSGame).Toss
        ' The side other than Toss kicks off, and Poss below starts with that kicking side.
        glGame(glGlobal.RTSGame).KickOff = 1 - glGA(glGlobal.RTSGame).Toss
        glGA(glGlobal.RTSGame).TossChoice = 2
        ' Wind directions 1 to 4 give Left to side 0 when Toss is 1, and other directions give it
        ' to side 0 when Toss is 0, so exactly one side ends with Left True.
        Select Case fGetGameWeather(0).WindD
            Case 1 To 4
                If glGA(glGlobal.RTSGame).Toss = 1 Then
                    glGame(glGlobal.RTSGame).Left(0) = True
                    glGame(glGlobal.RTSGame).Left(1) = False
                Else
                    glGame(glGlobal.RTSGame).Left(1) = True
                    glGame(glGlobal.RTSGame).Left(0) = False
                End If
            Case Else
                If glGA(glGlobal.RTSGame).Toss = 0 Then
                    glGame(glGlobal.RTSGame).Left(0) = True
                    glGame(glGlobal.RTSGame).Left(1) = False
                Else
                    glGame(glGlobal.RTSGame).Left(1) = True
                    glGame(glGlobal.RTSGame).Left(0) = False
                End If
        End Select
        glGame(glGlobal.RTSGame).Poss = glGame(glGlobal.RTSGame).KickOff

        SetPBP_Snap()
        AIOffense(0)
        AIDefense()
        SetSDCB()
        ' Snap runs at least once and repeats until AllOver is set.
        Do
            Snap()
        Loop Until glGame(glGlobal.RTSGame).AllOver
        InAIGame = False
    End Sub

End Module
