' Drives the team screen. Team picks and menu clicks both lead to DisplayTeam, which stores the
' page number in glGlobal.TeamMenu, redraws the header for glGlobal.Team and calls ShowTeamMenu;
' ShowTeamMenu rebuilds the menu strip and sends control to the page renderer for that number. All
' state is shared through glGlobal, glTeamDB and the glSeasonW window, so glGlobal.Team must be
' set before DisplayTeam runs, because the header reads it. Leaving roster submenu 2 of page 4 is
' blocked whenever fCheckRosterImbalance returns True.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Effects

Module Display_Team
#Region "Main"
    Private mShowEdit As Boolean
    Private mFont As Integer = 12 '14-3
    Private mNG As Integer = 0 'NumGames
    Public Sub DisplayTeam(ByVal ID As Integer)
        ' While roster submenu 2 is open, fCheckRosterImbalance can veto the switch; on True the
        ' sub exits before TeamMenu changes, so the current page stays.
        If glGlobal.TeamMenu = 4 And glGlobal.RosterMenu = 2 Then If fCheckRosterImbalance() Then Exit Sub
        glGlobal.TeamMenu = ID
        DisplayTeamHeader()
        ShowTeamMenu()
    End Sub
    ''' <summary>
    ''' Handles a click on a team: the combo is refilled with every team, the new team id comes from
    ''' the clicked element, and the first page is chosen by season type.
    ''' </summary>
    Public Sub Team_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If glGlobal.TeamMenu = 4 And glGlobal.RosterMenu = 2 Then If fCheckRosterImbalance() Then Exit Sub

        AddTeamCombo(False)
        ' Val returns 0 for a non-numeric Tag, so an element without a numeric tag selects team 0.
        glGlobal.Team = Val(CType(sender, FrameworkElement).Tag)
        HideShow(3)
        ' Exhibition opens on Roster (4), because DisplayTeamMenu hides Summary, Schedule and
        ' Statistics in exhibition, so page 1 would have no menu entry.
        If glSeasonOpt.Exhibition Then
            DisplayTeam(4)
        Else
            DisplayTeam(1)
        End If
        HideShow(3)
    End Sub
    ''' <summary>
    ''' Fills cmbTTeam in glGlobal.TeamSort order, starting at index 1 of glTeamDB. The combo Tag
    ''' collects every listed id as three zero-padded digits; for example, teams 7 and 112 give
    ''' "007112".
    ''' </summary>
    Public Sub AddTeamCombo(Optional ByVal bInGame As Boolean = False)
        With glSeasonW
            Dim index As Integer = 0
            .cmbTTeam.Items.Clear()
            .cmbTTeam.Tag = ""
            .FontSize = GetFontSize(14, False)
            Dim cnt As Integer
            For I = 1 To glTeamDB.Count - 1
                Dim B As Boolean = False
                ' In-game mode keeps only the teams matching TeamID(0) or TeamID(1) of game
                ' glGA(glGlobal.RTSGame).
                If bInGame Then         'in game select only the two teams in the game (home and road)
                    If glGlobal.TeamSort(I) = glGA(glGlobal.RTSGame).TeamID(0) Or glGlobal.TeamSort(I) = glGA(glGlobal.RTSGame).TeamID(1) Then B = True
                Else
                    B = True
                End If
                If B Then
                    cnt += 1
                    Dim comboBoxItem As New ComboBoxItem()
                    comboBoxItem.Content = fGetYearName(glGlobal.TeamSort(I))
                    ' cnt counts items already added, so cnt - 1 is the 0-based combo position of
                    ' the ForceTID team; if no team matches, the selection stays on the first
                    ' item.
                    If glGlobal.ForceTID = glGlobal.TeamSort(I) Then index = cnt - 1
                    comboBoxItem.Tag = Format(glGlobal.TeamSort(I), "")
                    .FontSize = GetFontSize(14, False)
                    .cmbTTeam.Items.Add(comboBoxItem)
                    .cmbTTeam.Tag &= Right("000" & Format(glGlobal.TeamSort(I), ""), 3)
                End If
            Next
            .cmbTTeam.Margin = New Thickness(GetFontSize(5, False), 0, GetFontSize(5, False), 0)  'give it some room
            .cmbTTeam.IsEnabled = True
            .cmbTTeam.SelectedIndex = index
        End With
    End Sub
    ''' <summary>
    ''' Builds the page menu, numbering entries from 1 (I + 1) so their Tags match
    ''' glGlobal.TeamMenu; the entry at TeamMenu - 1 is drawn as selected.
    ''' </summary>
    Public Sub DisplayTeamMenu()
        Dim X() As String = Split("Summary*Schedule*Statistics*Roster*Profile*Injuries*PlayCall*Compare", "*")
        glSeasonW.stk_teamMenu.Children.Clear()
        For I = 0 To UBound(X)
            Dim B As Boolean = True
            If glSeasonOpt.Exhibition Then
                ' Indices 0-2 and 6-7 are hidden in exhibition, which leaves only Roster, Profile
                ' and Injuries.
                If I <= 2 Or (I >= 6 And I <= 7) Then
                    B = False
                End If
            End If
            ' A single-team mode or a draft in progress hides every entry.
            If glGlobal.SingleTeamDoing > 0 Then B = False
            If glGlobal.Drafting Then B = False
            If B Then
                glSeasonW.stk_teamMenu.Children.Add(MenuBorder(Format(I + 1, ""), X(I), I = glGlobal.TeamMenu - 1, "TEAM", glSeasonW.ActualWidth / 20, 0, False))
            End If
        Next
    End Sub
    Public Sub NewPlayer_Click()
        EditPlayer(True, 0)
    End Sub
    Public Sub TeamMenu_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True
        ' The page number comes from the Tag that DisplayTeamMenu gave the entry.
        Dim I As Integer = Val(CType(sender, FrameworkElement).Tag)
        DisplayTeam(I)
    End Sub
    Public Sub ShowTeamMenu()
        Mouse.OverrideCursor = Cursors.Wait
        DisplayTeamMenu()
        ' Each case number matches one menu entry; a number outside 1-8 draws no page but still
        ' sets the panels below.
        Select Case glGlobal.TeamMenu
            Case 1 : ShowTeamSummary()
            Case 2 : ShowTeamSchedule()
            Case 3 : ShowTeamStats()
            Case 4 : ShowTeamRoster()
            Case 5 : ShowTeamProfile()
            Case 6 : ShowTeamAV(1)
            Case 7 : ShowTeamPlayCalling()
            Case 8 : ShowTeamComparison(0)
        End Select
        With glSeasonW
            ' Pages 3, 4 and 6 draw into their own dock panels, so the summary scroller is
            ' collapsed for them.
            Select Case glGlobal.TeamMenu
                Case 3, 4, 6
                    .sv_teamsummary.Visibility = Visibility.Collapsed
                Case Else
                    .sv_teamsummary.Visibility = Visibility.Visible
            End Select
            ' Statistics and Roster share dp_teamRoster; Injuries uses dp_team_AV.
            Select Case glGlobal.TeamMenu
                Case 3, 4
                    .dp_team_AV.Visibility = Visibility.Collapsed
                    .dp_teamRoster.Visibility = Visibility.Visible
                Case 6
                    .dp_teamRoster.Visibility = Visibility.Collapsed
                    .dp_team_AV.Visibility = Visibility.Visible
                Case Else
                    .dp_teamRoster.Visibility = Visibility.Collapsed
                    .dp_team_AV.Visibility = Visibility.Collapsed
            End Select
        End With

        If glGlobal.SingleTeamDoing = 1 Then
            glSeasonW.cmbTTeam.Visibility = Visibility.Collapsed
        ElseIf glGlobal.SingleTeamDoing = 2 Then
            glSeasonW.cmbTTeam.Visibility = Visibility.Collapsed
            TeamEdit(True)
            glGlobal.SingleTeamDoing = 3
        ElseIf glGlobal.SingleTeamDoing = 3 Then
            glSeasonW.cmbTTeam.Visibility = Visibility.Collapsed
        Else
            glSeasonW.cmbTTeam.Visibility = Visibility.Visible
        End If
        Mouse.OverrideCursor = Nothing
    End Sub
    ''' <summary>
    ''' Header band height is one fifteenth of the window height.
    ''' </summary>
    Public Sub DisplayTeamHeader()
        With glSeasonW
            .bdrteam.Height = glSeasonW.ActualHeight / 15
            Dim P As Long = glTeamDB(glGlobal.Team).BColour(1)
            Dim AR1 As Color = Color.FromRgb(fRGB_R(P), fRGB_G(P), fRGB_B(P))
            Dim PZ As String = fGetTeamLogo(glGlobal.Team, False)
            Dim GradientOrigin As New Windows.Point
            Dim GradientEnd As New Windows.Point
            GradientOrigin.X = 0                            'left
            GradientOrigin.Y = 0                            'top
            ' With the brush's default relative mapping, the end point (2,-1) lies outside the
            ' band, so only part of the fade to transparent shows inside it.
            GradientEnd.X = 2                               'right
            GradientEnd.Y = -1                              'bottom

            .bdrteam.BorderThickness = New Thickness(GetThickness(2))
            .bdrteam.BorderBrush = GetTeamBrushH(glGlobal.Team, 1)

            .bdrteam.Background = New LinearGradientBrush(AR1, Colors.Transparent, GradientOrigin, GradientEnd)

            SetGrid(.g_Team_Header, 2, 10, glSeasonW.ActualHeight / 15 / 2, "1333333333")

            Dim ds As New DropShadowEffect
            ds.Opacity = 1
            ds.ShadowDepth = 0
            ds.BlurRadius = 9
            ds.RenderingBias = RenderingBias.Quality
            ds.Color = Colors.Black

            ' Record and score totals are shown only when neither the team nor the season is in
            ' draft mode.
            If glTeamDB(glGlobal.Team).Draft = False And glSeasonOpt.Draft = False Then
                Dim WL As String = Format(glTeamDB(glGlobal.Team).win, "") & "-" & Format(glTeamDB(glGlobal.Team).Loss, "")
                ' The tie count is added only when nonzero: 10 wins, 5 losses and 1 tie give
                ' "10-5-1", and no ties give "10-5".
                If glTeamDB(glGlobal.Team).Tie > 0 Then WL &= "-" & Format(glTeamDB(glGlobal.Team).Tie, "")
                AddGridTB(.g_Team_Header, WL, GetTeamBrushF(glGlobal.Team, 1), 0, 7, "CB", 16, 1, 2, "", "", 0, 0, 0)
                AddGridTB(.g_Team_Header, Format(glTeamDB(glGlobal.Team).StatsO(1), "") & " - " & Format(glTeamDB(glGlobal.Team).StatsD(1), ""), GetTeamBrushF(glGlobal.Team, 1), 1, 7, "CB", 16, 1, 2, "", "", 0, 0, 0)
            End If
            AddGridTB(.g_Team_Header, glTeamDB(glGlobal.Team).Year & " " & glTeamDB(glGlobal.Team).Name & " " & glTeamDB(glGlobal.Team).Nickname, GetTeamBrushF(glGlobal.Team, 1), 0, 1, "CBI", 22, 1, 99, "", "", 0, 0, 0)
            Debug.Print(cstr(glStadiumsCDB.Count-1))
            ' College play reads the college stadium table; otherwise the pro table is used, where
            ' Dome = 1 adds " (Dome)".
            If glUserOpt.College Then
                AddGridTB(.g_Team_Header, glStadiumsCDB(glTeamDB(glGlobal.Team).Stadium).Name & ", " & glStadiumsCDB(glTeamDB(glGlobal.Team).Stadium).City, GetTeamBrushF(glGlobal.Team, 1), 1, 1, "CI", 16, 1, 99, "", "", 0, 0, 0)
            Else
                Dim Q As String = ""
                If glStadiumsPDB(glTeamDB(glGlobal.Team).Stadium).Dome = 1 Then Q = " (Dome)"
                AddGridTB(.g_Team_Header, glStadiumsPDB(glTeamDB(glGlobal.Team).Stadium).Name & ", " & glStadiumsPDB(glTeamDB(glGlobal.Team).Stadium).City & Q, GetTeamBrushF(glGlobal.Team, 1), 1, 1, "CI", 16, 1, 99, "", "", 0, 0, 0)
            End If
            If PZ <> "" Then
                AddGridImage(.g_Team_Header, PZ, 0, 9, 2, 2, 0, 0)
                ' The last child is the image added just above, so its margin is cleared.
                CType(.g_Team_Header.Children.Item(.g_Team_Header.Children.Count - 1), Image).Margin = New Thickness(0)
            End If

            .stk_teamMenu.Margin = New Thickness(0, fGetMargin(0), 0, 0)
        End With
    End Sub
#End Region
End Module
