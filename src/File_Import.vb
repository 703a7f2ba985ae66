''' <summary>
''' Loads each scheduled game's play data through fLoad_GA, skipping games that fail to load. For
''' each loaded game it shows optional progress text and, in a non-tourney playoff, copies the
''' loaded game's two teams into its schedule entry. It then calls FinishMatch on the game.
''' </summary>
Module File_Import


    'import PBP for games to boxscores
    Public Sub Refresh_BoxScores(Optional ByVal V9 As Boolean = False, Optional bRefresh As Boolean = False)

        Dim c As Integer
        For c = 1 To glScheduleDB.Count - 1
            ' Loop position c is mapped through glScheduleNos to the schedule index i, which is
            ' used for both loading and the schedule writes.
            Dim i As Integer = glScheduleNos(c)

            If fLoad_GA(i, True, 0) Then

                If V9 Then
                    glGA(glGlobal.RTSGame).id = i
                    glGlobal.V9Msg.Text = "Importing " & Format(c) & " of " & Format(glScheduleDB.Count - 1)
                    glGlobal.V9Msg.Refresh
                End If

                If bRefresh Then
                    glGlobal.ResetMsg.Text = "Refreshing " & Format(c) & " of " & Format(glScheduleDB.Count - 1)
                    glGlobal.ResetMsg.Refresh
                End If

                'update playoff schedule for those games played
                If glSeasonOpt.Playoff And Not glSeasonOpt.Tourney Then

                    If Not glScheduleDB(i).t(0) = glGA(glGlobal.RTSGame).TeamID(0) Then
                        glScheduleDB(i).t(0) = glGA(glGlobal.RTSGame).TeamID(0)
                    End If
                    If Not glScheduleDB(i).t(1) = glGA(glGlobal.RTSGame).TeamID(1) Then
                        ' The stadium is replaced only when it was the old t(1) team's own
                        ' stadium, so any other stadium is kept. This check must run before t(1)
                        ' is overwritten.
                        If glTeamDB(glScheduleDB(i).t(1)).Stadium = glScheduleDB(i).Stadium Then
                            glScheduleDB(i).Stadium = glTeamDB(glGA(glGlobal.RTSGame).TeamID(1)).Stadium
                        End If
                        glScheduleDB(i).t(1) = glGA(glGlobal.RTSGame).TeamID(1)
                    End If

                End If

                ' FinishMatch runs after the schedule entry is updated for each loaded game.
                FinishMatch(True)

            End If
        Next

    End Sub

End Module
