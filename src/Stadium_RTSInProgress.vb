' Offers the player a modal choice when other simultaneous games are still unfinished: autoplay
' them all to the end, save and return to the schedule, or stay. ShowRTSINProgress builds the
' dialog into the module-level msg and shows it. The button tags reach RTSAction, which closes
' that same msg and carries out the choice. Autoplay steps glGlobal.RTSGame through every game, so
' each routine called inside the loop acts on the game being finished.
Option Compare Binary

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Stadium_RTSInProgress
    ''' <summary>
    ''' Kept at module level so RTSAction can close the dialog that ShowRTSINProgress opened.
    ''' </summary>
    Dim msg As New w_message
    Public Sub ShowRTSINProgress()
        'A GAME EXISTS THAT NEEDS TO BE CLOSED DOWN

        Dim NoRows As Integer = 6
        msg = New w_message
        With msg

            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            .Width = glSeasonW.ActualWidth / 3
            ' Six rows, each one twenty-fifth of the main window's height, with the dialog as tall
            ' as their total. For a 1000-pixel window that is 40-pixel rows and a 240-pixel
            ' dialog.
            .Height = glSeasonW.ActualHeight / 25 * NoRows
            Dim g As Grid
            g = New Grid
            .bdr_message.Child = g
            Dim rd As RowDefinition

            For i = 1 To NoRows
                rd = New RowDefinition
                rd.Height = New GridLength(glSeasonW.ActualHeight / 25)
                g.RowDefinitions.Add(rd)
            Next i

            g.HorizontalAlignment = HorizontalAlignment.Center
            g.ColumnDefinitions.Add(New ColumnDefinition)
            ' Row 0 holds the title and row 1 the explanation. The three buttons carry the tags
            ' that RTSAction matches.
            AddGridTB(g, "GAME SIMULCAST OPTIONS", glGlobal.hbrush, 0, 0, "BC", 18, 1, 1, "", "", 0, 0, 0)
            Dim str As String

            str = "There are still other games in progress.  You have three options:"
            AddGridTB(g, str, Brushes.White, 1, 0, "CW", 16, 1, 1, "", "", 0, 0, 0)

            g.Children.Add(AddButton("Autoplay games to a finish", "RTSFinish", 72, 2, 0, True, False, True, False, 1, 0, CInt(glSeasonW.ActualWidth / 3.4), 1, False, False, False, False, 1, ""))
            g.Children.Add(AddButton("Return to schedule screen to complete games later", "RTSReturn", 72, 3, 0, True, False, True, False, 1, 0, CInt(glSeasonW.ActualWidth / 3.4), 1, False, False, False, False, 1, ""))
            g.Children.Add(AddButton("Remain on this screen and complete games now", "RTSStay", 72, 4, 0, True, False, True, False, 1, 0, CInt(glSeasonW.ActualWidth / 3.4), 1, False, False, False, False, 1, ""))
        End With
        msg.Owner = glSeasonW
        ' Owned by the main window and shown modally, so this call returns only when the dialog
        ' closes.
        msg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Closes the dialog first, then shows the wait cursor for the whole action and clears it at
    ''' the end. RTSStay does nothing else.
    ''' </summary>
    Public Sub RTSAction(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim which As Object = CType(sender, FrameworkElement).Tag

        e.Handled = True
        msg.Close()
        Mouse.OverrideCursor = Cursors.Wait
        Select Case which
            Case "RTSFinish"
                'AUTOPLAY REMAINING GAMES
                Dim igame As Integer = glGlobal.RTSGame
                With glGlobal
                    ' The global game index itself is the loop variable, so AIOffense, AIDefense,
                    ' SetSDCB and Snap operate on the game being finished. It is reset to 0 after
                    ' the loop.
                    For .RTSGame = 0 To glRTS.NoGames - 1
                        ' Archived games are skipped. Every other game is unpaused (glRTS.Paused
                        ' is indexed from 1) and handed to the AI for both teams on offense and
                        ' defense.
                        If Not glScheduleDB(glGA(.RTSGame).id).Archived Then
                            glRTS.Paused(.RTSGame + 1) = False

                            Dim bSetPaused As Boolean = True
                            glGame(.RTSGame).AutoPlay = True
                            glGame(.RTSGame).ForceAutoPlay = True
                            With glGame(.RTSGame)
                                .Teams(0).AIDef = True
                                .Teams(0).AIOff = True
                                .Teams(1).AIDef = True
                                .Teams(1).AIOff = True
                            End With
                            AIOffense(0)
                            AIDefense()
                            SetSDCB()
                            ' Snap repeats until AllOver is set; this loop has no other exit.
                            Do
                                Snap()
                                If glGame(.RTSGame).AllOver Then
                                End If
                            Loop Until glGame(.RTSGame).AllOver
                            glGame(.RTSGame).ForceAutoPlay = False
                        End If
                    Next
                End With
                ' Once all games are over, the season is saved and the title screen and season
                ' menu are restored, as in RTSReturn.
                ActuallySaveGame()
                glGlobal.RTSGame = 0
                glGlobal.PreviewGame = False

                LoadBackground(glPath & "pictures\Title Screen.png", glSeasonW.dp_main)
                glGlobal.Menu = 1
                StopGameLoop()
                StopFightSound()
                StopGameIntroSound()

                SetSeasonMenu(1)

            Case "RTSReturn"
                'SAVE DATA AND RETURN
                ActuallySaveGame()
                glGlobal.RTSGame = 0
                glGlobal.PreviewGame = False

                StopGameLoop()
                StopGameIntroSound()
                StopFightSound()

                LoadBackground(glPath & "pictures\Title Screen.png", glSeasonW.dp_main)

                glGlobal.Menu = 1
                SetSeasonMenu(1)

            ' Staying needs no action beyond the dialog having closed.
            Case "RTSStay"

        End Select
        Mouse.OverrideCursor = Nothing
    End Sub

End Module
