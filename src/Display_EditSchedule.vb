' Builds and runs a modal popup for editing one scheduled game, picked by its index into
' glScheduleDB, then applies or discards the edits. DisplayEditSchedule copies the game's values
' into module-level fields and builds the controls. It attaches handlers that rewrite those fields
' as the user changes a control. The stored game is untouched until Edit_Schedule_Confirm copies
' the fields back, while Edit_Schedule_Delete removes the game and Edit_Schedule_Cancel only
' closes the popup. The fields and msg hold state for one editor at a time, so each display
' overwrites whatever the previous one left.
Imports Bass.Net
Imports System.Windows.Controls.Primitives

Module Display_EditSchedule
''' <summary>
''' The game's two team ids, t(0) and t(1), while editing; a team combo's Tag picks which slot
''' EditScheduleTeam writes.
''' </summary>
Dim mT(1) As Integer
''' <summary>
''' Date picked in the calendar; Confirm copies back only its Day, Month and Year.
''' </summary>
Dim mDate As Date = #12:00:00 AM#
''' <summary>
''' A stadium id, not a combo index: EditScheduleStadium maps the selected index through the pro or
''' college sort array.
''' </summary>
Dim mStadium As Integer
Dim mNight As Boolean
Dim mNeutral As Boolean
Dim mNoStandings As Boolean
Dim mName As String
''' <summary>
''' Night flag as loaded, kept so Confirm can spot a day/night change and regenerate the weather.
''' </summary>
Dim mOldNight As Boolean
Dim mSwapHA As Boolean
''' <summary>
''' The popup window; replaced on each display and set to Nothing by whichever of Confirm, Delete or
''' Cancel closes it.
''' </summary>
Dim msg As New w_message
''' <summary>
''' Weather being edited; one instance is reused across displays, and each display refills its
''' fields from fGetGameWeather.
''' </summary>
Dim mTempW As New c_Weather
''' <summary>
''' Rebuilt at the end of each display as a new object, so later edits to mTempW never reach it.
''' </summary>
Dim mOldW As New c_Weather

''' <summary>
''' Builds the editor for game iG, loads each editable value into the module fields and shows the
''' popup modally. iG must be a valid index into glScheduleDB. Archived games get most controls
''' disabled and no DELETE button, but the name box is left editable.
''' </summary>
Public Sub DisplayEditSchedule(ByVal iG As Integer)
    msg = New w_message
    With msg
        Dim grdPopup As New Grid
        .bdr_message.Child = grdPopup
        .AllowsTransparency = True
        .Background = New SolidColorBrush(Colors.Transparent)
        .bdr_message.CornerRadius = New CornerRadius(GetThickness(30), GetThickness(30), GetThickness(10), GetThickness(10))
        .bdr_message.Background = GetSkinBrushTB()
        SetGrid(grdPopup, 8, 5, glSeasonW.ActualHeight / 30, "33321")
        .Width = glSeasonW.ActualWidth / 1.5
        ' Height is 8.5 rows, each row one thirtieth of the season window's height, for the 8 grid
        ' rows.
        .Height = (glSeasonW.ActualHeight / 30) * 8.5

        AddGridTB(grdPopup, "Edit Schedule", New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 6, "", "", 0, 0, 0)

        AddGridTB(grdPopup, "@", New SolidColorBrush(glSkin.Fore), 2, 2, "CB", 16, 1, 1, "", "", 0, 0, 0)

        Dim d As New Calendar
        If glScheduleDB(iG).Archived Then d.IsEnabled = False
        d.SelectionMode = CalendarSelectionMode.SingleDate
        d.SelectedDate = New DateTime(glScheduleDB(iG).Year, glScheduleDB(iG).Month, glScheduleDB(iG).Day)
        d.DisplayDate = New DateTime(glScheduleDB(iG).Year, glScheduleDB(iG).Month, glScheduleDB(iG).Day)
        mDate = d.DisplayDate
        d.BorderThickness = New Thickness(0)
        d.FontSize = GetFontSize(14, False)
        ' mDate already holds the stored date, so Confirm writes the date back unchanged if the
        ' user never picks a new day.
        AddHandler d.SelectedDatesChanged, AddressOf EditScheduleDate
        Grid.SetRow(d, 1)
        Grid.SetColumn(d, 0)
        Grid.SetRowSpan(d, 6)
        grdPopup.Children.Add(d)

        Dim cbxTeam As ComboBox = GetNewComboBox()
        If glScheduleDB(iG).Archived Then cbxTeam.IsEnabled = False
        Dim cbxiTeam As New ComboBoxItem
        Dim selIndex As Integer = 0

        mT(0) = glScheduleDB(iG).t(0)
        mT(1) = glScheduleDB(iG).t(1)

        ' Playoff games get no team combos, so mT keeps the stored teams and Confirm writes them
        ' back as they were.
        If Not glSeasonOpt.Playoff Then
            For i As Integer = 0 To 1
                cbxTeam = GetNewComboBox()
                If glScheduleDB(iG).Archived Then cbxTeam.IsEnabled = False
                cbxTeam.Background = New SolidColorBrush(glSkin.Back_L)
                cbxTeam.Margin = New Thickness(2)
                cbxTeam.FontSize = GetFontSize(14, False)
                cbxTeam.Foreground = Brushes.Black
                cbxiTeam = New ComboBoxItem()
                cbxTeam.MinWidth = glSeasonW.ActualWidth / 10
                ' Items start at TeamSort(1), so item index = sort position minus one; if t(i)
                ' equals TeamSort(4), the combo opens on index 3. EditScheduleTeam reverses this
                ' with selectedindex + 1.
                For ii As Integer = 1 To glTeamDB.Count - 1
                    cbxiTeam.FontSize = GetFontSize(14, False)
                    cbxiTeam = New ComboBoxItem()
                    cbxiTeam.Margin = New Thickness(2, 2, 5, 2)
                    cbxiTeam.Foreground = Brushes.Black
                    cbxiTeam.Background = New SolidColorBrush(glSkin.Back_L)
                    cbxiTeam.Content = fGetYearName(glGlobal.TeamSort(ii))
                    If glScheduleDB(iG).t(i) = glGlobal.TeamSort(ii) Then
                        selIndex = ii - 1
                    End If
                    mT(i) = glScheduleDB(iG).t(i)
                    cbxiTeam.Tag = Format(glGlobal.TeamSort(selIndex), "")
                    .FontSize = GetFontSize(14, False)
                    cbxTeam.Tag = Format(i, "")
                    cbxTeam.Items.Add(cbxiTeam)
                Next
                ' SelectedIndex is set before the handler is attached, so opening the editor never
                ' calls EditScheduleTeam.
                cbxTeam.SelectedIndex = selIndex
                Grid.SetRow(cbxTeam, 1 + i * 2)
                Grid.SetColumn(cbxTeam, 2)
                grdPopup.Children.Add(cbxTeam)
                AddHandler cbxTeam.SelectionChanged, AddressOf EditScheduleTeam
            Next
        End If
        ' STADIUM
        Dim StkPanel As New StackPanel()
        Grid.SetRow(StkPanel, 5)
        Grid.SetColumn(StkPanel, 1)
        Grid.SetColumnSpan(StkPanel, 2)
        StkPanel.Orientation = Orientation.Horizontal
        StkPanel.HorizontalAlignment = Windows.HorizontalAlignment.Left
        AddStkTB(StkPanel, "Stadium: ", 0, "", "")
        grdPopup.Children.Add(StkPanel)

        cbxTeam = GetNewComboBox()
        If glScheduleDB(iG).Archived Then cbxTeam.IsEnabled = False
        cbxTeam.Background = New SolidColorBrush(glSkin.Back_L)
        cbxTeam.Margin = New Thickness(2)
        cbxTeam.FontSize = GetFontSize(14, False)
        cbxTeam.Foreground = Brushes.Black
        cbxiTeam = New ComboBoxItem()
        cbxTeam.Width = glSeasonW.ActualWidth / 4
        ' Pro and college use separate stadium lists and sort arrays; EditScheduleStadium and
        ' Confirm's dome lookup make the same glUserOpt.College choice, and all three must agree.
        Dim MaxStadiumNum As Integer = glStadiumsPDB.Count - 1
        If glUserOpt.College Then MaxStadiumNum = glStadiumsCDB.Count - 1
        For iSt As Integer = 1 To MaxStadiumNum
            cbxiTeam = New ComboBoxItem()
            cbxiTeam.FontSize = GetFontSize(14, False)
            cbxiTeam.Margin = New Thickness(2, 2, 5, 2)
            cbxiTeam.Foreground = Brushes.Black
            cbxiTeam.Background = New SolidColorBrush(glSkin.Back_L)
            Dim iBG As Integer = 0
            If glUserOpt.College Then
                iBG = glStadiumSortC(iSt)
            Else
                iBG = glStadiumSortP(iSt)
            End If
            cbxiTeam.Content = GetStadiumName(iBG)
            ' Item iSt-1 shows stadium sort(iSt), so a stadium found at sort position 5 opens the
            ' combo on index 4.
            If glScheduleDB(iG).Stadium = iBG Then
                selIndex = iSt - 1
            End If
            mStadium = glScheduleDB(iG).Stadium
            cbxiTeam.Tag = iBG
            .FontSize = GetFontSize(14, False)

            cbxTeam.Items.Add(cbxiTeam)
        Next
        ' The handler is attached after this, so mStadium stays the stored id until the user picks
        ' another stadium.
        cbxTeam.SelectedIndex = selIndex
        StkPanel.Children.Add(cbxTeam)
        AddHandler cbxTeam.SelectionChanged, AddressOf EditScheduleStadium


        ' NAME

        StkPanel = New StackPanel()
        StkPanel.Orientation = Orientation.Horizontal
        StkPanel.HorizontalAlignment = Windows.HorizontalAlignment.Left
        Grid.SetRow(StkPanel, 4)
        Grid.SetColumn(StkPanel, 1)
        Grid.SetColumnSpan(StkPanel, 2)
        grdPopup.Children.Add(StkPanel)

        AddStkTB(StkPanel, "Name: ", 0, "", "")

        Dim txt As New TextBox()
        txt.Background = New SolidColorBrush(glSkin.Back_VD)
        txt.Foreground = New SolidColorBrush(glSkin.Fore)
        txt.VerticalAlignment = VerticalAlignment.Bottom
        txt.HorizontalAlignment = HorizontalAlignment.Left
        txt.FontSize = GetFontSize(14, False)
        txt.HorizontalContentAlignment = HorizontalAlignment.Left
        txt.Margin = New Thickness(GetThickness(5))
        txt.Width = glSeasonW.ActualWidth / 7
        mName = glScheduleDB(iG).Name
        txt.Text = mName
        StkPanel.Children.Add(txt)
        ' Text is filled before the handler is attached, so mName changes only when the user
        ' types.
        AddHandler txt.TextChanged, AddressOf Schedule_Name_Change

        ' MaxStadiumNum is reused as the option count: Night and Neutral for every game, plus the
        ' standings box for college.
        MaxStadiumNum = 2
        If glUserOpt.College Then MaxStadiumNum = 3
        For iOpt As Integer = 1 To MaxStadiumNum
            Dim chkNight = New CheckBox
            If glScheduleDB(iG).Archived Then chkNight.IsEnabled = False
            Grid.SetRow(chkNight, iOpt)
            Grid.SetColumn(chkNight, 1)
            grdPopup.Children.Add(chkNight)
            chkNight.Foreground = glGlobal.fBrush
            chkNight.VerticalAlignment = VerticalAlignment.Bottom
            chkNight.Margin = New Thickness(fGetMargin(15), 0, 0, 0)
            Dim tbk = New TextBlock()
            tbk.TextWrapping = TextWrapping.Wrap
            tbk.FontSize = GetFontSize(16, False)
            tbk.TextWrapping = TextWrapping.Wrap
            tbk.VerticalAlignment = VerticalAlignment.Center
            tbk.TextAlignment = TextAlignment.Left
            Select Case iOpt
                Case 1
                    tbk.Text = "Night Game"
                    chkNight.IsChecked = glScheduleDB(iG).Night
                    mNight = glScheduleDB(iG).Night
                    mOldNight = mNight
                Case 2
                    tbk.Text = "Neutral Venue"
                    chkNight.IsChecked = glScheduleDB(iG).Neutral
                    mNeutral = glScheduleDB(iG).Neutral
                Case 3
                    If glUserOpt.College Then
                        tbk.Text = "Not counted in Standings"
                        chkNight.IsChecked = glScheduleDB(iG).NoConf
                        mNoStandings = glScheduleDB(iG).NoConf
                    Else
                        tbk.Text = "Swap H/A Uniforms"
                        chkNight.IsChecked = CBool(glScheduleDB(iG).SwapHA)
                        mSwapHA = CBool(glScheduleDB(iG).SwapHA)
                    End If
            End Select
            chkNight.Content = tbk
            chkNight.Tag = Format(iOpt, "")
            ' EditOpt_Click flips the flag named by the Tag instead of reading IsChecked, so each
            ' flag must start equal to its box. IsChecked is set above, before these handlers
            ' exist, so loading does not flip anything.
            AddHandler chkNight.Checked, AddressOf EditOpt_Click
            AddHandler chkNight.Unchecked, AddressOf EditOpt_Click
        Next

        StkPanel = New StackPanel()
        Grid.SetRow(StkPanel, 7)
        Grid.SetColumnSpan(StkPanel, 7)
        StkPanel.Orientation = Orientation.Horizontal
        StkPanel.HorizontalAlignment = Windows.HorizontalAlignment.Center
        grdPopup.Children.Add(StkPanel)

        ' The game index goes in as the button's tag text; Edit_Schedule_Confirm and
        ' Edit_Schedule_Delete both read the game index from their sender's Tag with Val.
        StkPanel.Children.Add(AddButton("Confirm", Format(iG, ""), 18, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))

        ' Archived games cannot be deleted from here.
        If Not glScheduleDB(iG).Archived Then
            StkPanel.Children.Add(AddButton("DELETE", Format(iG, ""), -999, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, True, False, False, 1, ""))
        End If

        StkPanel.Children.Add(AddButton("Cancel", "", 19, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))

        ' ----- Weather -------------------------
        AddGridTB(grdPopup, "Temperature", glGlobal.fBrush, 1, 3, "LB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(grdPopup, "Wind Speed", glGlobal.fBrush, 2, 3, "LB", 16, 1, 1, "", "", 0, 0, 0)

        ' Temperature Txt
        txt = New TextBox()
        If glScheduleDB(iG).Archived Then txt.IsEnabled = False
        txt.Background = New SolidColorBrush(glSkin.Back_VD)
        txt.Foreground = New SolidColorBrush(glSkin.Fore)
        txt.VerticalAlignment = VerticalAlignment.Bottom
        txt.HorizontalAlignment = HorizontalAlignment.Left
        txt.FontSize = GetFontSize(16, False)
        txt.HorizontalContentAlignment = HorizontalAlignment.Left
        txt.Margin = New Thickness(GetThickness(1))
        txt.Width = glSeasonW.ActualWidth / 30
        txt.Text = Format(fGetGameWeather(iG).Temp, "")
        ' Loaded straight into mTempW, because the TextChanged handler is attached only after Text
        ' is set.
        mTempW.Temp = fGetGameWeather(iG).Temp
        Grid.SetRow(txt, 1)
        Grid.SetColumn(txt, 4)
        grdPopup.Children.Add(txt)
        AddHandler txt.TextChanged, AddressOf Weather_Temp_Change


        ' Wind Speed 
        txt = New TextBox()
        If glScheduleDB(iG).Archived Then txt.IsEnabled = False
        txt.Background = New SolidColorBrush(glSkin.Back_VD)
        txt.Foreground = New SolidColorBrush(glSkin.Fore)
        txt.VerticalAlignment = VerticalAlignment.Bottom
        txt.HorizontalAlignment = HorizontalAlignment.Left
        txt.FontSize = GetFontSize(16, False)
        txt.HorizontalContentAlignment = HorizontalAlignment.Left
        txt.Margin = New Thickness(GetThickness(1))
        txt.Width = glSeasonW.ActualWidth / 30
        txt.Text = Format(fGetGameWeather(iG).WindS, "")
        mTempW.WindS = fGetGameWeather(iG).WindS
        Grid.SetRow(txt, 2)
        Grid.SetColumn(txt, 4)
        grdPopup.Children.Add(txt)
        AddHandler txt.TextChanged, AddressOf Weather_Wind_Change

        ' Rain
        cbxTeam = GetNewComboBox()
        If glScheduleDB(iG).Archived Then cbxTeam.IsEnabled = False
        cbxTeam.Background = New SolidColorBrush(glSkin.Back_L)
        cbxTeam.Margin = New Thickness(2)
        cbxTeam.FontSize = GetFontSize(14, False)
        cbxTeam.Foreground = Brushes.Black
        cbxiTeam = New ComboBoxItem()
        cbxTeam.MinWidth = glSeasonW.ActualWidth / 10
        ' Thirteen conditions, indexes 0 to 12: seven rain levels from Dry, then six snow levels.
        Dim ar() As String = Split("Dry*Drizzle*Light Rain*Steady Rain*Rain*Heavy Rain*Downpour*Snow Flakes*Light Snow*Steady Snow*Snow*Heavy Snow*Whiteout", "*")
        For iW As Integer = 0 To UBound(ar)
            cbxiTeam.FontSize = GetFontSize(14, False)
            cbxiTeam = New ComboBoxItem()
            cbxiTeam.Margin = New Thickness(2, 2, 5, 2)
            cbxiTeam.Foreground = Brushes.Black
            cbxiTeam.Background = New SolidColorBrush(glSkin.Back_L)
            cbxiTeam.Content = ar(iW)
            cbxTeam.Items.Add(cbxiTeam)
        Next
        Grid.SetRow(cbxTeam, 3)
        Grid.SetColumn(cbxTeam, 3)
        grdPopup.Children.Add(cbxTeam)
        cbxTeam.HorizontalAlignment = HorizontalAlignment.Center
        AddHandler cbxTeam.SelectionChanged, AddressOf Weather_Rain_Click

        ' Both values are loaded first. The SelectedIndex change below then rewrites them through
        ' Weather_Rain_Click, which is already attached.
        mTempW.sNoW = fGetGameWeather(iG).sNoW
        mTempW.Rain = fGetGameWeather(iG).Rain
        ' This is the inverse of Weather_Rain_Click. sNoW 2 gives index 7, Rain 3 gives index 2,
        ' and Rain 0 or 1 gives Dry, as does sNoW 1. The handler is attached above, so setting
        ' SelectedIndex here rewrites mTempW.Rain and sNoW, and Dry comes back as Rain 1, sNoW 0.
        If fGetGameWeather(iG).sNoW > 1 Then
            cbxTeam.SelectedIndex = 5 + fGetGameWeather(iG).sNoW
        Else
            If fGetGameWeather(iG).Rain = 0 Then
                cbxTeam.SelectedIndex = 0
            Else
                cbxTeam.SelectedIndex = fGetGameWeather(iG).Rain - 1
            End If
        End If

        ' Cloud
        cbxTeam = GetNewComboBox()
        If glScheduleDB(iG).Archived Then cbxTeam.IsEnabled = False
        cbxTeam.Background = New SolidColorBrush(glSkin.Back_L)
        cbxTeam.Margin = New Thickness(2)
        cbxTeam.FontSize = GetFontSize(14, False)
        cbxTeam.Foreground = Brushes.Black
        cbxiTeam = New ComboBoxItem()
        cbxTeam.HorizontalAlignment = HorizontalAlignment.Center
        cbxTeam.MinWidth = glSeasonW.ActualWidth / 10

        ar = Split("Clear*Partly Cloudy*Cloudy", "*")
        For iW As Integer = 0 To UBound(ar)
            cbxiTeam.FontSize = GetFontSize(14, False)
            cbxiTeam = New ComboBoxItem()
            cbxiTeam.Margin = New Thickness(2, 2, 5, 2)
            cbxiTeam.Foreground = Brushes.Black
            cbxiTeam.Background = New SolidColorBrush(glSkin.Back_L)
            cbxiTeam.Content = ar(iW)
            cbxTeam.Items.Add(cbxiTeam)
        Next
        Grid.SetRow(cbxTeam, 4)
        Grid.SetColumn(cbxTeam, 3)
        grdPopup.Children.Add(cbxTeam)
        AddHandler cbxTeam.SelectionChanged, AddressOf Weather_Cloud_Click
        ' The handler is attached first, so this selection writes the stored cloud value through
        ' Weather_Cloud_Click, and the next line repeats it.
        cbxTeam.SelectedIndex = fGetGameWeather(iG).Cloud
        mTempW.Cloud = fGetGameWeather(iG).Cloud

        ' WindD
        cbxTeam = GetNewComboBox()
        If glScheduleDB(iG).Archived Then cbxTeam.IsEnabled = False
        cbxTeam.Background = New SolidColorBrush(glSkin.Back_L)
        cbxTeam.Margin = New Thickness(2)
        cbxTeam.FontSize = GetFontSize(14, False)
        cbxTeam.Foreground = Brushes.Black
        cbxiTeam = New ComboBoxItem()
        cbxTeam.HorizontalAlignment = HorizontalAlignment.Center
        cbxTeam.MinWidth = glSeasonW.ActualWidth / 10

        ar = Split("Endzone to Endzone*Corner to Corner*Sideline to Sideline", "*")
        For iW As Integer = 0 To UBound(ar)
            cbxiTeam.FontSize = GetFontSize(14, False)
            cbxiTeam = New ComboBoxItem()
            cbxiTeam.Margin = New Thickness(2, 2, 5, 2)
            cbxiTeam.Foreground = Brushes.Black
            cbxiTeam.Background = New SolidColorBrush(glSkin.Back_L)
            cbxiTeam.Content = ar(iW)
            cbxTeam.Items.Add(cbxiTeam)
        Next
        Grid.SetRow(cbxTeam, 5)
        Grid.SetColumn(cbxTeam, 3)
        grdPopup.Children.Add(cbxTeam)
        ' Stored directions of 1 to 8 fold onto three choices. The selection below then fires
        ' Weather_WindD_Click and replaces this with index + 2; a stored 7 selects index 1 and
        ' becomes 3. A value outside 1 to 8 selects nothing and stays as loaded.
        mTempW.WindD = fGetGameWeather(iG).WindD
        AddHandler cbxTeam.SelectionChanged, AddressOf Weather_WindD_Click
        Select Case fGetGameWeather(iG).WindD
            Case 1, 3, 5, 7
                cbxTeam.SelectedIndex = 1
            Case 4, 8
                cbxTeam.SelectedIndex = 2
            Case 2, 6
                cbxTeam.SelectedIndex = 0
        End Select
        ' The weather as the editor shows it; Confirm compares against this to find user edits.
        mOldW = New c_Weather With {.Cloud = mTempW.Cloud, .Rain = mTempW.Rain, .sNoW = mTempW.sNoW, .Temp = mTempW.Temp, .WindD = mTempW.WindD, .WindS = mTempW.WindS}


    End With
    ' Every closing path below calls BrightScreen after closing msg, pairing with this DimScreen.
    DimScreen()
    msg.Owner = glSeasonW
    ' Blocks until Confirm, Delete or Cancel closes msg; the edits live only in the module fields
    ' until then.
    msg.ShowDialog()

End Sub

''' <summary>
''' The item index is the cloud value itself: 0 Clear, 1 Partly Cloudy, 2 Cloudy. Marking the event
''' handled stops SelectionChanged routing on to parent elements.
''' </summary>
Private Sub Weather_Cloud_Click(sender As Object, e As SelectionChangedEventArgs)
    e.Handled = True
    Dim stra As Integer
    stra = CType(sender, ComboBox).SelectedIndex
    mTempW.Cloud = stra

End Sub

Private Sub Weather_WindD_Click(sender As Object, e As SelectionChangedEventArgs)
    e.Handled = True
    Dim stra As Integer
    stra = CType(sender, ComboBox).SelectedIndex
    ' Three choices map to directions 2, 3 and 4: index 0 gives 2, Corner to Corner (1) gives 3,
    ' Sideline to Sideline (2) gives 4.
    mTempW.WindD = stra + 2
End Sub
Private Sub Weather_Rain_Click(sender As Object, e As SelectionChangedEventArgs)
    e.Handled = True
    Dim stra As Integer
    stra = CType(sender, ComboBox).SelectedIndex
    ' Index 0 gives Rain 1, indexes 1 to 6 give Rain 2 to 7, and indexes 7 to 12 give Rain 0 with
    ' sNoW 2 to 7; Light Snow (8) gives sNoW 3.
    Select Case stra
        Case 0
            mTempW.sNoW = 0
            mTempW.Rain = 1
        Case 1 To 6
            mTempW.sNoW = 0
            mTempW.Rain = stra + 1
        Case Else
            mTempW.Rain = 0
            mTempW.sNoW = stra - 5
    End Select
End Sub
Private Sub Weather_Temp_Change(sender As Object, e As TextChangedEventArgs)
    e.Handled = True
    ' Val reads only a leading number, so "45 F" gives 45, and empty or non-numeric text gives 0;
    ' CInt then rounds "45.6" to 46.
    mTempW.Temp = CInt(Val(sender.text))
End Sub
Private Sub Weather_Wind_Change(sender As Object, e As TextChangedEventArgs)
    e.Handled = True
    ' Parsed the same way as temperature: non-numeric text becomes 0.
    mTempW.WindS = CInt(Val(sender.text))
End Sub
Private Sub Schedule_Name_Change(sender As Object, e As TextChangedEventArgs)
    ' Runs on every keystroke; Confirm writes the last text as the game's Name.
    mName = CStr(sender.text)
End Sub
Public Sub EditOpt_Click(sender As Object, e As RoutedEventArgs)
    ' Tags "1" to "3" come from the option loop in DisplayEditSchedule; each event flips one flag.
    Select Case CType(sender, FrameworkElement).Tag
        Case "1" : mNight = Not mNight
        Case "2" : mNeutral = Not mNeutral
        Case "3"
            If glUserOpt.College Then
                mNoStandings = Not mNoStandings
            Else
                mSwapHA = Not mSwapHA
            End If
    End Select
End Sub
Public Sub EditScheduleDate(sender As Object, e As SelectionChangedEventArgs)
    ' Clearing the selection leaves mDate at the last picked date.
    If CType(sender, Calendar).SelectedDate.HasValue Then mDate = CType(sender, Calendar).SelectedDate.Value
End Sub
Public Sub EditScheduleTeam(sender As Object, e As SelectionChangedEventArgs)
    ' The combo's Tag ("0" or "1") picks the team slot, and selectedindex + 1 is the TeamSort
    ' position, so index 3 stores TeamSort(4).
    mT(CInt(Val(CType(sender, FrameworkElement).Tag))) = glGlobal.TeamSort(CInt(sender.selectedindex + 1))
End Sub
Public Sub EditScheduleStadium(sender As Object, e As SelectionChangedEventArgs)
    ' Index 2 becomes sort position 3, then the sort array turns that position into the stadium
    ' id.
    mStadium = CInt(sender.selectedindex + 1)
    If glUserOpt.College Then
        mStadium = glStadiumSortC(mStadium)
    Else
        mStadium = glStadiumSortP(mStadium)
    End If
End Sub
Public Sub Edit_Schedule_Delete(sender As Object, e As RoutedEventArgs)
    ' RooMessage must set glGlobal.MessageReturn before it returns; on Cancel the editor stays
    ' open and nothing is removed.
    RooMessage("Warning", "You are about to permanently delete this game", "", w_message.c_Button.cOK_Cancel, True)
    If glGlobal.MessageReturn = w_message_Result.Cancel Then Exit Sub

    Dim iG As Integer = CInt(Val(CType(sender, FrameworkElement).Tag))
    ' Both lists lose the same index to stay aligned; every later game shifts down by one index.
    glScheduleDB.RemoveAt(iG)
    glScheduleNos.RemoveAt(iG)
    ' The list has changed, so schedule numbers and the display are refreshed before the popup
    ' closes.
    SetScheduleNumbers()
    ShowSchedule(False, False)
    msg.Close()
    msg = Nothing
    BrightScreen()


End Sub

Public Sub Edit_Schedule_Confirm(sender As Object, e As RoutedEventArgs)
    ' The game index arrives as the button's tag text and is parsed with Val.
    Dim tempint = CType(sender, FrameworkElement).Tag

    Dim bWX As Boolean = False      ' If weather has changed
    Dim bStadium As Boolean = False

    With glScheduleDB(CInt(Val(tempint)))
        .t(0) = mT(0)
        .t(1) = mT(1)
        .Day = mDate.Day
        .Month = mDate.Month
        .Year = mDate.Year
        ' The stadium change must be noted before .Stadium is overwritten on the next line.
        If Not mStadium = .Stadium Then bStadium = True
        .Stadium = mStadium
        .Night = mNight
        .Neutral = mNeutral
        .NoConf = mNoStandings
        .SwapHA = mSwapHA
        .Name = mName
        If glUserOpt.College Then
            ' Dome comes from the newly chosen stadium, so moving a game into or out of a dome
            ' changes it.
            .Weather.Dome = CBool(glStadiumsCDB(.Stadium).Dome)
        Else
            .Weather.Dome = CBool(glStadiumsPDB(.Stadium).Dome)
        End If
        ' Any field differing from the snapshot taken when the editor opened counts as a user
        ' weather edit.
        If Not mOldW.Cloud = mTempW.Cloud Then bWX = True
        If Not mOldW.Rain = mTempW.Rain Then bWX = True
        If Not mOldW.sNoW = mTempW.sNoW Then bWX = True
        If Not mOldW.Temp = mTempW.Temp Then bWX = True
        If Not mOldW.WindD = mTempW.WindD Then bWX = True
        If Not mOldW.WindS = mTempW.WindS Then bWX = True

        .Weather.Cloud = mTempW.Cloud
        .Weather.Rain = mTempW.Rain
        .Weather.sNoW = mTempW.sNoW
        .Weather.Temp = mTempW.Temp
        .Weather.WindD = mTempW.WindD
        .Weather.WindS = mTempW.WindS

        ' Reads as ((Not bWX) And bStadium) Or (mOldNight <> .Night). A stadium change with no
        ' weather edits regenerates the weather; a stadium change plus an edited temperature keeps
        ' the edits. A day/night change regenerates the weather even when the user edited it.
        If Not bWX And bStadium Or Not mOldNight = .Night Then  ' Just switching stadiums or day/nite  - need to regen weather
            .Weather.Cloud = -99
            SetWeatherForecast(CInt(Val(tempint)))
        End If
        ' Runs after either path, so a dome game always ends with wind speed 0 and temperature 62,
        ' whatever was entered or forecast.
        If .Weather.Dome Then
            .Weather.WindS = 0
            .Weather.Temp = 62
        End If
        SetScheduleNumbers()
        ShowSchedule(False, False)
    End With
    msg.Close()
    msg = Nothing
    BrightScreen()

End Sub

Public Sub Edit_Schedule_Cancel(sender As Object, e As RoutedEventArgs)
    ' Discards the edits: the game is untouched, and the module fields keep their values until the
    ' next display reloads them.
    msg.Close()
    msg = Nothing
    BrightScreen()
End Sub
End Module
