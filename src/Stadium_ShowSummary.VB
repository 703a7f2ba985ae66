Option Strict Off
Option Explicit On

Imports System.Windows

Module Stadium_ShowSummary
    Public Sub ShowStadiumSummary()
        'This shows the post-game summary of a stadium playing game.
        Dim bMyGame As Boolean
        Dim g As System.Windows.Controls.Grid

        'find out if I'm playing this game
        bMyGame = True
        If glRTS.InProgress = True Then bMyGame = (glGlobal.RTSGame = glRTS.ThisGame)

        If bMyGame = True Then
            DisplayScoreboard(True)

            g = glSeasonW.g_playcall

            SetGrid(g, 1, 5, glSeasonW.ActualHeight / 40, "11911")
            AddGridRow(g, glSeasonW.ActualHeight / 40 * 7)
            g.VerticalAlignment = VerticalAlignment.Top

            ShowTopPerformers(g, glSeasonW.ActualWidth / 6.5, True)


            AddGridRow(g, glSeasonW.ActualHeight / 40 * 14)
            ShowRecapSummary(g, False)

            AddGridRow(g, glSeasonW.ActualHeight / 40 * 7)

            ShowTopPerformersDef(g, glSeasonW.ActualWidth / 6.5, True)

            AddGridRow(g, 0)

            ShowGameMVP(g)

            glGame(glGlobal.RTSGame).PlayInProgress = False

            AddGridRow(g, glSeasonW.ActualHeight / 40)
            If (glInternet.Connected = True) And (glInternet.AmIClient = True) Then

            Else
                g.Children.Add(AddButton("Close", "1", 213, g.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 20), 10, False, False, False, False, 1, ""))
            End If

            glSeasonW.bdr_playcall.Visibility = Visibility.Visible
            glSeasonW.bdr_OtherStuff.Visibility = Visibility.Collapsed
        End If


    End Sub

    Public Sub ShowAutoWatchSummary()
        'This shows the post-game summary of a stadium autowatch game.
        Dim bMyGame As Boolean
        Dim g As System.Windows.Controls.Grid

        bMyGame = True
        If glGame(glGlobal.RTSGame).Viewing = True Then
            MakeSureNoPreview()

            g = glSeasonW.g_playcall

            SetGrid(g, 1, 5, glSeasonW.ActualHeight / 40, "11911")
            AddGridRow(g, glSeasonW.ActualHeight / 40 * 7)
            g.VerticalAlignment = VerticalAlignment.Top

            ShowTopPerformers(g, glSeasonW.ActualWidth / 6.5, True)


            AddGridRow(g, glSeasonW.ActualHeight / 40 * 14)
            ShowRecapSummary(g, False)

            AddGridRow(g, glSeasonW.ActualHeight / 40 * 7)

            ShowTopPerformersDef(g, glSeasonW.ActualWidth / 6.5, True)

            AddGridRow(g, glSeasonW.ActualHeight / 40 * 2)


            g.Children.Add(AddButton("Stop A/W", "1", 211, g.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 20), 10, False, False, False, False, 1, ""))


            g.Refresh()

            glSeasonW.bdr_playcall.Visibility = Visibility.Visible
            glSeasonW.bdr_OtherStuff.Visibility = Visibility.Collapsed
        End If


    End Sub


    Public Sub ShowTopPerformersDef(ByVal g As System.Windows.Controls.Grid, ByVal w As Integer, Optional ByVal bStadium As Boolean = False)
        Dim b As Controls.Border
        Dim stk As Controls.StackPanel
        Dim h As Controls.Grid
        Dim sb As Media.SolidColorBrush
        Dim s() As String
        Dim u As c_Stats1_COL
        Dim n As Integer, nCat As Integer, nWinner As Integer
        Dim sPos As String, k As Integer
        Dim sLogo As String, sPPic As String
        Dim adStartDef As Integer
        Dim p As Integer
        With glGA(glGlobal.RTSGame)

            'make the border
            b = New Controls.Border
            Controls.Grid.SetColumnSpan(b, 5)
            Controls.Grid.SetRow(b, g.RowDefinitions.Count - 1)
            g.Children.Add(b)
            b.HorizontalAlignment = HorizontalAlignment.Center

            'make the stackacnel
            stk = New Controls.StackPanel
            stk.Orientation = Controls.Orientation.Horizontal
            b.Child = stk

            sb = New System.Windows.Media.SolidColorBrush(glSkin.Fore)

            adStartDef = 0
            If bStadium = True Then adStartDef = -1

            'for each Category Interceptions/Tackles/Sacks
            For p = 1 To 3
                'Start a grid
                h = New Controls.Grid
                h.Width = w
                h.Margin = New Thickness(GetThickness(3), GetThickness(3), GetThickness(3), GetThickness(3))
                h.Background = GetSkinBrushTB()
                stk.Children.Add(h)
                SetGrid(h, 5, 5, glSeasonW.ActualHeight / 40, "21111")
                h.RowDefinitions(2).Height = New GridLength(glSeasonW.ActualHeight / 20)

                s = Split("Interceptions:Tackles:Sacks", ":")
                AddGridTB(h, UCase(s(p - 1)), sb, 0, 1, "CB", 18 + adStartDef, 1, 4, "", "", 0, 0, 0)

                'Find a Winner!  Highest ammount of Data
                nWinner = 0 : nCat = 0

                For n = 2 To .GAStats.Count - 1
                    Select Case p
                        Case 1
                            If .GAStats(n).Data(20) > nWinner Then
                                nWinner = .GAStats(n).Data(20)
                                nCat = n
                            ElseIf .GAStats(n).Data(20) = nWinner And fRand(2, 0) = 1 Then
                                'flip a coin on ties
                                nWinner = .GAStats(n).Data(20)
                                nCat = n
                            End If
                        Case 2
                            If .GAStats(n).Data(28) > nWinner Then
                                nWinner = .GAStats(n).Data(28)
                                nCat = n
                            ElseIf .GAStats(n).Data(28) = nWinner And fRand(2, 0) = 1 Then
                                'flip a coin on ties
                                nWinner = .GAStats(n).Data(28)
                                nCat = n
                            End If
                        Case 3
                            If .GAStats(n).Data(24) > nWinner Then
                                nWinner = .GAStats(n).Data(24)
                                nCat = n
                            ElseIf .GAStats(n).Data(24) = nWinner And fRand(2, 0) = 1 Then
                                'flip a coin on ties
                                nWinner = .GAStats(n).Data(24)
                                nCat = n
                            End If
                    End Select
                Next n

                If nWinner > 0 Then

                    u = .GAStats(nCat)

                    'Put in the Name
                    AddGridTB(h, glUIDDB(u.Data(0)).dName, glGlobal.hbrush, 1, 1, "CB", 16 + adStartDef, 1, 4, "", "", 0, 0, 0)

                    'Find the Player in the Def Database
                    k = 0 : sPos = ""
                    For n = 1 To glDefDB.Count - 1
                        If glDefDB(n).UID = u.Data(0) And glDefDB(n).Team = glGA(glGlobal.RTSGame).TeamID(u.Data(1)) Then
                            k = n : Exit For
                        End If
                    Next n

                    sPos = UCase(fGetPosShort(glDefDB(k).Def.DefPos, glGA(glGlobal.RTSGame).TeamID(u.Data(1))))

                    AddGridTB(h, sPos, sb, 2, 1, "CB", 26 + adStartDef, 1, 2, "", "", 0, 0, 0)

                    'Put in the team logo
                    sLogo = fGetTeamLogo(glGA(glGlobal.RTSGame).TeamID(u.Data(1)), False)
                    If sLogo <> "" Then
                        AddGridImage(h, sLogo, 2, 3, 1, 2, glSeasonW.ActualHeight / 20, 0)
                    End If

                    'Put in the Player Picture (must happen after the logo as it overlays it)
                    sPPic = fGetPPic(u.Data(0), glGA(glGlobal.RTSGame).TeamID(u.Data(1)))
                    If sPPic <> "" Then
                        AddGridImage(h, sPPic, 0, 0, 5, 1, 0, 0)
                    End If

                    'Put in the Stats
                    Select Case p
                        Case 1 : s = Split("NO:YDS:TD:LG", ":")
                        Case 2 : s = Split("TKL:AST:SACK:", ":")
                        Case 3 : s = Split("SACK:YDS::", ":")
                    End Select

                    For n = 1 To 4
                        AddGridTB(h, s(n - 1), sb, 3, n, "C", 16 + adStartDef, 1, 1, "", "", 0, 0, 0)
                    Next n

                    'put the data units in
                    Select Case p
                        Case 1
                            s(0) = Format(u.Data(20), "")
                            s(1) = Format(u.Data(21), "")
                            s(2) = Format(u.Data(22), "")
                            s(3) = Format(u.Data(23), "")
                        Case 2
                            s(0) = Format(u.Data(28), "")
                            s(1) = Format(u.Data(32), "")
                            s(2) = Format(u.Data(24), "")
                        Case 3 : s(0) = Format(u.Data(24), "") : s(1) = Format(u.Data(25), "")
                    End Select
                    For n = 1 To 4
                        AddGridTB(h, s(n - 1), New Media.SolidColorBrush(glSkin.High), 4, n, "C", 16 + adStartDef, 1, 1, "", "", 0, 0, 0)
                    Next n

                End If
            Next p

        End With

    End Sub


End Module
