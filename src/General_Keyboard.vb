' Turns key presses into game actions according to global menu state. While glGlobal.AP is set,
' only S does anything: it sets APStop for other code to read. Otherwise, on menu 1 submenu 6 the
' Ctrl keys step through teams in TeamSort order and redraw the team display. On menu 2, letter
' keys toggle the dice display and the decision and defensive-effects panels.
Imports System.Windows
Imports System.Windows.Input

Module General_Keyboard
    Public Sub ActualKeyDown(sender As Object, e As KeyEventArgs)
        If glGlobal.AP Then
            Select Case e.Key
                Case Key.S
                    glGlobal.APStop = True
            End Select
        Else
            If glGlobal.Menu = 1 And glGlobal.SubMenu = 6 Then
                Dim lAt As Integer = 0
                Select Case e.Key
                    Case Key.RightCtrl
                        ' Finds where the current team sits in TeamSort, checking slots 1 to
                        ' Count-1. If it is not found, lAt stays 0 and the step below lands on
                        ' slot 1. Example: with Count 33 and the team at slot 32, lAt becomes 33,
                        ' which is more than 32, so it wraps to 1.
                        For t = 1 To glTeamDB.Count - 1
                            If glGlobal.Team = glGlobal.TeamSort(t) Then
                                lAt = t
                                Exit For
                            End If
                        Next
                        lAt = lAt + 1
                        If lAt > glTeamDB.Count - 1 Then
                            lAt = 1
                        End If
                        glGlobal.Team = glGlobal.TeamSort(lAt)
                        DisplayTeam(glGlobal.TeamMenu)
                    Case Key.LeftCtrl
                        ' Same search as for RightCtrl, but this key steps backwards. Going back
                        ' from slot 1 wraps to Count-1. A team that is not found gives -1, which
                        ' also wraps to the last slot.
                        For t = 1 To glTeamDB.Count - 1
                            If glGlobal.Team = glGlobal.TeamSort(t) Then
                                lAt = t
                                Exit For
                            End If
                        Next
                        lAt = lAt - 1
                        If lAt < 1 Then
                            lAt = glTeamDB.Count - 1
                        End If
                        glGlobal.Team = glGlobal.TeamSort(lAt)
                        DisplayTeam(glGlobal.TeamMenu)
                End Select
            End If
            If glGlobal.Menu = 2 Then
                Select Case e.Key
                    Case Key.N
                        glGlobal.ShowDice = Not glGlobal.ShowDice
                        Game_ToGame.SetDiceDisplay()

                    Case Key.O
                        ' O, A and G each open their decision view only when TrackAI is on. Each
                        ' one also collapses the defensive-effects border.
                        If glUserOpt.TrackAI = True Then
                            ShowAIOffDecisions()
                            glSeasonW.bdr_DefEffects.Visibility = Visibility.Collapsed
                        End If
                    Case Key.D
                        ' D works as a toggle: it hides the chart if it is visible, and otherwise
                        ' hands off to ShowDefEffectsChart.
                        If glSeasonW.bdr_DefEffects.Visibility = Visibility.Visible Then
                            glSeasonW.bdr_DefEffects.Visibility = Visibility.Collapsed
                        Else
                            ShowDefEffectsChart()
                        End If

                    Case Key.A
                        If glUserOpt.TrackAI = True Then
                            ShowAIDefDecisions()
                            glSeasonW.bdr_DefEffects.Visibility = Visibility.Collapsed
                        End If
                    Case Key.G
                        If glUserOpt.TrackAI = True Then
                            ShowAIGFIDecisions()
                            glSeasonW.bdr_DefEffects.Visibility = Visibility.Collapsed
                        End If

                End Select
            End If
        End If
    End Sub
End Module
