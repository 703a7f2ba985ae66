' Shows the scoring plays queued in glRTS.RTSScores as a stack of cards in the season window's RTS
' panel, one card per score, and then either leaves the panel open with a Continue button or hides
' it after a delay. Each card is a bordered grid filled through SetGrid, AddGridTB and
' AddGridImage with the game name, the stadium, both teams' logos, names and scores, the clock,
' the quarter and the play description. RTS_ToGame is the way back into play: it collapses the
' panel and calls FallThrough.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module RTS_ShowScores

    ''' <summary>
    ''' Only forwards to ShowRTSScoresNew.
    ''' </summary>
    Sub ShowRTSScores()

        ShowRTSScoresNew()

    End Sub

    Sub ShowRTSScoresNew()

        Dim b, g As Integer
        Dim bd As Border
        Dim s As String

        ' With nothing queued, no sound plays and the panel is left as it was.
        If glRTS.RTSScores.Count = 0 Then
            Exit Sub
        End If

        If glUserOpt.SoundRTS Then PlayRTSSound()

        ClearPCGrid(False)
        ' Old cards are removed first so the stack holds only this batch of scores.
        glSeasonW.stk_RTS.Children.Clear()

        glSeasonW.bdr_RTS.Visibility = Windows.Visibility.Visible
        ' Z-index 100 raises the panel above its siblings in the parent panel, so the cards are
        ' drawn on top.
        Panel.SetZIndex(glSeasonW.bdr_RTS, 100)

        For b = 0 To glRTS.RTSScores.Count - 1
            ' The score entry names only its game; g then indexes glGame, glGA and, through glGA,
            ' the schedule entry.
            g = glRTS.RTSScores(b).Game

            With glGame(g)
                bd = New Border
                glSeasonW.stk_RTS.Children.Add(bd)
                bd.Background = New SolidColorBrush(glSkin.Back_D)
                bd.Background.Opacity = 1
                bd.Margin = New Thickness(GetThickness(4))
                bd.BorderThickness = New Thickness(GetThickness(4))
                bd.BorderBrush = New SolidColorBrush(glSkin.Back_L)

                Dim GD1 As New Grid
                SetGrid(GD1, 4, 5, 0, "14119")

                GD1.Margin = New Thickness(GetThickness(2))
                bd.Child = GD1


                s = Trim(glScheduleDB(glGA(g).id).Name)
                Dim SD1 As New c_StadiumDB
                ' College and pro stadiums are kept in separate tables, chosen by the College
                ' option and both indexed by the schedule entry's Stadium field.
                If glUserOpt.College Then
                    SD1 = glStadiumsCDB(glScheduleDB(glGA(g).id).Stadium)
                Else
                    SD1 = glStadiumsPDB(glScheduleDB(glGA(g).id).Stadium)
                End If

                ' Row 0 gets the game name only when it is non-empty, but row 1 always gets the
                ' stadium.
                If glScheduleDB(glGA(g).id).Name <> "" Then AddGridTB(GD1, s, New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 5, "", "", 0, 0, 0)

                With SD1
                    s = Trim(.Name)
                    AddGridTB(GD1, s, New SolidColorBrush(glSkin.Fore), 1, 0, "CB", 16, 1, 5, "", "", 0, 0, 0)
                End With


                'scores
                Dim i As Integer
                ' Team 0 fills row 2 and team 1 fills row 3, with the logo in column 0, the name
                ' in column 1 and the score in column 2.
                For i = 0 To 1
                    Dim logo As String

                    logo = fGetTeamLogo(glGA(g).TeamID(i), False)
                    If logo <> "" Then
                        AddGridImage(GD1, logo, i + 2, 0, 1, 1, 0, 0)
                    End If

                    Dim brush As Brush = glGlobal.hbrush
                    ' Only the team whose index matches the entry's Team gets the highlight brush.
                    ' For example, with Team = 1, team 0's score stays in fBrush and team 1's
                    ' score is highlighted.
                    If glRTS.RTSScores(b).Team <> i Then brush = glGlobal.fBrush
                    AddGridTB(GD1, Format(glRTS.RTSScores(b).Score(i), "") + "  ", brush, i + 2, 2, "RB", 20, 1, 1, "", "", 0, 0, 0)

                    AddGridTB(GD1, fGetYearName(glGame(g).Teams(i).ID), glGlobal.fBrush, i + 2, 1, "L", 16, 1, 1, "", "", 0, 0, 0)

                Next

                AddGridTB(GD1, fGetTime(glRTS.RTSScores(b).Sec), New SolidColorBrush(glSkin.Fore), 2, 3, "C", 14, 1, 1, "", "", 0, 0, 0)

                'qtr date
                s = "Q " + Format(glGA(g).Quarter, "")
                ' In overtime the text is OT alone, and the quarter number is dropped.
                If glGA(g).OT Then
                    s = "OT"
                End If
                AddGridTB(GD1, s, New SolidColorBrush(glSkin.Fore), 3, 3, "C", 14, 1, 1, "", "", 0, 0, 0)

                'description
                If Left$(glRTS.RTSScores(b).Desc, 2) = "H:" Then
                    ' A description that starts with H: is split on colons. For H:12:Touchdown
                    ' run, st(1) is 12, which Val turns into the player number for the picture and
                    ' name lookups, and st(2) is the text shown under the name.
                    Dim st() As String = Split(glRTS.RTSScores(b).Desc, ":")

                    ' This nested grid spans rows 2 and 3 of column 4, beside the scores, and
                    ' holds the scoring team's logo, the player picture and two lines of text.
                    Dim gd3 As New Grid
                    SetGrid(gd3, 2, 3, 0, "131")
                    Grid.SetRowSpan(gd3, 2)
                    Grid.SetRow(gd3, 2)
                    Grid.SetColumn(gd3, 4)
                    GD1.Children.Add(gd3)

                    'get team logo
                    Dim logo As String = fGetTeamLogo(glGA(g).TeamID(glRTS.RTSScores(b).Team), False)
                    If logo <> "" Then
                        ' Image sizes follow the window's current height: the logo is one
                        ' fifteenth of it and the picture one tenth.
                        AddGridImage(gd3, logo, 0, 2, 2, 1, CInt(glSeasonW.ActualHeight / 15), 0)
                    End If

                    'get player picture
                    Dim pic As String = fGetPPic(Val(st(1)), glGA(g).TeamID(glRTS.RTSScores(b).Team))
                    If pic <> "" Then
                        AddGridImage(gd3, pic, 0, 0, 2, 1, CInt(glSeasonW.ActualHeight / 10), 0)
                    End If

                    AddGridTB(gd3, fGetPlayerNameY(Val(st(1))), glGlobal.fBrush, 0, 1, "CBW", 18, 1, 1, "", "", 0, 0, 0)
                    AddGridTB(gd3, st(2), glGlobal.hbrush, 1, 1, "CW", 18, 1, 1, "", "", 0, 0, 0)

                Else
                    ' Any other description fills column 4 across all four rows.
                    AddGridTB(GD1, glRTS.RTSScores(b).Desc, glGlobal.fBrush, 0, 4, "CIW", 18, 4, 4, "", "", 0, 0, 0)
                End If
            End With 'g

            ' Each card is refreshed and scrolled into view before the per-game delay, so the
            ' scores appear one at a time rather than all at once at the end.
            Refresh(glSeasonW.bdr_playcall)
            Refresh(glSeasonW.bdr_RTS)
            glSeasonW.sv_RTSGame.ScrollToBottom()
            If glUserOpt.RTSDelayG > 0 Then Delay(glUserOpt.RTSDelayG)
        Next 'b

        ' With RTSClick the method returns with the panel still visible, so it stays open until
        ' something else collapses it, such as RTS_ToGame. Otherwise the panel waits RTSSpeed and
        ' then hides itself.
        If glUserOpt.RTSClick Then
            glSeasonW.stk_RTS.Children.Add(AddButton(" Continue Game ", "", 130, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
            Exit Sub
        Else
            If glUserOpt.RTSSpeed > 0 Then Delay(glUserOpt.RTSSpeed)
        End If

        glSeasonW.bdr_RTS.Visibility = Windows.Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' Hides the score panel and resumes play through FallThrough(False).
    ''' </summary>
    Sub RTS_ToGame()

        glSeasonW.bdr_RTS.Visibility = Windows.Visibility.Collapsed

        FallThrough(False)

    End Sub


End Module
