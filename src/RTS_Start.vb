' Sets up a batch of simultaneous games listed in glRTS. Each game is created, loaded and
' roster-checked, and each game that passes is switched to full AI autoplay and saved. The game
' matching glRTS.StartGame is then handed back to the user. Teams that fail the check are
' collected in mRoster, and any entry there cancels the whole batch. FinishRTS clears the batch
' once every game is archived.
Imports System.Windows.Input

Module RTS_Start

    ''' <summary>
    ''' Holds the names of teams that failed the roster check. Index 0 is unused, so UBound &gt; 0
    ''' means at least one team failed.
    ''' </summary>
    Dim mRoster() As String

    Public Sub StartRTS()

        ReDim mRoster(0)
        glGame.Clear()
        glGA.Clear()

        glRTS.InProgress = True
        Mouse.OverrideCursor = Cursors.Wait

        ' Starts at -1 so that the first increment gives slot 0; Games(i) for i = 1 to NoGames
        ' therefore lands in slot i - 1.
        glGlobal.RTSGame = -1

        For i = 1 To glRTS.NoGames
            glGlobal.RTSGame += 1
            glSeasonOpt.NextGame = glRTS.Games(i)
            PlayRTS()
        Next

        ' The games that passed were already saved, so a failure kills every created game and
        ' resets glRTS rather than playing part of the batch.
        If UBound(mRoster) > 0 Then
            Dim s As String = ""
            Dim i As Integer
            For i = 1 To UBound(mRoster)
                s = s + mRoster(i) + vbCr
            Next
            Mouse.OverrideCursor = Nothing
            RooMessage("Insufficient Players", s, "You must correct before playing this game", 2, True)
            Mouse.OverrideCursor = Nothing

            'kill all games
            For i = 0 To glGA.Count - 1
                KillSG(glGA(i).id)
            Next

            glRTS = New c_RTSDB
            Exit Sub

        End If


        For i = 1 To glRTS.NoGames
            ' Maps the 1-based Games position back to the 0-based slot. For example, if StartGame
            ' equals Games(3), slot 2 is selected.
            If glRTS.StartGame = glRTS.Games(i) Then glGlobal.RTSGame = i - 1
        Next
        glRTS.ThisGame = glGlobal.RTSGame

        ' PlayRTS turned on autoplay and AI for every passing game, so this game is switched back
        ' to user control here.
        glGame(glGlobal.RTSGame).AutoPlay = False

        For i = 0 To 1
            With glGame(glGlobal.RTSGame)
                .Teams(i).AIDef = False
                .Teams(i).AIOff = False
            End With
        Next

        ToGame()
        Mouse.OverrideCursor = Nothing

    End Sub

    Sub FinishRTS()
        Dim i As Integer

        ' Returns while any game's schedule entry is not yet archived; cleanup happens only when
        ' all of them are.
        For i = 0 To glRTS.NoGames - 1
            If glScheduleDB(glGA(i).id).Archived = False Then
                Exit Sub
            End If
        Next

        For i = 0 To glRTS.NoGames - 1
            KillSG(glGA(i).id)
        Next

        glGlobal.RTSGame = 0
        glRTS = New c_RTSDB

    End Sub

    Sub PlayRTS()
        Dim RStop As Integer

        NewGame(False)

        ' Uses the slot that StartRTS has just advanced; the glGame and glGA entries at this index
        ' both belong to this game.
        With glGA(glGlobal.RTSGame)
            .id = glSeasonOpt.NextGame

            glGame(glGlobal.RTSGame).NoInGameInj = fRand(2, 0) + 3

            GetDBTeamDB(glScheduleDB(glSeasonOpt.NextGame).t(0), 0, True, False)
            GetDBTeamDB(glScheduleDB(glSeasonOpt.NextGame).t(1), 1, True, False)

            SetYearGame()
        End With

        RStop = fRosterCheck()
        ' fRosterCheck codes: 1 flags team 0, 2 flags team 1, 3 flags both, and 0 flags neither.
        ' For example, a result of 3 appends both team names.
        If RStop = 1 Or RStop = 3 Then
            ReDim Preserve mRoster(UBound(mRoster) + 1)
            mRoster(UBound(mRoster)) = fGetYearName(glGA(glGlobal.RTSGame).TeamID(0))
        End If
        If RStop = 2 Or RStop = 3 Then
            ReDim Preserve mRoster(UBound(mRoster) + 1)
            mRoster(UBound(mRoster)) = fGetYearName(glGA(glGlobal.RTSGame).TeamID(1))
        End If


        'autoplay
        If RStop = 0 Then
            ' Only games that pass the check are prepared and saved, with AI running both sides.
            glGame(glGlobal.RTSGame).AutoPlay = True
            With glGame(glGlobal.RTSGame)
                .Teams(0).AIDef = True
                .Teams(0).AIOff = True
                .Teams(1).AIDef = True
                .Teams(1).AIOff = True
            End With

            ResetGame(True)
            SetPlayers()
            GetWeatherForecast()

            ' The toss is copied into glGA so that both records agree, and NeedToss leaves the
            ' toss itself still to be handled.
            glGame(glGlobal.RTSGame).Toss = fRand(2, 0) - 1
            glGA(glGlobal.RTSGame).Toss = glGame(glGlobal.RTSGame).Toss

            glGame(glGlobal.RTSGame).NeedToss = True
            OriginalSetup()
            SetPBP_Snap()
            GetGamePreviewRatings()
            SaveGame(glSeasonOpt.NextGame, glGlobal.RTSGame)
        End If

    End Sub

End Module
