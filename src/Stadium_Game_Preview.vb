' Builds the pre-game preview in the season window: a scoreboard with each team's playoff path or
' its record, recent form and division table, a side-by-side team stat comparison, and a main
' panel with a favorite/underdog line, rated matchup circles and each team's five highest-PV
' players. Preview_Click is the entry point and calls the builders in a fixed order. PreviewMain,
' PreviewStats and the two scoreboard builders each clear and refill their own grid, so any of
' them can be rerun alone. mReal is the only module state: it picks the stat source for
' PreviewStats, is reset on each Preview_Click and is flipped by Preview_Stats_Click. All data is
' read from the global tables for the game at glGlobal.RTSGame.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Stadium_Game_Preview
    ''' <summary>
    ''' Stat source switch for PreviewStats: False reads the glTStatsO/glTStatsD tables, True reads
    ''' each team's StatsO/StatsD arrays with a different field map.
    ''' </summary>
    Dim mReal As Boolean
    Public Sub Preview_Click()
        ' Playoff previews list each team's playoff games; otherwise the scoreboard shows the
        ' regular-season standings view.
        If glSeasonOpt.Playoff = True Then
            PreviewPlayoffGames()
        Else
            PreviewStandings()
        End If
        ' Resetting here means every fresh preview opens the stats panel on the glTStats source,
        ' whatever the toggle was left at.
        mReal = False
        PreviewStats()
        PreviewMain()

    End Sub

    ''' <summary>
    ''' Rebuilds g_OtherStuff from scratch: the line box in the top middle, category labels down
    ''' column 3, each team's rating circles on either side of them, and a key-player column at each
    ''' outer edge.
    ''' </summary>
    Public Sub PreviewMain()
        Dim gr As Grid = glSeasonW.g_OtherStuff
        ' The grid is emptied of children, rows and columns first so repeated previews don't stack
        ' controls or definitions on top of the old layout.
        gr.Children.Clear()
        gr.RowDefinitions.Clear()
        gr.ColumnDefinitions.Clear()
        gr = Nothing
        With glGame(glGlobal.RTSGame)
            .StadiumShowing = 5

            ' Lays out 30 rows by 7 columns, every row sized to ActualHeight/24; the lines below
            ' shrink the first seven rows, which hold the line box and the team-name header.
            SetGrid(glSeasonW.g_OtherStuff, 30, 7, glSeasonW.ActualHeight / 24, "3112113")
            glSeasonW.g_OtherStuff.RowDefinitions(0).Height = New GridLength(glSeasonW.ActualHeight / 30)
            glSeasonW.g_OtherStuff.RowDefinitions(1).Height = New GridLength(glSeasonW.ActualHeight / 30)
            glSeasonW.g_OtherStuff.RowDefinitions(2).Height = New GridLength(glSeasonW.ActualHeight / 30)
            glSeasonW.g_OtherStuff.RowDefinitions(3).Height = New GridLength(glSeasonW.ActualHeight / 30)
            glSeasonW.g_OtherStuff.RowDefinitions(4).Height = New GridLength(glSeasonW.ActualHeight / 30)
            glSeasonW.g_OtherStuff.RowDefinitions(5).Height = New GridLength(glSeasonW.ActualHeight / 30)
            glSeasonW.g_OtherStuff.RowDefinitions(6).Height = New GridLength(glSeasonW.ActualHeight / 30)

            ' The buttons are shown only when no coin toss is pending.
            If .NeedToss = False Then ShowPCButtons(True)

            ' The line box spans rows 1 to 4 and columns 1 to 5, so it sits between the two
            ' key-player columns at 0 and 6.
            Dim g As New Grid
            Dim gb As New Border
            Grid.SetRow(gb, 1)
            Grid.SetRowSpan(gb, 4)
            Grid.SetColumnSpan(gb, 5)
            Grid.SetColumn(gb, 1)
            glSeasonW.g_OtherStuff.Children.Add(gb)

            gb.BorderBrush = glGlobal.hBrush
            gb.BorderThickness = New Thickness(GetThickness(1))
            gb.Margin = New Thickness(GetThickness(3))
            gb.Child = g

            SetGrid(g, 3, 3, 0, "212")
            Dim rate As Integer = glGlobalOpt.SATLineGames
            ' A zero games setting is treated as 1 so the division below never divides by zero.
            If rate = 0 Then rate = 1

            ' The size of the line is rounded down after the sign is removed, so the same edge
            ' gives the same line for either team. Example: preview scores 27 and 20 with rate 2
            ' give Floor(3.5) = 3, so team 0 is the favorite at -3.0.
            Dim spread As Single = (.PreviewScore(0) - .PreviewScore(1)) / rate
            ' Team 1 is the favorite only when its preview score is higher; equal scores give a
            ' zero spread with team 0 listed as favorite.
            Dim iFav As Integer = 0
            If spread < 0 Then iFav = 1
            ' Another example: scores 17 and 24 with rate 1 give -7, so team 1 is favorite and the
            ' line reads -7.0.
            spread = -Math.Floor(Math.Abs(spread))
            Dim title As String = "Closing SAT Line"
            ' For a preview, the title takes the date of the first unarchived schedule entry from
            ' index 1; the loop stops at that entry even when its date is empty, leaving the
            ' default title.
            If glGlobal.PreviewGame = True Then
                For k As Integer = 1 To glScheduleDB.Count - 1
                    If glScheduleDB(k).Archived = False Then
                        Dim sDate As String = fgetDateGA(k)
                        If sDate <> "" Then title = "SAT Line (" & sDate & ")"
                        Exit For
                    End If
                Next
            End If
            AddGridTB(g, title, glGlobal.hBrush, 0, 0, "CB", 16, 1, 3, "", "", 0, 0, 0)
            AddGridTB(g, "Favorite", glGlobal.fbrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(g, "Line", glGlobal.fbrush, 1, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(g, "Underdog", glGlobal.fbrush, 1, 2, "CB", 16, 1, 1, "", "", 0, 0, 0)

            AddGridTB(g, fGetYearName(.Teams(iFav).ID), glGlobal.hBrush, 2, 0, "CBW", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(g, fGetYearName(.Teams(1 - iFav).ID), glGlobal.fbrush, 2, 2, "CBW", 16, 1, 1, "", "", 0, 0, 0)

            AddGridTB(g, Format(spread, "##0.0"), glGlobal.hBrush, 2, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)


            'Start at 6
            Dim Start As Integer = 6
            ' Fifteen labels fill rows 6 to 20 of column 3; entries 0, 5, 10 and 13 are group
            ' headers drawn with the highlight brush and get no circles.
            Dim j() As String = Split("OFFENSE*Passing*Long Threat*QB Prot*Rushing*SPECIAL TEAMS*Kicking*Punting*Kick Returns*Punt Returns*TURNOVERS*Interceptions*Fumbles*OTHER*Penalties", "*")
            For k As Integer = 0 To UBound(j)
                Dim br As Brush = glGlobal.fBrush
                Select Case k
                    Case 0, 5, 10, 13
                        br = glGlobal.hBrush
                End Select
                AddGridTB(glSeasonW.g_OtherStuff, j(k), br, k + Start, 3, "CB", 16, 1, 1, "", "", 0, 0, 0)
            Next
            For k As Integer = 0 To 1
                ' Each team's name sits one row above the labels, over its circle columns 1 and 4.
                AddGridTB(glSeasonW.g_OtherStuff, fGetYearName(.Teams(k).ID), glGlobal.fBrush, Start - 1, 1 + k * 3, "CBW", 16, 2, 2, "", "", 0, 0, 0)
                ' Circle rows are Start plus the label index, so Passing to Rushing land on rows 7
                ' to 10, special teams on 12 to 15, turnovers on 17 and 18 and penalties on 20;
                ' the column is 1 for team 0 and 4 for team 1, spanning two columns.
                AddPreviewCircle(.DefProfile(k).QB, Start + 1, 2 + (k * 3) - 1)
                AddPreviewCircle(.DefProfile(k).QBL, Start + 2, 2 + (k * 3) - 1)
                AddPreviewCircle(.DefProfile(k).QBS, Start + 3, 2 + (k * 3) - 1)
                AddPreviewCircle(.DefProfile(k).RB, Start + 4, 2 + (k * 3) - 1)

                AddPreviewCircle(.Profile(k).fg, Start + 6, 2 + (k * 3) - 1)
                AddPreviewCircle(.Profile(k).Punt, Start + 7, 2 + (k * 3) - 1)
                AddPreviewCircle(.Profile(k).KR, Start + 8, 2 + (k * 3) - 1)
                AddPreviewCircle(.Profile(k).PR, Start + 9, 2 + (k * 3) - 1)

                AddPreviewCircle(.DefProfile(k).QBI, Start + 11, 2 + (k * 3) - 1)
                AddPreviewCircle(.DefProfile(k).OFumble, Start + 12, 2 + (k * 3) - 1)
                AddPreviewCircle(.Profile(k).Pen, Start + 14, 2 + (k * 3) - 1)
                'Key Players
                Dim index(.Players(k).Players.Count - 1) As Integer
                Dim PV(.Players(k).Players.Count - 1) As Integer
                For a As Integer = 1 To .Players(k).Players.Count - 1
                    index(a) = a
                    PV(a) = .Players(k).Players(a).PV
                Next

                'Bubble sort the list, starting with the highest PV
                Dim sorted As Boolean = False
                ' Descending bubble sort over positions 1 up to Count-1, repeated until a full
                ' pass makes no swap. The strict less-than keeps equal PVs in roster order.
                ' Example: PVs 4, 9, 6 at positions 1 to 3 sort to index 2, 3, 1.
                Do
                    sorted = True
                    For a As Integer = 1 To .Players(k).Players.Count - 2
                        If PV(index(a)) < PV(index(a + 1)) Then
                            Dim t As Integer = index(a)
                            index(a) = index(a + 1)
                            index(a + 1) = t
                            sorted = False
                        End If
                    Next
                Loop Until sorted = True

                AddGridTB(glSeasonW.g_OtherStuff, "Key Players", glGlobal.hBrush, 1, k * 6, "CB", 16, 1, 1, "", "", 0, 0, 0)
                Dim stk As New StackPanel
                Grid.SetColumn(stk, k * 6)
                Grid.SetRow(stk, 2)
                ' The large row span lets the five player cards run down the whole column from row
                ' 2 without new row definitions.
                Grid.SetRowSpan(stk, 99)

                glSeasonW.g_OtherStuff.Children.Add(stk)
                ' Takes sorted slots 1 to 5, so each roster needs at least six entries counting
                ' the unused slot 0.
                For a As Integer = 1 To 5
                    ShowPVPlayer(stk, .Players(k).Players(index(a)).OffID, .Players(k).Players(index(a)).DefID, k, .Players(k).Players(index(a)).InjNew_Inj)
                Next
            Next

            glSeasonW.bdr_OtherStuff.Visibility = Visibility.Visible
            glSeasonW.bdr_playcall.Visibility = Visibility.Collapsed

        End With

    End Sub
    ''' <summary>
    ''' Draws one rating circle in g_OtherStuff at the given row and column, spanning two columns.
    ''' Values 1 and 2 get a red fill, 3 to 5 the dark background, and anything else, including 0,
    ''' negatives and values above 5, a green fill.
    ''' </summary>
    Public Sub AddPreviewCircle(iPV As Integer, iRow As Integer, iCol As Integer)
        Dim bdr As New Border

        Grid.SetRow(bdr, iRow)
        Grid.SetColumn(bdr, iCol)
        Grid.SetColumnSpan(bdr, 2)
        glSeasonW.g_OtherStuff.Children.Add(bdr)
        Dim b As New TextBlock

        With bdr
            .CornerRadius = New CornerRadius(14)
            ' Width is set equal to the height so the border is as wide as it is tall and scales
            ' with the window.
            .Height = glSeasonW.ActualHeight / 26
            .Width = .Height
            .BorderThickness = New Thickness(GetThickness(2))
            .BorderBrush = New SolidColorBrush(glSkin.Fore)
            Select Case iPV
                Case 1 To 2
                    .Background = New SolidColorBrush(glSkin.Red)
                Case 3 To 5
                    .Background = New SolidColorBrush(glSkin.Back_D)
                Case Else
                    .Background = New SolidColorBrush(glSkin.Green)
            End Select

            .Child = b
        End With

        With b
            Select Case iPV
                Case 1 To 2
                    .Foreground = New SolidColorBrush(glSkin.Fore)
                Case 3 To 5
                    .Foreground = New SolidColorBrush(glSkin.Fore)
                Case Else
                    .Foreground = New SolidColorBrush(glSkin.Fore)
            End Select
            .TextAlignment = TextAlignment.Center
            .HorizontalAlignment = Windows.HorizontalAlignment.Center
            .VerticalAlignment = VerticalAlignment.Center
            .FontSize = GetFontSize(18, False)
            .FontWeight = FontWeights.Bold

            .Text = Format(iPV)
        End With


    End Sub
    ''' <summary>
    ''' Adds one player card to the stack panel. A positive oID selects the offensive player table,
    ''' otherwise dID is looked up in the defensive table. The team slot iT picks the team ID used
    ''' for the picture.
    ''' </summary>
    Public Sub ShowPVPlayer(stk As StackPanel, oID As Integer, dID As Integer, iT As Integer, bInj As Boolean)

        Dim name As String = ""
        Dim pos As String = ""
        Dim PV As Integer = 0
        Dim sPic As String = ""

        'Offense
        If oID > 0 Then
            name = fGetNameP(glPlayersDB(oID).UID)
            pos = fGetPosStringO(oID)
            PV = glPlayersDB(oID).PV
            sPic = fGetPPic(glPlayersDB(oID).UID, glGA(glGlobal.RTSGame).TeamID(iT))

        Else
            name = fGetNameP(glDefDB(dID).UID)
            pos = fGetPosStringD(dID)
            PV = glDefDB(dID).PV
            sPic = fGetPPic(glDefDB(dID).UID, glGA(glGlobal.RTSGame).TeamID(iT))
        End If
        Dim b As New Border
        With b
            .BorderBrush = glGlobal.fBrush
            .Margin = New Thickness(GetThickness(4))
            .BorderThickness = New Thickness(GetThickness(3))
            .CornerRadius = New CornerRadius(GetThickness(4))
            ' Injured players keep their card but are dimmed to 40% opacity.
            If bInj = True Then .Opacity = 0.4
        End With

        stk.Children.Add(b)
        Dim gr As New Grid

        ' Four rows hold, top to bottom, name, picture, position and PV; the picture row stays
        ' empty when no picture path is returned.
        SetGrid(gr, 4, 1, 0, "1")
        b.Child = gr

        gr.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
        AddGridTB(gr, name, glGlobal.hBrush, 0, 0, "CBW", 16, 1, 1, "", "", 0, 0, 0)
        If sPic <> "" Then AddGridImage(gr, sPic, 1, 0, 1, 1, glSeasonW.ActualHeight / 30 * 2.5, 0)

        AddGridTB(gr, pos, glGlobal.fBrush, 2, 0, "CBW", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(gr, PV, glGlobal.fBrush, 3, 0, "CBW", 18, 1, 1, "", "", 0, 0, 0)

    End Sub
    ''' <summary>
    ''' Flips the stat source and redraws only the stats panel; the rest of the preview is left as
    ''' it is.
    ''' </summary>
    Public Sub Preview_Stats_Click()
        mReal = Not mReal
        PreviewStats()
    End Sub
    ''' <summary>
    ''' Fills g_Preview2 with paired bars for the first four labels of j1, offense on the left half
    ''' and defense on the right, and hides the commentary, dice and notes panels it replaces.
    ''' </summary>
    Public Sub PreviewStats()
        With glSeasonW
            .g_Preview2.Visibility = Visibility.Visible
            .sv_comm.Visibility = Visibility.Collapsed
            .stk_dice.Visibility = Visibility.Collapsed
            .stk_notes.Visibility = Visibility.Collapsed
            .g_Preview2.Children.Clear()
            .g_Preview2.Margin = New Thickness(5)
            ' Thirteen rows are enough because each stat uses two bar rows plus a gap row: stat k
            ' sits on rows 3k+1 and 3k+2, so k = 3 ends at row 11.
            SetGrid(.g_Preview2, 13, 4, 0, "2525")
            For j As Integer = 0 To 1
                If j = 0 Then
                    AddGridTB(.g_Preview2, "OFFENSE", glGlobal.hBrush, 0, 1, "LB", 18, 1, 2, "", "", 0, 0, 0)
                Else
                    AddGridTB(.g_Preview2, "DEFENSE", glGlobal.hBrush, 0, 3, "LB", 18, 1, 2, "", "", 0, 0, 0)
                End If
                ' The stack panel with the toggle button is added on each pass of j, so the button
                ' is created twice in column 3.
                Dim stk As New StackPanel
                stk.Orientation = Orientation.Horizontal
                stk.HorizontalAlignment = Windows.HorizontalAlignment.Right
                Grid.SetColumn(stk, 3)
                .g_Preview2.Children.Add(stk)
                Dim s As String = " Real "
                If mReal = True Then s = " Replay "
                stk.Children.Add(AddButton(s, "", 35, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
                Dim j1() As String = Split("Total Yds*Pass Yds*Rush Yds*Turnovers*Sack*Pen", "*")

                Dim cl As Integer = 0
                For k As Integer = 0 To 3
                    ' The label row k*2+1+cl equals 3k+1 because cl counts finished stats; it
                    ' spans both bar rows in column 0 or 2.
                    AddGridTB(.g_Preview2, j1(k), glGlobal.fBrush, k * 2 + 1 + cl, j * 2, "LB", 16, 2, 1, "", "", 0, 0, 0)

                    ' Each stat reads a fixed three-character slice of the string at offset k*3
                    ' and parses it with Val as the field index.
                    Dim field1 As Integer = Val(Mid("116122126142041019", 1 + k * 3, 3))
                    Dim ord0 As Integer = glGA(glGlobal.RTSGame).TeamID(0)
                    Dim ord1 As Integer = glGA(glGlobal.RTSGame).TeamID(1)
                    Dim s0, s1 As Single

                    If mReal = True Then
                        ' The other source uses two-character slices at offset k*2 from a second
                        ' string.
                        field1 = Val(Mid("616664731218", 1 + k * 2, 2))
                        ' For the fourth stat the tables are swapped, offense reading StatsD and
                        ' defense reading StatsO.
                        If k = 3 Then
                            If j = 0 Then
                                s0 = glTeamDB(ord0).StatsD(field1)
                                s1 = glTeamDB(ord1).StatsD(field1)
                            Else
                                s0 = glTeamDB(ord0).StatsO(field1)
                                s1 = glTeamDB(ord1).StatsO(field1)
                            End If
                        Else
                            If j = 0 Then
                                s0 = glTeamDB(ord0).StatsO(field1)
                                s1 = glTeamDB(ord1).StatsO(field1)
                            Else
                                s0 = glTeamDB(ord0).StatsD(field1)
                                s1 = glTeamDB(ord1).StatsD(field1)
                            End If
                        End If
                    Else
                        If j = 0 Then
                            s0 = glTStatsO(field1, ord0)
                            s1 = glTStatsO(field1, ord1)
                        Else
                            s0 = glTStatsD(field1, ord0)
                            s1 = glTStatsD(field1, ord1)
                        End If
                    End If


                    ' Bar widths are scaled so the larger value gets the full width and the
                    ' smaller one its ratio to it. Example: s0 = 300 and s1 = 200 give i0 = 1 and
                    ' i1 = 0.667. A zero value gets no bar; if only s0 is 0, the second line sets
                    ' i0 to 0/s1, which is also 0.
                    Dim i0 As Single = 1
                    Dim i1 As Single = 1

                    If s0 = 0 Then i0 = 0 Else If s0 > s1 Then i1 = Math.Abs(s1 / s0)
                    If s1 = 0 Then i1 = 0 Else If s1 > s0 Then i0 = Math.Abs(s0 / s1)

                    Dim b As New Border
                    With b
                        .BorderBrush = GetTeamBrushH(ord0, 0)
                        .BorderThickness = New Thickness(1)
                        ' Full bar width is one eighth of the window width, scaled by i0 for team
                        ' 0; team 1 uses i1 the same way.
                        .Width = glSeasonW.ActualWidth / 2 / 2 / 2 * i0
                        .Height = glSeasonW.ActualHeight / 65
                        .Margin = New Thickness(GetThickness(4))
                        .Background = GetTeamBrushB(ord0, 0)
                        .CornerRadius = New CornerRadius(GetThickness(8))
                    End With
                    Dim stk1 As New StackPanel
                    Grid.SetRow(stk1, k * 2 + 1 + cl)
                    stk1.Orientation = Orientation.Horizontal
                    Grid.SetColumn(stk1, 1 + j * 2)

                    stk1.Children.Add(b)
                    .g_Preview2.Children.Add(stk1)
                    ' The number beside each bar is the raw value rounded to a whole number.
                    AddStkTB(stk1, Format(Math.Round(s0)), 0, "I-", "")

                    b = New Border
                    b.BorderBrush = GetTeamBrushH(ord1, 1)
                    b.BorderThickness = New Thickness(1)
                    b.Width = .ActualWidth / 2 / 2 / 2 * i1
                    b.Height = .ActualHeight / 65
                    b.Margin = New Thickness(GetThickness(4))
                    b.Background = GetTeamBrushB(ord1, 1)
                    b.CornerRadius = New CornerRadius(GetThickness(8))

                    stk1 = New StackPanel
                    Grid.SetRow(stk1, k * 2 + 2 + cl)
                    stk1.Orientation = Orientation.Horizontal
                    Grid.SetColumn(stk1, 1 + j * 2)

                    stk1.Children.Add(b)
                    AddStkTB(stk1, Format(Math.Round(s1)), 0, "I-", "")
                    .g_Preview2.Children.Add(stk1)
                    ' cl moves the next stat down one extra row, leaving a blank gap row between
                    ' stat pairs.
                    cl += 1
                Next
            Next
        End With

    End Sub
    ''' <summary>
    ''' Lists, for each team in its own scoreboard column, every schedule entry where it meets a
    ''' nonzero opponent. Each game adds a round row and a result row, so the grid grows from the
    ''' single header row.
    ''' </summary>
    Public Sub PreviewPlayoffGames()
        With glSeasonW
            .g_scoreboard.Children.Clear()

            SetGrid(.g_scoreboard, 1, 2, 0, "11")
            'Add Team Stats to Scoreboard
            For k As Integer = 0 To 1
                Dim bdr As New Border
                Grid.SetColumn(bdr, k)
                bdr.VerticalAlignment = System.Windows.VerticalAlignment.Top
                bdr.Background = CType(GetSkinBrushTB(), Brush)
                bdr.Background.Opacity = 0.85
                bdr.Margin = New Thickness(GetThickness(4))
                bdr.BorderThickness = New Thickness(GetThickness(4))
                bdr.BorderBrush = New SolidColorBrush(glSkin.Back_L)
                glSeasonW.g_scoreboard.Children.Add(bdr)
                Dim sc As New ScrollViewer
                sc.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
                Dim g As New Grid
                Grid.SetRow(sc, 4)
                Grid.SetRowSpan(sc, 8)
                Grid.SetColumnSpan(sc, 5)
                sc.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
                sc.VerticalAlignment = Windows.VerticalAlignment.Top
                sc.Content = g
                bdr.Child = sc

                SetGrid(g, 1, 4, 0, "1311")
                g.Margin = New Thickness(GetThickness(2))

                AddGridTB(g, fGetYearTeamFull(glGA(glGlobal.RTSGame).TeamID(k), False, False), glGlobal.hBrush, 0, 0, "CB", 16, 1, 5, "", "", 0, 0, 0)

                Dim cl As Integer = 0
                For j As Integer = 1 To glScheduleDB.Count - 1
                    Dim t0 As String = ""
                    Dim sc1 As String = ""
                    Dim sResult As String = ""
                    Dim g1 As String = ""
                    With glScheduleDB(j)
                        ' When the team is in slot 0 the game is shown as "@" the opponent; in
                        ' slot 1 it is shown as "vs". The score is always written with the team's
                        ' own points first.
                        If .t(0) = glGA(glGlobal.RTSGame).TeamID(k) And .t(1) > 0 Then
                            t0 = fGetYearTeam(.t(1), False, False)
                            g1 = "@"

                            If .Archived = True Then
                                sc1 = .SBQ(0, 0) & "-" & .SBQ(0, 1)
                                If .OT = True Then sc1 &= " (OT)"
                                ' Only a strictly higher score counts as a win; a tie shows as L.
                                If .SBQ(0, 0) > .SBQ(0, 1) Then sResult = "W" Else sResult = "L"
                            End If
                        End If
                        If .t(1) = glGA(glGlobal.RTSGame).TeamID(k) And .t(0) > 0 Then
                            t0 = fGetYearTeam(.t(0), False, False)
                            g1 = "vs"

                            If .Archived = True Then
                                sc1 = .SBQ(0, 1) & "-" & .SBQ(0, 0)
                                If .OT = True Then sc1 &= " (OT)"
                                If .SBQ(0, 1) > .SBQ(0, 0) Then sResult = "W" Else sResult = "L"
                            End If
                        End If
                        If t0 <> "" Then
                            If .Neutral = True Then g1 = ""
                            cl += 1
                            g.RowDefinitions.Add(New RowDefinition)
                            Dim sRound As String = ""
                            ' The round label comes from fGetRound for a tourney and from the
                            ' Playoff_Round table otherwise, both keyed by the game's week.
                            If glSeasonOpt.Tourney = True Then
                                sRound = fGetRound(.Week)
                            Else
                                sRound = glSeasonOpt.Playoff_Round(.Week)
                            End If
                            AddGridTB(g, sRound, glGlobal.fBrush, cl, 0, "CB", 16, 1, 10, "", "", 0, 0, 0)
                            cl += 1
                            g.RowDefinitions.Add(New RowDefinition)
                            AddGridTB(g, g1, glGlobal.fBrush, cl, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
                            AddGridTB(g, t0, glGlobal.fBrush, cl, 1, "L", 16, 1, 1, "", "", 0, 0, 0)
                            AddGridTB(g, sResult, glGlobal.hBrush, cl, 2, "CB", 16, 1, 1, "", "", 0, 0, 0)
                            AddGridTB(g, sc1, glGlobal.fBrush, cl, 3, "C", 16, 1, 1, "", "", 0, 0, 0)
                        End If
                    End With
                Next
            Next
        End With

    End Sub
    ''' <summary>
    ''' Shows, for each team, its record, its last five results and its division table; the early
    ''' return means playoffs never reach it, even when called directly.
    ''' </summary>
    Public Sub PreviewStandings()
        If glSeasonOpt.Playoff = True Then Return
        With glSeasonW
            .g_scoreboard.Children.Clear()

            SetGrid(.g_scoreboard, 1, 2, 0, "11")
            'Add Team Stats to Scoreboard
            For k As Integer = 0 To 1
                Dim bdr As New Border
                Grid.SetColumn(bdr, k)

                bdr.Background = CType(GetSkinBrushTB(), Brush)
                bdr.Background.Opacity = 0.85
                bdr.Margin = New Thickness(GetThickness(4))
                bdr.BorderThickness = New Thickness(GetThickness(4))
                bdr.BorderBrush = New SolidColorBrush(glSkin.Back_L)
                glSeasonW.g_scoreboard.Children.Add(bdr)

                Dim g As New Grid
                SetGrid(g, 12, 5, 0, "31111")
                bdr.Child = g

                AddGridTB(g, fGetYearTeamFull(glGA(glGlobal.RTSGame).TeamID(k), False, False), glGlobal.hBrush, 0, 0, "CB", 16, 1, 5, "", "", 0, 0, 0)

                Dim sW As String = Format(glStandingsDB(glGA(glGlobal.RTSGame).TeamID(k)).W) & "-" & Format(glStandingsDB(glGA(glGlobal.RTSGame).TeamID(k)).L)
                ' Ties are appended only when there are some, e.g. 8-3 with one tie shows as "8-3-
                ' 1".
                If glStandingsDB(glGA(glGlobal.RTSGame).TeamID(k)).t > 0 Then sW &= "- " & glStandingsDB(glGA(glGlobal.RTSGame).TeamID(k)).t

                AddGridTB(g, sW, glGlobal.hBrush, 1, 0, "CB", 16, 1, 5, "", "", 0, 0, 0)
                sW = ""
                ' Walks the schedule backwards over archived games, adding W, L or T for each game
                ' the team played until five letters are collected. The letters run newest first
                ' in schedule order, and fewer appear when fewer games are archived.
                For j As Integer = glScheduleDB.Count - 1 To 1 Step -1
                    With glScheduleDB(j)
                        If .Archived = True Then
                            If .t(0) = glGA(glGlobal.RTSGame).TeamID(k) Then
                                If .SBQ(0, 0) > .SBQ(0, 1) Then sW &= "W" Else If .SBQ(0, 0) < .SBQ(0, 1) Then sW &= "L" Else sW &= "T"
                                If Len(sW) = 5 Then Exit For
                            End If
                            If .t(1) = glGA(glGlobal.RTSGame).TeamID(k) Then
                                If .SBQ(0, 1) > .SBQ(0, 0) Then sW &= "W" Else If .SBQ(0, 1) < .SBQ(0, 0) Then sW &= "L" Else sW &= "T"
                                If Len(sW) = 5 Then Exit For
                            End If
                        End If
                    End With
                Next

                AddGridTB(g, sW, glGlobal.fBrush, 2, 0, "CB", 16, 1, 5, "", "", 0, 0, 0)

                Dim sc As New ScrollViewer
                sc.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
                Dim g2 As New Grid
                Grid.SetRow(sc, 4)
                Grid.SetRowSpan(sc, 8)
                Grid.SetColumnSpan(sc, 5)
                sc.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
                sc.VerticalAlignment = Windows.VerticalAlignment.Top

                sc.Content = g2
                g.Children.Add(sc)

                ' The division table scrolls inside rows 4 to 11 of the team grid below the name,
                ' record and form lines.
                SetGrid(g2, 1, 5, 0, "31111")
                g2.Margin = New Thickness(GetThickness(2))

                Dim iDiv As Integer = glTeamDB(glGA(glGlobal.RTSGame).TeamID(k)).Div

                AddGridTB(g2, glDivDB(iDiv).Name, glGlobal.hBrush, 0, 0, "LB", 16, 1, 1, "", "", 0, 0, 0)
                Dim sD() As String = Split(":W:L:T:PCT", ":")
                For j As Integer = 0 To 4
                    Dim s As String = "C"
                    If j = 0 Then s = "L"
                    AddGridTB(g2, sD(j), glGlobal.fBrush, 0, j, s & "B", 16, 1, 1, "", "", 0, 0, 0)
                Next
                Dim cl As Integer = 0
                Dim iU As Integer = UBound(glLS)
                ' Division rows follow glLS order from index 1, keeping only teams whose Div
                ' matches this team's division, and each row's figures come from glStandingsDB at
                ' that entry's ID.
                For j As Integer = 1 To iU
                    With glLS(j)
                        If glLS(j).Div = iDiv Then
                            AddGridRow(g2, 0)
                            cl += 1
                            With glStandingsDB(.ID)
                                AddGridTB(g2, fGetYearNameS(.ID), glGlobal.fBrush, cl, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
                                AddGridTB(g2, Format(.W), glGlobal.fBrush, cl, 1, "C", 16, 1, 1, "", "", 0, 0, 0)
                                AddGridTB(g2, Format(.L), glGlobal.fBrush, cl, 2, "C", 16, 1, 1, "", "", 0, 0, 0)
                                AddGridTB(g2, Format(.t), glGlobal.fBrush, cl, 3, "C", 16, 1, 1, "", "", 0, 0, 0)
                                ' The "#.000" format drops the leading zero, so 0.75 shows as .750
                                ' and 1 as 1.000.
                                AddGridTB(g2, Format(.Pct, "#.000"), glGlobal.fBrush, cl, 4, "C", 16, 1, 1, "", "", 0, 0, 0)
                            End With
                        End If
                    End With
                Next
            Next
        End With

    End Sub

End Module
