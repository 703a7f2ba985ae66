' Builds and runs a playoff-bracket editor of 62 slots in five round columns, filled with teams
' taken from a saved season or a team directory. ShowPlayoffCreation reads per-slot exclusion
' lists from playoff.dat. It then builds the settings strip, the two source combo boxes and, via
' ShowPlayoffSkeleton, the bracket, seed buttons and round names. Picking a source fills the team
' combo, picking a team sets mCurrentTeamID, and slot clicks then place, clear or seed teams in
' glSeasonCreation. After each change CheckPlayoffSave disables excluded slots and decides whether
' Save is enabled. ShowPlayoffStadium is a separate modal dialog for venue and bye.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Create_Display_Playoff
    ''' <summary>
    ''' Identity of the team chosen in TeamCB: the full path of a .T10 file when the source is a
    ''' team directory, otherwise an index into glTeamDB as text; empty means no team picked, which
    ''' makes slot clicks do nothing.
    ''' </summary>
    Dim mCurrentTeamID As String
    ''' <summary>
    ''' Seed number currently selected among the seed buttons, 0 when none; the next right-click on
    ''' a filled slot assigns it.
    ''' </summary>
    Dim mThisSeed As Integer
    ''' <summary>
    ''' Set while combo boxes are being refilled so CreatePlayoffTeamChange ignores the selection
    ''' events that the refill raises.
    ''' </summary>
    Dim mBlock As Boolean
    ''' <summary>
    ''' Dialog window rebuilt by ShowPlayoffStadium and closed by PlayoffStadium_Click.
    ''' </summary>
    Dim msg As New w_message
    ''' <summary>
    ''' Per-slot exclusion strings, indexes 1 to 62, read from playoff.dat; each is a run of
    ''' two-digit slot numbers that become unusable when that slot holds a team.
    ''' </summary>
    Dim mES(62) As String
    ''' <summary>
    ''' Seed TextBlock currently shown highlighted; only meaningful while mThisSeed is above 0.
    ''' </summary>
    Dim mSeed As New TextBlock
    ''' <summary>
    ''' Result of the last CheckPlayoffSave pass: True for slots that may take a team.
    ''' </summary>
    Dim mEnabled(62) As Boolean
    Dim mSave As New Border
    ''' <summary>
    ''' Team picker refilled by ShowCreatePlayoffTeamTeam or ShowCreatePlayoffTeamYear; its Tag is a
    ''' "#"-separated list aligned with its items.
    ''' </summary>
    Dim TeamCB As New ComboBox
    ''' <summary>
    ''' Source chosen in the season combo: a season name, or the negated team-directory number as
    ''' text, so a negative Val marks the team-directory source.
    ''' </summary>
    Dim mCurrentYear As String = ""
    ''' <summary>
    ''' Slot labels and borders, indexes 1 to 62; slots 1-32 form the first column and each later
    ''' column halves, ending with slots 61 and 62.
    ''' </summary>
    Dim mTeamTB(62) As TextBlock
    Dim mTeamB(62) As Border
    ''' <summary>
    ''' Round-name text boxes, indexes 1 to 5, one above each bracket column.
    ''' </summary>
    Dim mRoundNT(5) As TextBox
    ''' <summary>
    ''' Builds the whole creation screen; the exclusion lists must be loaded before
    ''' ShowPlayoffSkeleton and CheckPlayoffSave run, because CheckPlayoffSave reads mES.
    ''' </summary>
    Public Sub ShowPlayoffCreation()
        Dim fs As New IO.FileStream(glPath & "Data\playoff.dat", IO.FileMode.OpenOrCreate, IO.FileAccess.Read)
        Dim sr As New IO.StreamReader(fs)
        mThisSeed = 0
        ' Exactly 62 lines are read; lines past the end of the file come back as Nothing, which
        ' Len treats as length 0, so those slots exclude nothing.
        For I = 1 To 62
            mES(I) = sr.ReadLine
        Next
        sr.Close() : fs.Close()
        ' Clears the picked source and team so slot clicks are ignored until the user chooses
        ' again.
        mCurrentYear = "" : mCurrentTeamID = "" : mBlock = False
        HideShow(11)
        Dim SP As New Point
        SP.X = 0 : SP.Y = 0
        Dim EP As New Point
        EP.X = 1 : EP.Y = 0
        glSeasonW.lblSeasonCreationName.Content = "Playoff Creation"
        SetHeader(glSeasonW.bdrSeasonCreation, True, glSeasonW.imgSeasonCreationLogo)
        glSeasonW.imgSeasonCreationLogo.Tag = "050301"
        glSeasonW.imgSeasonCreationLogo.Cursor = Cursors.Hand
        Dim g As New Grid
        glSeasonW.sv_SeasonCreation.Content = g
        ' Five rows by four columns: row 0 holds the settings strip, row 1 the source pickers, row
        ' 3 a small spacer sized from the window height, and row 4 the bracket.
        SetGrid(g, 5, 4, , "1111")
        g.RowDefinitions(3).Height = New GridLength(glSeasonW.ActualHeight / 60)
        Dim sp1 As New StackPanel
        sp1.Orientation = Orientation.Horizontal
        Grid.SetColumnSpan(sp1, 4)
        sp1.HorizontalAlignment = Windows.HorizontalAlignment.Center
        g.Children.Add(sp1)
        Dim tb As TextBox = GetTextBox()
        AddStkTB(sp1, "Season Name: ", 0, "LB")
        ' When editing, the season name is shown as fixed text; a new season gets an editable box
        ' preloaded with a prompt, which is also written into glSeasonCreation.Name.
        If glSeasonCreation.Edit Then
            AddStkTB(sp1, glSeasonCreation.Name, 0, "LBA")
        Else
            tb = GetTextBox()
            tb.Width = glSeasonW.ActualWidth / 8
            glSeasonCreation.Name = "Enter Season name"
            tb.Text = glSeasonCreation.Name
            AddHandler tb.TextChanged, AddressOf Season_Name_Change
            sp1.Children.Add(tb)
        End If

        AddStkTB(sp1, "Start Date: ", 0, "LB")
        AddStkTB(sp1, "M: ", 0, "LB")
        tb = GetTextBox()
        tb.TextAlignment = TextAlignment.Right
        tb.Width = glSeasonW.ActualWidth / 30
        ' Zero month, day and year mean unset, so they default to today's date.
        If glSeasonCreation.Month = 0 Then glSeasonCreation.Month = Today.Month
        tb.Text = glSeasonCreation.Month
        AddHandler tb.TextChanged, AddressOf Season_Month_Change
        sp1.Children.Add(tb)
        AddStkTB(sp1, "D: ", 0, "LB")
        tb = GetTextBox()
        tb.TextAlignment = TextAlignment.Right
        tb.HorizontalAlignment = Windows.HorizontalAlignment.Center
        tb.Width = glSeasonW.ActualWidth / 30
        If glSeasonCreation.Day = 0 Then glSeasonCreation.Day = Today.Day
        tb.Text = glSeasonCreation.Day
        AddHandler tb.TextChanged, AddressOf Season_Day_Change
        sp1.Children.Add(tb)
        AddStkTB(sp1, "Y: ", 0, "LB")
        tb = GetTextBox()
        tb.TextAlignment = TextAlignment.Right
        tb.HorizontalAlignment = Windows.HorizontalAlignment.Center
        tb.Width = glSeasonW.ActualWidth / 25
        If glSeasonCreation.Year = 0 Then glSeasonCreation.Year = Today.Year
        AddHandler tb.TextChanged, AddressOf Season_Year_Change
        tb.Text = glSeasonCreation.Year
        sp1.Children.Add(tb)

        AddStkTB(sp1, "Rules Year: ", 0, "LB")
        tb = GetTextBox()
        tb.HorizontalAlignment = Windows.HorizontalAlignment.Center
        tb.TextAlignment = TextAlignment.Right
        tb.Width = glSeasonW.ActualWidth / 20
        ' A zero rules year defaults to 2012.
        If glSeasonCreation.BaseYear = 0 Then glSeasonCreation.BaseYear = 2012
        AddHandler tb.TextChanged, AddressOf Season_Base_Change
        tb.Text = glSeasonCreation.BaseYear
        sp1.Children.Add(tb)

        Dim cb As New CheckBox
        With cb
            .Foreground = glGlobal.fBrush
            .Margin = New Thickness(GetThickness(5), 0, 0, 0)
            .VerticalAlignment = VerticalAlignment.Center
            .HorizontalAlignment = Windows.HorizontalAlignment.Center
        End With
        sp1.Children.Add(cb)
        Dim ctb As New TextBlock
        ctb.TextWrapping = TextWrapping.Wrap
        ctb.FontSize = GetFontSize(16)
        ctb.TextWrapping = TextWrapping.Wrap
        ctb.VerticalAlignment = VerticalAlignment.Center
        ctb.TextAlignment = TextAlignment.Left
        ctb.Text = "Seedings"
        With cb
            .Content = ctb
            ' The box starts from the stored Seeding flag, so Seeding_Click can simply invert that
            ' flag on each Checked or Unchecked event.
            .IsChecked = glSeasonCreation.Seeding
            AddHandler .Checked, AddressOf Seeding_Click
            AddHandler .Unchecked, AddressOf Seeding_Click
        End With
        sp1.Children.Add(AddButton("Save", "0", 67, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
        ' The Save button is kept so CheckPlayoffSave can switch it; the state set here for a new
        ' season is recomputed by the CheckPlayoffSave call at the end.
        mSave = sp1.Children(sp1.Children.Count - 1)
        If glSeasonCreation.Edit = False Then
            mSave.IsEnabled = False : mSave.Background = New SolidColorBrush(glSkin.Disable)
        End If
        sp1.Children.Add(AddButton("Cancel", "1", 64, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
        Dim sp3 As New StackPanel
        sp3.Orientation = Orientation.Horizontal
        Grid.SetColumnSpan(sp3, 4)
        Grid.SetRow(sp3, 1)
        sp3.HorizontalAlignment = Windows.HorizontalAlignment.Center
        g.Children.Add(sp3)

        AddStkTB(sp3, "Select Season: ", 0, "LB")
        Dim cb1 As ComboBox = GetNewComboBox()
        sp3.Children.Add(cb1)
        Dim cbi As New ComboBoxItem
        Dim fj As Integer = 0
        With cb1
            .Background = New SolidColorBrush(glSkin.Back_L)
            .Margin = New Thickness(2)
            .FontSize = GetFontSize(14)
            .Foreground = Brushes.Black
        End With
        cbi = New ComboBoxItem
        With cbi
            .FontSize = GetFontSize(14)
            .Margin = New Thickness(2, 2, 5, 2)
            .Foreground = Brushes.Black
            .Background = New SolidColorBrush(glSkin.Back_L)
            .Content = "Select Season"
        End With
        cb1.Width = glSeasonW.ActualWidth / 5
        cbi.Visibility = Visibility.Collapsed
        cb1.Items.Add(cbi)
        ' The Tag lists one value per item, in item order, separated by "#": "0" for the hidden
        ' placeholder at index 0, then a season index for each season, then the negated directory
        ' number for each team directory, so Split(Tag)(SelectedIndex) recovers what an item
        ' stands for.
        cb1.Tag = "0#"
        For I = 0 To glSeasons.Count - 1
            ' Only seasons passing this check against the college option, the season's Pro flag
            ' and its Type are offered.
            If glUserOpt.College = Not glSeasons(I).Pro And glSeasons(I).Type < 8 Then
                cbi = New ComboBoxItem
                cbi.FontSize = GetFontSize(14)
                cbi.Margin = New Thickness(2, 2, 5, 2)
                cbi.Foreground = Brushes.Black
                cbi.Background = New SolidColorBrush(glSkin.Back_L)
                cbi.Content = glSeasons(I).Name
                cbi.FontSize = GetFontSize(14)
                cb1.Tag &= Format(I) & "#"
                cb1.Items.Add(cbi)
            End If
        Next
        ' Team directories 1 to 34 under teams, or teams_C in college mode, are offered only when
        ' they contain at least one .T10 file; for example, directory 5 is tagged "-5".
        For I = 1 To 34
            Dim fd As String = glUserPath & "teams"
            If glUserOpt.College Then fd &= "_C"
            fd &= "\" & TeamDir(I)
            Dim d As New IO.DirectoryInfo(fd)
            Dim diar() As IO.FileInfo = d.GetFiles("*.T10")
            If diar.Length > 0 Then
                cbi = New ComboBoxItem
                cbi.FontSize = GetFontSize(14)
                cbi.Margin = New Thickness(2, 2, 5, 2)
                cbi.Foreground = Brushes.Black
                cbi.Background = New SolidColorBrush(glSkin.Back_L)
                cbi.Content = "Team - " & TeamDir(I)
                cbi.FontSize = GetFontSize(14)
                cb1.Tag &= Format(-I) & "#"
                cb1.Items.Add(cbi)
            End If
        Next
        ' Selecting the placeholder before the handler is attached keeps CreatePlayoffChange from
        ' running during setup.
        cb1.SelectedIndex = 0
        AddHandler cb1.SelectionChanged, AddressOf CreatePlayoffChange

        AddStkTB(sp3, "Select Team: ", 0, "LB")
        ' The team combo stays hidden until a source is picked.
        TeamCB = GetNewComboBox()
        With TeamCB
            .Background = New SolidColorBrush(glSkin.Back_L)
            .Margin = New Thickness(2)
            .FontSize = GetFontSize(14)
            .Width = glSeasonW.ActualWidth / 5
            .Foreground = Brushes.Black
            .Visibility = Visibility.Hidden
        End With
        sp3.Children.Add(TeamCB)
        AddHandler TeamCB.SelectionChanged, AddressOf CreatePlayoffTeamChange

        ' The bracket must exist before CheckPlayoffSave, which writes to mTeamB and mTeamTB.
        ShowPlayoffSkeleton(g)

        ' Sets slot colours and the Save state for whatever glSeasonCreation already holds.
        CheckPlayoffSave()
        BrightScreen()
        System.Windows.Input.Mouse.OverrideCursor = Nothing
    End Sub

    ''' <summary>
    ''' The checkbox raises Checked or Unchecked on every toggle, so inverting the flag keeps it in
    ''' step; Save is rechecked because seeding changes what counts as complete.
    ''' </summary>
    Public Sub Seeding_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
        glSeasonCreation.Seeding = Not glSeasonCreation.Seeding
        CheckPlayoffSave()
    End Sub

    ''' <summary>
    ''' Decodes the chosen item through the Tag list: a negative value selects a team directory and
    ''' stores that negative number in mCurrentYear, otherwise the season at that index supplies its
    ''' name. mBlock stays set across the refill of TeamCB, and the team choice is reset so no slot
    ''' can be filled until a new team is picked. The first Tag entry, "0", is passed on as iW.
    ''' </summary>
    Public Sub CreatePlayoffChange(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim sr() As String = Split(sender.Tag, "#")
        mBlock = True
        mCurrentTeamID = ""
        If Val(sr(sender.selectedindex)) < 0 Then
            mCurrentYear = Val(sr(sender.selectedindex))
            ShowCreatePlayoffTeamTeam(Val(sr(0)))
        Else
            mCurrentYear = glSeasons(Val(sr(sender.selectedindex))).Name
            ShowCreatePlayoffTeamYear(Val(sr(0)))
        End If
        mBlock = False
    End Sub
    ''' <summary>
    ''' Requires a valid name and a valid start date before CreatePlayoff runs; a bad date shows a
    ''' message and stops.
    ''' </summary>
    Public Sub Playoff_OK_Click()
        If fNameOK() = True Then
            If fDateOK(glSeasonCreation.Day, glSeasonCreation.Month, glSeasonCreation.Year) = False Then
                RooMessage("Season Creation", "Invalid Date", "Please enter valid date", buttonStyle.OK_Only, True)
                Exit Sub
            End If

            CreatePlayoff(False, False)
        End If
    End Sub

    ''' <summary>
    ''' Ignored while mBlock is set. In team-directory mode the Tag entry is a file path and is kept
    ''' as is; in season mode it is a glTeamDB index, run through Val. Selecting the hidden
    ''' placeholder yields the leading iW entry.
    ''' </summary>
    Public Sub CreatePlayoffTeamChange(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        If mBlock Then Exit Sub
        Dim sr() As String = Split(sender.Tag, "#")
        If Val(mCurrentYear) < 0 Then
            mCurrentTeamID = sr(sender.selectedindex)
        Else
            mCurrentTeamID = Val(sr(sender.selectedindex))
        End If
    End Sub

    ''' <summary>
    ''' Lays out a bracket grid of 34 rows and 7 columns: five slot columns, then two columns of
    ''' seed buttons; row 1 holds the round names and slots begin at row 2.
    ''' </summary>
    Public Sub ShowPlayoffSkeleton(ByVal g As Grid)

        Dim w As Integer = glSeasonW.ActualHeight / 35
        Dim ah As Integer = glSeasonW.ActualHeight / 37
        Dim tg As New Grid
        SetGrid(tg, 34, 7, w, "4444411")
        Grid.SetRow(tg, 4) : Grid.SetColumnSpan(tg, 8)
        g.Children.Add(tg)
        ' Each label shows the stored team's Year and AKA, with " [seed]" appended when a seed is
        ' set; these lookups use the glTeamDB that is loaded at this moment.
        For I = 1 To 62
            mTeamB(I) = New Border
            With mTeamB(I)
                .BorderBrush = glGlobal.hbrush
                .Background = GetSkinBrushTBD()
                .BorderThickness = New Thickness(GetThickness(2))
                .Height = ah
                .Width = glSeasonW.ActualWidth / 6
                .HorizontalAlignment = Windows.HorizontalAlignment.Left
                .Margin = New Thickness(fGetMargin(2))
            End With
            mTeamTB(I) = New TextBlock
            With mTeamTB(I)
                .Text = ""
                If glSeasonCreation.TeamID(I) <> "" Then .Text = _
                glTeamDB(Val(glSeasonCreation.TeamID(I))).Year & " " & glTeamDB(Val(glSeasonCreation.TeamID(I))).AKA
                If glSeasonCreation.Seeds(I) > 0 Then .Text = glTeamDB(Val(glSeasonCreation.TeamID(I))).Year & " " & glTeamDB(Val(glSeasonCreation.TeamID(I))).AKA & " [" & Format(glSeasonCreation.Seeds(I)) & "]"
                .Tag = I
                .FontSize = GetFontSize(16)
                .TextAlignment = TextAlignment.Center
                .Foreground = glGlobal.fBrush
                mTeamB(I).Child = mTeamTB(I)
            End With
            mTeamB(I).Tag = I
            AddHandler mTeamB(I).MouseDown, AddressOf TeamPlayoff_Click
            ' Each later slot spans the rows of the two slots feeding it, so it sits between them:
            ' slot 33 starts at row 2 spanning 2 rows (slots 1 and 2), slot 34 at row 4; slot 49
            ' at row 2 spanning 4; slot 62 at (62-60)*16-15+1 = 18 spanning 16, beside slots 17 to
            ' 32.
            Select Case I
                Case 1 To 32 : Grid.SetRow(mTeamB(I), I + 1) : Grid.SetColumn(mTeamB(I), 0)
                Case 33 To 48 : Grid.SetRow(mTeamB(I), (I - 33) * 2 + 1 + 1)
                    Grid.SetRowSpan(mTeamB(I), 2) : Grid.SetColumn(mTeamB(I), 1)
                Case 49 To 56 : Grid.SetRow(mTeamB(I), (I - 48) * 4 - 3 + 1)
                    Grid.SetRowSpan(mTeamB(I), 4) : Grid.SetColumn(mTeamB(I), 2)
                Case 57 To 60 : Grid.SetRow(mTeamB(I), (I - 56) * 8 - 7 + 1)
                    Grid.SetRowSpan(mTeamB(I), 8) : Grid.SetColumn(mTeamB(I), 3)
                Case 61 To 62 : Grid.SetRow(mTeamB(I), (I - 60) * 16 - 15 + 1)
                    Grid.SetRowSpan(mTeamB(I), 16) : Grid.SetColumn(mTeamB(I), 4)
            End Select
            mTeamB(I).Tag = Format(I) : AddHandler mTeamB(I).MouseDown, AddressOf TeamPlayoff_Click
            tg.Children.Add(mTeamB(I))
        Next
        ' Seed buttons 1 to 16 fill rows 2 to 17 of column 5, and 17 to 32 restart at row 2 in
        ' column 6, since r is raised before it is used.
        Dim r As Integer = 1
        Dim c As Integer = 5
        For I = 1 To 32
            Dim tb As Border = New Border
            r += 1
            If I = 17 Then r = 2 : c = 6
            Grid.SetRow(tb, r) : Grid.SetColumn(tb, c)
            tg.Children.Add(tb)
            With tb
                .Width = glSeasonW.ActualWidth / 40
                .BorderBrush = glGlobal.hbrush
                .Background = GetSkinBrushTBD()
                .BorderThickness = New Thickness(GetThickness(2))
                .Height = ah
                .HorizontalAlignment = Windows.HorizontalAlignment.Left
                .Margin = New Thickness(fGetMargin(2))
                .Tag = Format(I)
            End With
            Dim ttb As New TextBlock
            With ttb
                .Text = Format(I)
                .Tag = I
                .FontSize = GetFontSize(16)
                .TextAlignment = TextAlignment.Center
                .Foreground = glGlobal.fBrush
                tb.Child = ttb
                ' The border's Tag holds its TextBlock so PlayoffSeed_Click can switch to the
                ' label whichever of the two is clicked; the label's handler marks the event
                ' handled, so the bubbled event does not reach the border handler.
                tb.Tag = ttb
                AddHandler tb.MouseDown, AddressOf PlayoffSeed_Click
                AddHandler ttb.MouseDown, AddressOf PlayoffSeed_Click
            End With
        Next
        For I = 1 To 5
            Dim tsp As New StackPanel
            tsp.Orientation = Windows.Controls.Orientation.Horizontal
            tsp.Margin = New Thickness(1)
            Grid.SetRow(tsp, 1)
            Grid.SetColumn(tsp, I - 1)
            tg.Children.Add(tsp)
            mRoundNT(I) = GetTextBox()
            With mRoundNT(I)
                .Width = glSeasonW.ActualWidth / 7
                .SnapsToDevicePixels = True
                .HorizontalAlignment = Windows.HorizontalAlignment.Stretch
                .Height = ah
                .Tag = Format(I)
                ' Empty round names default to "Round n", written back into glSeasonCreation.
                If glSeasonCreation.RoundName(I) = "" Then glSeasonCreation.RoundName(I) = "Round " & Format(I)
                .Text = glSeasonCreation.RoundName(I)
                AddHandler .TextChanged, AddressOf Season_Round_Change
            End With
            tsp.Children.Add(mRoundNT(I))
        Next
    End Sub
    ''' <summary>
    ''' The box's Tag is its round number 1 to 5, so the text goes straight to that RoundName entry.
    ''' </summary>
    Public Sub Season_Round_Change(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        e.Handled = True
        glSeasonCreation.RoundName(Val(sender.Tag)) = sender.text
    End Sub

    ''' <summary>
    ''' Recomputes which slots are usable and whether Save is allowed; called after every change to
    ''' slots or seeding.
    ''' </summary>
    Public Sub CheckPlayoffSave()
        For I = 1 To 62
            mEnabled(I) = True
        Next
        ' For each filled slot, its mES string is cut into two-digit slot numbers and each of
        ' those slots is disabled; for example, "0102" disables slots 1 and 2.
        For I = 1 To 62
            If glSeasonCreation.TeamID(I) <> "" Then
                Dim z As Double = Len(mES(I)) / 2
                For J = 1 To z
                    mEnabled(Val(Mid(mES(I), 1 + (J - 1) * 2, 2))) = False
                Next
            End If
        Next
        ' Disabled slots get Tag "0", which TeamPlayoff_Click rejects, and any team, year or seed
        ' they held is dropped.
        For I = 1 To 62
            With mTeamB(I)
                If mEnabled(I) Then
                    .Tag = Format(I)
                    .Background = GetSkinBrushTBD()
                Else
                    .Tag = "0"
                    .Background = Brushes.DarkRed
                    glSeasonCreation.TeamID(I) = ""
                    glSeasonCreation.TeamYear(I) = ""
                    glSeasonCreation.Seeds(I) = 0
                    mTeamTB(I).Text = ""
                End If
            End With
        Next
        ' Save is allowed only when every enabled slot has a team and, with seeding on, every
        ' filled slot has a seed above 0; for example, one filled slot with seed 0 while seeding
        ' is on keeps Save disabled.
        Dim ae As Boolean = True
        For I = 1 To 62
            If mEnabled(I) And glSeasonCreation.TeamID(I) = "" Then ae = False
            If glSeasonCreation.TeamID(I) <> "" And glSeasonCreation.Seeds(I) = 0 And glSeasonCreation.Seeding Then ae = False
        Next
        If ae Then
            mSave.IsEnabled = True
            mSave.Background = New SolidColorBrush(glSkin.Back_D)
        Else
            mSave.IsEnabled = False
            mSave.Background = New SolidColorBrush(glSkin.Disable)
        End If
    End Sub
    ''' <summary>
    ''' The previous seed is unhighlighted before the clicked one is highlighted, so at most one
    ''' seed looks selected.
    ''' </summary>
    Private Sub PlayoffSeed_Click(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True
        If mThisSeed > 0 Then
            mSeed.Foreground = glGlobal.fBrush : mSeed.FontWeight = FontWeights.Normal
        End If
        ' Clicks on the border are redirected to its TextBlock, kept in the border's Tag; the
        ' TextBlock's own Tag is the seed number.
        If TypeOf sender Is Border Then sender = sender.Tag
        mThisSeed = Val(sender.Tag)
        mSeed = sender
        mSeed.Foreground = glGlobal.hbrush : mSeed.FontWeight = FontWeights.Bold
    End Sub
    ''' <summary>
    ''' A right-button press on a filled slot applies the selected seed, replacing any earlier one;
    ''' with no seed selected it sets 0, which removes the seed. Any other click clears a filled
    ''' slot or fills an empty one with the chosen team.
    ''' </summary>
    Private Sub TeamPlayoff_Click(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True
        Dim str As String = ""
        ' Tag "0" marks a slot disabled by CheckPlayoffSave; clicks also do nothing until a team
        ' is chosen in TeamCB.
        Dim tv As Integer = Val(sender.Tag)
        If tv = 0 Then Exit Sub
        If mCurrentTeamID = "" Then Exit Sub
        If e.RightButton <> System.Windows.Input.MouseButtonState.Released Then
            If glSeasonCreation.TeamYear(tv) <> "" Then
                glSeasonCreation.Seeds(tv) = mThisSeed
                If mThisSeed > 0 Then
                    mSeed.Foreground = glGlobal.fBrush : mSeed.FontWeight = FontWeights.Normal
                End If
                mThisSeed = 0
                ' The label text before "[" is kept, so the old seed suffix is replaced rather
                ' than appended; for example, "1990 Team [4]" given seed 2 becomes "1990 Team
                ' [2]".
                Dim tstr() As String = Split(mTeamTB(tv).Text, "[")
                If glSeasonCreation.Seeds(tv) > 0 Then
                    mTeamTB(tv).Text = Trim(tstr(0)) & " [" & Format(glSeasonCreation.Seeds(tv)) & "]"
                Else
                    mTeamTB(tv).Text = Trim(tstr(0))
                End If
                CheckPlayoffSave()
            End If
        Else
            ' A left click on a filled slot empties it; on an empty slot it places the current
            ' team.
            If glSeasonCreation.TeamYear(tv) <> "" Then
                mTeamTB(tv).Text = ""
                glSeasonCreation.TeamID(tv) = ""
                glSeasonCreation.TeamYear(tv) = ""
                glSeasonCreation.Seeds(tv) = 0
            Else
                ' For a .T10 path the label is the file name without its four-character extension,
                ' with underscores as spaces; for example, a path ending Big_Team.T10 gives "Big
                ' Team".
                If Val(mCurrentYear) < 0 Then
                    Dim str1() As String = Split(mCurrentTeamID, "\")
                    str = str1(UBound(str1))
                    str = Left(str, Len(str) - 4)
                    str = Replace(str, "_", " ")
                Else
                    str = glTeamDB(mCurrentTeamID).Year & " " & glTeamDB(mCurrentTeamID).Name
                End If
                ' A team with the same ID and source as one already in slots 1 to NoTeams is not
                ' placed again.
                Dim ae As Boolean = True
                For I = 1 To glSeasonCreation.NoTeams
                    If glSeasonCreation.TeamID(I) = mCurrentTeamID Then
                        If glSeasonCreation.TeamYear(I) = mCurrentYear Then
                            ae = False : Exit For
                        End If
                    End If
                Next
                If ae Then
                    glSeasonCreation.TeamID(tv) = mCurrentTeamID
                    glSeasonCreation.TeamYear(tv) = mCurrentYear
                    mTeamTB(tv).Text = str
                End If
            End If
            CheckPlayoffSave()
        End If
    End Sub
    ''' <summary>
    ''' Fills TeamCB with the .T10 files of the directory whose number is the negated mCurrentYear;
    ''' each item's Tag entry is the file's full path, after a leading iW entry for the hidden
    ''' placeholder.
    ''' </summary>
    Public Sub ShowCreatePlayoffTeamTeam(ByVal iW As Integer)
        Dim cb As ComboBox = TeamCB
        mBlock = True
        cb.Visibility = Windows.Visibility.Visible
        cb.Items.Clear() : cb.Tag = ""
        Dim str As String = glUserPath & "teams"
        If glUserOpt.College Then str &= "_C"
        str &= "\" & TeamDir(-mCurrentYear)
        Dim d As New IO.DirectoryInfo(str)
        Dim diar() As IO.FileInfo = d.GetFiles("*.T10")
        Dim cbi As New ComboBoxItem
        cbi.FontSize = GetFontSize(14)
        cbi.Margin = New Thickness(2, 2, 5, 2)
        cbi.Foreground = Brushes.Black
        cbi.Background = New SolidColorBrush(glSkin.Back_L)
        cbi.Content = "Select Team"
        cbi.Visibility = Visibility.Collapsed
        cb.Items.Add(cbi) : cb.Tag = Format(iW) & "#"
        For Each F As IO.FileInfo In diar
            cbi = New ComboBoxItem
            cbi.FontSize = GetFontSize(14)
            cbi.Margin = New Thickness(2, 2, 5, 2)
            cbi.Foreground = Brushes.Black
            cbi.Background = New SolidColorBrush(glSkin.Back_L)
            ' The display name drops the last four characters, the ".T10" extension, after
            ' underscores become spaces.
            Dim str1 As String = Replace(F.Name, "_", " ")
            str1 = Left(str1, Len(str1) - 4)
            cbi.Content = str1
            cb.FontSize = GetFontSize(14)
            cb.Tag &= F.FullName & "#"
            cb.Items.Add(cbi)
        Next
        ' Selecting the placeholder while mBlock is set leaves mCurrentTeamID empty.
        cb.SelectedIndex = 0
        cb = Nothing : mBlock = False
    End Sub

    ''' <summary>
    ''' Loads the season's team.s10 into glTeamDB, replacing what it held, then lists the teams in
    ''' glGlobal.TeamSort order from sorted position 1. Each Tag entry is a glTeamDB index, so later
    ''' lookups such as the slot label use this loaded table.
    ''' </summary>
    Public Sub ShowCreatePlayoffTeamYear(ByVal iW As Integer)
        mBlock = True
        Dim cb As ComboBox = TeamCB
        cb.Visibility = Windows.Visibility.Visible
        cb.Items.Clear() : cb.Tag = ""
        Dim str As String = glUserPath & fSeasonDir() & "\" & mCurrentYear
        Dim cbi As ComboBoxItem
        LSBinary(glTeamDB, str & "\team.s10", True) : SortTeamNames()
        cbi = New ComboBoxItem
        cbi.FontSize = GetFontSize(14)
        cbi.Margin = New Thickness(2, 2, 5, 2)
        cbi.Foreground = Brushes.Black
        cbi.Background = New SolidColorBrush(glSkin.Back_L)
        cbi.Content = "Select Team"
        ' Zero height hides the placeholder inside the drop-down while it can still be the
        ' selected item.
        cbi.Height = 0
        cb.Items.Add(cbi) : cb.Tag = Format(iW) & "#"
        For I = 1 To glTeamDB.Count - 1
            cbi = New ComboBoxItem
            cbi.FontSize = GetFontSize(14)
            cbi.Margin = New Thickness(2, 2, 5, 2)
            cbi.Foreground = Brushes.Black
            cbi.Background = New SolidColorBrush(glSkin.Back_L)
            cbi.Content = glTeamDB(glGlobal.TeamSort(I)).Year & " " & glTeamDB(glGlobal.TeamSort(I)).Name & " " & glTeamDB(glGlobal.TeamSort(I)).Nickname
            cb.FontSize = GetFontSize(14)
            cb.Tag &= Format(glGlobal.TeamSort(I)) & "#"
            cb.Items.Add(cbi)
        Next
        cb.SelectedIndex = 0
        cb = Nothing : mBlock = False
    End Sub

    ''' <summary>
    ''' Modal dialog for the championship venue and the bye option; Type 3 or 4 adds a seventh row
    ''' and a heading in row 0.
    ''' </summary>
    Public Sub ShowPlayoffStadium()
        Dim nl As Integer = 6
        If glSeasonCreation.Type = 3 Or glSeasonCreation.Type = 4 Then nl = 7
        msg = New w_message
        With msg : .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            Dim cb As ComboBox = GetNewComboBox()
            .Width = glSeasonW.ActualWidth / 3
            .Height = glSeasonW.ActualHeight / 30 * nl
            Dim gr As New Grid : .bdr_message.Child = gr
            For I = 1 To nl
                Dim gr1 As New RowDefinition
                gr1.Height = New GridLength(glSeasonW.ActualHeight / 30)
                gr.RowDefinitions.Add(gr1)
            Next
            Select Case glSeasonCreation.Type
                Case 3, 4
                    AddGridTB(gr, "Championship Game Venue", glGlobal.hbrush, 0, 0, "CB", 17)
            End Select
            AddGridTB(gr, "Select Stadium", glGlobal.hbrush, 1, 0, "CB", 17)
            cb = GetNewComboBox()
            With cb
                .Background = New SolidColorBrush(glSkin.Back_L)
                .Margin = New Thickness(2)
                .FontSize = GetFontSize(14)
                .Foreground = Brushes.Black
            End With
            gr.Children.Add(cb) : Grid.SetRow(cb, 2)
            Dim cbi As New ComboBoxItem
            cb.MinWidth = glSeasonW.ActualWidth / 10
            ' The list length comes from the college or pro stadium table, with index 0 left out;
            ' item 0 is "Home Team Stadium" with Tag 0.
            Dim fj As Integer = glStadiumsPDB.Count - 1
            If glUserOpt.College Then fj = glStadiumsCDB.Count - 1
            cbi = New ComboBoxItem
            cbi.FontSize = GetFontSize(14)
            cbi.Margin = New Thickness(2, 2, 5, 2)
            cbi.Foreground = Brushes.Black
            cbi.Background = New SolidColorBrush(glSkin.Back_L)
            cbi.Content = "Home Team Stadium"
            cbi.Tag = "0"
            cb.Items.Add(cbi)
            For I = 1 To fj
                cbi = New ComboBoxItem
                cbi.FontSize = GetFontSize(14)
                cbi.Margin = New Thickness(2, 2, 5, 2)
                cbi.Foreground = Brushes.Black
                cbi.Background = New SolidColorBrush(glSkin.Back_L)
                Dim fkl As Integer = 0
                If glUserOpt.College Then fkl = _
                    glStadiumSortC(I) Else fkl = glStadiumSortP(I)
                cbi.Content = GetStadiumName(fkl)
                cbi.Tag = fkl
                cb.Items.Add(cbi)
            Next
            cb.SelectedIndex = 0 : AddHandler cb.SelectionChanged, AddressOf EditPlayoffStadium

            Dim cbC As New CheckBox : cbC.Foreground = glGlobal.fBrush
            cbC.VerticalAlignment = Windows.VerticalAlignment.Bottom
            Grid.SetRow(cbC, 3) : Grid.SetColumn(cbC, 0) : Grid.SetColumnSpan(cbC, 8) : cbC.HorizontalAlignment = Windows.HorizontalAlignment.Center
            Dim tb1 As New TextBlock
            tb1.TextWrapping = TextWrapping.Wrap
            tb1.FontSize = GetFontSize(16)
            tb1.TextWrapping = TextWrapping.Wrap
            tb1.VerticalAlignment = VerticalAlignment.Center
            tb1.TextAlignment = TextAlignment.Left
            gr.Children.Add(cbC)
            tb1.Text = "Bye Week"
            ' Bye is reset to False with an unchecked box each time the dialog opens, so the
            ' toggling in EditBye_Click stays in step with the box.
            cbC.IsChecked = False : glSeasonCreation.Bye = False
            cbC.Content = tb1
            AddHandler cbC.Checked, AddressOf EditBye_Click : AddHandler cbC.Unchecked, AddressOf EditBye_Click

            Dim sp1 As New StackPanel()
            ' The Save button sits in the last row, 5 or 6 depending on the type.
            Grid.SetRow(sp1, nl - 1)
            Grid.SetColumnSpan(sp1, 2)
            sp1.Orientation = Orientation.Horizontal
            sp1.HorizontalAlignment = Windows.HorizontalAlignment.Center
            gr.Children.Add(sp1)

            sp1.Children.Add(AddButton("Save", "", 69, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, True, False, False, False, 1, ""))
        End With
        ' ShowDialog blocks until the dialog is closed, for example by PlayoffStadium_Click.
        msg.Owner = glSeasonW : msg.ShowDialog()
    End Sub

    Public Sub EditBye_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        glSeasonCreation.Bye = Not glSeasonCreation.Bye
    End Sub
    Public Sub PlayoffStadium_Click()
        msg.Close()
    End Sub
    ''' <summary>
    ''' Selected index 0 stays 0, the home team stadium; any other index becomes a stadium ID
    ''' through the college or pro sort table, so index 3 in pro mode gives glStadiumSortP(3).
    ''' </summary>
    Public Sub EditPlayoffStadium(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        glSeasonCreation.ChampStadium = sender.selectedindex
        If glSeasonCreation.ChampStadium > 0 Then
            If glUserOpt.College Then _
                glSeasonCreation.ChampStadium = glStadiumSortC(glSeasonCreation.ChampStadium) Else _
            glSeasonCreation.ChampStadium = _
                glStadiumSortP(glSeasonCreation.ChampStadium)
        End If
    End Sub
End Module
