' Builds the season simulcast screen, which lays out one card per game in glRTS in a three-column
' grid. Each card is a final-score card for archived games or a live scoreboard card otherwise.
' While the cards are built, glGlobal.RTSGame is set to each game index in turn and then restored,
' because the live card reads shared state through it. Clicking a card goes through RTS_Change,
' which opens the boxscore, toggles a pause, or enters the game. ScoreBoardBorder supplies the
' shaded cells that both card builders fill with text.
Imports System.Windows, System.Windows.Media, System.Windows.Controls

Module Stadium_ShowRTS
    Public Sub DisplayReplayNetwork()
        HideShow(ScreenEnum.Season_Main_RTS)

        Dim s As New Point With {.X = 0, .Y = 0}, f As New Point With {.X = 1, .Y = 0}

        'Header
        glSeasonW.lblRTSName.Content = glGlobal.Year & " Game Simulcast"
        SetHeader(glSeasonW.bdrRTS, False, Nothing)

        'Layout of Grid
        With glSeasonW.g_RTS
            .Background = GetSkinBrushTB : .VerticalAlignment = VerticalAlignment.Top
            .Background.Opacity = 0.75
            .Children.Clear() : .Margin = New Thickness(4)
            .ColumnDefinitions.Clear() : .RowDefinitions.Clear()
            .ColumnDefinitions.Add(New ColumnDefinition)
            .ColumnDefinitions.Add(New ColumnDefinition)
            .ColumnDefinitions.Add(New ColumnDefinition)

            ' Uses floating division, so partial rows round up: 7 games give 7/3 = 2.33, which
            ' becomes 3 rows.
            Dim i As Integer = Math.Ceiling(glRTS.NoGames / 3)
            Dim x As Integer
            For x = 1 To i : .RowDefinitions.Add(New RowDefinition) : Next

            'Put Games in the Grid
            Dim iRow As Integer = 0, iColumn As Integer = -1, iSaveGame As Integer = glGlobal.RTSGame
            Dim lb As Border
            For i = 0 To glRTS.NoGames - 1
                ' DisplayRTSGame places the football using glGame(glGlobal.RTSGame).Poss, so the
                ' current game must point at this card's index while the card is built.
                glGlobal.RTSGame = i
                lb = New Border
                If glScheduleDB(glGA(glGlobal.RTSGame).id).Archived Then lb = DisplayRTSGameA(i) Else lb = DisplayRTSGame(i)
                ' Both statements after Then belong to the single-line If. Game 3 pushes the
                ' column to 3, which wraps it to 0 and moves to row 1.
                iColumn = iColumn + 1 : If iColumn = 3 Then iColumn = 0 : iRow = iRow + 1
                Grid.SetRow(lb, iRow) : Grid.SetColumn(lb, iColumn) : .Children.Add(lb)
                ' The index is stored as text in Tag, and RTS_Change reads it back with Val to
                ' find the clicked game.
                AddHandler lb.MouseDown, AddressOf RTS_Change : lb.Tag = Format(i, "")
            Next
            ' Restores the current game so building the screen leaves it unchanged.
            glGlobal.RTSGame = iSaveGame
        End With
    End Sub

    Public Sub RTS_Change(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        ' The right-button state is read before anything else, because it decides between pausing
        ' and entering a live game.
        Dim bR As Boolean = e.RightButton = Input.MouseButtonState.Pressed
        ' Marking the event handled stops the click from bubbling to parent elements.
        e.Handled = True
        Dim Tag As Object = CType(sender, FrameworkElement).Tag
        ' An archived game is finished, so any click on it shows its boxscore instead of the live
        ' game.
        If glScheduleDB(glGA(Val(Tag)).id).Archived Then
            glGlobal.RTSGame = Val(Tag)
            DisplayBoxscore(1)
            HideShow(ScreenEnum.Season_Main_Boxscore)
        Else
            If bR Then
                ' A right-click on the game currently being watched does nothing, so that game
                ' cannot be paused from here.
                If Val(Tag) = glGlobal.RTSGame Then Exit Sub
                ' Paused is indexed one higher than the game index; DisplayRTSGame reads it the
                ' same way when picking the orange border.
                glRTS.Paused(Val(Tag) + 1) = Not glRTS.Paused(Val(Tag) + 1)
                ' Rebuilds the whole grid so the changed pause state shows in the border colours.
                DisplayReplayNetwork()
            Else
                If glScheduleDB(glGA(Val(Tag)).id).Archived Then Exit Sub
                ' ThisGame and RTSGame are both set so the game view and the yellow highlight
                ' follow the chosen game. AutoPlay is turned off for it before entering.
                glRTS.ThisGame = Val(Tag) : glGlobal.RTSGame = Val(Tag) : glGame(glGlobal.RTSGame).AutoPlay = False
                StopFightSound() : StopGameIntroSound()
                ToGame()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a card for a finished game from the stored glGA record only, showing the final score
    ''' and the teams with a Click for Boxscore prompt.
    ''' </summary>
    Public Function DisplayRTSGameA(ByVal iG As Integer) As Border
        Dim Rows As Integer = 40
        Dim bd As New Border With {.Background = New SolidColorBrush(glSkin.Back_D)}
        bd.Background.Opacity = glUserOpt.Stadium_Opacity
        bd.Margin = New Thickness(GetThickness(4)) : bd.BorderThickness = New Thickness(GetThickness(4))
        bd.BorderBrush = New SolidColorBrush(glSkin.Back_L)

        With glGA(iG)
            'BACKGROUND
            bd.Background = New SolidColorBrush(Colors.Transparent)

            'GRID
            Dim g As New Grid : SetGrid(g, 8, 6, glSeasonW.ActualHeight / Rows, "522225") : g.Margin = New Thickness(GetThickness(2)) : bd.Child = g

            'Stadium
            Dim sName As String = "" : Dim std As New c_StadiumDB
            ' The College option chooses between the college and pro stadium tables, indexed by
            ' the stadium stored on the schedule entry.
            If glUserOpt.College Then std = glStadiumsCDB(glScheduleDB(.id).Stadium) Else std = glStadiumsPDB(glScheduleDB(.id).Stadium)
            With std
                ' Produces labels such as "Name - Dome - Turf". A Surface value other than 1 or 2
                ' adds no surface text.
                sName = Trim(.Name) : If .Dome = 1 Then sName &= " - Dome"
                Select Case .Surface : Case 1 : sName &= " - Grass" : Case 2 : sName &= " - Turf" : End Select
            End With
            AddGridTB(g, sName, New SolidColorBrush(glSkin.Fore), 7, 0, "C", 16, 1, 6, "", "", 0, 0, 0)

            'Scoreboard
            Dim bG As Border
            ' Two score cells span rows 0 to 1, one at column 0 and one at column 5 (i * 5), one
            ' for each team.
            For i As Integer = 0 To 1
                bG = ScoreBoardBorder(g, 0, i * 5, 2, 1)
                AddBorderTB(bG, Format(.Pts(0, i), ""), New SolidColorBrush(glSkin.Fore), "C|", 26, "", "", 0, glSeasonW.ActualHeight / Rows * 2, glSeasonW.ActualWidth / 40)
            Next

            'Teams
            For i As Integer = 0 To 1
                ' The archived card takes team ids from glGA.TeamID, while the live card takes
                ' them from glGame(iG).Teams.
                AddGridTB(g, fGetYearName(.TeamID(i)), glGlobal.fBrush, 2, i * 5, "CB", 16, 1, 1, "", "", 0, 0, 0)
                Dim fg As String = fGetTeamLogo(.TeamID(i), False)
                If fg <> "" Then AddGridImage(g, fg, 3, i * 5, 4, 1, glSeasonW.ActualHeight / Rows * 3.5, 0)
            Next

            'Time On Clock
            bG = ScoreBoardBorder(g, 0, 2, 2, 2)
            ' The clock cell spans columns 2 and 3 and always reads FINAL on this card.
            AddBorderTB(bG, " FINAL ", New SolidColorBrush(glSkin.Fore), "C|", 26, "", "", 0, glSeasonW.ActualHeight / Rows * 2, glSeasonW.ActualWidth / 15)

            AddGridTB(g, "Click for Boxscore", New SolidColorBrush(glSkin.Fore), 5, 1, "CIU", 14, 1, 4, "", "", 0, 0, 0)

        End With
        Return bd
    End Function

    ''' <summary>
    ''' Builds a live card with score, clock, quarter, down, distance, ball spot, possession marker
    ''' and a red-zone badge.
    ''' </summary>
    Public Function DisplayRTSGame(ByVal iG As Integer) As Border
        Dim Rows As Integer = 40
        Dim bd As New Border With {.Background = New SolidColorBrush(glSkin.Back_D)}
        bd.Background.Opacity = glUserOpt.Stadium_Opacity
        bd.Margin = New Thickness(GetThickness(4)) : bd.BorderThickness = New Thickness(GetThickness(4))
        bd.BorderBrush = New SolidColorBrush(glSkin.Back_L)
        ' Sets the border colour by priority: yellow for the game being watched, orange for a
        ' paused game, otherwise the foreground colour. This replaces the brush set on the
        ' previous line.
        If glRTS.ThisGame = iG Then bd.BorderBrush = New SolidColorBrush(glSkin.Yellow) Else If glRTS.Paused(iG + 1) Then bd.BorderBrush = New SolidColorBrush(glSkin.Orange) Else bd.BorderBrush = New SolidColorBrush(glSkin.Fore)

        'BACKGROUND
        bd.Background = New SolidColorBrush(Colors.Transparent)

        'GRID
        Dim g As New Grid : SetGrid(g, 8, 6, glSeasonW.ActualHeight / Rows, "522225") : g.Margin = New Thickness(GetThickness(2)) : bd.Child = g

        'Stadium
        Dim sName As String = "" : Dim std As New c_StadiumDB
        If glUserOpt.College Then std = glStadiumsCDB(glScheduleDB(glGA(iG).id).Stadium) Else std = glStadiumsPDB(glScheduleDB(glGA(iG).id).Stadium)
        With std
            sName = Trim(.Name) : If .Dome = 1 Then sName &= " - Dome"
            Select Case .Surface : Case 1 : sName &= " - Grass" : Case 2 : sName &= " - Turf" : End Select
        End With
        AddGridTB(g, sName, New SolidColorBrush(glSkin.Fore), 7, 0, "C", 16, 1, 6, "", "", 0, 0, 0)

        'Football
        Dim [iF] As New Image With {.VerticalAlignment = VerticalAlignment.Center, .Source = glGlobal.Ball}
        ' Keeps the ball image's aspect ratio while its width is set to one fortieth of the window
        ' width.
        Dim fP As Single = glGlobal.Ball.Height / glGlobal.Ball.Width
        [iF].Width = glSeasonW.ActualWidth / 40
        [iF].Height = [iF].Width * fP
        Dim v As Integer = 1
        ' Possession 1 puts the ball in column 4, beside the team in column 5. Otherwise it goes
        ' in column 1, beside the team in column 0.
        If glGame(glGlobal.RTSGame).Poss = 1 Then v = 4
        Grid.SetRow([iF], 2) : Grid.SetRowSpan([iF], 2) : Grid.SetColumn([iF], v) : g.Children.Add([iF])
        [iF].Stretch = Stretch.Uniform

        'Scoreboard
        Dim bG As Border
        For i As Integer = 0 To 1
            bG = ScoreBoardBorder(g, 0, i * 5, 2, 1)
            AddBorderTB(bG, Format(glGA(iG).Pts(0, i), ""), New SolidColorBrush(glSkin.High), "C|", 26, "", "", 0, glSeasonW.ActualHeight / Rows * 2, glSeasonW.ActualWidth / 40)
        Next

        'Teams
        For i As Integer = 0 To 1
            AddGridTB(g, fGetYearName(glGame(iG).Teams(i).ID), glGlobal.fBrush, 2, i * 5, "CB", 16, 1, 1, "", "", 0, 0, 0)
            Dim fg As String = fGetTeamLogo(glGame(iG).Teams(i).ID, False)
            If fg <> "" Then AddGridImage(g, fg, 3, i * 5, 4, 1, glSeasonW.ActualHeight / Rows * 3.5, 0)
        Next

        'Time On Clock
        bG = ScoreBoardBorder(g, 0, 2, 2, 2)
        AddBorderTB(bG, " " & fGetTime() & " ", New SolidColorBrush(glSkin.High), "C|", 26, "", "", 0, glSeasonW.ActualHeight / Rows * 2, glSeasonW.ActualWidth / 15)

        'Down and ToGo
        AddGridTB(g, "DOWN", glGlobal.fBrush, 2, 2, "C", 14, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "TO GO", glGlobal.fBrush, 2, 3, "C", 14, 1, 1, "", "", 0, 0, 0)

        'Ball On
        AddGridTB(g, "BALL ON", glGlobal.fBrush, 4, 1, "C", 14, 1, 2, "", "", 0, 0, 0)

        'Quarter
        AddGridTB(g, "QTR", glGlobal.fBrush, 4, 4, "C", 14, 1, 1, "", "", 0, 0, 0)
        bG = ScoreBoardBorder(g, 5, 4, 1, 1)
        ' Overtime replaces the quarter number with OT.
        Dim sTxt As String = Format(glGA(iG).Quarter, "") : If glGA(iG).OT Then sTxt = "OT"
        AddBorderTB(bG, " " & sTxt & " ", New SolidColorBrush(glSkin.High), "C|", 14, "", "", 0, glSeasonW.ActualHeight / Rows, glSeasonW.ActualWidth / 40)

        'SCOREBOARD DOWN & TO GO
        bG = ScoreBoardBorder(g, 3, 2, 1, 1)
        With glGame(iG)
            sTxt = Format(.Down, "")
            ' The down and distance cells are blanked during an extra-point try or when ThisPlay
            ' is 6.
            If .Play.NeedXP Or .Play.ThisPlay = 6 Then
                sTxt = "   "
            Else
                ' The yard line counts toward 100, so any spot past 80 adds a red badge across
                ' columns 2 to 3 of row 6. For example, YardLine 85 shows RED ZONE.
                If .YardLine > 80 Then 'RED ZONE
                    Dim b As New Border : g.Children.Add(b)
                    b.Background = New SolidColorBrush(glSkin.Red) : b.Background.Opacity = 1
                    b.Margin = New Thickness(GetThickness(2)) : b.CornerRadius = New CornerRadius(GetThickness(3))
                    b.BorderBrush = New SolidColorBrush(glSkin.Yellow) : b.BorderThickness = New Thickness(GetThickness(2))
                    b.SetValue(Grid.RowSpanProperty, 1)
                    b.SetValue(Grid.RowProperty, 6)
                    b.SetValue(Grid.ColumnProperty, 2)
                    b.SetValue(Grid.ColumnSpanProperty, 2)
                    AddBorderTB(b, "RED ZONE", New SolidColorBrush(glSkin.High), "C|B", 14, "", "", 0, glSeasonW.ActualHeight / Rows, glSeasonW.ActualWidth / 20)
                End If
            End If
            AddBorderTB(bG, " " & sTxt & " ", New SolidColorBrush(glSkin.High), "C|", 14, "", "", 0, glSeasonW.ActualHeight / Rows, glSeasonW.ActualWidth / 40)
            bG = ScoreBoardBorder(g, 3, 3, 1, 1)
            ' Shows GL when the first-down mark reaches the goal line: YardLine 95 with ToGo 5
            ' gives 100, which shows GL, while 70 with 10 shows 10.
            If .YardLine + .ToGo < 100 Then sTxt = .ToGo Else sTxt = "GL"
            If .Play.NeedXP Or .Play.ThisPlay = 6 Then sTxt = "   "
            AddBorderTB(bG, " " & sTxt & " ", New SolidColorBrush(glSkin.High), "C|", 14, "", "", 0, glSeasonW.ActualHeight / Rows, glSeasonW.ActualWidth / 40)

            bG = ScoreBoardBorder(g, 5, 1, 1, 2)
            ' fGetYL turns the raw yard line into the text shown in the BALL ON cell.
            sTxt = fGetYL(.YardLine)
            AddBorderTB(bG, " " & sTxt & " ", New SolidColorBrush(glSkin.High), "C|W", 13, "", "", 0, glSeasonW.ActualHeight / Rows, glSeasonW.ActualWidth / 30)
        End With
        Return bd
    End Function

    ''' <summary>
    ''' Returns a translucent dark cell that is already placed in the grid at the given row and
    ''' column, with spans of 1 by default, so callers only need to add the text.
    ''' </summary>
    Public Function ScoreBoardBorder(ByVal g As Grid, ByVal iRow As Integer, ByVal iColumn As Integer, Optional ByVal iRowSpan As Integer = 1, Optional ByVal iColumnSpan As Integer = 1) As Border
        ' The border is added to the grid before its properties are set, so every returned cell is
        ' already shown in the card.
        Dim Border As New Border : g.Children.Add(Border)
        With Border
            .Background = New SolidColorBrush(glSkin.Back_VD) : .Background.Opacity = 0.3
            .Margin = New Thickness(GetThickness(2)) : .CornerRadius = New CornerRadius(GetThickness(0))
            .BorderBrush = New SolidColorBrush(glSkin.Fore) : .BorderThickness = New Thickness(GetThickness(0))

            .SetValue(Grid.RowSpanProperty, iRowSpan)
            .SetValue(Grid.RowProperty, iRow)
            .SetValue(Grid.ColumnProperty, iColumn)
            .SetValue(Grid.ColumnSpanProperty, iColumnSpan)
        End With
        Return Border
    End Function

End Module
