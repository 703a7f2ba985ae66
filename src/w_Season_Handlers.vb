' Builds the main season window and routes its events to the shared game state. When the window
' initializes, it runs the initial load, sets the title and background, publishes itself in
' glSeasonW and builds the schedule grid. Closing works as a back button: while an overlay, draft
' or sub-menu is open, the close is cancelled and the app returns to the main screen. The app only
' shuts down, after saving options and tearing down any network session, once it is at the top
' level. The grid click handlers climb the visual tree from the clicked element to its cell and
' row, then map the row through a sort array to a player, team or coach before showing details.
' The combo box and column header handlers write the choice into glGlobal or the report sort and
' redraw.
Imports Ionic.Zip
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class w_Season
    Inherits Window

    ''' <summary>
    ''' Named elements such as g_Schedule and dp_main exist only after InitializeComponent has run.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' mFirstNew is set True during initialization and cleared here, so it is True only until the
    ''' window is first activated.
    ''' </summary>
    Private Sub w_Season_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If mFirstNew Then
            mFirstNew = False
        End If
    End Sub

    ''' <summary>
    ''' InitialLoad is called before glRegister, glPath and glUserOpt are read below. Keep later
    ''' steps after it.
    ''' </summary>
    Private Sub w_Season_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Initialized

        mFirstNew = True

        Call InitialLoad()

        Me.ResizeMode = System.Windows.ResizeMode.CanResize

        ' Registered is checked before Demo, so a copy flagged as both shows "(Registered)". Only
        ' when neither flag is set does the title say "(Evaluation)".
        If glRegister.Registered = True Then
            Me.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Registered)"
        ElseIf glRegister.Demo = True Then
            Me.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Demo)"
        Else
            Me.Title = "Second and Ten " & My.Application.Info.Version.ToString & " (Evaluation)"
        End If

        Call LoadBackground(glPath & "pictures\Title Screen.png", dp_main)

        ' Closing reads the overlay panels through glSeasonW, so it depends on this assignment.
        glSeasonW = Me

        Call InitiateScheduleScreen()
        g_Schedule.Background = Brushes.Transparent

        ' Comparing with Nothing tests for the type's default value, so a window width that was
        ' never saved starts the window maximized.
        If glUserOpt.w_Width = Nothing Then
            Me.WindowState = Windows.WindowState.Maximized
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the schedule grid from scratch with 4 columns, 41 rows and one rounded border per
    ''' game slot. Each border holds an empty inner Grid and is registered by name in the window's
    ''' name scope, so it can be found later with FindName.
    ''' </summary>
    Public Sub InitiateScheduleScreen()
        With g_Schedule
            Dim col As Integer
            .ColumnDefinitions.Clear()
            .RowDefinitions.Clear()
            .Children.Clear()
            For col = 0 To 3
                Dim cd As New ColumnDefinition
                .ColumnDefinitions.Add(cd)
            Next col
            Dim row As Integer
            For row = 0 To 40
                Dim Rd As New RowDefinition
                .RowDefinitions.Add(Rd)
            Next row

            Dim i As Integer
            ' The loop runs 100 times, for i = 1 to (3*32)+4, and fills rows 0 to 24 four at a
            ' time. The row is (i-1)/4 rounded down, and the Select maps i Mod 4 so that the
            ' column is (i-1) Mod 4. For example, i = 7 gives row Int(6/4) = 1 and column 2.
            For i = 1 To (3 * 32) + 4
                Dim b As New Border
                Grid.SetRow(b, Int((i - 1) / 4))
                Select Case i Mod 4
                    Case 0
                        Grid.SetColumn(b, 3)
                    Case 1
                        Grid.SetColumn(b, 0)
                    Case 2
                        Grid.SetColumn(b, 1)
                    Case 3
                        Grid.SetColumn(b, 2)
                End Select
                b.CornerRadius = New CornerRadius(4)
                b.Margin = New Thickness(2)
                b.Background = GetSkinBrushTB()
                ' Opacity is set on the background brush, so only the fill is translucent and the
                ' border's content is drawn fully opaque.
                b.Background.Opacity = 0.75
                b.BorderBrush = New SolidColorBrush(glSkin.Back_VD)
                b.BorderThickness = New Thickness(2)
                Dim g As New Grid
                b.Child = g
                ' Right(...,2) keeps the last two digits: i = 7 gives "007", which becomes
                ' "bdr_game_07", while i = 100 gives "00100", which becomes "bdr_game_00".
                b.Name = "bdr_game_" & Right("00" & Format(i), 2)
                Me.RegisterName(b.Name, b)
                .Children.Add(b)
            Next i

        End With

    End Sub

    Private Sub GridDate_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim strTag As Object
        strTag = CType(sender, FrameworkElement).Tag

    End Sub


    ''' <summary>
    ''' Every size change forces the window back to the maximized state.
    ''' </summary>
    Private Sub w_Season_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

        Me.WindowState = Windows.WindowState.Maximized


    End Sub
    ''' <summary>
    ''' Each early exit sets e.Cancel, so the window stays open and only the inner screen changes.
    ''' The checks run in order. Fully blocked states come first, then the menus that navigate back
    ''' to the main screen. Only a close that passes all of them reaches the shutdown steps.
    ''' </summary>
    Private Sub w_Season_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing


        If fBlocked() = True Then
            e.Cancel = True
            Exit Sub
        End If

        If glGlobal.MainToOpt = True Then e.Cancel = True : Exit Sub

        ' An open help, film or box score overlay makes the close request do nothing. These panels
        ' are read through glSeasonW.
        If glSeasonW.dp_Help.Visibility = Windows.Visibility.Visible Then
            e.Cancel = True
            Exit Sub
        End If

        If glSeasonW.dp_film.Visibility = Windows.Visibility.Visible Then
            e.Cancel = True
            Exit Sub
        End If

        If glSeasonW.dp_boxscore.Visibility = Windows.Visibility.Visible Then
            e.Cancel = True
            Exit Sub
        End If
        ' The close is also refused while LastScreen is 11, TeamFromGame or Drafting is set, or
        ' Menu is 2.
        If glGlobal.LastScreen = 11 Then
            e.Cancel = True
            Exit Sub
        End If

        If glGlobal.TeamFromGame Then
            e.Cancel = True
            Exit Sub
        End If

        If glGlobal.Drafting Then
            e.Cancel = True
            Exit Sub
        End If

        If glGlobal.Menu = 2 Then
            e.Cancel = True
            Exit Sub
        End If


        ' Menu 3 returns to the main screen without saving anything.
        If glGlobal.Menu = 3 Then
            SetUpMainScreen()
            e.Cancel = True
            Exit Sub
        End If

        ' From any Enc menu, the app goes back to the main screen and EncMenu is reset to 0. Enc
        ' options are saved only when ToOptions is set, and the flag is then cleared so a later
        ' close does not save them again.
        If glGlobal.EncMenu > 0 Then
            SetUpMainScreen()
            glGlobal.EncMenu = 0
            If glGlobal.ToOptions = True Then
                SaveEncOptions()
                glGlobal.ToOptions = False
            End If
            e.Cancel = True
            Exit Sub
        End If


        ' On Menu 1, an imbalanced roster on the roster screen (TeamMenu 4, RosterMenu 2) keeps
        ' the user there. Otherwise pending options are finished, the menu state is reset and the
        ' season is saved under a wait cursor before the main screen is shown.
        If glGlobal.Menu = 1 Then
            If glGlobal.TeamMenu = 4 And glGlobal.RosterMenu = 2 Then
                If fCheckRosterImbalance() Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If

            If glGlobal.ToOptions = True Then
                FinishOptions()
                glGlobal.ToOptions = False
            End If

            glGlobal.Menu = 0
            glGlobal.TeamMenu = 0

            Mouse.OverrideCursor = Cursors.Wait
            LoadSaveSeason(False, False)
            SetUpMainScreen()
            e.Cancel = True
            Mouse.OverrideCursor = Nothing
            Exit Sub
        End If

        ' Stops here if Cancel was already set when the event arrived, so a close refused
        ' elsewhere saves nothing.
        If e.Cancel Then Exit Sub

        ' User and global options are saved before sound and slideshow stop and before the
        ' application shuts down.
        SaveUserOptions()
        SaveGlobalOptions()

        StopSATIntroSound()
        StopSlideShow()

        ' A client disposes _TheClient as well as _ServerOrClient, while a server disposes only
        ' _ServerOrClient. The internet timer is stopped and glInternet is replaced with a new
        ' c_Internet object.
        If glInternet.Connected Then ' stops internet server or client
            If glInternet.AmIClient Then
                _TheClient.Dispose()
            End If
            _ServerOrClient.Dispose()
            DisposeAll(_ServerOrClient)
            gltmr_Internet.Stop()
            glInternet = New c_Internet()
        End If


        UnLoadBass()
        ' Application.Current.Shutdown ends the whole application, not just this window.
        Application.Current.Shutdown()

    End Sub







    Private Sub mainscreenmenu_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

    End Sub

    Private Sub bdrteamsummary_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)


    End Sub

    Private Sub bdrPlayerStats_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

    End Sub

    Private Sub bdrweb_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

    End Sub

    ''' <summary>
    ''' The options screen number comes from the Tag of e.Source, read with Val, so a Tag that is
    ''' not numeric gives 0. Handled stops the click from bubbling to parent elements.
    ''' </summary>
    Private Sub bdroptions_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True
        Dim varType As Integer
        varType = Val(CType(e.Source, FrameworkElement).Tag)
        ShowOptionsScreen(varType, False)

    End Sub

    Private Sub bdroptionsexit_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
    End Sub

    Public Sub dg_Draft_HeaderClicked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim column As System.Windows.Controls.Primitives.DataGridColumnHeader = sender
    End Sub

    ''' <summary>
    ''' sender is typed Object, so SelectedIndex is resolved by late binding at run time. The Tag
    ''' packs team numbers into 3-character fields. With a Tag of "001014022" and index 1, Mid(str,
    ''' 4, 3) gives "014", so Team becomes 14.
    ''' </summary>
    Private Sub cmbTTeam_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If sender.SelectedIndex = -1 Then Exit Sub
        Dim str As String
        str = CType(sender, FrameworkElement).Tag
        glGlobal.Team = Val(Mid(str, 1 + 3 * sender.selectedindex, 3))
        DisplayTeam(glGlobal.TeamMenu)
    End Sub

    ''' <summary>
    ''' glEncFranchiseSort is read 1-based, so the first list entry, index 0, maps to element 1.
    ''' </summary>
    Private Sub cmbTEncTeam_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If sender.SelectedIndex = -1 Then Exit Sub
        Dim str As String
        str = CType(sender, FrameworkElement).Tag
        glGlobal.Team = glEncFranchiseSort(sender.selectedindex + 1)
        DisplayEncTeam(glGlobal.TeamMenu)
    End Sub

    ''' <summary>
    ''' Coach list entries map 1-based into glEncCoachSort in the same way.
    ''' </summary>
    Private Sub cmbTEncCoachScreen_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If sender.SelectedIndex = -1 Then Exit Sub
        Dim str As String
        str = CType(sender, FrameworkElement).Tag
        glGlobal.Coach = glEncCoachSort(sender.selectedindex + 1)
        DisplayEncCoachScreen(glGlobal.CoachMenu)
    End Sub

    ''' <summary>
    ''' The header's DisplayIndex follows the on-screen column order and is translated through
    ''' ColSort of the current report into a sort key. The report is then rebuilt and redrawn.
    ''' </summary>
    Public Sub dg_Stats_HeaderClicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim column As System.Windows.Controls.Primitives.DataGridColumnHeader = sender
        glReport.Sort = glRep(glReport.ID).ColSort(column.DisplayIndex)
        GetReport()
        ShowMainReport()
    End Sub

    Public Sub dg_EncStandings_HeaderClicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim column As System.Windows.Controls.Primitives.DataGridColumnHeader = sender
        glReport.Sort = glRep(glReport.ID).ColSort(column.DisplayIndex)
        Mouse.OverrideCursor = Cursors.Wait
        DisplayEncStandings()
        Mouse.OverrideCursor = Nothing
    End Sub

    ''' <summary>
    ''' The sort key is taken from glRepCoach for the current coach report but is stored in
    ''' glReport.Sort before DisplayEncCoaches runs.
    ''' </summary>
    Public Sub dg_EncCoaches_HeaderClicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim column As System.Windows.Controls.Primitives.DataGridColumnHeader = sender
        glReport.Sort = glRepCoach(glReportCoach.ID).ColSort(column.DisplayIndex)
        Mouse.OverrideCursor = Cursors.Wait
        DisplayEncCoaches()
        Mouse.OverrideCursor = Nothing
    End Sub

    ''' <summary>
    ''' The key is looked up in glRep with glReport.ID and written to glEncReport.Sort, then the Enc
    ''' report is rebuilt and shown.
    ''' </summary>
    Public Sub dg_EncStats_HeaderClicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim column As System.Windows.Controls.Primitives.DataGridColumnHeader = sender
        glEncReport.Sort = glRep(glReport.ID).ColSort(column.DisplayIndex)
        GetEncReport()
        ShowMainEncReport()
    End Sub

    ''' <summary>
    ''' Right clicks are ignored. The climb from the clicked element stops at the first
    ''' DataGridCell, or at the top of the tree if none is found.
    ''' </summary>
    Private Sub EncStatsGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim parent As System.Windows.DependencyObject
        If e.RightButton = MouseButtonState.Pressed Then Exit Sub
        parent = e.OriginalSource
        While (parent IsNot Nothing) AndAlso Not (TypeOf parent Is DataGridCell)
            parent = VisualTreeHelper.GetParent(parent)
        End While
        If parent Is Nothing Or Not TypeOf parent Is DataGridCell Then Exit Sub
        ' Marked handled only once a cell is hit, so header clicks and the scroll bar still work.
        e.Handled = True

        Dim cell As DataGridCell = New DataGridCell()
        cell = parent
        ' A second climb starts from the cell and continues up to the DataGridRow that holds it.
        While (parent IsNot Nothing) AndAlso Not (TypeOf parent Is DataGridRow)
            parent = VisualTreeHelper.GetParent(parent)
        End While
        If parent Is Nothing Then Exit Sub

        Dim column As Integer
        column = cell.Column.DisplayIndex

        Dim row As DataGridRow
        row = TryCast(parent, DataGridRow)

        Dim Rowindex As Integer
        ' The row index is the row's position in the grid's items and is used directly as an index
        ' into glEncRepSort, so the two must list rows in the same order.
        Rowindex = dg_EncStats.ItemContainerGenerator.IndexFromContainer(row)

        If glEncRepSort.Count = 0 Then Exit Sub ' occured on encstatsgrid at the begginning of a new session

        glGlobal.Player = glEncRepSort(Rowindex)

        ' The detail view opens on the same summary as the stats list. If GetPlayerSummaryLine
        ' returns 0 for it, the view falls back to EncSumID.Player.
        glGlobal.EncPlayerShowing = glGlobal.EncStatsShowing

        Dim iGG As Integer
        iGG = GetPlayerSummaryLine(True)
        If iGG = 0 Then glGlobal.EncPlayerShowing = EncSumID.Player

        DisplayEncPlayer(1, True)
        HideShow(31)

    End Sub

    ''' <summary>
    ''' Uses the same cell-then-row climb as the Enc stats grid. Here the 0-based row index picks
    ''' pUID from glRepSort before the player is shown.
    ''' </summary>
    Private Sub StatsGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        Dim parent As System.Windows.DependencyObject
        If e.RightButton = MouseButtonState.Pressed Then Exit Sub
        parent = e.OriginalSource
        While (parent IsNot Nothing) AndAlso Not (TypeOf parent Is DataGridCell)
            parent = VisualTreeHelper.GetParent(parent)
        End While
        If parent Is Nothing Or Not TypeOf parent Is DataGridCell Then Exit Sub
        ' Marked handled only once a cell is hit, so header clicks and the scroll bar still work.
        e.Handled = True

        Dim cell As DataGridCell = New DataGridCell()
        cell = parent
        While (parent IsNot Nothing) AndAlso Not (TypeOf parent Is DataGridRow)
            parent = VisualTreeHelper.GetParent(parent)
        End While
        If parent Is Nothing Then Exit Sub

        Dim column As Integer
        column = cell.Column.DisplayIndex

        Dim row As DataGridRow
        row = TryCast(parent, DataGridRow)

        Dim Rowindex As Integer
        Rowindex = dg_Stats.ItemContainerGenerator.IndexFromContainer(row)

        If glRepSort.Count = 0 Then Exit Sub ' occured on encstatsgrid at the begginning of a new session

        glGlobal.pUID = glRepSort(Rowindex)
        DisplayPlayer(1)
        HideShow(20)

    End Sub


    ''' <summary>
    ''' mResized is set True at the end, so this setup runs only on the first render.
    ''' </summary>
    Private Sub w_Season_ContentRendered(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ContentRendered

        If mResized = False Then

            dp_menu.Background = New SolidColorBrush(glSkin.Back_D)
            dp_menu.Background.Opacity = 0.5

            SetUpMainScreen()

            ' A stored Update of 0 is set to 27 and shows help 3. After that the second test is
            ' false, so only one help page opens. Any other value except 27, such as 15, shows
            ' help 4. A stored 27 shows nothing.
            If glUserOpt.Update = 0 Then
                glUserOpt.Update = 27
                SaveUserOptions()
                ShowHelp(0, eHelpType.Help, 3)
            End If
            If glUserOpt.Update <> 27 Then
                glUserOpt.Update = 27
                SaveUserOptions()
                ShowHelp(0, eHelpType.Help, 4)
            End If

        End If
        mResized = True
    End Sub

    ''' <summary>
    ''' Restores the window size and place saved in the user options, or records them when none
    ''' were saved yet (see ChangeSize).
    ''' </summary>
    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ChangeSize(Me, False)
    End Sub

    ''' <summary>
    ''' Commentary, scores and AI panels grow at the bottom. When new lines arrive while the newest
    ''' line was in view, the viewer follows them down; a viewer scrolled back by the user stays put.
    ''' </summary>
    Private Sub sv_comm_ScrollChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.ScrollChangedEventArgs)
        ' Shrinking or unchanged content is skipped. With a growth of 50 to an extent of 1000, a
        ' viewport of 300 and an offset of 650, the check is 950 >= 949, so the view scrolls. With
        ' an offset of 600 it is 900 < 949, so the view stays put. The -1 allows for rounding.
        If e.ExtentHeightChange <= 0 Then Exit Sub
        If e.VerticalOffset + e.ViewportHeight >= e.ExtentHeight - e.ExtentHeightChange - 1 Then
            CType(sender, ScrollViewer).ScrollToBottom()
        End If
    End Sub

    ''' <summary>
    ''' All keyboard handling is passed to ActualKeyDown.
    ''' </summary>
    Private Sub Window_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        Call ActualKeyDown(sender, e)
    End Sub



    ''' <summary>
    ''' The clicked row is selected, and its 0-based index is shifted into the 1-based glEncSortNo.
    ''' Row 0 maps to glEncSortNo(1). The clicked column is passed along with it.
    ''' </summary>
    Private Sub EncStandGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        Dim parent As System.Windows.DependencyObject
        If e.RightButton = MouseButtonState.Pressed Then Exit Sub
        parent = e.OriginalSource
        While (parent IsNot Nothing) AndAlso Not (TypeOf parent Is DataGridCell)
            parent = VisualTreeHelper.GetParent(parent)
        End While
        If parent Is Nothing Or Not TypeOf parent Is DataGridCell Then Exit Sub
        ' Marked handled only once a cell is hit, so header clicks and the scroll bar still work.
        e.Handled = True

        Dim cell As DataGridCell = New DataGridCell()
        cell = parent
        While (parent IsNot Nothing) AndAlso Not (TypeOf parent Is DataGridRow)
            parent = VisualTreeHelper.GetParent(parent)
        End While
        If parent Is Nothing Then Exit Sub

        Dim column As Integer
        column = cell.Column.DisplayIndex

        Dim row As DataGridRow
        row = TryCast(parent, DataGridRow)

        Dim Rowindex As Integer
        Rowindex = dg_Encstand.ItemContainerGenerator.IndexFromContainer(row)
        row.IsSelected = True
        EncStandings_Click(glEncSortNo(Rowindex + 1), column)

    End Sub


    ''' <summary>
    ''' Works the same way as the standings grid, using glEncCoachSortNo and EncCoaches_Click.
    ''' </summary>
    Private Sub EncCoachesGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        Dim parent As System.Windows.DependencyObject
        If e.RightButton = MouseButtonState.Pressed Then Exit Sub
        parent = e.OriginalSource
        While (parent IsNot Nothing) AndAlso Not (TypeOf parent Is DataGridCell)
            parent = VisualTreeHelper.GetParent(parent)
        End While
        If parent Is Nothing Or Not TypeOf parent Is DataGridCell Then Exit Sub
        ' Marked handled only once a cell is hit, so header clicks and the scroll bar still work.
        e.Handled = True

        Dim cell As DataGridCell = New DataGridCell()
        cell = parent
        While (parent IsNot Nothing) AndAlso Not (TypeOf parent Is DataGridRow)
            parent = VisualTreeHelper.GetParent(parent)
        End While
        If parent Is Nothing Then Exit Sub

        Dim column As Integer
        column = cell.Column.DisplayIndex

        Dim row As DataGridRow
        row = TryCast(parent, DataGridRow)

        Dim Rowindex As Integer
        Rowindex = dg_EncCoaches.ItemContainerGenerator.IndexFromContainer(row)
        row.IsSelected = True
        EncCoaches_Click(glEncCoachSortNo(Rowindex + 1), column)

    End Sub


    Private Sub DraftGrid_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

        ' While the team on the clock, glDraft.Order(glDraft.Pick), is run by the AI, clicks are
        ' ignored before any hit test, so the event stays unhandled.
        If glDraft.Teams(glDraft.Order(glDraft.Pick)).AI = True Then Exit Sub

        Dim parent As System.Windows.DependencyObject
        If e.RightButton = MouseButtonState.Pressed Then Exit Sub
        parent = e.OriginalSource
        While (parent IsNot Nothing) AndAlso Not (TypeOf parent Is DataGridCell)
            parent = VisualTreeHelper.GetParent(parent)
        End While
        If parent Is Nothing Or Not TypeOf parent Is DataGridCell Then Exit Sub
        ' Marked handled only once a cell is hit, so header clicks and the scroll bar still work.
        e.Handled = True

        Dim cell As DataGridCell = New DataGridCell()
        cell = parent
        While (parent IsNot Nothing) AndAlso Not (TypeOf parent Is DataGridRow)
            parent = VisualTreeHelper.GetParent(parent)
        End While
        If parent Is Nothing Then Exit Sub

        Dim column As Integer
        column = cell.Column.DisplayIndex

        Dim row As DataGridRow
        row = TryCast(parent, DataGridRow)

        Dim Rowindex As Integer
        Rowindex = dg_Draft.ItemContainerGenerator.IndexFromContainer(row)
        row.IsSelected = True
        ' LastPicked stores the 1-based sorted entry, while LinePick keeps the 0-based grid row.
        ' UpdatePick then acts on both.
        glDraft.LastPicked = glSortNo(Rowindex + 1)
        glDraft.LinePick = Rowindex

        UpdatePick(False)

    End Sub

    Private Sub w_Season_DragEnter(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs) Handles Me.DragEnter
    End Sub

    ''' <summary>
    ''' The first entry stores 0 instead of a franchise. The other indexes map into
    ''' glEncFranchiseSort with no +1 offset, because the first entry takes position 0, so index 3
    ''' reads glEncFranchiseSort(3).
    ''' </summary>
    Private Sub cmbEncHighFor_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If sender.SelectedIndex = -1 Then Exit Sub
        If sender.selectedindex = 0 Then
            glGlobal.EncHighFor = 0
        Else
            glGlobal.EncHighFor = glEncFranchiseSort(sender.selectedindex)
        End If
        ShowEncHighlight(glGlobal.EncHighShowingID)
    End Sub

    ''' <summary>
    ''' The opponent filter follows the same mapping as the team filter, with index 0 stored as 0.
    ''' </summary>
    Private Sub cmbEncHighAgainst_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If sender.SelectedIndex = -1 Then Exit Sub
        If sender.selectedindex = 0 Then
            glGlobal.EncHighAgainst = 0
        Else
            glGlobal.EncHighAgainst = glEncFranchiseSort(sender.selectedindex)
        End If
        ShowEncHighlight(glGlobal.EncHighShowingID)
    End Sub

    ''' <summary>
    ''' The raw index is stored as EncHighShowing. All three highlight handlers redraw through
    ''' ShowEncHighlight with EncHighShowingID.
    ''' </summary>
    Private Sub cmbEncHighFilter_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If sender.SelectedIndex = -1 Then Exit Sub
        glGlobal.EncHighShowing = sender.SelectedIndex
        ShowEncHighlight(glGlobal.EncHighShowingID)
    End Sub


End Class
