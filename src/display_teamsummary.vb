' Builds a three-column team summary inside the season window's dp_TeamStuff dock panel for the
' selected team (glGlobal.Team). It reads the shared schedule, standings, team-stat and
' player-stat tables. ShowTeamSummary clears the panel and fills the left column with the last
' game, team stat ranks and statistical leaders. It fills the right column with the next game and
' next opponent, and the middle column with the season summary plus either division standings or
' the team's playoff games. Each ShowTeamSummary_* function returns its own Border, but
' ShowTeamSummary_NextGame must run before the opponent block because it stores the next game's
' schedule index in mNG. FindTeamStatPos, FindTeamStatLeader and GetManager do the calculations:
' ranking a team stat across the league, picking the team's top player in a stat column, and
' splitting results by coaching tenure.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media

''' <summary>
''' Module-level state is shared between calls: mNG carries a result from the next-game builder back
''' to ShowTeamSummary, and mFont is the base size that the blocks offset by plus or minus 2.
''' </summary>
Module Display_TeamSummary

#Region "Variables"
    ''' <summary>
    ''' Zero means no unplayed game was found; the value persists until ShowTeamSummary_NextGame
    ''' runs again.
    ''' </summary>
    Dim mNG As Integer 'index of the scheduledb with the next game for mteam
    ''' <summary>
    ''' Headings use this size directly, figures use mFont + 2 and league-rank text uses mFont - 2.
    ''' </summary>
    Dim mFont As Integer = 16
#End Region

#Region "Start"
    ''' <summary>
    ''' Rebuilds everything on each call: the panel's existing children are removed first, so
    ''' calling it again after a game is played replaces the blocks rather than stacking new ones
    ''' under the old.
    ''' </summary>
    Public Sub ShowTeamSummary()
        Dim sp As DockPanel = glSeasonW.dp_TeamStuff

        sp.Children.Clear()

        Dim g As New Grid
        ' Overall width is 3/3.2 of the window's current width, e.g. a 1280-pixel window gives
        ' 1200.
        g.Width = glSeasonW.ActualWidth / 3.2 * 3
        Dim val As Integer = CInt(g.Width)
        ' val is the width the three column panels are sized from; it is capped at the grid's
        ' MaxWidth when the computed width exceeds it.
        If g.Width > g.MaxWidth Then val = CInt(g.MaxWidth)
        g.Margin = New Thickness(5)
        g.ColumnDefinitions.Add(New ColumnDefinition)
        g.ColumnDefinitions.Add(New ColumnDefinition)
        g.ColumnDefinitions.Add(New ColumnDefinition)
        ' Star weights 42/32/26 add up to 100, so each column gets that share of the grid,
        ' matching the val * 0.42, 0.32 and 0.26 widths given to the stack panels placed in them.
        g.ColumnDefinitions(0).Width = New GridLength(42, GridUnitType.Star)
        g.ColumnDefinitions(1).Width = New GridLength(32, GridUnitType.Star)
        g.ColumnDefinitions(2).Width = New GridLength(26, GridUnitType.Star)
        g.HorizontalAlignment = HorizontalAlignment.Center

        ' Left column (column 0 by default, since no Grid.SetColumn is called here): last game,
        ' the team's offense and defense ranks, then its statistical leaders, stacked top to
        ' bottom.
        Dim spd As New StackPanel
        spd.Width = val * 0.42
        spd.Margin = New Thickness(5)
        DockPanel.SetDock(spd, Dock.Top)
        spd.HorizontalAlignment = Windows.HorizontalAlignment.Center
        spd.Children.Add(ShowTeamSummary_LastGame())
        spd.Children.Add(ShowTeamSummary_TeamStats(glGlobal.Team))
        spd.Children.Add(ShowTeamSummary_PlayerStats(glGlobal.Team))
        g.Children.Add(spd)

        spd = New StackPanel
        spd.Margin = New Thickness(5)
        DockPanel.SetDock(spd, Dock.Top)
        spd.HorizontalAlignment = Windows.HorizontalAlignment.Center
        spd.Width = val * 0.26
        Grid.SetColumn(spd, 2)
        ' NextGame has to be added before the check below: it sets mNG as a side effect, and the
        ' opponent block depends on that value.
        spd.Children.Add(ShowTeamSummary_NextGame())
        ' Skips the opponent when there is no next game (mNG = 0) or the index is past the end of
        ' glScheduleDB. The opponent is whichever side is not the current team: t(0), unless t(0)
        ' is this team, in which case t(1).
        If mNG > 0 And Not (glScheduleDB.Count - 1 < mNG) Then
            Dim it As Integer = glScheduleDB(mNG).t(0)
            If it = glGlobal.Team Then it = glScheduleDB(mNG).t(1)
            spd.Children.Add(ShowTeamSummary_NextOpponent(it))
        End If
        g.Children.Add(spd)

        spd = New StackPanel
        spd.Margin = New Thickness(5)
        spd.HorizontalAlignment = Windows.HorizontalAlignment.Center
        DockPanel.SetDock(spd, Dock.Top)
        spd.Width = val * 0.32
        Grid.SetColumn(spd, 1)
        ' Middle column: record and coach summary, then division standings in the regular season
        ' or the team's playoff games once glSeasonOpt.Playoff is set. A team with Div 0 gets
        ' neither.
        spd.Children.Add(ShowTeamSummary_Summary())
        If glTeamDB(glGlobal.Team).Div > 0 Then
            If Not glSeasonOpt.Playoff Then
                spd.Children.Add(ShowTeamSummary_Division())
            Else
                spd.Children.Add(ShowTeamSummary_Playoff())
            End If
        End If
        g.Children.Add(spd)

        sp.Children.Add(g)
        sp = Nothing

    End Sub
#End Region

#Region "Summary"
    ''' <summary>
    ''' Lays out the season heading across the top row. Row 1 holds the team logo (column 0), the
    ''' record block (column 1) and the coach block (column 2).
    ''' </summary>
    Public Function ShowTeamSummary_Summary() As Border
        Dim bordi As New Border
        bordi.Visibility = Windows.Visibility.Visible
        bordi.Background = GetSkinBrushTBD()
        bordi.VerticalAlignment = VerticalAlignment.Top
        ' Each card uses the skin brush at 60% opacity; the last-game card leaves the brush at its
        ' own opacity.
        bordi.Background.Opacity = 0.6

        Dim grd As New Grid
        bordi.Child = grd

        grd.RowDefinitions.Add(New RowDefinition)
        grd.RowDefinitions.Add(New RowDefinition)
        grd.ColumnDefinitions.Add(New ColumnDefinition)
        grd.ColumnDefinitions.Add(New ColumnDefinition)
        grd.ColumnDefinitions.Add(New ColumnDefinition)
        grd.HorizontalAlignment = Windows.HorizontalAlignment.Stretch

        Dim bordr As New Border
        Dim g As New Grid

        ' The logo is only added when fGetTeamLogo returns a non-empty path; its height is an
        ' eighth of the window height.
        Dim name As String = fGetTeamLogo(glGlobal.Team, False)
        If name <> "" Then
            AddGridImage(grd, name, 1, 0, 1, 1, 0, CInt(glSeasonW.ActualHeight / 8))
        End If

        g = New Grid
        g.RowDefinitions.Add(New RowDefinition)
        ' The title border spans all three columns of row 0, so the season heading is centered
        ' over the logo, record and coach blocks.
        Grid.SetColumnSpan(bordr, 3)

        Dim tdb As c_TeamDB = glTeamDB(glGlobal.Team)
        Dim a As String = ""
        AddGridTB(g, glGlobal.Year & " Season", glGlobal.fBrush, 0, 0, "LBD", mFont + 2, 1, 1, "", "", 0, 0, 0)

        bordr.Child = g
        bordr.HorizontalAlignment = Windows.HorizontalAlignment.Center
        grd.Children.Add(bordr)

        'record info
        g = New Grid
        g.Margin = New Thickness(10)
        Grid.SetRow(g, 1)
        Grid.SetColumn(g, 1)
        ' Ten rows are reserved. Labels take even rows 0, 2, 4 and 6, and each value goes in the
        ' odd row directly below its label; the streak pair is left out in the playoffs.
        For q As Integer = 0 To 9
            g.RowDefinitions.Add(New RowDefinition)
        Next

        AddGridTB(g, "Record", glGlobal.hbrush, 0, 0, "C", mFont, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Home", glGlobal.hbrush, 2, 0, "C", mFont, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Road", glGlobal.hbrush, 4, 0, "C", mFont, 1, 1, "", "", 0, 0, 0)
        If Not glSeasonOpt.Playoff Then AddGridTB(g, "Streak", glGlobal.hbrush, 6, 0, "C", mFont, 1, 1, "", "", 0, 0, 0)

        If Not glSeasonOpt.Playoff Then
            Dim sdb As c_StandingsDB = glStandingsDB(glGlobal.Team)
            ' Ties are appended only when nonzero: W=9, L=3, t=0 gives "9 - 3", and t=1 gives "9 -
            ' 3 - 1". The same rule applies to the home and road records below.
            a = Format(sdb.W, "") & " - " & Format(sdb.L, "")
            If sdb.t > 0 Then a &= " - " & Format(sdb.t, "")
            AddGridTB(g, a, glGlobal.fBrush, 1, 0, "CB", mFont + 2, 1, 1, "", "", 0, 0, 0)
            a = Format(sdb.HW, "") & " - " & Format(sdb.HL, "")
            If sdb.HT > 0 Then a &= " - " & Format(sdb.HT, "")
            AddGridTB(g, a, glGlobal.fBrush, 3, 0, "CB", mFont + 2, 1, 1, "", "", 0, 0, 0)
            a = Format(sdb.RW, "") & " - " & Format(sdb.RL, "")
            If sdb.RT > 0 Then a &= " - " & Format(sdb.RT, "")
            AddGridTB(g, a, glGlobal.fBrush, 5, 0, "CB", mFont + 2, 1, 1, "", "", 0, 0, 0)
            a = ""
            ' The sign of Streak gives its direction: +4 shows "W4", -2 is negated for display as
            ' "L2", and 0 leaves the cell blank.
            If sdb.Streak > 0 Then
                a = "W" & Format(sdb.Streak, "")
            ElseIf sdb.Streak < 0 Then
                a = "L" & Format((0 - sdb.Streak), "")
            End If
            AddGridTB(g, a, glGlobal.fBrush, 7, 0, "CB", mFont + 2, 1, 1, "", "", 0, 0, 0)
            sdb = Nothing

        Else
            'playoff records
            Dim rec(,) As Integer = New Integer(2, 1) {}
            ' Playoff records are counted from archived schedule entries rather than standings,
            ' starting at index 1. rec(1, *) counts games where the team is t(0), shown as Road,
            ' and rec(2, *) counts games where it is t(1), shown as Home. Column 0 holds wins and
            ' column 1 everything else, so a tied final score counts as a loss. Entries whose
            ' other side is 0 are skipped.
            For q As Integer = 1 To glScheduleDB.Count - 1
                Dim sdb As c_ScheduleDB = glScheduleDB(q)
                If sdb.Archived Then
                    If sdb.t(0) = glGlobal.Team Then
                        If sdb.t(1) > 0 Then
                            ' Final scores sit in SBQ(0, side): side 0 belongs to t(0) and side 1
                            ' to t(1).
                            If sdb.SBQ(0, 0) > sdb.SBQ(0, 1) Then
                                rec(1, 0) += 1
                            Else
                                rec(1, 1) += 1
                            End If
                        End If
                    End If

                    If sdb.t(1) = glGlobal.Team Then
                        If sdb.t(0) > 0 Then
                            If sdb.SBQ(0, 1) > sdb.SBQ(0, 0) Then
                                rec(2, 0) += 1
                            Else
                                rec(2, 1) += 1
                            End If
                        End If
                    End If
                End If
                sdb = Nothing
            Next

            ' The overall record is home plus road: 2-0 on the road and 1-1 at home shows "3 - 1".
            a = Format((rec(1, 0) + rec(2, 0)), "") & " - " & Format((rec(1, 1) + rec(2, 1)), "")
            AddGridTB(g, a, glGlobal.fBrush, 1, 0, "CB", mFont + 2, 1, 1, "", "", 0, 0, 0)
            a = Format(rec(2, 0), "") & " - " & Format(rec(2, 1), "")
            AddGridTB(g, a, glGlobal.fBrush, 3, 0, "CB", mFont + 2, 1, 1, "", "", 0, 0, 0)
            a = Format(rec(1, 0), "") & " - " & Format(rec(1, 1), "")
            AddGridTB(g, a, glGlobal.fBrush, 5, 0, "CB", mFont + 2, 1, 1, "", "", 0, 0, 0)
        End If


        grd.Children.Add(g)
        '<------------ finished record info


        '<------ coach info
        Dim c As String
        Dim ID As Integer = 0
        Dim w As Integer = 0
        Dim l As Integer = 0
        Dim t As Integer = 0

        ' GetManager sets ID to the coaching-tenure slot of the team's latest archived game and w,
        ' l, t to that tenure's record.
        GetManager(glGlobal.Team, ID, w, l, t)

        g = New Grid
        g.Margin = New Thickness(10)
        Grid.SetRow(g, 1)
        Grid.SetColumn(g, 2)
        For q As Integer = 0 To 3
            g.RowDefinitions.Add(New RowDefinition)
        Next
        AddGridTB(g, "Coach", glGlobal.hbrush, 0, 0, "C", mFont, 1, 1, "", "", 0, 0, 0)
        c = glTeamDB(glGlobal.Team).CoachC(ID) & " " & glTeamDB(glGlobal.Team).CoachS(ID)
        If glTeamDB(glGlobal.Team).ControlNew And glUserOpt.Coach Then c = glUserOpt.CoachC & " " & glUserOpt.CoachS
        ' fGetCoach with False gives the name text shown here; the same call with True, below,
        ' gives the picture path.
        c = fGetCoach(glGlobal.Team, False, glTeamDB(glGlobal.Team).ControlNew)
        AddGridTB(g, c, glGlobal.fBrush, 2, 0, "CB", mFont + 2, 1, 1, "", "", 0, 0, 0)

        'coach record
        c = Format(w, "") & " - " & Format(l, "")
        If t > 0 Then c &= " - " & Format(t, "")
        ' The tenure record is blanked for a ControlNew team when the user coach option is on,
        ' leaving that row empty.
        If glTeamDB(glGlobal.Team).ControlNew And glUserOpt.Coach Then c = ""
        AddGridTB(g, c, glGlobal.hbrush, 3, 0, "CB", mFont, 1, 1, "", "", 0, 0, 0)

        'coach picture
        Dim pic As String = fGetCoach(glGlobal.Team, True, glTeamDB(glGlobal.Team).ControlNew)
        If pic <> "" Then
            ' The picture is added only if the returned path exists on disk, so a missing image
            ' file leaves the space empty instead of failing to load.
            If IO.File.Exists(pic) Then AddGridImage(g, pic, 1, 0, 1, 1, CInt(glSeasonW.ActualHeight / 10), 0)
        End If

        grd.Children.Add(g)
        '<---- finished coach info

        tdb = Nothing
        Return bordi
    End Function
#End Region

#Region "NextGame"
    ''' <summary>
    ''' Takes the first non-archived schedule entry involving the current team, scanning forward
    ''' from index 1, as the next game. The index is written to mNG even when it is 0.
    ''' </summary>
    Public Function ShowTeamSummary_NextGame() As Border
        Dim edb As Integer = 0          'next game
        Dim bordi As New Border
        Dim bordr As New Border

        'find next game
        For q As Integer = 1 To glScheduleDB.Count - 1
            If glScheduleDB(q).t(0) = glGlobal.Team Or glScheduleDB(q).t(1) = glGlobal.Team Then
                If glScheduleDB(q).Archived = False Then
                    edb = q
                    Exit For
                End If
            End If
        Next
        mNG = edb
        ' With no remaining game the border is returned hidden, so it still holds its slot in the
        ' column's StackPanel.
        If edb = 0 Then
            bordi.Visibility = Windows.Visibility.Hidden
            Return bordi
        End If

        Dim game As c_ScheduleDB = glScheduleDB(edb)


        'prepare date/stadium info
        Dim r As Integer = CInt(glSeasonW.ActualHeight / 40)

        Dim theDate As Date = fGetScheduleDate(edb)
        Dim fsize As Integer = GetFontSize(12, False)

        Dim borderBrush As Brush = New SolidColorBrush(glSkin.Back_VD)
        bordi.Visibility = Windows.Visibility.Visible
        bordi.Background = GetSkinBrushTBD()
        bordi.VerticalAlignment = VerticalAlignment.Top
        bordi.Background.Opacity = 0.6

        Dim grd As New Grid
        Dim fore As Brush = New SolidColorBrush(glSkin.Fore)
        grd.Background = Brushes.Transparent
        bordi.Child = grd
        SetGrid(grd, 5, 1, r, "1")

        'date
        Dim a As String = fGetDayNameShort(theDate.DayOfWeek) & ", " & fGetMonthNameShort(theDate.Month) & " " & Format(theDate.Day, "")
        ' "(N)" marks a night game.
        If glScheduleDB(edb).Night Then a &= " (N)"
        AddGridTB(grd, "  " & a, fore, 0, 0, "L", 15, 1, 1, "", "", 0, 0, 0)
        ' Stadium names come from the college or pro table depending on glUserOpt.College; the
        ' schedule's Stadium value indexes whichever table is active.
        If glUserOpt.College Then
            a = glStadiumsCDB(glScheduleDB(edb).Stadium).Name
        Else
            a = glStadiumsPDB(glScheduleDB(edb).Stadium).Name
        End If
        AddGridTB(grd, a & "  ", fore, 0, 0, "R", 15, 1, 1, "", "", 0, 0, 0)

        'teams
        For q As Integer = 0 To 1
            Dim gridi As New Grid
            SetGrid(gridi, 3, 8, 0, "37111113")
            Grid.SetRow(gridi, 1 + q * 2)
            Grid.SetRowSpan(gridi, 2)
            grd.Children.Add(gridi)

            'logo
            Dim source As String = fGetTeamLogo(game.t(q), False)
            If Not source = "" Then AddGridImage(gridi, source, 0, 0, 3, 1, CInt(glSeasonW.ActualHeight / 20), 0)

            'record
            If glSeasonOpt.Playoff = False Then
                ' A record stored on the schedule entry (WLT) is used first. Only when it is empty
                ' is the live standings record built, with ties appended when nonzero, e.g. "7-2"
                ' or "7-2-1".
                Dim wlt As String = game.WLT(q)
                If wlt = "" Then
                    wlt = Format(glStandingsDB(game.t(q)).W, "") & "-" & Format(glStandingsDB(game.t(q)).L, "")
                    If glStandingsDB(game.t(q)).t > 0 Then wlt &= "-" & Format(glStandingsDB(game.t(q)).t, "")
                End If
                AddGridTB(gridi, "(" & wlt & ")", fore, 2, 1, "L", 14, 1, 1, "1:" & Format(game.t(q), ""), "", 1, 0, 0)
            End If

            'team name
            AddGridTB(gridi, glTeamDB(game.t(q)).AKA, fore, 0, 1, "LB", 20, 2, 1, "1:" & Format(game.t(q), ""), "", 1, 0, 0)

        Next


        'preview
        bordr = New Border
        ' A row is added for the preview link even when the link is left out, so the card has the
        ' same row count either way.
        grd.RowDefinitions.Add(New RowDefinition)
        ' No preview link is offered when the summary was opened from a game (TeamFromGame).
        If Not glGlobal.TeamFromGame Then
            With bordr
                .HorizontalAlignment = HorizontalAlignment.Stretch
                Grid.SetRow(bordr, grd.RowDefinitions.Count - 1)
                .Margin = New Thickness(0, GetThickness(2), 0, GetThickness(2))
                .Padding = New Thickness(0)

                .BorderThickness = New Thickness(0, GetThickness(2), 0, 0)
                .BorderBrush = New SolidColorBrush(glSkin.Back_L)

                Dim spp As New StackPanel
                spp.Orientation = Orientation.Horizontal
                spp.HorizontalAlignment = Windows.HorizontalAlignment.Center
                .Child = spp

                Dim txt As New TextBlock
                txt = New TextBlock
                txt.FontSize = GetFontSize(15, False)
                txt.Text = "Preview"

                txt.Cursor = Cursors.Hand
                ' The Tag holds the schedule index as text, so PlayPreviewClick receives which
                ' entry was clicked.
                txt.Tag = Format(edb, "")
                txt.TextDecorations = TextDecorations.Underline
                txt.FontStyle = FontStyles.Italic
                txt.HorizontalAlignment = Windows.HorizontalAlignment.Center
                txt.TextAlignment = TextAlignment.Center
                AddHandler txt.MouseDown, AddressOf Display_Schedule.PlayPreviewClick
                txt.TextWrapping = TextWrapping.Wrap
                txt.Margin = New Thickness(8, 2, 0, 2)
                txt.Foreground = New SolidColorBrush(glSkin.High)

                spp.Children.Add(txt)
            End With
            grd.Children.Add(bordr)
        End If

        game = Nothing
        Return bordi
    End Function
#End Region

#Region "NextOpponent"
    ''' <summary>
    ''' Builds the opponent card, which has a header and the opponent's name, conference and record
    ''' with its logo. It also shows league ranks for four offensive and four defensive team stats,
    ''' and the opponent's passing, rushing and receiving leaders. It uses the same ranking and
    ''' leader helpers as the current team's blocks, with iTeam passed in place of glGlobal.Team.
    ''' </summary>
    Public Function ShowTeamSummary_NextOpponent(iTeam As Integer) As Border
        Dim bordi As New Border
        bordi.Visibility = Windows.Visibility.Visible
        bordi.Background = GetSkinBrushTBD()
        bordi.VerticalAlignment = VerticalAlignment.Top
        bordi.Background.Opacity = 0.6

        Dim grd As New Grid
        bordi.Child = grd

        grd.Margin = New Thickness(0, 10, 0, 0)
        grd.RowDefinitions.Add(New RowDefinition)
        grd.RowDefinitions.Add(New RowDefinition)
        grd.RowDefinitions.Add(New RowDefinition)
        grd.RowDefinitions.Add(New RowDefinition)
        grd.RowDefinitions.Add(New RowDefinition)
        grd.HorizontalAlignment = HorizontalAlignment.Stretch

        Dim bordr As New Border
        ' The header and stat tiles use the opponent's own team brushes (variant 1), not the
        ' current team's.
        bordr.Background = GetTeamBrushB(iTeam, 1)

        'title
        Dim tdb As c_TeamDB = glTeamDB(iTeam)
        Dim g As New Grid
        g.ColumnDefinitions.Add(New ColumnDefinition)
        Dim fc As String = "Next Opponent"
        AddGridTB(g, fc, GetTeamBrushF(iTeam, 1), 0, 0, "CBD", mFont, 1, 1, "", "", 0, 0, 0)

        bordr.Child = g
        bordr.HorizontalAlignment = HorizontalAlignment.Stretch
        grd.Children.Add(bordr)

        'team info
        g = New Grid
        g.HorizontalAlignment = HorizontalAlignment.Stretch
        g.Margin = New Thickness(5)
        Grid.SetRow(g, 1)
        g.RowDefinitions.Add(New RowDefinition)
        g.RowDefinitions.Add(New RowDefinition)
        g.RowDefinitions.Add(New RowDefinition)
        g.ColumnDefinitions.Add(New ColumnDefinition)
        g.ColumnDefinitions.Add(New ColumnDefinition)
        g.ColumnDefinitions.Add(New ColumnDefinition)

        fc = fGetYearTeam(iTeam, False, False)
        AddGridTB(g, fc, glGlobal.fBrush, 0, 0, "LBD", mFont + 2, 1, 1, "", "", 0, 0, 0)
        If Not glSeasonOpt.Playoff Then
            ' The conference is always named in the regular season. The division line is added
            ' only when its short name differs from the conference's, so a conference without
            ' separate divisions is not named twice.
            fc = Trim(glConfDB(tdb.Conf).Name)
            AddGridTB(g, fc, glGlobal.fBrush, 1, 0, "LD", mFont, 1, 1, "", "", 0, 0, 0)
            If Trim(glConfDB(tdb.Conf).sName) <> Trim(glDivDB(tdb.Div).sName) Then
                fc = Trim(glDivDB(tdb.Div).Name)
                AddGridTB(g, fc, glGlobal.fBrush, 2, 0, "LD", mFont, 1, 1, "", "", 0, 0, 0)
            End If
            ' Wins and losses only, e.g. "6 - 4"; this card never appends ties.
            fc = Format(glStandingsDB(iTeam).W, "") & " - " & Format(glStandingsDB(iTeam).L, "")
            AddGridTB(g, fc, glGlobal.fBrush, 0, 1, "BC", mFont + 2, 1, 1, "", "", 0, 0, 0)
            fc = Format(glStandingsDB(iTeam).W, "") & " - " & Format(glStandingsDB(iTeam).L, "")
            AddGridTB(g, fc, glGlobal.fBrush, 0, 1, "BC", mFont + 2, 1, 1, "", "", 0, 0, 0)
            fc = ""
            ' The streak has a space after the letter here, e.g. "W 3" or "L 2"; zero leaves the
            ' cell empty.
            If glStandingsDB(iTeam).Streak > 0 Then
                fc = "W " & Format(glStandingsDB(iTeam).Streak, "")
            ElseIf glStandingsDB(iTeam).Streak < 0 Then
                fc = "L " & Format((0 - glStandingsDB(iTeam).Streak), "")
            End If
            AddGridTB(g, fc, glGlobal.fBrush, 2, 1, "IC", mFont, 1, 1, "", "", 0, 0, 0)
        End If

        'logo
        Dim source As String = fGetTeamLogo(iTeam, False)
        If source <> "" Then
            ' The logo sits in column 2 and spans all three rows of the info grid, at a fourteenth
            ' of the window height.
            AddGridImage(g, source, 0, 2, 3, 1, 0, CInt(glSeasonW.ActualHeight / 14))
        End If
        grd.Children.Add(g)

        'offense
        g = New Grid
        Grid.SetRow(g, 2)
        grd.Children.Add(g)
        ' Stat columns 27, 28, 31 and 44 of the team-stat tables are labelled Pts, T Yds, P Yds
        ' and R Yds. Each tile shows the value in row 1 and its league rank in row 2, and iWhich 1
        ' ranks glTStatsO, where a higher value ranks better.
        For q As Integer = 0 To 3
            Dim gridi As New Grid
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)
            Grid.SetColumn(gridi, q)

            ' One column is added on each pass, so after the loop the row has exactly four equal
            ' columns, one per stat tile.
            g.ColumnDefinitions.Add(New ColumnDefinition)
            g.Children.Add(gridi)

            bordr = New Border
            bordr.Margin = New Thickness(2)
            bordr.Background = GetTeamBrushB(iTeam, 1)

            Dim grid2 As New Grid
            Dim iv As Integer = 0
            Select Case q
                Case 0
                    fc = "Pts"
                    iv = 27
                Case 1
                    fc = "T Yds"
                    iv = 28
                Case 2
                    fc = "P Yds"
                    iv = 31
                Case 3
                    fc = "R Yds"
                    iv = 44
            End Select
            AddGridTB(grid2, fc, GetTeamBrushF(iTeam, 1), 0, 0, "CB", mFont, 1, 1, "", "", 0, 0, 0)
            bordr.Child = grid2
            Grid.SetColumnSpan(bordr, 2)
            gridi.Children.Add(bordr)

            'team
            Dim fr As String = ""
            Dim fs As String = CStr(0)
            FindTeamStatPos(iTeam, iv, 1, fr, fs)

            AddGridTB(gridi, fr, glGlobal.fBrush, 2, 0, "C", mFont - 2, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gridi, fs, glGlobal.fBrush, 1, 0, "CB", mFont + 2, 1, 1, "", "", 0, 0, 0)
        Next

        'defense
        g = New Grid
        Grid.SetRow(g, 3)
        grd.Children.Add(g)
        ' The same four stat columns, ranked from glTStatsD with iWhich 2, where a lower value
        ' ranks better.
        For q As Integer = 0 To 3
            Dim gridi As New Grid
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)
            Grid.SetColumn(gridi, q)

            g.ColumnDefinitions.Add(New ColumnDefinition)
            g.Children.Add(gridi)

            bordr = New Border
            bordr.Margin = New Thickness(2)
            bordr.Background = GetTeamBrushB(iTeam, 1)

            Dim grid2 As New Grid
            Dim iv As Integer = 0
            Select Case q
                Case 0
                    fc = "Pts"
                    iv = 27
                Case 1
                    fc = "T Yds"
                    iv = 28
                Case 2
                    fc = "P Yds"
                    iv = 31
                Case 3
                    fc = "R Yds"
                    iv = 44
            End Select
            AddGridTB(grid2, fc, GetTeamBrushF(iTeam, 1), 0, 0, "CB", mFont, 1, 1, "", "", 0, 0, 0)
            bordr.Child = grid2
            Grid.SetColumnSpan(bordr, 2)
            gridi.Children.Add(bordr)

            'team
            Dim fr As String = ""
            Dim fs As String = CStr(0)
            FindTeamStatPos(iTeam, iv, 2, fr, fs)

            AddGridTB(gridi, fr, glGlobal.fBrush, 2, 0, "C", mFont - 2, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gridi, fs, glGlobal.fBrush, 1, 0, "CB", mFont + 2, 1, 1, "", "", 0, 0, 0)
        Next

        'leaders
        g = New Grid
        g.HorizontalAlignment = HorizontalAlignment.Stretch
        g.Margin = New Thickness(5)
        Grid.SetRow(g, 4)
        ' Player-stat columns 4, 11 and 78 are labelled Passing, Rushing and Receiving. The INT
        ' and Sacks leaders shown for the current team are not repeated for the opponent.
        For q As Integer = 0 To 2
            g.ColumnDefinitions.Add(New ColumnDefinition)
            Dim gridi As New Grid

            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)

            Grid.SetColumn(gridi, q)
            g.Children.Add(gridi)

            bordr = New Border
            bordr.Margin = New Thickness(2)
            bordr.Background = GetTeamBrushB(iTeam, 1)

            Dim grid2 As New Grid
            Dim fd As String = ""
            Dim colstat As Integer = 0
            Select Case q
                Case 0
                    fc = "Passing"
                    fd = "Yds"
                    colstat = 4
                Case 1
                    fd = "Yds"
                    fc = "Rushing"
                    colstat = 11
                Case 2
                    fd = "Rec"
                    fc = "Receiving"
                    colstat = 78
            End Select
            AddGridTB(grid2, fc, GetTeamBrushF(iTeam, 1), 0, 0, "CB", mFont, 1, 1, "", "", 0, 0, 0)
            bordr.Child = grid2
            Grid.SetColumnSpan(bordr, 2)
            gridi.Children.Add(bordr)

            'team
            Dim fr As Integer = 0
            Dim fs As String = ""
            FindTeamStatLeader(iTeam, colstat, fr, fs)

            ' fr stays 0 when no player on the team has a positive value in the column; then a
            ' dash and the placeholder picture take the player's place.
            If fr > 0 Then
                AddGridTB(gridi, fs, glGlobal.fBrush, 1, 0, "CB", mFont + 2, 1, 1, "", "", 0, 0, 0)

                AddGridTB(gridi, fd, glGlobal.fBrush, 2, 0, "C", mFont + 2, 1, 1, "", "", 0, 0, 0)
                source = fGetPPic(fr, iTeam)
                If source <> "" Then AddGridImage(gridi, source, 3, 0, 1, 1, 0, CInt(glSeasonW.ActualHeight / 10))
                AddGridTB(gridi, Trim(glUIDDB(fr).cName), glGlobal.fBrush, 4, 1, "C", mFont, 1, 1, Format(fr, ""), "", 100, 0, 0)
                AddGridTB(gridi, Trim(glUIDDB(fr).sName), glGlobal.fBrush, 5, 1, "CB", mFont + 2, 1, 1, Format(fr, ""), "", 100, 0, 0)
            Else
                AddGridTB(gridi, "-", glGlobal.fBrush, 1, 0, "CB", mFont + 2, 1, 1, "", "", 0, 0, 0)

                AddGridImage(gridi, glPath & "pictures\player_trans.png", 3, 0, 1, 1, 0, CInt(glSeasonW.ActualHeight / 10))

            End If
        Next
        grd.Children.Add(g)

        tdb = Nothing
        Return bordi
    End Function
#End Region

#Region "LastGame"
    ''' <summary>
    ''' Scans backward from the end of glScheduleDB, so it picks the archived game involving the
    ''' team with the highest schedule index. When none exists, e.g. before the first game, it
    ''' returns an empty, unstyled border rather than a hidden one.
    ''' </summary>
    Public Function ShowTeamSummary_LastGame() As Border
        Dim edb As Integer = 0          'Last completed game
        Dim bordi As New Border
        Dim bordr As New Border

        'find last game
        For q As Integer = glScheduleDB.Count - 1 To 1 Step -1
            If glScheduleDB(q).t(0) = glGlobal.Team Or glScheduleDB(q).t(1) = glGlobal.Team Then
                If glScheduleDB(q).Archived Then
                    edb = q
                    Exit For
                End If
            End If
        Next

        If edb = 0 Then
            Return bordi
        End If

        Dim game As c_ScheduleDB = glScheduleDB(edb)


        'prepare date/weather info
        Dim r As Integer = CInt(glSeasonW.ActualHeight / 40)

        Dim theDate As Date = fGetScheduleDate(edb)
        Dim fsize As Integer = GetFontSize(12, False)

        Dim borderBrush As Brush = New SolidColorBrush(glSkin.Back_VD)
        bordi.Visibility = Windows.Visibility.Visible
        bordi.Background = GetSkinBrushTBD()
        bordi.VerticalAlignment = VerticalAlignment.Top

        Dim grd As New Grid
        Dim fore As Brush = New SolidColorBrush(glSkin.Fore)
        grd.Background = Brushes.Transparent
        bordi.Child = grd
        SetGrid(grd, 5, 1, r, "1")

        'date
        Dim a As String = fGetDayNameShort(theDate.DayOfWeek) & ", " & fGetMonthNameShort(theDate.Month) & " " & Format(theDate.Day, "")
        If glScheduleDB(edb).Night Then a &= " (N)"
        AddGridTB(grd, "  " & a, fore, 0, 0, "L", 15, 1, 1, "", "", 0, 0, 0)
        ' The right side of this card's header shows the weather for the game instead of the
        ' stadium.
        a = Weather_Display.fGetWeather(edb)
        AddGridTB(grd, a & "  ", fore, 0, 0, "R", 15, 1, 1, "", "", 0, 0, 0)

        'teams
        For q As Integer = 0 To 1
            Dim gridi As New Grid
            SetGrid(gridi, 3, 8, 0, "37111113")
            Grid.SetRow(gridi, 1 + q * 2)
            Grid.SetRowSpan(gridi, 2)
            grd.Children.Add(gridi)

            'logo
            Dim source As String = fGetTeamLogo(game.t(q), False)
            If Not source = "" Then AddGridImage(gridi, source, 0, 0, 3, 1, CInt(glSeasonW.ActualHeight / 20), 0)


            If glSeasonOpt.Playoff = False Then
                'record
                Dim wlt As String = game.WLT(q)
                If wlt = "" Then
                    wlt = Format(glStandingsDB(game.t(q)).W, "") & "-" & Format(glStandingsDB(game.t(q)).L, "")
                    If glStandingsDB(game.t(q)).t > 0 Then wlt &= "-" & Format(glStandingsDB(game.t(q)).t, "")
                End If
                AddGridTB(gridi, "(" & wlt & ")", fore, 2, 1, "L", 14, 1, 1, "1:" & Format(game.t(q), ""), "", 1, 0, 0)
            End If

            'team name
            AddGridTB(gridi, glTeamDB(game.t(q)).AKA, fore, 0, 1, "LB", 20, 2, 1, "1:" & Format(game.t(q), ""), "", 1, 0, 0)

            'scores
            Dim s As Integer = 4
            If game.OT Then s = 5
            For w As Integer = 1 To s
                AddGridTB(gridi, Format(game.SBQ(w, q), ""), fore, 0, 1 + w, "C", 14, 3, 1, "", "", 0, 0, 0)
            Next
            'final score
            AddGridTB(gridi, Format(game.SBQ(0, q), ""), New SolidColorBrush(glSkin.High), 0, 7, "CB", 24, 3, 1, "", "", 0, 0, 0)
        Next


        'MVP
        Dim gp As String = glUIDDB(game.MVP).dName & fGetPYear(game.GAS.QB, False) & ". "
        bordr = New Border
        grd.RowDefinitions.Add(New RowDefinition)
        With bordr
            .HorizontalAlignment = HorizontalAlignment.Stretch
            Grid.SetRow(bordr, grd.RowDefinitions.Count - 1)
            .Margin = New Thickness(0, GetThickness(2), 0, GetThickness(2))
            .Padding = New Thickness(0)

            .BorderThickness = New Thickness(0, GetThickness(2), 0, 0)
            .BorderBrush = New SolidColorBrush(glSkin.Back_L)

            Dim txt As New TextBlock
            txt.FontSize = GetFontSize(15, False)

            Dim txtr As New Run
            txtr = New Run("MVP: ")
            SetRunFormat(txtr, "", True, 0, "", 16)
            txt.Inlines.Add(txtr)
            txtr = New Run(gp)
            SetRunFormat(txtr, "", False, 0, "", 16)
            txt.Inlines.Add(txtr)
            txtr = New Run(Display_Schedule.fGetMVPString(edb))
            SetRunFormat(txtr, "", False, 0, "", 16)
            txt.Inlines.Add(txtr)
            txtr = New Run(Display_Schedule.fGetGAScore(edb))
            SetRunFormat(txtr, "", False, 0, "", 16)
            txt.Inlines.Add(txtr)
            txt.TextWrapping = TextWrapping.Wrap
            txt.Margin = New Thickness(8, 2, 0, 2)
            txt.Foreground = fore

            .Child = txt
        End With
        grd.Children.Add(bordr)


        'boxscore
        bordr = New Border
        grd.RowDefinitions.Add(New RowDefinition)
        If Not glGlobal.TeamFromGame Then
            With bordr
                .HorizontalAlignment = HorizontalAlignment.Stretch
                Grid.SetRow(bordr, grd.RowDefinitions.Count - 1)
                .Margin = New Thickness(0, GetThickness(2), 0, GetThickness(2))
                .Padding = New Thickness(0)

                .BorderThickness = New Thickness(0, GetThickness(2), 0, 0)
                .BorderBrush = New SolidColorBrush(glSkin.Back_L)

                Dim txt As New TextBlock
                txt.FontSize = GetFontSize(15, False)
                txt.Text = "Boxscore"

                ' The Tag is "1:" followed by the schedule index, e.g. "1:57" for entry 57, for
                ' the BoxScore_Click handler.
                txt.Tag = "1:" & Format(edb, "")
                txt.Cursor = Cursors.Hand
                txt.TextDecorations = TextDecorations.Underline
                txt.FontStyle = FontStyles.Italic
                txt.HorizontalAlignment = Windows.HorizontalAlignment.Center
                txt.TextAlignment = TextAlignment.Center
                AddHandler txt.MouseDown, AddressOf Display_BoxScore.BoxScore_Click
                txt.TextWrapping = TextWrapping.Wrap
                txt.Margin = New Thickness(8, 2, 0, 2)
                txt.Foreground = New SolidColorBrush(glSkin.High)

                .Child = txt
            End With
            grd.Children.Add(bordr)
        End If

        game = Nothing
        Return bordi
    End Function
#End Region

#Region "TeamStats"
    ''' <summary>
    ''' Builds two labelled sections, Offense and Defense, each a row of four tiles with value and
    ''' league rank. Rankings use iTeam, but tile colors always come from glGlobal.Team's brushes,
    ''' whichever team's stats are passed.
    ''' </summary>
    Public Function ShowTeamSummary_TeamStats(iTeam As Integer) As Border
        Dim bordi As New Border
        bordi.Visibility = Windows.Visibility.Visible
        bordi.Background = GetSkinBrushTBD()
        bordi.VerticalAlignment = VerticalAlignment.Top
        bordi.Background.Opacity = 0.6

        Dim grd As New Grid
        bordi.Child = grd

        grd.Margin = New Thickness(0, 10, 0, 0)
        grd.RowDefinitions.Add(New RowDefinition)
        grd.RowDefinitions.Add(New RowDefinition)
        grd.RowDefinitions.Add(New RowDefinition)
        grd.RowDefinitions.Add(New RowDefinition)
        grd.HorizontalAlignment = HorizontalAlignment.Stretch

        Dim bordr As New Border

        Dim tdb As c_TeamDB = glTeamDB(iTeam)
        Dim g As New Grid
        g.ColumnDefinitions.Add(New ColumnDefinition)
        Dim fc As String = "Offense"
        AddGridTB(g, fc, glGlobal.hbrush, 0, 0, "CBD", mFont, 1, 9, "", "", 0, 0, 0)

        bordr.Child = g
        grd.Children.Add(bordr)

        'offense
        g = New Grid
        g.HorizontalAlignment = HorizontalAlignment.Stretch
        g.Margin = New Thickness(5)
        Grid.SetRow(g, 1)
        g.ColumnDefinitions.Add(New ColumnDefinition)
        g.ColumnDefinitions.Add(New ColumnDefinition)
        g.ColumnDefinitions.Add(New ColumnDefinition)
        g.ColumnDefinitions.Add(New ColumnDefinition)

        For q As Integer = 0 To 3
            Dim gridi As New Grid
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.ColumnDefinitions.Add(New ColumnDefinition)
            Grid.SetColumn(gridi, q)

            g.Children.Add(gridi)

            bordr = New Border
            bordr.Margin = New Thickness(2)
            bordr.Background = GetTeamBrushB(glGlobal.Team, 1)

            Dim grid2 As New Grid
            Dim iv As Integer = 0
            Select Case q
                Case 0
                    fc = "Pts"
                    iv = 27
                Case 1
                    fc = "T Yds"
                    iv = 28
                Case 2
                    fc = "P Yds"
                    iv = 31
                Case 3
                    fc = "R Yds"
                    iv = 44
            End Select
            AddGridTB(grid2, fc, GetTeamBrushF(glGlobal.Team, 1), 0, 0, "CB", mFont, 1, 1, "", "", 0, 0, 0)

            bordr.Child = grid2
            Grid.SetColumnSpan(bordr, 2)
            gridi.Children.Add(bordr)

            'team
            Dim fr As String = ""
            Dim fs As String = CStr(0)

            FindTeamStatPos(iTeam, iv, 1, fr, fs)

            AddGridTB(gridi, fr, glGlobal.fBrush, 2, 0, "C", mFont - 2, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gridi, fs, glGlobal.fBrush, 1, 0, "CB", mFont + 2, 1, 1, "", "", 0, 0, 0)
        Next
        grd.Children.Add(g)


        'defense
        bordr = New Border
        g = New Grid
        ' The Defense header is put in row 2; the Offense header above relies on the default row
        ' 0.
        Grid.SetRow(bordr, 2)
        g.ColumnDefinitions.Add(New ColumnDefinition)
        fc = "Defense"
        AddGridTB(g, fc, glGlobal.hbrush, 0, 0, "CBD", mFont, 1, 9, "", "", 0, 0, 0)

        bordr.Child = g
        grd.Children.Add(bordr)

        g = New Grid
        g.HorizontalAlignment = HorizontalAlignment.Stretch
        g.Margin = New Thickness(5)
        Grid.SetRow(g, 3)
        g.ColumnDefinitions.Add(New ColumnDefinition)
        g.ColumnDefinitions.Add(New ColumnDefinition)
        g.ColumnDefinitions.Add(New ColumnDefinition)
        g.ColumnDefinitions.Add(New ColumnDefinition)

        For q As Integer = 0 To 3
            Dim gridi As New Grid
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.ColumnDefinitions.Add(New ColumnDefinition)
            Grid.SetColumn(gridi, q)

            g.Children.Add(gridi)

            bordr = New Border
            bordr.Margin = New Thickness(2)
            bordr.Background = GetTeamBrushB(glGlobal.Team, 1)

            Dim grid2 As New Grid
            Dim iv As Integer = 0
            Select Case q
                Case 0
                    fc = "Pts"
                    iv = 27
                Case 1
                    fc = "T Yds"
                    iv = 28
                Case 2
                    fc = "P Yds"
                    iv = 31
                Case 3
                    fc = "R Yds"
                    iv = 44
            End Select
            AddGridTB(grid2, fc, GetTeamBrushF(glGlobal.Team, 1), 0, 0, "CB", mFont, 1, 1, "", "", 0, 0, 0)
            bordr.Child = grid2
            Grid.SetColumnSpan(bordr, 2)
            gridi.Children.Add(bordr)

            'team
            Dim fr As String = ""
            Dim fs As String = CStr(0)
            FindTeamStatPos(iTeam, iv, 2, fr, fs)

            AddGridTB(gridi, fr, glGlobal.fBrush, 2, 0, "C", mFont - 2, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gridi, fs, glGlobal.fBrush, 1, 0, "CB", mFont + 2, 1, 1, "", "", 0, 0, 0)
        Next
        grd.Children.Add(g)

        tdb = Nothing
        Return bordi
    End Function

    ''' <summary>
    ''' Ranks one team's stat against every other team indexed 1 to glTeamDB.Count - 1. Offense
    ''' (iWhich 1) counts teams with a strictly higher value in glTStatsO, and defense (iWhich 2)
    ''' counts teams with a strictly lower value in glTStatsD. The rank is that count plus one, and
    ''' an equal value from any other team marks a tie. Example: offense values of 30 for this team
    ''' and 35, 30, 25 for the others give x = 2, with "t-" from the tie.
    ''' </summary>
    Public Sub FindTeamStatPos(iTeam As Integer, iStat As Integer, iWhich As Integer, ByRef Pos As String, ByRef StatResult As String)
        Select Case iWhich
            Case 1      'offense
                Dim arr As Single = glTStatsO(iStat, iTeam)
                Dim x As Integer = 1
                Dim b As Boolean = False
                For e As Integer = 1 To glTeamDB.Count - 1
                    If e <> iTeam Then
                        If glTStatsO(iStat, e) > arr Then x += 1
                        If glTStatsO(iStat, e) = arr Then b = True
                    End If
                Next
                ' Pos is ByRef: a tie replaces any incoming text with "t-", otherwise fGetTH's
                ' text is appended to what the caller passed, which is an empty string at every
                ' call in this module.
                If b Then Pos = "t-"
                Pos &= fGetTH(x)
                ' StatResult is the raw value with no format pattern; an iWhich other than 1 or 2
                ' leaves both outputs unchanged.
                StatResult = Format(arr, "")

            Case 2      'defense
                Dim arr As Single = glTStatsD(iStat, iTeam)
                Dim x As Integer = 1
                Dim b As Boolean = False
                For e As Integer = 1 To glTeamDB.Count - 1
                    If e <> iTeam Then
                        If glTStatsD(iStat, e) < arr Then x += 1
                        If glTStatsD(iStat, e) = arr Then b = True
                    End If
                Next

                If b Then Pos = "t-"
                Pos &= fGetTH(x)
                StatResult = Format(arr, "")
        End Select

    End Sub
#End Region

#Region "PlayerStats"
    Public Function ShowTeamSummary_PlayerStats(iTeam As Integer) As Border
        Dim bordi As New Border
        bordi.Visibility = Windows.Visibility.Visible
        bordi.Background = GetSkinBrushTBD()
        bordi.VerticalAlignment = VerticalAlignment.Top
        bordi.Background.Opacity = 0.6

        Dim grd As New Grid
        bordi.Child = grd

        grd.Margin = New Thickness(0, 10, 0, 0)
        grd.RowDefinitions.Add(New RowDefinition)
        grd.RowDefinitions.Add(New RowDefinition)
        grd.RowDefinitions.Add(New RowDefinition)
        grd.HorizontalAlignment = HorizontalAlignment.Stretch

        Dim bordr As New Border
        bordr.Background = Brushes.Transparent

        'title
        Dim tdb As c_TeamDB = glTeamDB(iTeam)
        Dim g As New Grid
        g.ColumnDefinitions.Add(New ColumnDefinition)
        Dim fc As String = "Statistical Leaders"
        AddGridTB(g, fc, glGlobal.hbrush, 0, 0, "LBD", mFont, 1, 8, "", "", 0, 0, 0)

        bordr.Child = g
        bordr.HorizontalAlignment = Windows.HorizontalAlignment.Center
        Grid.SetColumnSpan(bordr, 99)
        grd.Children.Add(bordr)

        'offense
        g = New Grid
        g.HorizontalAlignment = HorizontalAlignment.Stretch
        g.Margin = New Thickness(5)
        Grid.SetRow(g, 1)
        For q As Integer = 0 To 4
            g.ColumnDefinitions.Add(New ColumnDefinition)
            Dim gridi As New Grid

            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)
            gridi.RowDefinitions.Add(New RowDefinition)

            Grid.SetColumn(gridi, q)
            g.Children.Add(gridi)

            bordr = New Border
            bordr.Margin = New Thickness(2)
            bordr.Background = GetTeamBrushB(glGlobal.Team, 1)

            Dim grid2 As New Grid
            Dim colstat As Integer = 0
            Dim fd As String = ""
            Select Case q
                Case 0
                    fc = "Passing"
                    fd = "Yds"
                    colstat = 4
                Case 1
                    fc = "Rushing"
                    fd = "Yds"
                    colstat = 11
                Case 2
                    fc = "Receiving"
                    fd = "Rec"
                    colstat = 78
                Case 3
                    fc = "INT"
                    colstat = 20
                Case 4
                    fc = "Sacks"
                    colstat = 24
            End Select
            AddGridTB(grid2, fc, GetTeamBrushF(glGlobal.Team, 1), 0, 0, "CB", mFont, 1, 1, "", "", 0, 0, 0)
            bordr.Child = grid2
            Grid.SetColumnSpan(bordr, 2)
            gridi.Children.Add(bordr)

            'team
            Dim fr As Integer = 0
            Dim fs As String = ""
            FindTeamStatLeader(iTeam, colstat, fr, fs)

            If fr > 0 Then
                AddGridTB(gridi, fs, glGlobal.fBrush, 1, 0, "CB", mFont + 2, 1, 1, "", "", 0, 0, 0)

                AddGridTB(gridi, fd, glGlobal.fBrush, 2, 0, "CB", mFont, 1, 1, "", "", 0, 0, 0)
                Dim source As String = fGetPPic(fr, iTeam)
                If source <> "" Then AddGridImage(gridi, source, 3, 0, 1, 1, 0, CInt(glSeasonW.ActualHeight / 10))
                AddGridTB(gridi, Trim(glUIDDB(fr).cName), glGlobal.fBrush, 4, 1, "CZ", mFont, 1, 1, Format(fr, ""), "", 100, 0, 0)
                AddGridTB(gridi, Trim(glUIDDB(fr).sName), glGlobal.fBrush, 5, 1, "CBZ", mFont + 2, 1, 1, Format(fr, ""), "", 100, 0, 0)
            Else
                AddGridTB(gridi, "-", glGlobal.fBrush, 1, 0, "CB", mFont + 2, 1, 1, "", "", 0, 0, 0)

                AddGridImage(gridi, glPath & "pictures\player_trans.png", 3, 0, 1, 1, 0, CInt(glSeasonW.ActualHeight / 10))

            End If
        Next
        grd.Children.Add(g)


        tdb = Nothing
        Return bordi
    End Function

    ''' <summary>
    ''' Scans every player-stat row from index 1 whose Data(1) equals iTeam and keeps the largest
    ''' value in column ThisStat, with Data(0) supplying the returned ID. The comparison is strict
    ''' and starts from 0, so an equal later value never replaces an earlier leader, and a team
    ''' whose best value is 0 or below leaves ID as passed. Example: values 210, 340, 340 return the
    ''' first 340 row's ID and Stat "340".
    ''' </summary>
    Public Sub FindTeamStatLeader(iTeam As Integer, ThisStat As Integer, ByRef ID As Integer, ByRef Stat As String)
        Dim comp As Single = 0
        Dim arr As Single = 0
        For q As Integer = 1 To glPStats.Count - 1
            If glPStats(q).Data(1) = iTeam Then
                comp = glPStats(q).Data(ThisStat)
                If comp > arr Then arr = comp : ID = CInt(glPStats(q).Data(0))
            End If
        Next

        ' Stat is "0" when no row qualified.
        Stat = Format(arr, "")
    End Sub
#End Region

#Region "Division"
    ''' <summary>
    ''' Standings for the current team's division. A header row gives the division name and
    ''' W/L/T/PCT captions, then AddGridRow adds one row per team in the order teams appear in glLS.
    ''' </summary>
    Public Function ShowTeamSummary_Division() As Border
        Dim bordi As New Border
        bordi.Visibility = Windows.Visibility.Visible
        bordi.Background = GetSkinBrushTBD()
        bordi.VerticalAlignment = VerticalAlignment.Top
        bordi.Background.Opacity = 0.6

        Dim grd As New Grid
        bordi.Child = grd

        bordi.Margin = New Thickness(GetThickness(3))
        bordi.Padding = New Thickness(GetThickness(5))
        SetGrid(grd, 12, 5, 0, "31111")

        Dim div As Integer = glTeamDB(glGlobal.Team).Div
        AddGridTB(grd, glDivDB(div).Name, glGlobal.hbrush, 0, 0, "LB", 16, 1, 1, "", "", 0, 0, 0)
        ' Splitting on ":" gives five entries with an empty first one, so the team-name column has
        ' no caption and index q maps straight to columns 0 to 4.
        Dim ha As String = ":W:L:T:PCT"

        Dim harr() As String = Split(ha, ":")
        Dim sBorder As String

        For q As Integer = 0 To 4
            sBorder = "R"
            ' The team column is left-aligned and the numeric columns right-aligned.
            If q = 0 Then sBorder = "L"
            AddGridTB(grd, harr(q), glGlobal.fBrush, 0, q, sBorder & "B", 16, 1, 1, "", "", 0, 0, 0)
        Next

        'add each team

        Dim fCount As Integer = 0
        ' Index 0 of glLS is skipped; UBound gives the last index, so every later entry is checked
        ' against the division.
        For m As Integer = 1 To UBound(glLS, 1)
            Dim tb As c_TB = glLS(m)
            If tb.Div = div Then
                AddGridRow(grd, 0)
                fCount += 1
                Dim tbrush As Brush = glGlobal.fBrush
                Dim fws As String = ""
                ' The current team's row uses the highlight brush and adds "B" to the alignment
                ' code of each of its cells.
                If tb.id = glGlobal.Team Then tbrush = glGlobal.hbrush : fws = "B"

                Dim fsdb As c_StandingsDB = glStandingsDB(tb.id)
                AddGridTB(grd, fGetYearName(fsdb.id), tbrush, fCount, 0, "L" & fws, 16, 1, 1, "1:" & Format(fsdb.id, ""), "", 1, 0, 0)
                AddGridTB(grd, Format(fsdb.W, ""), tbrush, fCount, 1, "R" & fws, 16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(grd, Format(fsdb.L, ""), tbrush, fCount, 2, "R" & fws, 16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(grd, Format(fsdb.t, ""), tbrush, fCount, 3, "R" & fws, 16, 1, 1, "", "", 0, 0, 0)
                ' Pct uses the pattern #.000: 0.625 shows ".625" and 1 shows "1.000".
                AddGridTB(grd, Format(fsdb.Pct, "#.000"), tbrush, fCount, 4, "R" & fws, 16, 1, 1, "", "", 0, 0, 0)

                fsdb = Nothing
            End If
            tb = Nothing
        Next

        Return bordi
    End Function
#End Region

#Region "Playoffs"
    ''' <summary>
    ''' Lists, in schedule order, every entry where the current team has a real opponent (the other
    ''' side is above 0), two rows per game: a round heading, then the matchup. As t(0) the team is
    ''' shown with "@" and as t(1) with "vs". The score, OT marker and W/L appear only once the game
    ''' is archived.
    ''' </summary>
    Public Function ShowTeamSummary_Playoff() As Border
        Dim bordi As New Border
        bordi.Visibility = Windows.Visibility.Visible
        bordi.Background = GetSkinBrushTBD()
        bordi.VerticalAlignment = VerticalAlignment.Top
        bordi.Background.Opacity = 0.6

        Dim grd As New Grid
        bordi.Child = grd

        bordi.Margin = New Thickness(GetThickness(3))
        bordi.Padding = New Thickness(GetThickness(5))

        'get games
        Dim rnum As Integer = 0
        SetGrid(grd, 18, 4, 0, "1612")

        For q As Integer = 1 To glScheduleDB.Count - 1
            Dim t1 As String = ""
            Dim t1a As String = ""
            Dim t1b As String = ""
            Dim t1home As String = ""
            Dim sdb As c_ScheduleDB = glScheduleDB(q)
            'find our game(s)
            If sdb.t(0) = glGlobal.Team And sdb.t(1) > 0 Then
                t1 = fGetYearTeam(sdb.t(1), False, False)
                t1home = "@"
                If sdb.Archived Then
                    ' This team's score comes first: as t(0) it reads SBQ(0,0)-SBQ(0,1), e.g.
                    ' "24-17". Only a strictly higher score counts as a win, so a tie shows as
                    ' "L".
                    t1a = CStr(sdb.SBQ(0, 0)) & "-" & CStr(sdb.SBQ(0, 1))
                    If sdb.OT Then t1a &= " (OT)"
                    If sdb.SBQ(0, 0) > sdb.SBQ(0, 1) Then t1b = "W" Else t1b = "L"
                End If
            End If
            If sdb.t(1) = glGlobal.Team And sdb.t(0) > 0 Then
                t1 = fGetYearTeam(sdb.t(0), False, False)
                t1home = "vs"
                If sdb.Archived Then
                    t1a = CStr(sdb.SBQ(0, 1)) & "-" & CStr(sdb.SBQ(0, 0))
                    If sdb.OT Then t1a &= " (OT)"
                    If sdb.SBQ(0, 1) > sdb.SBQ(0, 0) Then t1b = "W" Else t1b = "L"
                End If
            End If

            If t1 <> "" Then
                ' rnum advances twice per game, so the nth game's heading lands on row 2n-1 and
                ' its matchup on row 2n, e.g. the third game uses rows 5 and 6.
                rnum += 1
                Dim ss As String
                ' Round names come from fGetRound by week in tournament mode, otherwise from
                ' glSeasonOpt.Playoff_Round indexed by week.
                If glSeasonOpt.Tourney Then
                    ss = fGetRound(sdb.Week)
                Else
                    ss = glSeasonOpt.Playoff_Round(sdb.Week)
                End If
                AddGridTB(grd, ss, glGlobal.hbrush, rnum, 0, "CB", 16, 1, 10, "", "", 0, 0, 0)

                rnum += 1
                AddGridTB(grd, t1home, glGlobal.fBrush, rnum, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(grd, t1, glGlobal.fBrush, rnum, 1, "L", 16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(grd, t1b, glGlobal.hbrush, rnum, 2, "CB", 16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(grd, t1a, glGlobal.fBrush, rnum, 3, "C", 16, 1, 1, "", "", 0, 0, 0)
            End If

            sdb = Nothing
        Next
        Return bordi
    End Function
#End Region

#Region "Coach"
    ''' <summary>
    ''' Splits team iT's archived results by coaching tenure, where CoachOUT(1) and CoachOUT(2) are
    ''' weeks. A game in a week after a nonzero CoachOUT(1) counts for tenure 1, and after a nonzero
    ''' CoachOUT(2) for tenure 2, which is checked second and so wins when both apply. Example:
    ''' CoachOUT(1) = 6 and CoachOUT(2) = 0 put weeks 1 to 6 in tenure 0 and week 7 onward in tenure
    ''' 1.
    ''' </summary>
    Public Sub GetManager(iT As Integer, ByRef ID As Integer, ByRef W As Integer, ByRef L As Integer, ByRef T As Integer)
        ' Rows 0 to 2 are tenures; columns 1, 2 and 3 hold wins, losses and ties, and column 0 is
        ' not used.
        Dim wlt(3, 3) As Integer

        Dim curr As Integer = 0
        For q As Integer = 1 To glScheduleDB.Count - 1
            Dim sdb As c_ScheduleDB = glScheduleDB(q)
            If sdb.Archived And (sdb.t(0) = iT Or sdb.t(1) = iT) Then
                Dim wk As Integer = sdb.Week
                curr = 0
                If wk > glTeamDB(iT).CoachOUT(1) And glTeamDB(iT).CoachOUT(1) > 0 Then curr = 1
                If wk > glTeamDB(iT).CoachOUT(2) And glTeamDB(iT).CoachOUT(2) > 0 Then curr = 2

                ' The team's score is SBQ(0, 0) as t(0) and SBQ(0, 1) as t(1). Equal scores count
                ' as ties here, unlike the playoff tallies in the summary.
                If sdb.t(0) = iT Then
                    If sdb.SBQ(0, 0) > sdb.SBQ(0, 1) Then
                        wlt(curr, 1) += 1
                    ElseIf sdb.SBQ(0, 0) < sdb.SBQ(0, 1) Then
                        wlt(curr, 2) += 1
                    Else
                        wlt(curr, 3) += 1
                    End If
                Else
                    If sdb.SBQ(0, 1) > sdb.SBQ(0, 0) Then
                        wlt(curr, 1) += 1
                    ElseIf sdb.SBQ(0, 1) < sdb.SBQ(0, 0) Then
                        wlt(curr, 2) += 1
                    Else
                        wlt(curr, 3) += 1
                    End If

                End If
            End If
            sdb = Nothing
        Next

        ' ID is the tenure of the last archived game in schedule order, or 0 if the team has no
        ' archived games.
        ID = curr

        'if our current is null, find last name
        Dim rc As Boolean = False
        ' If that tenure has no coach surname, steps back to the nearest earlier tenure with one,
        ' stopping at 0; rc ends the loop once a step would go below 0. The returned W/L/T then
        ' belong to that earlier tenure, e.g. tenure 2 with no name and tenure 1 named returns
        ' tenure 1's record.
        If glTeamDB(iT).CoachS(ID) = "" And ID > 0 Then
            Do
                ID -= 1		'in case coach was fired and we picked up a new name, say 2-1 tenure, 0
                If ID = -1 Then rc = True : ID = 0
            Loop Until glTeamDB(iT).CoachS(ID) <> "" Or rc = True
        End If

        W = wlt(ID, 1)
        L = wlt(ID, 2)
        T = wlt(ID, 3)
    End Sub
#End Region

End Module
