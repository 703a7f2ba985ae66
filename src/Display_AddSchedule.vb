' Adds one game to the season schedule through a modal dialog. DisplayAddSchedule resets the
' module fields, works out a default date and builds the calendar, team and stadium combos, name
' box, option checkboxes and buttons inside msg. The event handlers then copy each user choice
' into those shared fields. Add_Schedule_Click moves the fields into mSched, appends it to
' glScheduleDB and refreshes the schedule. "Add + New" calls DisplayAddSchedule again with
' bRestart so the open dialog is rebuilt in place, which means the handlers rely on
' DisplayAddSchedule having run first.
Imports System.Windows
Imports System.Windows.Media

Module Display_AddSchedule
    Dim mStadium As Integer
    ''' <summary>
    ''' Team ids of the game being built: slot 0 is the visitor and slot 1 is the home team. Zero
    ''' means not chosen yet; AddScheduleTeam fills the slots and Add_Schedule_Click reads them.
    ''' </summary>
    Dim mT(1) As Integer
    Dim mNight, mNeutral, mNoStandings As Boolean
    ''' <summary>
    ''' Week to return to on Cancel, because a new-week run moves glSeasonOpt.CurrentWeek forward
    ''' before anything is saved.
    ''' </summary>
    Dim mOldWeek As Integer
    Dim mName As String
    ''' <summary>
    ''' True only until the first game of a new week is saved, so that only one c_Week is appended
    ''' for that week.
    ''' </summary>
    Dim mNewWeek As Boolean = False
    Dim mSwapHA As Boolean
    ''' <summary>
    ''' The dialog is kept at module level so Add_Schedule_Click can close it, or rebuild its
    ''' contents when bRestart is set.
    ''' </summary>
    Dim msg As New w_message
    ''' <summary>
    ''' Entry under construction. It is added to glScheduleDB by reference, so DisplayAddSchedule
    ''' always starts from a fresh instance.
    ''' </summary>
    Dim mSched As New c_ScheduleDB
    Dim mDate As New DateTime
    ''' <summary>
    ''' The "Add Game" and "Add + New" buttons, kept so AddScheduleTeam can show them only once two
    ''' different teams are picked.
    ''' </summary>
    Dim mButton, mButton1 As New Windows.Controls.Border
    ''' <summary>
    ''' Display the schedule
    ''' </summary>
    Public Sub DisplayAddSchedule(bNewWeek As Boolean, Optional bRestart As Boolean = False)
        ' A new object is needed, not a reset of fields, because the previous mSched may already
        ' sit in glScheduleDB after an "Add + New".
        mSched = New c_ScheduleDB                                               'new scheduledb
        mStadium = 0
        mName = ""
        mNewWeek = bNewWeek
        mNight = False
        mNeutral = False
        mNoStandings = False
        mSwapHA = False

        ' Saved before the new-week branch changes CurrentWeek, so Cancel can restore it.
        mOldWeek = glSeasonOpt.CurrentWeek
        If bNewWeek Then
            ' A new week starts from the date of the game listed last in glScheduleNos and is
            ' numbered glWeekDB.Count. For example, with 5 week entries the new week is 5, and
            ' saving appends a sixth c_Week.
            mSched.Day = glScheduleDB.Item(glScheduleNos(glScheduleNos.Count - 1)).Day
            mSched.Week = glWeekDB.Count
            mSched.Month = glScheduleDB.Item(glScheduleNos(glScheduleNos.Count - 1)).Month
            mSched.Year = glScheduleDB.Item(glScheduleNos(glScheduleNos.Count - 1)).Year
            glSeasonOpt.CurrentWeek = mSched.Week

            With mSched
                ' Same week step as AddDay7, done inline. For example, 28 April becomes 35, which
                ' is over 30, so it turns into 5 May.
                .Day += 7
                If .Day > 28 Then
                    Select Case .Month
                        Case 4, 6, 9, 11
                            If .Day > 30 Then
                                .Day -= 30
                                .Month += 1
                                If .Month > 12 Then .Month = 1 : .Year += 1
                            End If
                        Case 2
                            If .Day > 28 Then
                                .Day -= 28
                                .Month += 1
                                If .Month > 12 Then .Month = 1 : .Year += 1
                            End If
                        Case Else
                            If .Day > 31 Then
                                .Day -= 31
                                .Month += 1
                                If .Month > 12 Then .Month = 1 : .Year += 1
                            End If
                    End Select
                End If
            End With
        Else
            ' Week 1, or a schedule holding a single entry, uses the season start date unchanged.
            If glScheduleDB.Count = 1 Or glSeasonOpt.CurrentWeek = 1 Then
                mSched.Day = glSeasonOpt.Day
                mSched.Week = 1                                                 'week is 1
                mSched.Month = glSeasonOpt.Month
                mSched.Year = glSeasonOpt.Year
            Else
                mSched.Day = glSeasonOpt.Day
                mSched.Week = glSeasonOpt.CurrentWeek                         'week is existing week
                mSched.Month = glSeasonOpt.Month
                mSched.Year = glSeasonOpt.Year
                ' Any later week gets its default date by stepping the season start forward one
                ' week per earlier week. For week 3 that is two calls, so a start of 1 Sep gives
                ' 15 Sep.
                For i As Integer = 1 To glSeasonOpt.CurrentWeek - 1
                    AddDay7(mSched)
                Next
            End If
        End If

        ' On a restart the dialog is already showing, so it is reused and only its content grid is
        ' replaced. AllowsTransparency is set only on a new window, before it is shown.
        If Not bRestart Then msg = New w_message
        With msg
            Dim Grid As New Windows.Controls.Grid
            .bdr_message.Child = Grid
            If Not bRestart Then .AllowsTransparency = True
            SetMsgFormat(msg)
            .Background = New SolidColorBrush(Colors.Transparent)
            SetGrid(Grid, 8, 5, glSeasonW.ActualHeight / 30, "33321")
            .Width = glSeasonW.ActualWidth / 2
            ' The height is 8.5 times the row unit that SetGrid receives: eight rows plus half a
            ' row of room.
            .Height = glSeasonW.ActualHeight / 30 * 8.5
            AddGridTB(Grid, "Add New Schedule - Week " & Format(glSeasonOpt.CurrentWeek, ""), New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 3, "", "", 0, 0, 0)
            AddGridTB(Grid, "@", New SolidColorBrush(glSkin.Fore), 2, 2, "CB", 16, 1, 1, "", "", 0, 0, 0)

            'Date
            Dim gss As New Windows.Controls.Calendar
            gss.SelectionMode = Windows.Controls.CalendarSelectionMode.SingleDate
            ' The calendar starts on the computed default. mDate is seeded here because the
            ' SelectedDatesChanged handler is attached later and does not fire for this initial
            ' value.
            gss.SelectedDate = New Date(mSched.Year, mSched.Month, mSched.Day)
            gss.DisplayDate = New Date(mSched.Year, mSched.Month, mSched.Day)
            mDate = gss.DisplayDate
            gss.BorderThickness = New Thickness(0)
            gss.FontSize = GetFontSize(14, False)
            AddHandler gss.SelectedDatesChanged, AddressOf AddScheduleDate
            Windows.Controls.Grid.SetRow(gss, 1)
            Windows.Controls.Grid.SetColumn(gss, 0)
            Windows.Controls.Grid.SetRowSpan(gss, 6)
            Grid.Children.Add(gss)

            'teams
            Dim cmb As Windows.Controls.ComboBox = GetNewComboBox()
            Dim cmbi As New Windows.Controls.ComboBoxItem
            Dim y As Integer = 0
            ' Two passes build two combos: pass 0 is the visitor and pass 1 the home team. Each
            ' combo's Tag holds its slot index for AddScheduleTeam.
            For t As Integer = 0 To 1
                cmb = GetNewComboBox()
                cmb.Background = New SolidColorBrush(glSkin.Back_L)
                cmb.Margin = New Thickness(2)
                cmb.FontSize = GetFontSize(14, False)
                cmb.Foreground = Brushes.Black

                cmbi = New Windows.Controls.ComboBoxItem
                With cmbi
                    .FontSize = GetFontSize(14, False)
                End With
                cmbi = New Windows.Controls.ComboBoxItem
                With cmbi
                    .Margin = New Thickness(2, 2, 5, 2)
                    .Foreground = Brushes.Black
                    .Background = New SolidColorBrush(glSkin.Back_L)
                    .Content = "Visiting Team"
                    If t = 1 Then .Content = "Home Team"
                    ' The slot is cleared so a rebuilt dialog does not carry teams over from the
                    ' previous game.
                    mT(t) = 0
                End With
                .FontSize = GetFontSize(14, False)
                cmb.Items.Add(cmbi)

                cmb.MinWidth = glSeasonW.ActualWidth / 10

                ' Item i shows team glGlobal.TeamSort(i), and AddScheduleTeam relies on that index
                ' match. Item 0 is the placeholder. Teams for which fTeamInWeek is true are
                ' collapsed rather than removed, so the index match holds.
                For i As Integer = 1 To glTeamDB.Count - 1
                    cmbi.FontSize = GetFontSize(14, False)
                    cmbi = New Windows.Controls.ComboBoxItem
                    With cmbi
                        .Margin = New Thickness(2, 2, 5, 2)
                        .Foreground = Brushes.Black
                        .Background = New SolidColorBrush(glSkin.Back_L)
                        .Content = fGetYearName(glGlobal.TeamSort(i))
                        If fTeamInWeek(glGlobal.TeamSort(i)) Then .Visibility = Windows.Visibility.Collapsed
                        .Tag = Format(glGlobal.TeamSort(y), "")
                    End With
                    .FontSize = GetFontSize(14, False)
                    cmb.Tag = Format(t, "")
                    cmb.Items.Add(cmbi)
                Next
                ' y is 0, so the placeholder is selected. The handler is attached after this, so
                ' it does not fire.
                cmb.SelectedIndex = y
                Windows.Controls.Grid.SetRow(cmb, 1 + (t * 2))
                Windows.Controls.Grid.SetColumn(cmb, 2)
                Grid.Children.Add(cmb)
                AddHandler cmb.SelectionChanged, AddressOf AddScheduleTeam
            Next

            'Stadium
            Dim stp2 As New Windows.Controls.StackPanel
            Windows.Controls.Grid.SetRow(stp2, 4)
            Windows.Controls.Grid.SetColumn(stp2, 1)
            Windows.Controls.Grid.SetColumnSpan(stp2, 2)
            stp2.Orientation = Windows.Controls.Orientation.Horizontal
            stp2.HorizontalAlignment = Windows.HorizontalAlignment.Left
            AddStkTB(stp2, "Stadium: ", 0, "", "")
            Grid.Children.Add(stp2)
            cmb = GetNewComboBox()
            cmb.Background = New SolidColorBrush(glSkin.Back_L)
            cmb.Margin = New Thickness(2)
            cmb.FontSize = GetFontSize(14, False)
            cmb.Foreground = Brushes.Black

            cmbi = New Windows.Controls.ComboBoxItem
            With cmbi
                .FontSize = GetFontSize(14, False)
            End With
            cmbi = New Windows.Controls.ComboBoxItem
            With cmbi
                .Margin = New Thickness(2, 2, 5, 2)
                .Foreground = Brushes.Black
                .Background = New SolidColorBrush(glSkin.Back_L)
                .Content = "Home Team Stadium"
            End With
            .FontSize = GetFontSize(14, False)
            cmb.Items.Add(cmbi)

            cmb.MinWidth = glSeasonW.ActualWidth / 10

            ' The stadium list is the college or the pro list depending on glUserOpt.College, and
            ' item i maps to that list's sort array at i.
            Dim j As Integer = glStadiumsPDB.Count - 1
            If glUserOpt.College Then j = glStadiumsCDB.Count - 1
            For i As Integer = 1 To j
                cmbi.FontSize = GetFontSize(14, False)
                cmbi = New Windows.Controls.ComboBoxItem
                With cmbi
                    .Margin = New Thickness(2, 2, 5, 2)
                    .Foreground = Brushes.Black
                    .Background = New SolidColorBrush(glSkin.Back_L)
                    Dim t As Integer = 0
                    If glUserOpt.College Then t = glStadiumSortC(i) Else t = glStadiumSortP(i)
                    .Content = GetStadiumName(t)
                    .Tag = t
                End With
                .FontSize = GetFontSize(14, False)
                cmb.Items.Add(cmbi)
            Next

            ' Index 0 ("Home Team Stadium") leaves mStadium at 0, which Add_Schedule_Click turns
            ' into the home team's own stadium.
            cmb.SelectedIndex = y
            stp2.Children.Add(cmb)
            AddHandler cmb.SelectionChanged, AddressOf AddScheduleStadium

            'name
            Dim stk As New Windows.Controls.StackPanel
            stk.Orientation = Windows.Controls.Orientation.Horizontal
            stk.HorizontalAlignment = Windows.HorizontalAlignment.Left
            Windows.Controls.Grid.SetRow(stk, 5)
            Windows.Controls.Grid.SetColumn(stk, 1)
            Windows.Controls.Grid.SetColumnSpan(stk, 2)
            Grid.Children.Add(stk)
            AddStkTB(stk, "Name: ", 0, "", "")

            Dim tbt As New Windows.Controls.TextBox
            tbt.Background = New SolidColorBrush(glSkin.Back_VD)
            tbt.Foreground = New SolidColorBrush(glSkin.Fore)
            tbt.VerticalAlignment = Windows.VerticalAlignment.Bottom
            tbt.HorizontalAlignment = Windows.HorizontalAlignment.Left
            tbt.FontSize = GetFontSize(14, False)
            tbt.HorizontalContentAlignment = Windows.HorizontalAlignment.Left
            tbt.Margin = New Thickness(GetThickness(5))
            tbt.Width = glSeasonW.ActualWidth / 6
            mName = mSched.Name
            tbt.Text = mName
            stk.Children.Add(tbt)
            AddHandler tbt.TextChanged, AddressOf AddSchedule_Name_Change

            'Options
            For i As Integer = 1 To 3
                Dim chk As New Windows.Controls.CheckBox
                Windows.Controls.Grid.SetRow(chk, i)
                Windows.Controls.Grid.SetColumn(chk, 1)
                Grid.Children.Add(chk)
                chk.Foreground = glGlobal.fBrush
                chk.VerticalAlignment = Windows.VerticalAlignment.Bottom
                chk.Margin = New Thickness(fGetMargin(15), 0, 0, 0)

                Dim txt As New Windows.Controls.TextBlock
                txt.TextWrapping = TextWrapping.Wrap
                txt.FontSize = GetFontSize(16, False)
                txt.TextWrapping = TextWrapping.Wrap
                txt.VerticalAlignment = Windows.VerticalAlignment.Center
                txt.TextAlignment = Windows.TextAlignment.Left

                Select Case i
                    Case 1
                        txt.Text = "Night Game"
                        ' The flag and the box start from the same value. AddOpt_Click toggles
                        ' rather than reads IsChecked, so the two stay in step only if they begin
                        ' equal.
                        chk.IsChecked = mSched.Night
                        mNight = mSched.Night
                    Case 2
                        txt.Text = "Neutral Venue"
                        chk.IsChecked = mSched.Neutral
                        mNeutral = mSched.Neutral
                    Case 3
                        txt.Text = "Not counted in Standings"
                        chk.IsChecked = mSched.NoConf
                        mNoStandings = mSched.NoConf
                    Case 4
                        txt.Text = "Swap H/A Uniforms"
                        chk.IsChecked = mSched.SwapHA <> 0
                        mSwapHA = mSched.SwapHA <> 0
                End Select

                chk.Content = txt
                chk.Tag = Format(i, "")
                ' IsChecked was set before these handlers were attached, so the initial value does
                ' not toggle the flag.
                AddHandler chk.Checked, AddressOf AddOpt_Click
                AddHandler chk.Unchecked, AddressOf AddOpt_Click
            Next

            'Buttons
            Dim stp3 As New Windows.Controls.StackPanel
            Windows.Controls.Grid.SetRow(stp3, 7)
            Windows.Controls.Grid.SetColumnSpan(stp3, 3)
            stp3.Orientation = Windows.Controls.Orientation.Horizontal
            stp3.HorizontalAlignment = Windows.HorizontalAlignment.Center
            Grid.Children.Add(stp3)
            ' Button tags "1", "3" and "2" are the cases Add_Schedule_Click switches on.
            stp3.Children.Add(AddButton("Add Game", "1", 118, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))
            mButton = stp3.Children(stp3.Children.Count - 1)
            ' Hidden until AddScheduleTeam sees two different chosen teams.
            mButton.Visibility = Windows.Visibility.Hidden
            stp3.Children.Add(AddButton("Add + New", "3", 118, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))
            mButton1 = stp3.Children(stp3.Children.Count - 1)
            mButton1.Visibility = Windows.Visibility.Hidden
            stp3.Children.Add(AddButton("Cancel", "2", 118, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))
        End With

        ' Only the first call shows the dialog. ShowDialog blocks until msg is closed, then the
        ' screen is brightened again. A restart call returns at once into the dialog that is
        ' already open.
        If Not bRestart Then
            DimScreen()
            msg.Owner = glSeasonW
            msg.ShowDialog()
            BrightScreen()
        End If
    End Sub
    ''' <summary>
    ''' Moves a schedule date forward seven days with a month rollover. April, June, September and
    ''' November count 30 days, February counts 28, and all other months 31. For example, 27 Dec
    ''' gives 34, which is over 31, so it becomes 3 Jan of the next year.
    ''' </summary>
    Public Sub AddDay7(ByRef sSched As c_ScheduleDB)
        With sSched
            .Day += 7
            ' The rollover check is skipped when the day is 28 or below, since no month is shorter
            ' than that.
            If .Day > 28 Then
                Select Case .Month
                    Case 4, 6, 9, 11
                        If .Day > 30 Then
                            .Day -= 30
                            .Month += 1
                            If .Month > 12 Then .Month = 1 : .Year += 1
                        End If
                    Case 2
                        If .Day > 28 Then
                            .Day -= 28
                            .Month += 1
                            If .Month > 12 Then .Month = 1 : .Year += 1
                        End If
                    Case Else
                        If .Day > 31 Then
                            .Day -= 31
                            .Month += 1
                            If .Month > 12 Then .Month = 1 : .Year += 1
                        End If
                End Select
            End If
        End With
    End Sub

#Region "Add Schedule Events"
    Private Sub AddSchedule_Name_Change(sender As Object, e As Windows.Controls.TextChangedEventArgs)
        ' The name is captured on each keystroke and is read only when a game is added.
        mName = sender.text
    End Sub
    Public Sub AddOpt_Click(sender As Object, e As Windows.RoutedEventArgs)
        ' Each Checked or Unchecked event flips the matching flag, which keeps it equal to the
        ' box's state.
        Select Case CType(sender, Windows.FrameworkElement).Tag
            Case "1"
                mNight = Not mNight
            Case "2"
                mNeutral = Not mNeutral
            Case "3"
                mNoStandings = Not mNoStandings
            Case "4"
                mSwapHA = Not mSwapHA
        End Select
    End Sub
    Public Sub AddScheduleDate(sender As Object, e As Windows.Controls.SelectionChangedEventArgs)
        ' A cleared selection keeps the last chosen date instead of failing on the empty value.
        If Not CType(sender, Windows.Controls.Calendar).SelectedDate.HasValue Then Exit Sub
        mDate = CType(sender, Windows.Controls.Calendar).SelectedDate.Value
    End Sub
    Public Sub AddScheduleTeam(sender As Object, e As Windows.Controls.SelectionChangedEventArgs)
        ' Picking the placeholder (index 0) exits early and leaves the slot's previous team
        ' unchanged.
        If sender.selectedindex < 1 Then Exit Sub
        ' One team cannot be both visitor and home. The tag (0 visiting, 1 home) picks the other
        ' combo's slot. This slot's value in mT always follows its combo, and a clash hides both
        ' add buttons.
        mT(Val(CType(sender, Windows.FrameworkElement).Tag)) = glGlobal.TeamSort(sender.selectedindex)
        If mT(1 - Val(CType(sender, Windows.FrameworkElement).Tag)) = glGlobal.TeamSort(sender.selectedindex) Then
            mButton.Visibility = Windows.Visibility.Hidden
            mButton1.Visibility = Windows.Visibility.Hidden
            Exit Sub
        End If
        ' Both slots must hold a team. A clash was already ruled out above, so visible buttons
        ' mean a valid pair.
        If mT(0) > 0 And mT(1) > 0 Then
            mButton.Visibility = Windows.Visibility.Visible
            mButton1.Visibility = Windows.Visibility.Visible
        Else
            mButton.Visibility = Windows.Visibility.Hidden
            mButton1.Visibility = Windows.Visibility.Hidden
        End If
    End Sub
    Public Sub AddScheduleStadium(sender As Object, e As Windows.Controls.SelectionChangedEventArgs)
        ' SelectionChanged is a routed event, so it is marked handled to keep it from bubbling to
        ' parent elements.
        e.Handled = True
        If sender.selectedindex < 0 Then Exit Sub
        ' Index 0 stays 0 and means the home team's stadium. Other indexes map through the sort
        ' array, so index 3 in pro mode stores glStadiumSortP(3).
        mStadium = sender.selectedindex
        If mStadium > 0 Then
            If glUserOpt.College Then mStadium = glStadiumSortC(mStadium) Else mStadium = glStadiumSortP(mStadium)
        End If
    End Sub
    Public Sub Add_Schedule_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim s As Object = CType(sender, Windows.FrameworkElement).Tag
        Select Case s
            Case "1", "3"       'add game or add and create another one
                ' "Add Game" closes the dialog first. "Add + New" keeps it open so the form can be
                ' rebuilt below.
                If s = "1" Then
                    msg.Close()
                    msg = Nothing
                End If
                With mSched
                    .t(0) = mT(0)
                    .t(1) = mT(1)
                    .Day = mDate.Day
                    .Month = mDate.Month
                    .Year = mDate.Year
                    .Stadium = mStadium
                    ' The home team is slot 1, so a 0 stadium resolves through glTeamDB(.t(1)).
                    If mStadium = 0 Then .Stadium = glTeamDB(.t(1)).Stadium            'set stadium to home team's stadium
                    .Night = mNight
                    .Neutral = mNeutral
                    .NoConf = mNoStandings
                    .SwapHA = mSwapHA
                    .Name = mName
                    ' A week entry is appended for a new week, or when glWeekDB holds a single
                    ' entry.
                    If mNewWeek Or glWeekDB.Count = 1 Then glWeekDB.Add(New c_Week)
                    ' Cleared so that repeated adds in the same session cannot append another
                    ' week.
                    mNewWeek = False

                    mSched.Weather.Cloud = -99
                    glScheduleDB.Add(mSched)
                    ' The forecast is set on index Count - 1, which is the entry just added.
                    SetWeatherForecast(glScheduleDB.Count - 1)
                    ' The current week follows the saved game, so a following "Add + New" defaults
                    ' into this week.
                    glSeasonOpt.CurrentWeek = .Week                                 'new current week
                    SetScheduleNumbers()
                    ShowSchedule(True, False)

                    ' The dialog is rebuilt for another game in the current week. mOldWeek is
                    ' re-captured there, so a later Cancel returns to this week rather than the
                    ' one before the session.
                    If s = "3" Then DisplayAddSchedule(False, True)
                End With

            Case "2"        'cancel
                ' This undoes the CurrentWeek change that a new-week run made before any game was
                ' saved.
                glSeasonOpt.CurrentWeek = mOldWeek
                msg.Close()
                msg = Nothing
        End Select
    End Sub
#End Region

End Module
