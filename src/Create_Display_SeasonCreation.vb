' Builds and drives the season-creation screen: a header row with name, start date, rules year and
' Save/Cancel, an optional exhibition row, a source picker listing saved seasons and team folders,
' and a grid of team slots whose layout depends on the season type. Picking a source fills TeamCB.
' Picking a team there writes it into the first empty slot of glSeasonCreation.TeamID and into the
' matching TeamTB text block, and clicking a slot clears it. Module fields hold the shared state:
' the current source and team, the Save border that is re-enabled or disabled after each add or
' clear, the per-row controls, and mBlock, which mutes handlers while controls are changed in
' code. ShowSeasonCreation must run first, because it resets TeamTB and sizes the conference and
' division arrays that the other methods index.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Collections.ObjectModel
Module Create_Display_SeasonCreation
    ''' <summary>
    ''' Source chosen in the season picker: a saved season's name, or a negative folder number held
    ''' as text when a team folder was chosen. A Val below zero switches CreateSeasonTeamChange to
    ''' file mode.
    ''' </summary>
    Dim mCurrentYear As String = ""
    ''' <summary>
    ''' Identity of the last picked team: a .T10 file path in folder mode, or a glTeamDB index in
    ''' season mode. It is compared with TeamID to reject duplicates.
    ''' </summary>
    Dim mCurrentTeamID As String = ""
    Dim TeamCB As New ComboBox
    ''' <summary>
    ''' Set while code changes checkboxes or refills TeamCB, so the Checked/Unchecked and
    ''' SelectionChanged handlers return at once instead of toggling flags or placing a team.
    ''' </summary>
    Dim mBlock As Boolean = False
    ''' <summary>
    ''' The Save button, kept so slot handlers can enable it only when the current slot contents
    ''' pass the season type's completeness test.
    ''' </summary>
    Dim mSave As New Border

    ''' <summary>
    ''' Per-opponent controls of the single-schedule layout, indexed 1 to 20 by opponent row (slot
    ''' number minus one); element 0 is not used.
    ''' </summary>
    Dim ComboStadium(20) As ComboBox
    Dim chkHome(20) As CheckBox
    Dim chkNeutral(20) As CheckBox
    ''' <summary>
    ''' Slot text blocks whose index equals the slot number in glSeasonCreation.TeamID, so element 0
    ''' is only a placeholder.
    ''' </summary>
    Dim TeamTB As New Collection(Of TextBlock)
    ''' <summary>
    ''' Name and short-name boxes for conferences and divisions, indexed by position in glConfDB and
    ''' glDivDB; built only for the conference layout and read back on Save.
    ''' </summary>
    Dim ConfTB() As TextBox
    Dim DivTB() As TextBox
    Dim ConfTBS() As TextBox
    Dim DivTBS() As TextBox

    ''' <summary>
    ''' Rebuilds the whole screen from glSeasonCreation; fields that are zero get defaults and other
    ''' fields keep their earlier values, so reopening the screen keeps what was entered.
    ''' </summary>
    Public Sub ShowSeasonCreation()
        Dim g As Grid, stk As StackPanel, tb As TextBox, cb As ComboBox
        Dim cbi As ComboBoxItem, iT As Integer
        TeamTB.Clear()
        mCurrentYear = ""
        mCurrentTeamID = ""
        ' Placeholder at index 0, so the first slot a layout builder adds gets index 1 and matches
        ' the 1-based TeamID slots.
        TeamTB.Add(New TextBlock)
        ' Sized to the database counts so ShowCreateConf can store a box at each conference or
        ' division ID.
        ReDim ConfTB(glConfDB.Count - 1)
        ReDim ConfTBS(glConfDB.Count - 1)
        ReDim DivTB(glDivDB.Count - 1)
        ReDim DivTBS(glDivDB.Count - 1)
        Dim pointUL As Point, pointUR As Point
        pointUL = New Point : pointUL.X = 0 : pointUL.Y = 0
        pointUR = New Point : pointUR.X = 1 : pointUR.Y = 0
        glSeasonW.lblSeasonCreationName.Content = "Season Creation"
        SetHeader(glSeasonW.bdrSeasonCreation, True, glSeasonW.imgSeasonCreationLogo)
        glSeasonW.imgSeasonCreationLogo.Tag = "050300"
        If glSeasonCreation.Type = 3 Then glSeasonW.imgSeasonCreationLogo.Tag = "050302"
        glSeasonW.imgSeasonCreationLogo.Cursor = Cursors.Hand

        g = New Grid : glSeasonW.sv_SeasonCreation.Content = g
        SetGrid(g, 5, 4, 0, "1111")
        ' Row 3 gets a small fixed height as a gap above the team layout in row 4.
        g.RowDefinitions(3).Height = New GridLength(glSeasonW.ActualHeight / 60)
        'Row 0
        stk = New StackPanel : stk.Orientation = Orientation.Horizontal
        Grid.SetColumnSpan(stk, 4) : stk.HorizontalAlignment = HorizontalAlignment.Center : g.Children.Add(stk)
        tb = GetTextBox()
        AddStkTB(stk, "Season Name: ", 0, "LB", "")
        'If Edit then we are editing the current season and we don't allow a change to the season name
        If glSeasonCreation.Edit Then
            AddStkTB(stk, glSeasonCreation.Name, 0, "LBA", "")
        Else
            tb = GetTextBox()
            tb.Width = glSeasonW.ActualWidth / 8
            ' The prompt text is stored as the name as well, so it stays the season name unless
            ' the user types over it.
            glSeasonCreation.Name = "Enter Season name"
            tb.Text = glSeasonCreation.Name
            AddHandler tb.TextChanged, AddressOf Season_Name_Change
            stk.Children.Add(tb)
        End If

        AddStkTB(stk, "Start Date: ", 0, "LB", "")

        AddStkTB(stk, "M: ", 0, "LB", "")
        tb = GetTextBox()
        tb.TextAlignment = TextAlignment.Right : tb.Width = glSeasonW.ActualWidth / 30
        ' Zero means unset; today's month, day and year fill the three date fields.
        If glSeasonCreation.Month = 0 Then glSeasonCreation.Month = Today.Month
        tb.Text = glSeasonCreation.Month
        AddHandler tb.TextChanged, AddressOf Season_Month_Change
        stk.Children.Add(tb)

        AddStkTB(stk, "D: ", 0, "LB", "")
        tb = GetTextBox()
        tb.TextAlignment = TextAlignment.Right : tb.HorizontalAlignment = HorizontalAlignment.Center
        tb.Width = glSeasonW.ActualWidth / 30
        If glSeasonCreation.Day = 0 Then glSeasonCreation.Day = Today.Day
        tb.Text = glSeasonCreation.Day
        AddHandler tb.TextChanged, AddressOf Season_Day_Change
        stk.Children.Add(tb)

        AddStkTB(stk, "Y: ", 0, "LB", "")
        tb = GetTextBox()
        tb.HorizontalAlignment = HorizontalAlignment.Center : tb.TextAlignment = TextAlignment.Right
        tb.Width = glSeasonW.ActualWidth / 20
        If glSeasonCreation.Year = 0 Then glSeasonCreation.Year = Today.Year
        ' Because the handler is attached before Text is set, the assignment runs
        ' Season_Year_Change at once, which stores the same value back.
        AddHandler tb.TextChanged, AddressOf Season_Year_Change
        tb.Text = glSeasonCreation.Year
        stk.Children.Add(tb)

        AddStkTB(stk, "Rules Year: ", 0, "LB", "")
        tb = GetTextBox()
        tb.HorizontalAlignment = HorizontalAlignment.Center : tb.TextAlignment = TextAlignment.Right
        tb.Width = glSeasonW.ActualWidth / 20
        ' The rules year defaults to 2012 when it is unset.
        If glSeasonCreation.BaseYear = 0 Then glSeasonCreation.BaseYear = 2012
        AddHandler tb.TextChanged, AddressOf Season_Base_Change
        tb.Text = glSeasonCreation.BaseYear
        stk.Children.Add(tb)

        ' Save and Cancel are created with "0" and "1", the same values Season_Creation_OK_Click
        ' branches on.
        stk.Children.Add(AddButton("Save", "0", 64, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))
        ' The button just added is the panel's last child; it is kept in mSave for the slot
        ' handlers.
        mSave = stk.Children(stk.Children.Count - 1)
        ' A new season starts with Save disabled because no slots are filled; edit mode starts
        ' with it enabled.
        If glSeasonCreation.Edit = False Then mSave.IsEnabled = False : mSave.Background = New SolidColorBrush(glSkin.Disable)
        stk.Children.Add(AddButton("Cancel", "1", 64, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))
        'Row 1 Exhibtion type and Teams
        stk = New StackPanel : stk.Orientation = Orientation.Horizontal : Grid.SetColumnSpan(stk, 4)
        Grid.SetRow(stk, 1) : stk.HorizontalAlignment = HorizontalAlignment.Center : g.Children.Add(stk)
        If glSeasonCreation.Type = SType.Exhibition Then

            AddStkTB(stk, "# Games: ", 0, "LB", "")

            tb = GetTextBox()
            tb.HorizontalAlignment = HorizontalAlignment.Center
            tb.Width = glSeasonW.ActualWidth / 30

            ' The exhibition row holds the game count, which defaults to 100, and a checkbox for
            ' the second team playing all games at home.
            If glSeasonCreation.HTHGames = 0 Then glSeasonCreation.HTHGames = 100

            AddHandler tb.TextChanged, AddressOf Season_HTHGames_Change
            tb.Text = glSeasonCreation.HTHGames
            stk.Children.Add(tb)

            Dim chk As New CheckBox

            With chk
                .Foreground = glGlobal.fBrush
                .Margin = New Thickness(GetThickness(5), 0, 0, 0)
                .VerticalAlignment = VerticalAlignment.Center
                .HorizontalAlignment = HorizontalAlignment.Center
                stk.Children.Add(chk)
                Dim tblk As New TextBlock
                tblk.TextWrapping = TextWrapping.Wrap
                tblk.FontSize = GetFontSize(16, False)
                tblk.TextWrapping = TextWrapping.Wrap
                tblk.VerticalAlignment = VerticalAlignment.Center
                tblk.TextAlignment = TextAlignment.Left
                tblk.Text = "2nd Team All Home"
                .Content = tblk
                ' The checkbox starts unchecked and HTHHome is reset to False so the two agree;
                ' HomeHTH_Click then flips the flag on each change.
                .IsChecked = False
                glSeasonCreation.HTHHome = False
                AddHandler .Checked, AddressOf HomeHTH_Click
                AddHandler .Unchecked, AddressOf HomeHTH_Click
            End With
        End If
        'Row 2 Season and Team selection
        stk = New StackPanel : stk.Orientation = Orientation.Horizontal : Grid.SetRow(stk, 2) : Grid.SetColumnSpan(stk, 4)
        stk.HorizontalAlignment = HorizontalAlignment.Center : g.Children.Add(stk) : AddStkTB(stk, "Select Season: ", 0, "LB", "")
        cb = GetNewComboBox() : stk.Children.Add(cb) : cbi = New ComboBoxItem : Dim iY As Integer = 0
        cb.Background = New SolidColorBrush(glSkin.Back_L) : cb.Margin = New Thickness(2) : cb.FontSize = GetFontSize(14, False)
        cb.Foreground = Brushes.Black : cbi = New ComboBoxItem : cbi.FontSize = GetFontSize(14, False) : cbi.Margin = New Thickness(2, 2, 5, 2)
        cbi.Foreground = Brushes.Black : cbi.Background = New SolidColorBrush(glSkin.Back_L) : cbi.Content = "Select Season"
        ' The first item is a hidden placeholder whose Tag entry is "0", and each later item
        ' appends one entry, so Split(Tag, "#")(SelectedIndex) gives the selected item's source.
        ' Seasons add their glSeasons index and team folders add the negated folder number. For
        ' example, qualifying seasons at 2 and 5 plus folder 3 give "0#2#5#-3#", and choosing the
        ' fourth item yields -3.
        cb.Width = glSeasonW.ActualWidth / 5 : cbi.Visibility = Visibility.Collapsed : cb.Items.Add(cbi) : cb.Tag = "0#"
        For iT = 0 To glSeasons.Count - 1
            ' Only seasons that pass this pro/college and type test are listed; iT is the season's
            ' index in glSeasons.
            If glUserOpt.College = Not glSeasons(iT).Pro And glSeasons(iT).Type < SType.Pro_World_Cup Then
                cbi = New ComboBoxItem : cbi.FontSize = GetFontSize(14, False) : cbi.Margin = New Thickness(2, 2, 5, 2)
                cbi.Foreground = Brushes.Black : cbi.Background = New SolidColorBrush(glSkin.Back_L) : cbi.Content = glSeasons(iT).Name
                cbi.FontSize = GetFontSize(14, False) : cb.Tag &= Format(iT, "") + "#" : cb.Items.Add(cbi)
            End If
        Next
        'Pro and College?
        For iT = 1 To 34
            Dim sDir As String = glUserPath + "teams"
            If glUserOpt.College Then sDir += "_C"
            sDir += "\" + TeamDir(iT)
            Dim di As New IO.DirectoryInfo(sDir)
            Dim aryFi As IO.FileInfo() = di.GetFiles("*.T10")
            If aryFi.Length > 0 Then
                cbi = New ComboBoxItem : cbi.FontSize = GetFontSize(14, False) : cbi.Margin = New Thickness(2, 2, 5, 2)
                cbi.Foreground = Brushes.Black : cbi.Background = New SolidColorBrush(glSkin.Back_L) : cbi.Content = "Team - " + TeamDir(iT)
                cbi.FontSize = GetFontSize(14, False) : cb.Tag &= Format(-iT, "") + "#" : cb.Items.Add(cbi)
            End If
        Next
        ' The handler is attached after SelectedIndex is set, so selecting the placeholder does
        ' not load anything.
        cb.SelectedIndex = 0 : AddHandler cb.SelectionChanged, AddressOf CreateSeasonChange
        ' TeamCB stays hidden until a source is chosen; ShowCreateTeamTeam and ShowCreateTeamYear
        ' make it visible.
        AddStkTB(stk, "Select Team: ", 0, "LB", "") : TeamCB = GetNewComboBox() : TeamCB.Background = New SolidColorBrush(glSkin.Back_L)
        TeamCB.Margin = New Thickness(2) : TeamCB.FontSize = GetFontSize(14, False) : TeamCB.Width = glSeasonW.ActualWidth / 5
        TeamCB.Foreground = Brushes.Black : TeamCB.Visibility = Visibility.Hidden : stk.Children.Add(TeamCB)
        AddHandler TeamCB.SelectionChanged, AddressOf CreateSeasonTeamChange
        'draw the default form 32 teams
        If glSeasonCreation.Type = SType.Single_Schedule Then
            ShowSingleSkeleton(g)

        ElseIf glSeasonCreation.Type = SType.Tournament Then
            ShowTourneySkeleton(g)
        Else
            ShowSkeleton(g)
        End If
        HideShow(11) : Mouse.OverrideCursor = Nothing : BrightScreen()
    End Sub
    Public Sub Season_Creation_OK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim iT As Integer
        ' The sender's Tag picks the action: 0 saves after validation, and 1 returns to the season
        ' tools.
        e.Handled = True : Select Case Val(CType(sender, FrameworkElement).Tag)
            Case "0"
                If fNameOK() Then
                    ' The name is checked before the date, and either failure stops here without
                    ' creating anything.
                    If Not fDateOK(glSeasonCreation.Day, glSeasonCreation.Month, glSeasonCreation.Year) Then
                        RooMessage("Season Creation", "Invalid Date", "Please enter valid date", 2, True)
                        Exit Sub
                    End If
                    ' Conference and division boxes exist only in the conference layout, so their
                    ' text is copied into glConfDB and glDivDB only then. Index 0 is skipped, as
                    ' it is in ShowSkeleton.
                    If glSeasonCreation.Type <> SType.Single_Schedule And glSeasonCreation.Type <> SType.Tournament _
                    Then 'Move the conference data into the season database
                        For iT = 1 To glConfDB.Count - 1
                            glConfDB(iT).Name = ConfTB(iT).Text
                            glConfDB(iT).sName = ConfTBS(iT).Text
                        Next iT
                        For iT = 1 To glDivDB.Count - 1
                            glDivDB(iT).Name = DivTB(iT).Text
                            glDivDB(iT).sName = DivTBS(iT).Text
                        Next iT
                    End If

                    CreateSeason()
                End If
            Case "1"
                HideShow(7) : ShowSeasonTools()
        End Select
    End Sub
    ''' <summary>
    ''' Years must be 1800-2099. February 29 is accepted only in leap years, for example
    ''' 2024.
    ''' </summary>
    Public Function fDateOK(ByVal d As Integer, ByVal m As Integer, ByVal year As Integer) As Boolean
        ' The result starts True and each check can only clear it, so any single failing check
        ' gives False. For example, day 31 with month 4 fails the 30-day case.
        fDateOK = True
        If year < 1800 Then fDateOK = False
        If year > 2099 Then fDateOK = False
        If m < 1 Or m > 12 Then fDateOK = False
        If d < 1 Then fDateOK = False

        Select Case m
            Case 4, 6, 9, 11
                If d > 30 Then fDateOK = False
            Case 2
                If year Mod 4 = 0 And (year Mod 100 <> 0 Or year Mod 400 = 0) Then
                    If d > 29 Then fDateOK = False
                Else
                    If d > 28 Then fDateOK = False
                End If
            Case Else
                If d > 31 Then fDateOK = False
        End Select
    End Function
    Public Function fNameOK() As Boolean
        ' Editing keeps the existing name, so no name or folder check is needed.
        If glSeasonCreation.Edit Then Return True
        If IsInvalidDir(glSeasonCreation.Name) OrElse Trim(glSeasonCreation.Name) = "" Then
            RooMessage("Season Creation", "Invalid Season Name (<>:" + Chr(34) + "/\|?*$@)", "Please enter new name", 2, True)
            Return False
        End If
        ' An existing season folder with the same name asks for confirmation; a MessageReturn of 2
        ' stops here, and any other answer goes on.
        If IO.Directory.Exists(glUserPath + fGetSeasonDir() + "\" + glSeasonCreation.Name) Then
            RooMessage("Season Creation", "Season game already exists", "Overwrite?", 1, True)
            If glGlobal.MessageReturn = 2 Then Return False
        End If
        Return True
    End Function
    Sub ShowSingleSkeleton(ByVal g As Grid)
        ' A single stack panel in row 4, spanning the grid, holds the single-schedule list.
        Dim stk(0) As StackPanel, iT As Integer
        stk(0) = New StackPanel : g.Children.Add(stk(0)) : Grid.SetRow(stk(0), 4) : Grid.SetColumn(stk(0), 0) : Grid.SetColumnSpan(stk(0), 7)
        iT = 0
        ShowCreateConfSingle(stk(iT))
    End Sub
    Sub ShowTourneySkeleton(ByVal g As Grid)
        ' Four columns of 32 slots give slots 1 to 128, numbered column by column; in edit mode
        ' the team file is loaded once per column.
        Dim stk(3) As StackPanel, iW As Integer, iT As Integer
        For iW = 0 To 3
            stk(iW) = New StackPanel : g.Children.Add(stk(iW)) : Grid.SetRow(stk(iW), 4) : Grid.SetColumn(stk(iW), iW)
            If glSeasonCreation.Edit Then
                LSBinary(glTeamDB, glUserPath + fSeasonDir() + "\" + glSeasonCreation.Template + "\team.s10", True)
            End If
            For iT = 1 To 32
                Dim bdr As New Border
                bdr.BorderBrush = glGlobal.hbrush : bdr.Background = GetSkinBrushTBD() : bdr.BorderThickness = New Thickness(GetThickness(2))
                bdr.Height = glSeasonW.ActualHeight / 35 : bdr.Width = glSeasonW.ActualWidth / 5 : bdr.HorizontalAlignment = HorizontalAlignment.Left
                bdr.Margin = New Thickness(fGetMargin(2))
                TeamTB.Add(New TextBlock)
                With TeamTB(TeamTB.Count - 1)
                    ' An empty tournament slot shows its own slot number, and Team_Clear restores
                    ' that text.
                    .Text = TeamTB.Count - 1
                    ' A filled slot shows the team's year and name, looked up by the glTeamDB
                    ' index stored in TeamID.
                    If glSeasonCreation.TeamID(TeamTB.Count - 1) <> "" Then
                        .Text = glTeamDB(Val(glSeasonCreation.TeamID(TeamTB.Count - 1))).Year + " " _
                            + glTeamDB(Val(glSeasonCreation.TeamID(TeamTB.Count - 1))).Name
                    End If
                    .Tag = TeamTB.Count - 1 : .FontSize = GetFontSize(16, False) : .TextAlignment = TextAlignment.Center
                    .Foreground = glGlobal.fBrush : bdr.Child = TeamTB(TeamTB.Count - 1) : bdr.Tag = TeamTB.Count - 1
                    AddHandler bdr.MouseDown, AddressOf Team_Clear : stk(iW).Children.Add(bdr)
                End With
            Next
        Next
    End Sub
    Sub ShowCreateConfSingle(ByVal stk As StackPanel)
        Dim iY As Integer
        Dim brd As New Border, g As New Grid : SetGrid(g, 1, 1, 0, "1") : brd.Child = g : stk.Children.Add(brd)


        ' In edit mode the template's team file is loaded into glTeamDB so the stored TeamID
        ' indices resolve to names.
        If glSeasonCreation.Edit Then
            LSBinary(glTeamDB, glUserPath + fSeasonDir() + "\" + glSeasonCreation.Template + "\team.s10", True)
        End If
        ' Row 1 is the base team. Rows 2 to 21 are opponents, and each gets Home and Neutral
        ' checkboxes plus a stadium selector, stored at index iY - 1.
        For iY = 1 To 21
            Dim stkin As New StackPanel : stkin.Orientation = Orientation.Horizontal : g.Children.Add(stkin)
            AddGridRow(g, 0) : Grid.SetRow(stkin, g.RowDefinitions.Count - 1)
            Dim bdr As New Border
            bdr.BorderBrush = glGlobal.hbrush : bdr.Background = GetSkinBrushTBD() : bdr.BorderThickness = New Thickness(GetThickness(2))
            bdr.Height = glSeasonW.ActualHeight / 35 : bdr.Width = glSeasonW.ActualWidth / 5 : bdr.HorizontalAlignment = HorizontalAlignment.Left
            bdr.Margin = New Thickness(fGetMargin(2))
            TeamTB.Add(New TextBlock)
            With TeamTB(TeamTB.Count - 1)
                .Text = ""
                If glSeasonCreation.TeamID(TeamTB.Count - 1) <> "" Then
                    .Text = glTeamDB(Val(glSeasonCreation.TeamID(TeamTB.Count - 1))).Year + " " _
                        + glTeamDB(Val(glSeasonCreation.TeamID(TeamTB.Count - 1))).Name
                End If
                .Tag = TeamTB.Count - 1 : .FontSize = GetFontSize(16, False) : .TextAlignment = TextAlignment.Center
                .Foreground = glGlobal.fBrush : bdr.Child = TeamTB(TeamTB.Count - 1) : bdr.Tag = TeamTB.Count - 1
                AddHandler bdr.MouseDown, AddressOf Team_Clear : stkin.Children.Add(bdr)
            End With

            If iY > 1 Then
                chkHome(iY - 1) = New CheckBox
                With chkHome(iY - 1)
                    .Foreground = glGlobal.fBrush
                    .Margin = New Thickness(GetThickness(5), 0, 0, 0)
                    .VerticalAlignment = VerticalAlignment.Center
                    .HorizontalAlignment = HorizontalAlignment.Center
                    stkin.Children.Add(chkHome(iY - 1))

                    Dim tblk As New TextBlock
                    tblk.TextWrapping = TextWrapping.Wrap
                    tblk.FontSize = GetFontSize(16, False)
                    tblk.TextWrapping = TextWrapping.Wrap
                    tblk.VerticalAlignment = VerticalAlignment.Center
                    tblk.TextAlignment = TextAlignment.Left
                    tblk.Text = "Home"
                    .Content = tblk
                    ' The checkboxes show the saved Home and Neutral flags, and each Tag carries
                    ' the opponent index for the click handlers.
                    .IsChecked = glSeasonCreation.Home(iY - 1)
                    .Tag = Format(iY - 1, "")

                    ' These controls stay hidden until the row's slot has a team;
                    ' CreateSeasonTeamChange shows them and Team_Clear hides them again.
                    If glSeasonCreation.TeamID(iY) = "" Then .Visibility = Visibility.Hidden
                    AddHandler .Checked, AddressOf HomeST_Click
                    AddHandler .Unchecked, AddressOf HomeST_Click
                End With
                chkNeutral(iY - 1) = New CheckBox
                With chkNeutral(iY - 1)
                    .Foreground = glGlobal.fBrush
                    .Margin = New Thickness(GetThickness(5), 0, 0, 0)
                    .VerticalAlignment = VerticalAlignment.Center
                    .HorizontalAlignment = HorizontalAlignment.Center
                    stkin.Children.Add(chkNeutral(iY - 1))

                    Dim tblk As New TextBlock
                    tblk.TextWrapping = TextWrapping.Wrap
                    tblk.FontSize = GetFontSize(16, False)
                    tblk.TextWrapping = TextWrapping.Wrap
                    tblk.VerticalAlignment = VerticalAlignment.Center
                    tblk.TextAlignment = TextAlignment.Left
                    tblk.Text = "Neutral"
                    .Content = tblk
                    .IsChecked = glSeasonCreation.Neutral(iY - 1)
                    .Tag = Format(iY - 1, "")
                    If glSeasonCreation.TeamID(iY) = "" Then .Visibility = Visibility.Hidden
                    AddHandler .Checked, AddressOf NeutralST_Click
                    AddHandler .Unchecked, AddressOf NeutralST_Click

                End With

                ComboStadium(iY - 1) = GetNewComboBox() : ComboStadium(iY - 1).Tag = iY - 1
                ComboStadium(iY - 1).Background = New SolidColorBrush(glSkin.Back_L) : ComboStadium(iY - 1).Margin = New Thickness(2)
                ComboStadium(iY - 1).FontSize = GetFontSize(14, False) : ComboStadium(iY - 1).Foreground = Brushes.Black
                stkin.Children.Add(ComboStadium(iY - 1))
                Dim cbi As New ComboBoxItem : ComboStadium(iY - 1).MinWidth = glSeasonW.ActualWidth / 10
                ' The stadium list comes from the college or pro sort array. Combo entry k holds
                ' sort position k + 1, and each item's Tag holds the stadium number.
                Dim iMax As Integer = glStadiumsPDB.Count - 1 : If glUserOpt.College Then iMax = glStadiumsCDB.Count - 1
                For iT As Integer = 1 To iMax
                    cbi = New ComboBoxItem : cbi.FontSize = GetFontSize(14, False)
                    cbi.Margin = New Thickness(2, 2, 5, 2) : cbi.Foreground = Brushes.Black
                    cbi.Background = New SolidColorBrush(glSkin.Back_L) : Dim iStad As Integer = 0
                    If glUserOpt.College Then iStad = glStadiumSortC(iT) Else iStad = glStadiumSortP(iT)
                    cbi.Content = GetStadiumName(iStad) : cbi.Tag = iStad : ComboStadium(iY - 1).Items.Add(cbi)
                Next
                ' The selection starts at the first stadium, then moves to the item whose Tag
                ' matches the saved stadium, if there is one.
                ComboStadium(iY - 1).SelectedIndex = 0
                For iSt As Integer = 0 To ComboStadium(iY - 1).Items.Count - 1
                    If CInt(CType(ComboStadium(iY - 1).Items(iSt), ComboBoxItem).Tag) = glSeasonCreation.Stadium(iY - 1) Then ComboStadium(iY - 1).SelectedIndex = iSt
                Next
                ' Only neutral-site games show the stadium selector.
                If Not glSeasonCreation.Neutral(iY - 1) Then ComboStadium(iY - 1).Visibility = Visibility.Hidden
                AddHandler ComboStadium(iY - 1).SelectionChanged, AddressOf CreateScheduleStadium
            End If
        Next
    End Sub

    Sub CreateScheduleStadium(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim iX As Integer, iSt As Integer
        ' SelectedIndex is zero-based while the sort arrays are read from 1, so one is added. For
        ' example, index 0 maps to sort entry 1, the same default NeutralST_Click stores.
        e.Handled = True : iX = CType(sender, FrameworkElement).Tag : iSt = sender.selectedindex + 1
        If glUserOpt.College Then iSt = glStadiumSortC(iSt) Else iSt = glStadiumSortP(iSt)
        glSeasonCreation.Stadium(iX) = iSt
    End Sub
    Public Sub NeutralST_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Returns early when the checkbox was changed in code under mBlock.
        If mBlock Then Exit Sub
        Dim sTag As Double = Val(CType(sender, FrameworkElement).Tag)
        ' The flag is toggled rather than read from IsChecked. This keeps in step because both
        ' Checked and Unchecked come here and changes made in code under mBlock are skipped.
        glSeasonCreation.Neutral(sTag) = Not glSeasonCreation.Neutral(sTag)
        If glSeasonCreation.Neutral(sTag) Then
            ' Home and neutral exclude each other. Turning neutral on clears home, with mBlock set
            ' so HomeST_Click does not flip Home back, and the stadium defaults to the first
            ' sorted stadium.
            glSeasonCreation.Home(sTag) = False : mBlock = True : chkHome(sTag).IsChecked = False : mBlock = False
            ComboStadium(sTag).Visibility = Visibility.Visible : ComboStadium(sTag).SelectedIndex = 0
            If glUserOpt.College Then glSeasonCreation.Stadium(sTag) = glStadiumSortC(1) Else glSeasonCreation.Stadium(sTag) = glStadiumSortP(1)
        Else
            ' Turning neutral off sets the stadium to 0 and hides the selector.
            glSeasonCreation.Stadium(sTag) = 0 : ComboStadium(sTag).Visibility = Visibility.Hidden
        End If
    End Sub
    Public Sub HomeST_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If mBlock Then Exit Sub
        Dim sTag As Double = Val(CType(sender, FrameworkElement).Tag)
        ' Uses the same toggle scheme: turning home on clears neutral and the stadium, and turning
        ' it off changes nothing else.
        glSeasonCreation.Home(sTag) = Not glSeasonCreation.Home(sTag)
        If glSeasonCreation.Home(sTag) Then
            glSeasonCreation.Neutral(sTag) = False : mBlock = True : chkNeutral(sTag).IsChecked = False : mBlock = False
            glSeasonCreation.Stadium(sTag) = 0 : ComboStadium(sTag).Visibility = Visibility.Hidden

        End If

    End Sub
    Public Sub HomeHTH_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
        ' The flag flips on both Checked and Unchecked, so it tracks the checkbox as long as both
        ' started False.
        glSeasonCreation.HTHHome = Not glSeasonCreation.HTHHome
    End Sub

    ''' <summary>
    ''' Four columns in row 4 take conferences from 1 onward in turn, so conference 5 lands in
    ''' column 0 again.
    ''' </summary>
    Sub ShowSkeleton(ByVal g As Grid)
        Dim iW As Integer, iX As Integer, iY As Integer
        Dim stk(3) As StackPanel
        For iX = 0 To 3     'draw lines
            stk(iX) = New StackPanel : g.Children.Add(stk(iX)) : Grid.SetRow(stk(iX), 4) : Grid.SetColumn(stk(iX), iX)
        Next

        iW = 0
        For iY = 1 To glConfDB.Count - 1
            ShowCreateConf(stk(iW), iY) : iW += 1 : If iW = 4 Then iW = 0
        Next iY
    End Sub

    ''' <summary>
    ''' Builds one conference block: editable name and short name, then for each of its divisions a
    ''' name row and a vertical list of team slots.
    ''' </summary>
    Sub ShowCreateConf(ByVal stk As StackPanel, ByVal ID As Integer)
        Dim brd As New Border, g As New Grid, iY As Integer, iT As Integer, iC As Integer = 0
        Dim stkin As StackPanel
        SetGrid(g, 1, 1, 0, "1") : brd.Child = g : stk.Children.Add(brd) : stkin = New StackPanel
        stkin.Orientation = Orientation.Horizontal : g.Children.Add(stkin) : ConfTB(ID) = GetTextBox() : ConfTBS(ID) = GetTextBox()
        ConfTB(ID).Width = glSeasonW.ActualWidth / 6 : ConfTBS(ID).Width = glSeasonW.ActualWidth / 30
        ConfTB(ID).Text = glConfDB(ID).Name : ConfTBS(ID).Text = glConfDB(ID).sName : stkin.Children.Add(ConfTB(ID))
        stkin.Children.Add(ConfTBS(ID))
        For iY = 1 To glDivDB.Count - 1
            If glDivDB(iY).Conf = ID Then
                ' iC counts this conference's divisions in glDivDB order, starting at 1, and
                ' selects the slot count through TeamNo(ID, iC).
                AddGridRow(g, 0) : iC += 1 : stkin = New StackPanel : stkin.Orientation = Orientation.Horizontal : g.Children.Add(stkin)
                Grid.SetRow(stkin, g.RowDefinitions.Count - 1) : DivTB(iY) = GetTextBox() : DivTBS(iY) = GetTextBox()
                DivTB(iY).Text = glDivDB(iY).Name : DivTBS(iY).Text = glDivDB(iY).sName : DivTB(iY).Width = glSeasonW.ActualWidth / 6
                DivTBS(iY).Width = glSeasonW.ActualWidth / 30 : stkin.Children.Add(DivTB(iY)) : stkin.Children.Add(DivTBS(iY))
                AddGridRow(g, 0)
                stkin = New StackPanel : stkin.Orientation = Orientation.Vertical : g.Children.Add(stkin) : Grid.SetRow(stkin, g.RowDefinitions.Count - 1)
                ' In edit mode the template team file is reloaded before each division's slots, so
                ' slot names resolve.
                If glSeasonCreation.Edit Then
                    LSBinary(glTeamDB, glUserPath + fSeasonDir() + "\" + glSeasonCreation.Template + "\team.s10", True)
                End If
                For iT = 1 To glSeasonCreation.TeamNo(ID, iC)
                    Dim bdr As New Border
                    bdr.BorderBrush = glGlobal.hbrush : bdr.Background = GetSkinBrushTBD() : bdr.BorderThickness = New Thickness(GetThickness(2))
                    bdr.Height = glSeasonW.ActualHeight / 35 : bdr.Width = glSeasonW.ActualWidth / 5 : bdr.HorizontalAlignment = HorizontalAlignment.Left
                    bdr.Margin = New Thickness(fGetMargin(2))
                    ' Slot numbers run on across divisions and conferences, because each new text
                    ' block takes the next TeamTB index.
                    TeamTB.Add(New TextBlock)
                    With TeamTB(TeamTB.Count - 1)
                        .Text = ""
                        If glSeasonCreation.TeamID(TeamTB.Count - 1) <> "" Then
                            .Text = glTeamDB(Val(glSeasonCreation.TeamID(TeamTB.Count - 1))).Year + " " _
                                + glTeamDB(Val(glSeasonCreation.TeamID(TeamTB.Count - 1))).Name
                        End If
                        .Tag = TeamTB.Count - 1 : .FontSize = GetFontSize(16, False) : .TextAlignment = TextAlignment.Center
                        .Foreground = glGlobal.fBrush : bdr.Child = TeamTB(TeamTB.Count - 1) : bdr.Tag = TeamTB.Count - 1
                        AddHandler bdr.MouseDown, AddressOf Team_Clear : stkin.Children.Add(bdr)
                    End With
                Next iT
            End If
        Next iY
    End Sub
    Private Sub Team_Clear(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' The border's Tag is the slot number; clearing empties TeamID and TeamYear for that slot.
        e.Handled = True : Dim iT As Integer = Val(CType(sender, FrameworkElement).Tag) : TeamTB(iT).Text = ""
        If glSeasonCreation.Type = SType.Tournament Then TeamTB(iT).Text = CType(iT, String)
        ' In a single schedule, slots above 1 also hide that opponent's controls and reset its
        ' stadium. The Home and Neutral flags are left as they are and are reset when a team is
        ' next placed.
        glSeasonCreation.TeamID(iT) = "" : If iT > 1 And glSeasonCreation.Type = SType.Single_Schedule Then
            chkHome(iT - 1).Visibility = Visibility.Hidden : chkNeutral(iT - 1).Visibility = Visibility.Hidden
            ComboStadium(iT - 1).Visibility = Visibility.Hidden : glSeasonCreation.Stadium(iT - 1) = 0
        End If
        glSeasonCreation.TeamYear(iT) = ""
        ' Clearing can only turn Save off. Types other than single schedule and tournament always
        ' disable it because a slot is now empty; those two disable it only when their test fails.
        If (glSeasonCreation.Type <> SType.Single_Schedule And glSeasonCreation.Type <> SType.Tournament) _
            Or (glSeasonCreation.Type = SType.Single_Schedule And Not fSTOK()) _
            Or (glSeasonCreation.Type = SType.Tournament And Not fTourneyOK()) Then mSave.IsEnabled = False : mSave.Background = New SolidColorBrush(glSkin.Disable)
    End Sub
    ''' <summary>
    ''' Returns True once at least four of the 128 slots are filled.
    ''' </summary>
    Function fTourneyOK() As Boolean
        Dim iC As Integer
        For iT = 1 To 128
            If glSeasonCreation.TeamID(iT) <> "" Then iC += 1 : If iC > 3 Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Needs the base team in slot 1 and at least one opponent in slots 2 to 21.
    ''' </summary>
    Function fSTOK() As Boolean
        If glSeasonCreation.TeamID(1) <> "" Then
            For iT = 2 To 21
                If glSeasonCreation.TeamID(iT) <> "" Then Return True
            Next iT
        Else
            Return False
        End If
        Return False
    End Function
    Sub CreateSeasonTeamChange(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If mBlock Then Exit Sub
        ' TeamCB's Tag is split the same way as the source picker's, so the selected index picks
        ' the matching entry.
        Dim sName As String = "", id() As String = Split(CType(sender, FrameworkElement).Tag, "#")
        ' A negative source means a team folder. The entry is then a file path, and the shown name
        ' is the file name without its four-character extension and with underscores as spaces, so
        ' "Red_Hawks.T10" becomes "Red Hawks".
        If Val(mCurrentYear) < 0 Then
            mCurrentTeamID = id(sender.selectedindex)
            sName = mCurrentTeamID
            Dim iX() As String = Split(sName, "\")
            sName = iX(UBound(iX))
            sName = Left(sName, Len(sName) - 4)
            sName = Replace(sName, "_", " ")
        Else
            ' From a saved season the entry is a glTeamDB index, and the label is the team's year
            ' plus AKA.
            mCurrentTeamID = Val(id(sender.selectedindex))
            sName = glTeamDB(Val(id(sender.selectedindex))).Year + " " + glTeamDB(Val(id(sender.selectedindex))).AKA
        End If
        Dim bSave As Boolean = True
        ' A team counts as already placed when both its ID and source year match. A single
        ' schedule compares only with slot 1; other types compare with every slot.
        If glSeasonCreation.Type = SType.Single_Schedule Then
            If glSeasonCreation.TeamID(1) = mCurrentTeamID Then
                If glSeasonCreation.TeamYear(1) = mCurrentYear Then bSave = False
            End If
        Else
            For iX As Integer = 1 To glSeasonCreation.NoTeams
                If glSeasonCreation.TeamID(iX) = mCurrentTeamID Then
                    If glSeasonCreation.TeamYear(iX) = mCurrentYear Then bSave = False : Exit For
                End If
            Next iX
        End If
        If bSave Then
            ' The team goes into the first empty slot; if every slot is full, nothing changes.
            For iX As Integer = 1 To glSeasonCreation.NoTeams
                If glSeasonCreation.TeamID(iX) = "" Then
                    glSeasonCreation.TeamID(iX) = mCurrentTeamID
                    glSeasonCreation.TeamYear(iX) = mCurrentYear

                    ' Opponent rows start with Home and Neutral off and become visible. mBlock
                    ' keeps the click handlers from toggling flags while the checkboxes are reset.
                    If glSeasonCreation.Type = SType.Single_Schedule And iX > 1 Then
                        mBlock = True : chkHome(iX - 1).IsChecked = False : chkNeutral(iX - 1).IsChecked = False
                        glSeasonCreation.Neutral(iX - 1) = False : glSeasonCreation.Home(iX - 1) = False
                        chkHome(iX - 1).Visibility = Visibility.Visible : chkNeutral(iX - 1).Visibility = Visibility.Visible
                        mBlock = False
                    End If
                    TeamTB(iX).Text = sName
                    Dim bFull As Boolean = False
                    ' Types other than single schedule and tournament need every slot filled
                    ' before Save is enabled; those two use fSTOK and fTourneyOK instead.
                    If glSeasonCreation.Type <> SType.Single_Schedule And glSeasonCreation.Type <> SType.Tournament _
                        Then
                        bFull = True
                        For iXX As Integer = 1 To glSeasonCreation.NoTeams
                            If glSeasonCreation.TeamID(iXX) = "" Then bFull = False : Exit For
                        Next iXX
                    End If
                    If bFull Or (glSeasonCreation.Type = SType.Single_Schedule And fSTOK()) _
                    Or (glSeasonCreation.Type = SType.Tournament And fTourneyOK()) Then
                        mSave.IsEnabled = True : mSave.Background = New SolidColorBrush(glSkin.Back_D)
                    Else
                        mSave.IsEnabled = False : mSave.Background = New SolidColorBrush(glSkin.Disable)
                    End If
                    Exit For
                End If
            Next iX
        End If

    End Sub
    Sub CreateSeasonChange(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim id() As String = Split(CType(sender, FrameworkElement).Tag, "#")
        ' A negative entry means a team folder: mCurrentYear keeps that negative number as text,
        ' and ShowCreateTeamTeam negates it back to the folder number. Otherwise mCurrentYear
        ' takes the season's name, which ShowCreateTeamYear uses as a folder name.
        If Val(id(sender.selectedindex)) < 0 Then
            mCurrentYear = Val(id(sender.selectedindex))
            ' id(0) is the placeholder entry "0" that the picker's Tag always starts with.
            ShowCreateTeamTeam(Val(id(0)))
        Else
            mCurrentYear = glSeasons(Val(id(sender.selectedindex))).Name
            ShowCreateTeamYear(Val(id(0)))
        End If
    End Sub
    Sub ShowCreateTeamTeam(ByVal iW As Integer)
        Dim cb As ComboBox, cbi As ComboBoxItem
        ' mBlock stays set while TeamCB is cleared and refilled, so its SelectionChanged handler
        ' does not place a team.
        cb = TeamCB : mBlock = True : cb.Visibility = Visibility.Visible : cb.Items.Clear() : cb.Tag = ""
        Dim sDir As String = glUserPath + "teams"
        If glUserOpt.College Then sDir += "_C"
        sDir += "\" + TeamDir(-mCurrentYear)
        Dim di As New IO.DirectoryInfo(sDir)
        Dim aryFi As IO.FileInfo() = di.GetFiles("*.T10")

        cbi = New ComboBoxItem : cbi.FontSize = GetFontSize(14, False) : cbi.Margin = New Thickness(2, 2, 5, 2)
        cbi.Foreground = Brushes.Black : cbi.Background = New SolidColorBrush(glSkin.Back_L) : cbi.Content = "Select Team"
        ' Uses the same Tag scheme as the source picker: the placeholder entry, then one full file
        ' path for each .T10 file.
        cbi.Visibility = Visibility.Collapsed : cb.Items.Add(cbi) : cb.Tag = Format(iW, "") + "#"
        Dim s As New Stopwatch
        s.Start()
        For Each fi As IO.FileInfo In aryFi
            cbi = New ComboBoxItem : cbi.FontSize = GetFontSize(14, False) : cbi.Margin = New Thickness(2, 2, 5, 2)
            cbi.Foreground = Brushes.Black : cbi.Background = New SolidColorBrush(glSkin.Back_L)
            Dim sTeamName As String = Replace(fi.Name, "_", " ") : sTeamName = Left(sTeamName, Len(sTeamName) - 4)
            cbi.Content = sTeamName
            cb.FontSize = GetFontSize(14, False) : cb.Tag &= fi.FullName + "#" : cb.Items.Add(cbi)

        Next
        s.Stop()
        cb.SelectedIndex = 0 : cb = Nothing : mBlock = False
    End Sub
    Sub ShowCreateTeamYear(ByVal iW As Integer)
        mBlock = True : Dim cb As ComboBox, cbi As ComboBoxItem
        cb = TeamCB : cb.Visibility = Visibility.Visible : cb.Items.Clear() : cb.Tag = ""
        ' Loads the chosen season's team file into glTeamDB and sorts the names, then lists teams
        ' in glGlobal.TeamSort order with each glTeamDB index in the Tag.
        Dim sDir As String = glUserPath + fSeasonDir() + "\" + mCurrentYear
        LSBinary(glTeamDB, sDir + "\team.s10", True) : SortTeamNames()
        cbi = New ComboBoxItem : cbi.FontSize = GetFontSize(14, False) : cbi.Margin = New Thickness(2, 2, 5, 2)
        cbi.Foreground = Brushes.Black : cbi.Background = New SolidColorBrush(glSkin.Back_L) : cbi.Content = "Select Team"
        cbi.Height = 0 : cb.Items.Add(cbi) : cb.Tag = Format(iW, "") + "#"
        For iY As Integer = 1 To glTeamDB.Count - 1
            cbi = New ComboBoxItem : cbi.FontSize = GetFontSize(14, False) : cbi.Margin = New Thickness(2, 2, 5, 2)
            cbi.Foreground = Brushes.Black : cbi.Background = New SolidColorBrush(glSkin.Back_L)
            cbi.Content = glTeamDB(glGlobal.TeamSort(iY)).Year + " " + glTeamDB(glGlobal.TeamSort(iY)).Name + " " + glTeamDB(glGlobal.TeamSort(iY)).Nickname
            cb.FontSize = GetFontSize(14, False) : cb.Tag &= Format(glGlobal.TeamSort(iY), "") + "#" : cb.Items.Add(cbi)
        Next
        cb.SelectedIndex = 0 : cb = Nothing : mBlock = False
    End Sub

#Region "Season Pages"
    ''' <summary>
    ''' The text handlers write into glSeasonCreation on every keystroke. Numeric fields use Val, so
    ''' "12a" gives 12 and blank text gives 0, and a bad date is caught only on Save by fDateOK.
    ''' </summary>
    Public Sub Season_Name_Change(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        e.Handled = True : glSeasonCreation.Name = CType(sender, TextBox).Text
    End Sub

    Public Sub Season_Month_Change(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        e.Handled = True : glSeasonCreation.Month = Val(CType(sender, TextBox).Text)
    End Sub
    Public Sub Season_Day_Change(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        e.Handled = True : glSeasonCreation.Day = Val(CType(sender, TextBox).Text)
    End Sub
    Public Sub Season_Year_Change(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        e.Handled = True : glSeasonCreation.Year = Val(CType(sender, TextBox).Text)
    End Sub
    Public Sub Season_Base_Change(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        e.Handled = True : glSeasonCreation.BaseYear = Val(sender.text)
    End Sub
    Private Sub Season_HTHGames_Change(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        e.Handled = True : glSeasonCreation.HTHGames = Val(sender.text)
    End Sub
#End Region

End Module
