' Builds the output page of the season window. The page has two panels of choices, one for writing
' HTML pages and one for printing, and the code carries out whichever set the user asks for.
' DisplayOutput sets the header and calls ShowOutputScreen and ShowPrintScreen, which rebuild both
' panels and clear the checkbox flag arrays. The checkbox and combo handlers then record choices
' in the mHTML, mPrint and mPrint fields, and HTMLOutput_Click and PrintOutput_Click read those
' fields later. Both output runs work on the UI thread and dim the screen behind a progress
' message window until they finish.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Display_Output
    ''' <summary>
    ''' Replaced with a new window at the start of each output run, so it refers to the progress
    ''' window of the latest run.
    ''' </summary>
    Private msg As New w_message
    ''' <summary>
    ''' Indexed by the HTML checkbox Tag, 1 to 9, and True means the page is chosen. Index 0 is
    ''' never set.
    ''' </summary>
    Private mHTML() As Boolean
    ''' <summary>
    ''' Indexed by the print checkbox Tag, 1 or 2. ReDim to 9 leaves the other slots False.
    ''' </summary>
    Private mPrint() As Boolean
    ''' <summary>
    ''' Holds a team or week number decoded from a combo Tag. A value of 0 means "- None -" was
    ''' chosen, and the matching page is skipped.
    ''' </summary>
    Private mPrintTeam As Integer
    Private mPrintWeek As Integer
    Private mPrintTeamRoster As Integer

    ''' <summary>
    ''' Entry point for the output page. It sets the title and header, then rebuilds both panels,
    ''' which also clears any earlier checkbox choices.
    ''' </summary>
    Sub DisplayOutput()
        glGlobal.ToOptions = True
        Dim p1 As New Point, p2 As New Point
        p1.X = 0 : p1.Y = 0 : p2.X = 1 : p2.Y = 0
        glSeasonW.lblOutputName.FontSize = GetFontSize(20, False)
        glSeasonW.lblOutputName.Content = glGlobal.Year + " Output Screen"
        SetHeader(glSeasonW.bdrOutput, True, glSeasonW.imgOutputLogo)
        glSeasonW.imgOutputLogo.Tag = "090207"
        glSeasonW.imgOutputLogo.Cursor = Cursors.Hand

        ShowOutputScreen()
        ShowPrintScreen()
    End Sub
    ''' <summary>
    ''' Rebuilds the print panel with two page checkboxes, team, roster and week combos, and a Print
    ''' button, with spacer rows above and below the button. Each combo keeps its choices in its Tag
    ''' as three-digit numbers. The first number is 000 for "- None -", so a handler can map
    ''' SelectedIndex back to a team or week number.
    ''' </summary>
    Sub ShowPrintScreen()
        Dim cmb As ComboBox
        glSeasonW.stk_Output2.Children.Clear()
        ' Clears earlier page choices so the flags match the fresh, unchecked boxes. OutputP_Click
        ' flips these flags rather than reading IsChecked.
        ReDim mPrint(9)
        Dim grd As Grid = AddGridStructureOption("Print Output", glSeasonW.stk_Output2, glSeasonW)
        grd.ColumnDefinitions.Add(New ColumnDefinition)
        grd.ColumnDefinitions.Add(New ColumnDefinition)
        For iPage As Integer = 1 To 2
            Dim chk As New CheckBox
            grd.RowDefinitions.Add(New RowDefinition)
            ' Each checkbox gets a new row, and the row count minus one is the row just added.
            Grid.SetRow(chk, grd.RowDefinitions.Count - 1)
            chk.Foreground = New SolidColorBrush(glSkin.Fore)
            chk.VerticalAlignment = Windows.VerticalAlignment.Bottom
            chk.Margin = New Thickness(GetThickness(5))
            If iPage = 5 Then chk.Margin = New Thickness(GetThickness(20), GetThickness(5), GetThickness(5), GetThickness(5))
            Dim tb2 As New TextBlock
            tb2.Foreground = New SolidColorBrush(glSkin.Fore)
            tb2.TextWrapping = TextWrapping.Wrap
            tb2.FontSize = GetFontSize(16, False)
            tb2.VerticalAlignment = Windows.VerticalAlignment.Center
            tb2.TextAlignment = TextAlignment.Left
            Dim pagenames() As String = Split("Season Summary*Standings", "*")
            ' Playoff seasons, tourneys included (a tourney also sets Playoff), label the second page
            ' "Playoff Bracket", the page PrintOutput_Click prints for them, replacing "Standings".
            If glSeasonOpt.Playoff Then pagenames = Split("Season Summary*Playoff Bracket", "*") Else If glSeasonOpt.Tourney Then pagenames = Split("Season Summary*Schedule", "*")
            tb2.Text = pagenames(iPage - 1)
            chk.Content = tb2
            ' The Tag is the index that OutputP_Click flips in mPrint: 1 is the first page and 2
            ' the second.
            chk.Tag = iPage
            grd.Children.Add(chk)
            AddHandler chk.Checked, AddressOf OutputP_Click
            AddHandler chk.Unchecked, AddressOf OutputP_Click
        Next

        grd.RowDefinitions.Add(New RowDefinition)
        cmb = GetNewComboBox()
        Grid.SetRow(cmb, grd.RowDefinitions.Count - 1)
        Grid.SetColumn(cmb, 1)
        With cmb
            .Items.Clear()
            .Tag = "" : .FontSize = GetFontSize(14, False) : .Width = glSeasonW.ActualWidth / 8
            Dim coi As New ComboBoxItem
            coi.FontSize = GetFontSize(14, False)
            coi.Margin = New Thickness(2, 2, 5, 2)
            coi.Foreground = Brushes.Black
            coi.Background = New SolidColorBrush(glSkin.Back_L)
            coi.Content = "- None -"
            coi.Visibility = Windows.Visibility.Visible
            .Items.Add(coi)
            .Tag = "000"
            Dim places As Integer
            ' Items follow glGlobal.TeamSort from index 1 up to glTeamDB.Count - 1, so the list
            ' order matches that sort, not the team numbers.
            For i As Integer = 1 To glTeamDB.Count - 1
                places += 1
                coi = New ComboBoxItem
                coi.Content = fGetYearName(glGlobal.TeamSort(i))
                coi.Tag = Format(glGlobal.TeamSort(i), "")
                .FontSize = GetFontSize(14, False)
                .Items.Add(coi)
                ' Appends the team number padded to three digits. Right keeps only the last three
                ' digits, so numbers must stay below 1000. With sorted teams 7 then 12, the Tag
                ' becomes 000007012.
                .Tag &= Right("000" & Format(glGlobal.TeamSort(i), ""), 3)
            Next
            ' The handler is attached before SelectedIndex is set to 0. That first selection
            ' therefore raises the handler and stores 0, clearing any earlier choice.
            AddHandler .SelectionChanged, AddressOf PrintTeam_Change
            .Margin = New Thickness(GetFontSize(5, False), 0, GetFontSize(5, False), 0)
            .IsEnabled = True
            .SelectedIndex = 0
        End With

        grd.RowDefinitions.Add(New RowDefinition)
        AddGridTB(grd, "Team Summary: ", glGlobal.fBrush, grd.RowDefinitions.Count - 1, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
        cmb = GetNewComboBox()
        Grid.SetRow(cmb, grd.RowDefinitions.Count - 1)
        Grid.SetColumn(cmb, 1)
        grd.Children.Add(cmb)
        With cmb
            .Items.Clear()
            .Tag = "" : .FontSize = GetFontSize(14, False) : .Width = glSeasonW.ActualWidth / 8
            Dim coi As New ComboBoxItem
            coi.FontSize = GetFontSize(14, False)
            coi.Margin = New Thickness(2, 2, 5, 2)
            coi.Foreground = Brushes.Black
            coi.Background = New SolidColorBrush(glSkin.Back_L)
            coi.Content = "- None -"
            coi.Visibility = Windows.Visibility.Visible
            .Items.Add(coi)
            .Tag = "000"

            Dim places As Integer
            For i As Integer = 1 To glTeamDB.Count - 1
                places += 1
                coi = New ComboBoxItem
                coi.Content = fGetYearName(glGlobal.TeamSort(i))
                coi.Tag = Format(glGlobal.TeamSort(i), "")
                .FontSize = GetFontSize(14, False)
                .Items.Add(coi)
                .Tag &= Right("000" & Format(glGlobal.TeamSort(i), ""), 3)
            Next
            AddHandler .SelectionChanged, AddressOf OutputTeam_Change
            .Margin = New Thickness(GetFontSize(5, False), 0, GetFontSize(5, False), 0)
            .IsEnabled = True
            .SelectedIndex = 0
        End With

        grd.RowDefinitions.Add(New RowDefinition)
        AddGridTB(grd, "Team Roster (2 page): ", glGlobal.fBrush, grd.RowDefinitions.Count - 1, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
        cmb = GetNewComboBox()
        Grid.SetRow(cmb, grd.RowDefinitions.Count - 1)
        Grid.SetColumn(cmb, 1)
        grd.Children.Add(cmb)
        With cmb
            .Items.Clear()
            .Tag = "" : .FontSize = GetFontSize(14, False) : .Width = glSeasonW.ActualWidth / 8
            Dim coi As New ComboBoxItem
            coi.FontSize = GetFontSize(14, False)
            coi.Margin = New Thickness(2, 2, 5, 2)
            coi.Foreground = Brushes.Black
            coi.Background = New SolidColorBrush(glSkin.Back_L)
            coi.Content = "- None -"
            coi.Visibility = Windows.Visibility.Visible
            .Items.Add(coi)
            .Tag = "000"

            Dim places As Integer
            For i As Integer = 1 To glTeamDB.Count - 1
                places += 1
                coi = New ComboBoxItem
                coi.Content = fGetYearName(glGlobal.TeamSort(i))
                coi.Tag = Format(glGlobal.TeamSort(i), "")
                .FontSize = GetFontSize(14, False)
                .Items.Add(coi)
                .Tag &= Right("000" & Format(glGlobal.TeamSort(i), ""), 3)
            Next
            AddHandler .SelectionChanged, AddressOf OutputTeamRoster_Change
            .Margin = New Thickness(GetFontSize(5, False), 0, GetFontSize(5, False), 0)
            .IsEnabled = True
            .SelectedIndex = 0
        End With


        grd.RowDefinitions.Add(New RowDefinition)
        AddGridTB(grd, "Weekly Summary: ", glGlobal.fBrush, grd.RowDefinitions.Count - 1, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
        cmb = GetNewComboBox()
        Grid.SetRow(cmb, grd.RowDefinitions.Count - 1)
        Grid.SetColumn(cmb, 1)
        grd.Children.Add(cmb)
        With cmb
            .Items.Clear()
            .Tag = "" : .FontSize = GetFontSize(14, False) : .Width = glSeasonW.ActualWidth / 8
            Dim coi As New ComboBoxItem
            coi.FontSize = GetFontSize(14, False)
            coi.Margin = New Thickness(2, 2, 5, 2)
            coi.Foreground = Brushes.Black
            coi.Background = New SolidColorBrush(glSkin.Back_L)
            coi.Content = "- None -"
            coi.Visibility = Windows.Visibility.Visible
            .Items.Add(coi)
            .Tag = "000"

            ' Only weeks whose Leaders.PassP(1, 0) is above zero get an item, so item positions
            ' can skip weeks. The Tag keeps the real week number for each position.
            For iWeek As Integer = 1 To glWeekDB.Count - 1
                If glWeekDB(iWeek).Leaders.PassP(1, 0) > 0 Then
                    coi = New ComboBoxItem
                    Dim DispWeek As Integer = iWeek
                    ' Labels count from the season's start week. With StartWeek 3, week 5 is shown
                    ' as "Week 3", while the Tag still records 5.
                    If glSeasonOpt.StartWeek > 0 Then DispWeek = iWeek - glSeasonOpt.StartWeek + 1
                    coi.Content = "Week " & Format(DispWeek, "")
                    .FontSize = GetFontSize(14, False)
                    .Items.Add(coi)
                    .Tag &= Right("000" & Format(iWeek, ""), 3)
                End If
            Next
            AddHandler .SelectionChanged, AddressOf OutputWeek_Change
            .Margin = New Thickness(GetFontSize(5, False), 0, GetFontSize(5, False), 0)
            .IsEnabled = True
            .SelectedIndex = 0
        End With

        grd.RowDefinitions.Add(New RowDefinition)
        ' A spacer row one fortieth of the window height separates the combos from the Print
        ' button.
        grd.RowDefinitions(grd.RowDefinitions.Count - 1).Height = New GridLength(glSeasonW.ActualHeight / 40)
        grd.RowDefinitions.Add(New RowDefinition)
        grd.Children.Add(AddButton("Print", "1", 131, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 12), 1, False, False, False, False, 1, ""))

        grd.RowDefinitions.Add(New RowDefinition)
        grd.RowDefinitions(grd.RowDefinitions.Count - 1).Height = New GridLength(glSeasonW.ActualHeight / 40)
    End Sub
    ''' <summary>
    ''' Decodes the chosen team from the Tag: item index n reads the three characters starting at 1
    ''' + n*3. With Tag 000007012 and index 2, Mid reads 012 and mPrintTeam becomes 12. Index 0
    ''' gives 0.
    ''' </summary>
    Sub OutputTeam_Change(sender As Object, e As SelectionChangedEventArgs)
        e.Handled = True
        ' A negative index means no item is selected, and there is no slot in the Tag to read.
        If sender.selectedindex < 0 Then Exit Sub
        Dim tag As String = CType(sender, FrameworkElement).Tag
        mPrintTeam = Val(Mid(tag, 1 + sender.selectedindex * 3, 3))
    End Sub
    ''' <summary>
    ''' Uses the same three-digit decoding as OutputTeam_Change and stores the roster team.
    ''' </summary>
    Sub OutputTeamRoster_Change(sender As Object, e As SelectionChangedEventArgs)
        e.Handled = True
        If sender.selectedindex < 0 Then Exit Sub
        Dim tag As String = CType(sender, FrameworkElement).Tag
        mPrintTeamRoster = Val(Mid(tag, 1 + sender.selectedindex * 3, 3))
    End Sub
    ''' <summary>
    ''' Uses the same three-digit decoding and stores the result in mPrintTeamRoster.
    ''' </summary>
    Sub PrintTeam_Change(sender As Object, e As SelectionChangedEventArgs)
        e.Handled = True
        If sender.selectedindex < 0 Then Exit Sub
        Dim tag As String = CType(sender, FrameworkElement).Tag
        mPrintTeamRoster = Val(Mid(tag, 1 + sender.selectedindex * 3, 3))
    End Sub
    ''' <summary>
    ''' Decodes the real week number, not the item position, because weeks without data have no
    ''' item.
    ''' </summary>
    Sub OutputWeek_Change(sender As Object, e As SelectionChangedEventArgs)
        e.Handled = True
        If sender.selectedindex < 0 Then Exit Sub
        Dim tag As String = CType(sender, FrameworkElement).Tag
        mPrintWeek = Val(Mid(tag, 1 + sender.selectedindex * 3, 3))
    End Sub
    ''' <summary>
    ''' Flips the flag for the page in the sender's Tag on both Checked and Unchecked. The flag
    ''' therefore tracks the box only when it starts False, as it does after ShowPrintScreen.
    ''' </summary>
    Sub OutputP_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        mPrint(Val(CType(sender, FrameworkElement).Tag)) = Not mPrint(Val(CType(sender, FrameworkElement).Tag))
    End Sub
    ''' <summary>
    ''' Rebuilds the HTML panel with nine page checkboxes and the OUTPUT HTML button, clearing mHTML
    ''' first.
    ''' </summary>
    Sub ShowOutputScreen()
        ReDim mHTML(9)
        glSeasonW.stk_Output1.Children.Clear()
        Dim grd As Grid = AddGridStructureOption("HTML Output", glSeasonW.stk_Output1, glSeasonW)
        For iPage As Integer = 1 To 9
            Dim chk As New CheckBox
            grd.RowDefinitions.Add(New RowDefinition)
            Grid.SetRow(chk, grd.RowDefinitions.Count - 1)
            chk.Foreground = New SolidColorBrush(glSkin.Fore)
            chk.VerticalAlignment = Windows.VerticalAlignment.Bottom
            chk.Margin = New Thickness(GetThickness(5))
            ' The fifth box, PBP, is indented under Game Summaries. HTMLOutput_Click writes
            ' play-by-play only inside game files, so this box has no effect unless box 4 is also
            ' set.
            If iPage = 5 Then chk.Margin = New Thickness(GetThickness(20), GetThickness(5), GetThickness(5), GetThickness(5))
            Dim tb2 As New TextBlock
            tb2.Foreground = New SolidColorBrush(glSkin.Fore)
            tb2.TextWrapping = TextWrapping.Wrap
            tb2.FontSize = GetFontSize(16, False)
            tb2.VerticalAlignment = Windows.VerticalAlignment.Center
            tb2.TextAlignment = TextAlignment.Left
            Dim pagenames() As String = Split("Schedule*Team Summaries*Full Standings*Game Summaries*PBP*Team Statistics*Player Statistics*Best Performances*Summary by Conference", "*")
            tb2.Text = pagenames(iPage - 1)
            ' In playoff seasons that are not tourneys, the first box becomes "Playoff Bracket".
            ' HTMLOutput_Click uses the same test to write a bracket instead of a schedule.
            If iPage = 1 And glSeasonOpt.Playoff And Not glSeasonOpt.Tourney Then tb2.Text = "Playoff Bracket"
            chk.Content = tb2
            chk.Tag = iPage
            ' In playoff seasons the Full Standings box is built but never added or wired, so
            ' mHTML(3) stays False.
            If Not (iPage = 3 And glSeasonOpt.Playoff) Then
                grd.Children.Add(chk)
                AddHandler chk.Checked, AddressOf Output_Click
                AddHandler chk.Unchecked, AddressOf Output_Click
            End If
        Next
        grd.RowDefinitions.Add(New RowDefinition)
        grd.Children.Add(AddButton("OUTPUT HTML", "1", 126, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 12), 1, False, False, False, False, 1, ""))
    End Sub

    ''' <summary>
    ''' Performs the same flip as OutputP_Click, for the HTML flags.
    ''' </summary>
    Sub Output_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        mHTML(Val(CType(sender, FrameworkElement).Tag)) = Not mHTML(Val(CType(sender, FrameworkElement).Tag))
    End Sub
    ''' <summary>
    ''' Writes every chosen HTML page in a fixed order: game files, team summaries, best lists, team
    ''' stats, player stats, standings, then schedule or bracket. The season summary is written
    ''' last, on every run. All work runs on the UI thread, so each status change is followed by
    ''' DoEvents to let the progress window repaint.
    ''' </summary>
    Sub HTMLOutput_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        Dim i As Integer
        glGlobal.HTMLOutput = True
        msg = New w_message
        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            Dim grd As Grid = New Grid
            .bdr_message.Child = grd
            ' Adds five rows, with text in rows 1 to 3. The last text block, in row 3, is kept as
            ' glGlobal.V9Msg for progress lines.
            For i = 0 To 4
                Dim row As New RowDefinition
                grd.RowDefinitions.Add(row)
            Next
            AddGridTB(grd, "HTML Output", glGlobal.hbrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(grd, "", glGlobal.fBrush, 2, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(grd, "", glGlobal.fBrush, 3, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)
            glGlobal.V9Msg = grd.Children(grd.Children.Count - 1)
        End With
        msg.Owner = glSeasonW
        DimScreen()
        msg.Show()
        Dim k1 As Integer, k2 As Integer, j1 As Integer, j2 As Integer
        ' k1 and k2 bound the conference loops below. Left at 0, they give one pass with no
        ' conference filter. With conference output chosen and a glConfDB.Count of 4, j2 runs 3,
        ' 2, 1, then 0, writing each conference before the overall page.
        If mHTML(9) Then
            k1 = 0 : k2 = glConfDB.Count - 1
        End If
        CheckHTML()
        Dim NumGames As Integer
        If mHTML(4) Then
            NumGames = glScheduleDB.Count - 1
            ' Only archived games get a file, and a game whose fLoad_GA call returns False is
            ' skipped. RTSGame is reset to 0 before each load.
            For iGame As Integer = 1 To NumGames
                If glScheduleDB(iGame).Archived Then
                    glGlobal.V9Msg.Text = "Generating Game File " & Format(iGame, "")
                    DoEvents()
                    glGlobal.RTSGame = 0
                    If fLoad_GA(iGame, True, 0) Then
                        ' Each game file is opened and filled with scoring, drives, team stats and
                        ' individual offense, plus play-by-play if chosen. It is closed before the
                        ' next game starts.
                        OpenHTMLGameFile("")
                        HTMLMatchScoringSummaryDB(False)
                        HTMLMatchDriveChartsDB()
                        HTMLMatchTeamStatsDB()
                        HTMLIndOffense()
                        If mHTML(5) Then
                            HTMLShowPBP()
                        End If
                        CloseHTMlGameFile()
                    End If
                End If
            Next
        End If
        If mHTML(2) Then
            Dim NumTeams As Integer = glTeamDB.Count - 1
            ' A positive FreeTeams limits the summaries to teams 1 through FreeTeams.
            If glSeasonOpt.FreeTeams > 0 Then NumTeams = glSeasonOpt.FreeTeams
            Dim origTeam As Integer = glGlobal.Team
            ' glGlobal.Team itself is the loop variable, so HTMLSS(1) sees each team in turn. The
            ' previous team is restored afterwards.
            For glGlobal.Team = 1 To NumTeams
                glGlobal.V9Msg.Text = "Generating Team Summary " & Format(glGlobal.Team, "") & " of " & Format(NumTeams, "")
                DoEvents()
                HTMLSS(1)
            Next
            glGlobal.Team = origTeam
        End If

        If mHTML(8) Then
            glGlobal.V9Msg.Text = "Generating Best Teams "
            DoEvents()
            ' Each best list opens its own file, writes the body and the closing html tags, and
            ' closes the file before the next one is opened.
            OpenHTMLBestTeamsFile()
            BestTeams(True)
            BestTeams(False)
            HTMLPrint("</body>")
            HTMLPrint("</html>")
            CloseHTMLFile()

            glGlobal.V9Msg.Text = "Generating Best Players "
            DoEvents()
            OpenHTMLBestPlayersFile()
            BestPlayers()
            glGlobal.htmlSW.WriteLine("</body>")
            glGlobal.htmlSW.WriteLine("</html>")
            CloseHTMLFile()

            glGlobal.V9Msg.Text = "Generating Best Plays "
            DoEvents()
            OpenHTMLBestPlaysFile()
            For i = 1 To 7
                BestPlays(i)
            Next
            HTMLPrint("</body>")
            HTMLPrint("</html>")
            CloseHTMLFile()

            OpenHTMLBestGamesFile()

            For i = 1 To 23
                glGlobal.V9Msg.Text = "Generating Best Games " & Format(i, "") & " of 23"
                DoEvents()
                BestGames(i)
            Next
            HTMLPrint("</body>")
            HTMLPrint("</html>")
            CloseHTMLFile()


        End If


        'Team Stats
        If mHTML(6) Then
            ' j1 = 1 writes offense and j1 = 2 writes defense, each to its own file holding 11
            ' reports with IDs 0 to 10. glReport is rebuilt for each file.
            For j2 = k2 To k1 Step -1
                glGlobal.ConfFilter = j2
                For j1 = 1 To 2
                    glReport = New c_Report
                    If glGlobal.ConfFilter > 0 Then
                        ' A conference filter is stored as the conference number plus 200, so
                        ' conference 2 becomes 202.
                        glReport.Filter = glGlobal.ConfFilter + 200
                    End If
                    glReport.Sort = glRep(glReport.ID).Sort
                    glReport.Team = True
                    glReport.Off = j1 = 1
                    OpenHTMLTReportFile()
                    For i = 0 To 10
                        glReport.ID = i
                        If glReport.Off Then
                            glReport.Sort = glRepTO(glReport.ID).Sort
                        Else
                            glReport.Sort = glRepTD(glReport.ID).Sort
                        End If
                        ' Progress counts across both files. For example, defense report 3 (j1 =
                        ' 2, i = 3) shows "15 of 22".
                        glGlobal.V9Msg.Text = "Generating Team Stats " & Format(i + 1 + (j1 - 1) * 11, "") & " of 22"
                        DoEvents()
                        If j1 = 1 Then
                            GetReportTeamOff(False)
                        Else
                            GetReportTeamDef(False)
                        End If
                        TeamSortandShow()
                    Next
                    HTMLPrint("</body>")
                    HTMLPrint("</html>")
                    CloseHTMLFile()
                Next
            Next
        End If


        'Player Stats
        If mHTML(7) Then
            ' Team is cleared first so the reports run league-wide or by conference.
            glGlobal.Team = 0
            For j2 = k2 To k1 Step -1
                glGlobal.ConfFilter = j2
                glReport = New c_Report
                If glGlobal.ConfFilter > 0 Then
                    glReport.Filter = glGlobal.ConfFilter + 200
                ElseIf glGlobal.Team > 0 Then
                    glReport.Filter = glGlobal.Team
                End If
                glReport.Sort = glRepSSP(glReport.ID).Sort
                ' Writes ten player reports, IDs 1 to 10, each taking its sort from glRepSSP.
                For i = 1 To 10
                    glReport.ID = i
                    glReport.Sort = glRepSSP(glReport.ID).Sort
                    glGlobal.V9Msg.Text = "Generating Player Stats " & Format(i, "") & " of 10"
                    DoEvents()
                    GetSSReport()
                    PlayerSortandShow()
                Next
            Next
        End If
        'Standings
        If mHTML(3) And Not glSeasonOpt.Playoff Then
            glGlobal.V9Msg.Text = "Generating Standings"
            DoEvents()
            HTMLStandings()
        End If

        'Schedule
        If mHTML(1) Then
            ' Uses the same test that relabels the first HTML checkbox.
            If glSeasonOpt.Playoff And Not glSeasonOpt.Tourney Then
                glGlobal.V9Msg.Text = "Generating Bracket"
                DoEvents()
                HTMLBracket()
            Else
                glGlobal.V9Msg.Text = "Generating Schedule"
                DoEvents()
                HTMLSchedule()

            End If
        End If


        glGlobal.V9Msg.Text = "Generating Summary"
        DoEvents()
        glGlobal.ConfFilter = 0
        ' The season summary runs on every pass of the conference loop. The filter and the
        ' HTMLOutput flag are then reset before the progress window closes.
        For j2 = k2 To k1 Step -1
            glGlobal.ConfFilter = j2
            HTMLSS(0)
        Next
        glGlobal.ConfFilter = 0 : glGlobal.HTMLOutput = False
        msg.Close()
        BrightScreen()
    End Sub
    ''' <summary>
    ''' Prints the chosen pages in this order: season summary, standings or bracket, roster, team
    ''' summary, weekly summary. The first page goes through QueryPrintScorecard with a code string,
    ''' and each later page creates its print class and calls Print directly. If nothing is chosen,
    ''' the progress window just opens and closes.
    ''' </summary>
    Sub PrintOutput_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        If fBlocked() Then Exit Sub
        msg = New w_message
        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            Dim grd As Grid = New Grid
            .bdr_message.Child = grd
            For i As Integer = 0 To 4
                Dim row As New RowDefinition
                grd.RowDefinitions.Add(row)
            Next
            AddGridTB(grd, "Printing", glGlobal.hbrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(grd, "Please Wait...", glGlobal.fBrush, 2, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(grd, "", glGlobal.fBrush, 3, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)
            glGlobal.V9Msg = grd.Children(grd.Children.Count - 1)
        End With
        msg.Owner = glSeasonW
        DimScreen()
        msg.Show()

        'print the selected pages
        Dim first As Boolean = True
        If mPrint(1) Then
            ' Team is set to 0 before the season summary. The team pages set glGlobal.Team to
            ' their chosen number before printing.
            glGlobal.Team = 0
            QueryPrintScorecard("2")
            first = False
        End If
        If mPrint(2) Then
            ' Playoff seasons print the bracket in place of standings, using code 5 or
            ' Print_Bracket.
            If glSeasonOpt.Playoff Then
                If first Then
                    QueryPrintScorecard("5") : first = False
                Else
                    Dim c_PB As New Print_Bracket.c_PrintBracket
                    c_PB.Print()
                End If
            Else
                If first Then
                    QueryPrintScorecard("4") : first = False
                Else
                    Dim c_PS As New Print_Standings.c_PrintStandings
                    c_PS.Print()
                End If
            End If
        End If
        ' Only a positive roster choice prints; 0 from "- None -" skips the page.
        If mPrintTeamRoster > 0 Then
            glGlobal.Team = mPrintTeamRoster
            If first Then
                QueryPrintScorecard("6") : first = False
            Else
                Dim c_PW As New Print_Roster.c_PrintRoster
                c_PW.Print()
            End If
        End If
        If mPrintTeam > 0 Then
            glGlobal.Team = mPrintTeam
            If first Then
                QueryPrintScorecard("2") : first = False
            Else
                Dim c_SS As New Print_SS.c_PrintSS
                c_SS.Print()
            End If
        End If
        If mPrintWeek > 0 Then
            glGlobal.Team = mPrintWeek
            If first Then
                QueryPrintScorecard("3") : first = False
            Else
                Dim c_Wk As New Print_WeeklySummary.c_PrintWeeklySummary
                c_Wk.Print()
            End If
        End If
        msg.Close()
        BrightScreen()
    End Sub


End Module
