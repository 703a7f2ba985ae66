' Sets up and starts the next scheduled game. fPlayNext skips byes, builds one fresh game record
' through NewGame, loads both teams and checks their rosters. It then hands off to RunGame in one
' of three ways: as an all-AI game, after an internet setup, or after PreviewGame has simulated a
' batch of AI games to produce a preview score. Every routine works on the shared lists glGame and
' glGA at index glGlobal.RTSGame. fPlayNext sets that index to 0 just before NewGame(True) leaves
' a single game in glGame.
Imports System.Windows.Input
Module Play_Next
    ''' <summary>
    ''' Appends a blank game to glGame, creates both sides' team, preview and player objects, and
    ''' seeds each player list with one empty stats entry. With bClear, glGame and glGA are emptied
    ''' first, so the new game sits at index 0.
    ''' </summary>
    Public Sub NewGame(ByVal bClear As Boolean)
        If bClear Then
            glGame.Clear()
            glGA.Clear()
        End If
        glGame.Add(New c_Game)
        ClearGA()
        ' Index of the game just added. Without bClear this is the end of the list, which need not
        ' be glGlobal.RTSGame.
        Dim x As Integer = glGame.Count - 1
        With glGame(x)
            .Teams(0) = New c_GameTeams
            .Teams(1) = New c_GameTeams
            .Preview(0) = New c_Preview
            .Preview(1) = New c_Preview
            .Players(0) = New c_GamePlayers
            .Players(1) = New c_GamePlayers
            .Players(0).Players.Clear()
            .Players(0).Players.Add(New c_PlayerStats)
            .Players(1).Players.Clear()
            .Players(1).Players.Add(New c_PlayerStats)
            .Left(0) = True
            .Defense = New c_Def

        End With
    End Sub
    ''' <summary>
    ''' Returns 1 when the roster check fails and nothing is played, otherwise 0, including for a
    ''' bye. bSave runs the game without loading teams here, and bAuto runs it with the AI on both
    ''' sides and no preview.
    ''' </summary>
    Public Function fPlayNext(Optional ByVal bSave As Boolean = False, Optional ByVal bAuto As Boolean = False) As Integer
        fPlayNext = 0
        ' A team id of 0 on either side marks a bye, so nothing is set up and the result stays 0.
        If glScheduleDB(glSeasonOpt.NextGame).t(0) = 0 Or glScheduleDB(glSeasonOpt.NextGame).t(1) = 0 Then
            'It is a team on bye
        Else
            ' RTSGame must be 0 before NewGame(True), because that call clears the lists and adds
            ' the only game at index 0.
            glGlobal.RTSGame = 0
            glGlobal.StopWatch = New Stopwatch
            glGlobal.StopWatch.Start()
            NewGame(True)


            ' The server builds a $-separated game string: the year here, then the week, t(0) and
            ' t(1) once the teams are loaded, as year$week$t0$t1.
            If glInternet.AmIServer Then glInternet.GameString = glGlobal.Year
            If bSave Then
                RunGame(False)
            Else

                ' This block needs glGA to hold an entry at RTSGame once NewGame has run. The
                ' schedule's t(0) loads into side 0 and t(1) into side 1.
                With glGA(glGlobal.RTSGame)

                    .id = glSeasonOpt.NextGame

                    glGame(glGlobal.RTSGame).NoInGameInj = (fRand(2, 0) + 3)   'Determines how many injuries will occur in game
                    GetDBTeamDB(glScheduleDB(glSeasonOpt.NextGame).t(0), 0, True, False)
                    GetDBTeamDB(glScheduleDB(glSeasonOpt.NextGame).t(1), 1, True, False)
                    If glInternet.AmIServer Then
                        glInternet.GameString += "$" & Format(glScheduleDB(glSeasonOpt.NextGame).Week)
                        glInternet.GameString += "$" & Format(glScheduleDB(glSeasonOpt.NextGame).t(0))
                        glInternet.GameString += "$" & Format(glScheduleDB(glSeasonOpt.NextGame).t(1))
                    End If

                    SetYearGame()
                End With
                'Insert roster check to make sure you can play this game

                Dim i As Integer = fRosterCheck()
                If i > 0 Then
                    glGlobal.GoodGame = False
                    Dim s1 As String = ""
                    Dim s2 As String = ""
                    If i = 1 Or i = 3 Then s1 = fGetYearName(glGA(glGlobal.RTSGame).TeamID(0))
                    If i = 2 Then s1 = fGetYearName(glGA(glGlobal.RTSGame).TeamID(1))
                    If i = 3 Then s2 = fGetYearName(glGA(glGlobal.RTSGame).TeamID(1))
                    RooMessage("Insufficient Players", s1 & vbCr & s2, "You must correct before playing this game", 2, True)
                    ' Clears any cursor override before returning 1, so the pointer is not left in
                    ' a busy state.
                    Mouse.OverrideCursor = Nothing
                    fPlayNext = 1
                Else
                    If bAuto Then
                        glGame(glGlobal.RTSGame).AutoPlay = True
                        With glGame(glGlobal.RTSGame)
                            .Teams(0).AIDef = True
                            .Teams(0).AIOff = True
                            .Teams(1).AIDef = True
                            .Teams(1).AIOff = True
                        End With
                        RunGame(True)
                    Else
                        ' Both branches rebuild the game and GA at RTSGame and reload the teams,
                        ' keeping only the injury count drawn above, before RunGame(False) starts
                        ' play.
                        If glInternet.Connected Then
                            SetUpInternetGame() 'Inserts the Teams/Game/GA Stuff
                        Else
                            PreviewGame()
                        End If

                        RunGame(False)
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Replaces the current game and GA with fresh objects and reloads both teams, discarding what
    ''' fPlayNext loaded except its in-game injury count.
    ''' </summary>
    Public Sub SetUpInternetGame()
        'INTERNET WORKS
        Dim iInj As Integer = glGame(glGlobal.RTSGame).NoInGameInj
        glGame(glGlobal.RTSGame) = New c_Game  'Fresh box score
        With glGame(glGlobal.RTSGame)
            .NoInGameInj = iInj
            .Teams(0) = New c_GameTeams
            .Teams(1) = New c_GameTeams
            .Preview(0) = New c_Preview
            .Preview(1) = New c_Preview
            .Players(0) = New c_GamePlayers
            .Players(1) = New c_GamePlayers
            .Players(0).Players.Clear()
            .Players(0).Players.Add(New c_PlayerStats)
            .Players(1).Players.Clear()
            .Players(1).Players.Add(New c_PlayerStats)
            .Left(0) = True
            .Defense = New c_Def
        End With
        glGA(glGlobal.RTSGame) = New c_GA
        With glGA(glGlobal.RTSGame)
            ' GATeam is sized 181 by 2, with one column per side.
            .GATeam = New Int64(180, 1) {}
            .id = glSeasonOpt.NextGame
            .GAStats.Clear()
            .GAStats.Add(New c_Stats1_COL(90))
            .GAStats.Add(New c_Stats1_COL(90))
            .GADrive.Clear()
            .GADrive.Add(New c_BigDrive)
            .GAPBP.Clear()
            .GAPBP.Add(New c_PBP)
            .GAScoreline.Clear()
            .GAScoreline.Add(New c_Scoreline)
            .MVP = New c_GameMVP()
            .GAS = New c_GAS
            .PlayCalling = New c_PlayCalling
            .FilmComm.Clear()
            .FilmComm.Add(New c_FilmComm)
            .FilmHeader.Clear()
            .FilmHeader.Add(New c_FilmHeader)
            ' Teams load only after the objects are replaced, so the reload writes into the new
            ' game and GA.
            GetDBTeamDB(glScheduleDB(glSeasonOpt.NextGame).t(0), 0, True, False)
            GetDBTeamDB(glScheduleDB(glSeasonOpt.NextGame).t(1), 1, True, False)
            SetYearGame()
        End With
    End Sub
    ''' <summary>
    ''' Plays x AI-only games on fresh copies of the matchup and records each final score. x comes
    ''' from SATLineGames with a floor of 1. Pass x + 1 then builds the real game, and its
    ''' PreviewScore gets the summed scores of the middle-ranked simulations.
    ''' </summary>
    Public Sub PreviewGame()
        'Setup AI Game           
        Dim x, Low, High As Integer
        x = glGlobalOpt.SATLineGames
        If x < 1 Then x = 1
        ' Rows 1 to x hold team 0 and team 1 points for each simulation, and row 0 is never
        ' filled.
        Dim ScoreSort(x, 1) As Integer
        Dim first_el() As Integer
        Dim SWAPPED As Boolean
        Dim Swap As Integer
        ' The in-game injury count fPlayNext drew is kept in every fresh game below.
        Dim iInj As Integer = glGame(glGlobal.RTSGame).NoInGameInj
        glGlobal.Preview = True
        ' Each pass replaces the game and GA objects, so no stats carry over from the previous
        ' simulation.
        For i As Integer = 1 To x + 1
            glGame(glGlobal.RTSGame) = New c_Game  'Fresh box score
            With glGame(glGlobal.RTSGame)
                .NoInGameInj = iInj
                .Teams(0) = New c_GameTeams
                .Teams(1) = New c_GameTeams
                .Preview(0) = New c_Preview
                .Preview(1) = New c_Preview
                .Players(0) = New c_GamePlayers
                .Players(1) = New c_GamePlayers
                .Players(0).Players.Clear()
                .Players(0).Players.Add(New c_PlayerStats)
                .Players(1).Players.Clear()
                .Players(1).Players.Add(New c_PlayerStats)
                .Left(0) = True
                .Defense = New c_Def
            End With
            glGA(glGlobal.RTSGame) = New c_GA
            With glGA(glGlobal.RTSGame)
                .GATeam = New Int64(180, 1) {}
                .id = glSeasonOpt.NextGame
                .GAStats.Clear()
                .GAStats.Add(New c_Stats1_COL(90))
                .GAStats.Add(New c_Stats1_COL(90))
                .GADrive.Clear()
                .GADrive.Add(New c_BigDrive)
                .GAPBP.Clear()
                .GAPBP.Add(New c_PBP)
                .GAScoreline.Clear()
                .GAScoreline.Add(New c_Scoreline)
                .MVP = New c_GameMVP
                .GAS = New c_GAS
                .PlayCalling = New c_PlayCalling
                .FilmComm.Clear()
                .FilmComm.Add(New c_FilmComm)
                .FilmHeader.Clear()
                .FilmHeader.Add(New c_FilmHeader)
            End With

            ' On the last pass Preview turns off before loading. The real game's teams therefore
            ' load with the preview flag False, while the simulations load with it True.
            If i = x + 1 Then glGlobal.Preview = False
            GetDBTeamDB(glScheduleDB(glSeasonOpt.NextGame).t(0), 0, True, glGlobal.Preview)
            GetDBTeamDB(glScheduleDB(glSeasonOpt.NextGame).t(1), 1, True, glGlobal.Preview)
            SetYearGame()
            If i < x + 1 Then
                glGame(glGlobal.RTSGame).AutoPlay = True 'Flag so no in game updates will occur
                With glGame(glGlobal.RTSGame)
                    .Teams(0).AIDef = True
                    .Teams(0).AIOff = True
                    .Teams(1).AIDef = True
                    .Teams(1).AIOff = True
                End With
                ResetGame(True)
                SetPlayers()
                GetWeatherForecast()
                AIGame()
                Game_PreGameInj.ClearGameInjuries()
                ' The score kept for ranking is read from Pts(0, 0) and Pts(0, 1) after AIGame
                ' finishes.
                ScoreSort(i, 0) = glGA(glGlobal.RTSGame).Pts(0, 0)
                ScoreSort(i, 1) = glGA(glGlobal.RTSGame).Pts(0, 1)

            Else
                x = x

            End If
        Next

        ' first_el holds simulation numbers 1 to x, so the sort reorders these indexes and leaves
        ' ScoreSort in place.
        ReDim first_el(x)
        For c_el As Integer = 1 To x
            first_el(c_el) = c_el
        Next

        ' Bubble sort in which SWAPPED means a pass had no swaps: it is set True at the start of
        ' each pass and cleared on any swap. Order is by team 0 margin, largest first, so margins
        ' 7, -3, 14 end as 14, 7, -3.
        SWAPPED = False
        Do
            SWAPPED = True
            For i As Integer = 1 To x - 1
                If ScoreSort(first_el(i), 0) - ScoreSort(first_el(i), 1) < ScoreSort(first_el(i + 1), 0) - ScoreSort(first_el(i + 1), 1) Then
                    Swap = first_el(i)
                    first_el(i) = first_el(i + 1)
                    first_el(i + 1) = Swap
                    SWAPPED = False
                End If
            Next

        Loop Until SWAPPED

        ' Trims roughly the top and bottom tenth by margin. CInt rounds half to even, so x = 10
        ' keeps ranks 1 to 9 and drops only the lowest margin. x = 20 keeps 2 to 18, and x = 1
        ' keeps rank 1 after the floor.
        Low = CInt(x * 0.1)
        High = CInt(x * 0.9)
        If Low < 1 Then Low = 1
        If High < 1 Then High = 1
        ' PreviewScore is a running sum over High - Low + 1 simulations, not an average, and it is
        ' added to the fresh game built on the last pass.
        For c As Integer = Low To High
            glGame(glGlobal.RTSGame).PreviewScore(0) += ScoreSort(first_el(c), 0)
            glGame(glGlobal.RTSGame).PreviewScore(1) += ScoreSort(first_el(c), 1)
        Next
        glGlobal.Preview = False
    End Sub
End Module
