''' <summary>
''' Rebuilds the in-memory games of a saved simulcast and saves them all when play closes. Resuming
''' loads one game per glRTS entry in order, so glGA and glGame indexes line up with entry i-1, and
''' then reopens the watched game.
''' </summary>
Module RTS_Resume

    Public Sub ResumeRTS()

        glGame.Clear()
        glGA.Clear()

        For i = 1 To glRTS.NoGames
            NewGame(False)
            glSeasonOpt.NextGame = glRTS.Games(i)
            glGlobal.RTSGame = glGA.Count - 1
            ' Unfinished games load their full state; archived games load only their glGA record,
            ' at the index just appended.
            If glScheduleDB(glRTS.Games(i)).Archived = False Then
                fLoadGame()
            Else
                fLoad_GA(glRTS.Games(i), False, glGA.Count - 1)
            End If
        Next

        ' If the watched game is already archived, the first unarchived entry becomes ThisGame,
        ' converted to a 0-based index. If every entry is archived, ThisGame is left unchanged.
        If glScheduleDB(glRTS.Games(glRTS.ThisGame + 1)).Archived = True Then
            For i = 1 To glRTS.NoGames
                If glScheduleDB(glRTS.Games(i)).Archived = False Then
                    glRTS.ThisGame = i - 1
                    Exit For
                End If
            Next
        End If

        glGlobal.RTSGame = glRTS.ThisGame
        glGame(glGlobal.RTSGame).AutoPlay = False
        LoadTime(glSeasonRules.SlowTime) : ToGame()

        DoEvents() : glSeasonW.Refresh()

        FallThrough(False)
        UpdateStadium()

    End Sub

    Public Sub ActuallySaveGame()

        If Not (glInternet.Connected = True And glInternet.AmIClient = True) Then

            ' The global itself is the loop variable, so SaveGame sees each game index in turn;
            ' archived games are not saved.
            For glGlobal.RTSGame = 0 To glGA.Count - 1

                If glScheduleDB(glGA(glGlobal.RTSGame).id).Archived = False Then SaveGame(glGA(glGlobal.RTSGame).id, glGlobal.RTSGame)

            Next

        End If

        If glRTS.InProgress = True Then FinishRTS()

        If glInternet.Connected = True Then SendMessage("GAME:CLOSE", False)

    End Sub

End Module
