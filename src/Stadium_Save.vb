' Leaves a game and returns to the menus, saving results unless the game is only a preview.
' Game_Save does nothing mid-play or while a toss is still needed. It hands off to the
' simultaneous-games dialog when the current game is finished but others are not. Otherwise it
' saves or clears preview injuries, stops the game sounds, restores the title screen and window
' title, and opens either the preview's source screen or the season menu.
Option Compare Binary

Imports System.Windows

Module Stadium_Save

    Public Sub Game_Save()
        With glGame(glGlobal.RTSGame)
            '*********************************CLOCKWATCH PROBLEMS
            If .Viewing Or .PlayInProgress Then Exit Sub
            If .NeedToss And Not glGlobal.PreviewGame Then Exit Sub
            'MAKE SURE THERE ARE NO GAMES IN PROGRESS
            If Not glGlobal.PreviewGame Then
                ' Applies only to real games. If the current game is archived while another
                ' simultaneous game is not, the dialog decides what happens and this routine
                ' stops.
                If glRTS.InProgress And glScheduleDB(glGA(glGlobal.RTSGame).id).Archived Then
                    For j = 0 To glRTS.NoGames - 1
                        If Not glScheduleDB(glGA(j).id).Archived Then
                            'GO TO FUNCTION THAT EXPLAINS THE FUTURE
                            ShowRTSINProgress()
                            Exit Sub
                        End If
                    Next j
                End If
            End If

            glGlobal.Preview = False
            glGlobal.Menu = 1
            ClearPCGrid(False)
            If glGlobal.PreviewGame = True Then
                ClearGameInjuries()
            Else
                ActuallySaveGame()
            End If

            glGlobal.RTSGame = 0
            StopGameLoop()
            StopGameIntroSound()
            StopFightSound()
            LoadBackground(glPath & "pictures\Title Screen.png", glSeasonW.dp_main)


            ' The window title gets one of three suffixes based on the registration state.
            If glRegister.Registered Then
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Registered)"

            ElseIf glRegister.Demo Then
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Demo)"

            Else
                glSeasonW.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Evaluation)"

            End If
            If glGlobal.PreviewGame Then
                ' A preview started from screen 3 goes back to that screen instead of the season
                ' menu; PreviewGame is cleared on both paths.
                Select Case glGlobal.LastScreenHold
                    Case 3
                        glGlobal.PreviewGame = False
                        HideShow(3)
                        ShowMenuNew(1, False)
                        glSeasonW.dp_menu.Visibility = Visibility.Visible
                        Exit Sub

                End Select
            End If
            glGlobal.PreviewGame = False
            SetSeasonMenu(1)
        End With
    End Sub

End Module
