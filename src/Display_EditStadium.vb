' Builds and runs a modal dialog that creates or edits one stadium in either the college or the
' pro stadium list, chosen by glUserOpt.College. ShowEditStadium copies the chosen entry into the
' module-level working object mStadium, builds a grid of text boxes, checkboxes and a weather
' combobox, and then blocks in ShowDialog. The change handlers write each edit only into mStadium,
' so the stored list is untouched until Stadium_Go_Click validates, adds or overwrites the entry,
' then sorts and saves the list. Stadium_Cancel_Click closes without touching the list, and both
' set glGlobal.MessageReturn so the caller can tell which happened.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Display_EditStadium
    '******************************************************************************
    'Display_EditStadium.vb - New 3.1 code.  Contains the code for drawing the edit stadium message code
    '   EditStadiums - draws the editing stadium message
    '   EditStadiumWeather - If a combobox entry is selected on the weather profile combobox, the stadium's
    '                weather profile is changed to the selected index
    '   Stadium_Cancel_Click - if the cancel button is clicked, glglobal.messagereturn is set to 0 and msg is closed out
    '   Stadium_Go_Click - executes once the save button is clicked in the message
    '   SaveStadiums - saves the stadiums list
    '   EditStad_Click - executes once the checkbox is checked or unchecked.  Depending on the checkbox tag,
    '               the proper option data is updated
    '   Stadium_Name_Change - when the stadium name text box is edited, take the new name data and
    '                          stores it into the custom stadiums data name
    '   Stadium_City_Change - when the stadium city text box is edited, take the new city data and
    '                          stores it into the custom stadiums data city
    '   Stadium_Team_Change - when the stadium team text box is edited, take the new team data and
    '                          stores it into the custom stadiums data team
    '   Stadium_Years_Change - when the stadium years text box is edited, take the new years data and
    '                          stores it into the custom stadiums data years
    '   Stadium_Capacity_Change - when the stadium capacity text box is edited, take the new capacity data and
    '                              stores it into the custom stadiums data capacity
    '
    'Version 4.2
    '******************************************************************************
    Private mStadium As New c_StadiumDB
    ''' <summary>
    ''' mStadium, msg and mID hold the state of the dialog opened last, and the handlers and
    ''' Stadium_Go_Click read them from here, so the code assumes only one edit dialog is open at a
    ''' time.
    ''' </summary>
    Private msg As New w_message
    ''' <summary>
    ''' Index of the stadium being edited in the active list; 0 means a new stadium, which
    ''' Stadium_Go_Click appends instead of overwriting an entry.
    ''' </summary>
    Private mID As Integer = 0
    '-------------------------------------------------------------------------------
    'ShowEditStadium
    '-------------------------------------------------------------------------------
    Public Sub ShowEditStadium(ByVal iID As Integer)
        ' Opens the dialog for stadium iID of the active list, or for a new stadium when iID is 0,
        ' and returns only after the window has closed.
        Dim i As Integer
        Dim temptb As TextBox
        Dim stk As StackPanel
        Dim newrow As RowDefinition
        Dim tempcb As CheckBox
        Dim cb As ComboBox
        Dim item As ComboBoxItem
        Dim max As Integer
        Dim ssp As StackPanel
        '5.2.05
        mStadium = New c_StadiumDB
        mID = iID
        ' Values are copied field by field into the freshly created object, so typing in the
        ' dialog changes only this working copy and a cancelled edit leaves glStadiumsCDB or
        ' glStadiumsPDB as it was.
        If iID > 0 Then
            If glUserOpt.College = True Then
                mStadium.Capacity = glStadiumsCDB(iID).Capacity
                mStadium.City = glStadiumsCDB(iID).City
                mStadium.Dome = glStadiumsCDB(iID).Dome
                mStadium.Name = glStadiumsCDB(iID).Name
                mStadium.Surface = glStadiumsCDB(iID).Surface
                mStadium.Team = glStadiumsCDB(iID).Team
                mStadium.Weather = glStadiumsCDB(iID).Weather
                mStadium.Years = glStadiumsCDB(iID).Years
            Else
                mStadium.Capacity = glStadiumsPDB(iID).Capacity
                mStadium.City = glStadiumsPDB(iID).City
                mStadium.Dome = glStadiumsPDB(iID).Dome
                mStadium.Name = glStadiumsPDB(iID).Name
                mStadium.Surface = glStadiumsPDB(iID).Surface
                mStadium.Team = glStadiumsPDB(iID).Team
                mStadium.Weather = glStadiumsPDB(iID).Weather
                mStadium.Years = glStadiumsPDB(iID).Years
            End If
        Else
            ' A new stadium starts with Surface 1, which makes the Grass checkbox below start
            ' checked.
            mStadium.Surface = 1
        End If
        ' The dialog uses fifteen rows, each a thirtieth of the season window's height, and the
        ' dialog height is the same total. For example, a 900-pixel window gives 30-pixel rows and
        ' a 450-pixel dialog. max is reused later for the last profile index.
        max = 15
        msg = New w_message
        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            .Width = glSeasonW.ActualWidth / 3
            .Height = glSeasonW.ActualHeight / 30 * max

            Dim mgd As New Grid
            .bdr_message.Child = mgd

            For i = 1 To max
                newrow = New RowDefinition()
                newrow.Height = New GridLength(glSeasonW.ActualHeight / 30)
                mgd.RowDefinitions.Add(newrow)
            Next

            stk = New StackPanel
            stk.Orientation = Orientation.Vertical
            stk.HorizontalAlignment = HorizontalAlignment.Center
            '-------------------------------------------------------------------------------------
            'Row 0 - Stadium Creation/edit 
            '-------------------------------------------------------------------------------------
            AddGridTB(mgd, "Stadium Creation/Editing", glGlobal.hbrush, 0, 0, "CB", 15, 1, 2)

            AddStkTB(stk, "Stadium Name")
            temptb = GetTextBox()
            temptb.HorizontalAlignment = HorizontalAlignment.Center
            temptb.Width = glSeasonW.ActualWidth / 5
            ' Each text box gets its starting value before its TextChanged handler is attached, so
            ' filling it in here does not fire the handler.
            temptb.Text = mStadium.Name
            AddHandler temptb.TextChanged, AddressOf Stadium_Name_Change
            stk.Children.Add(temptb)

            AddStkTB(stk, "Stadium City")
            temptb = GetTextBox()
            temptb.HorizontalAlignment = HorizontalAlignment.Center
            temptb.Width = glSeasonW.ActualWidth / 5
            temptb.Text = mStadium.City
            AddHandler temptb.TextChanged, AddressOf Stadium_City_Change
            stk.Children.Add(temptb)

            AddStkTB(stk, "Stadium Team")
            temptb = GetTextBox()
            temptb.HorizontalAlignment = HorizontalAlignment.Center
            temptb.Width = glSeasonW.ActualWidth / 5
            temptb.Text = mStadium.Team
            AddHandler temptb.TextChanged, AddressOf Stadium_Team_Change
            stk.Children.Add(temptb)

            AddStkTB(stk, "Stadium Years")
            temptb = GetTextBox()
            temptb.HorizontalAlignment = HorizontalAlignment.Center
            temptb.Width = glSeasonW.ActualWidth / 5
            temptb.Text = mStadium.Years
            AddHandler temptb.TextChanged, AddressOf Stadium_Years_Change
            stk.Children.Add(temptb)

            AddStkTB(stk, "Stadium Capacity")
            temptb = GetTextBox()
            temptb.HorizontalAlignment = HorizontalAlignment.Center
            temptb.Width = glSeasonW.ActualWidth / 5
            ' Capacity is shown as text and parsed back with Val in Stadium_Capacity_Change.
            temptb.Text = mStadium.Capacity
            AddHandler temptb.TextChanged, AddressOf Stadium_Capacity_Change
            stk.Children.Add(temptb)

            ' The five label and text box pairs share one stack spanning grid rows 1 to 10. The
            ' two checkboxes below are added to the same stack.
            Grid.SetRow(stk, 1)
            Grid.SetRowSpan(stk, 10)
            Grid.SetColumn(stk, 1)
            mgd.Children.Add(stk)

            For i = 1 To 2
                tempcb = New CheckBox
                tempcb.Foreground = glGlobal.fBrush
                tempcb.VerticalAlignment = VerticalAlignment.Bottom
                tempcb.Margin = New Thickness(fGetMargin(15), 0, 0, 0)
                stk.Children.Add(tempcb)
                Dim tb As TextBlock
                tb = New TextBlock
                tb.TextWrapping = TextWrapping.Wrap
                tb.FontSize = GetFontSize(16)
                tb.TextWrapping = TextWrapping.Wrap
                tb.VerticalAlignment = VerticalAlignment.Center
                tb.TextAlignment = TextAlignment.Left
                Select Case i
                    Case 1
                        tb.Text = "Grass"
                        ' IsChecked is set before the Checked and Unchecked handlers are attached.
                        ' EditStad_Click flips the stored value on each event instead of reading
                        ' IsChecked, so the box and mStadium stay in step only because they start
                        ' in agreement here.
                        tempcb.IsChecked = mStadium.Surface = 1
                    Case 2
                        tb.Text = "Dome"
                        tempcb.IsChecked = mStadium.Dome = 1
                End Select
                tempcb.Content = tb
                ' The tag is "1" or "2", which EditStad_Click uses to tell which field to flip.
                tempcb.Tag = Format((i), "")
                AddHandler tempcb.Checked, AddressOf EditStad_Click
                AddHandler tempcb.Unchecked, AddressOf EditStad_Click
            Next i

            AddGridTB(mgd, "Weather Profile", glGlobal.hbrush, 11, 0, "CB", 15, 1, 2)

            'Determine the combox items====================================================================
            cb = GetNewComboBox()
            item = New ComboBoxItem
            Dim j = 0

            'need to find all weather profiles with this team name
            '-----------------------------------------------------------------------
            cb = GetNewComboBox()
            cb.Background = New SolidColorBrush(glSkin.Back_L)
            Grid.SetRow(cb, 12)
            mgd.Children.Add(cb)
            cb.Margin = New Thickness(2)
            cb.FontSize = GetFontSize(14)
            cb.Foreground = Brushes.Black
            '-------------------------------------------------------------
            item = New ComboBoxItem
            item.FontSize = GetFontSize(14)
            item.Margin = New Thickness(2, 2, 5, 2)
            item.Foreground = Brushes.Black
            item.Background = New SolidColorBrush(glSkin.Back_L)
            item.Content = "Select Weather Profile"
            cb.Width = glSeasonW.ActualWidth / 8
            ' The placeholder at combobox index 0 is collapsed, so it cannot be picked from the
            ' list. It still occupies index 0, which keeps each profile at the same index in the
            ' combobox as in the profile list.
            item.Visibility = Visibility.Collapsed
            cb.Items.Add(item)
            '----------------------------------------------------------------
            max = glWeatherProfilesP.Count - 1
            If glUserOpt.College = True Then
                max = glWeatherProfilesC.Count - 1
            End If
            For i = 1 To max
                '----------------------------------------------------------------
                item = New ComboBoxItem
                item.FontSize = GetFontSize(14)
                item.Margin = New Thickness(2, 2, 5, 2)
                item.Foreground = Brushes.Black
                item.Background = New SolidColorBrush(glSkin.Back_L)
                If glUserOpt.College = True Then
                    item.Content = glWeatherProfilesC(i).Name
                Else
                    item.Content = glWeatherProfilesP(i).Name
                End If
                msg.FontSize = GetFontSize(14)

                cb.Items.Add(item)
                ' Preselects the stored profile; for example, Weather 3 selects combobox index 3.
                ' A Weather outside 1..max, such as 0 for a new stadium, leaves SelectedIndex at
                ' -1, which is reset to the placeholder below.
                If mStadium.Weather = i Then
                    cb.SelectedIndex = i
                End If

            Next
            If cb.SelectedIndex <= 0 Then
                cb.SelectedIndex = 0
            End If

            ' Attached after the preselection, so setting SelectedIndex above does not write back
            ' into mStadium.
            AddHandler cb.SelectionChanged, AddressOf EditStadiumWeather
            '=========================================================================================================
            '-------------------------------------------------------------------------------------
            'Row 13 - Ok/cancel
            '-------------------------------------------------------------------------------------
            ssp = New StackPanel
            Grid.SetRow(ssp, 13)
            Grid.SetColumnSpan(ssp, 2)
            ssp.Orientation = Orientation.Horizontal
            ssp.HorizontalAlignment = HorizontalAlignment.Center
            mgd.Children.Add(ssp)
            ssp.Children.Add(AddButton("Save", "", 45, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
            ssp.Children.Add(AddButton("Cancel", "", 46, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15))
        End With

        msg.Owner = glSeasonW
        ' ShowDialog blocks until the window closes, for example through msg.Close in
        ' Stadium_Go_Click or Stadium_Cancel_Click.
        msg.ShowDialog()
    End Sub
    '-------------------------------------------------------------------------------
    'EditStadiumWeather
    '-------------------------------------------------------------------------------
    Public Sub EditStadiumWeather(ByVal sender As Object,
                                ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' The combobox index is stored directly as the profile index, which the list layout above
        ' makes equal. Index 0 is the placeholder and means no profile is chosen, which
        ' Stadium_Go_Click rejects.
        mStadium.Weather = CInt(sender.selectedindex)
    End Sub
    '-------------------------------------------------------------------------------
    'Stadium_Cancel_Click
    '-------------------------------------------------------------------------------
    Public Sub Stadium_Cancel_Click()
        ' 0 tells the caller the edit was cancelled, and mStadium is dropped without reaching the
        ' stadium list.
        glGlobal.MessageReturn = 0
        msg.Close()
    End Sub
    '-------------------------------------------------------------------------------
    'Stadium_Go_Click
    '-------------------------------------------------------------------------------
    Public Sub Stadium_Go_Click()
        ' Or does not short-circuit, so all three checks run. An empty name or city, or Weather 0
        ' from the placeholder, shows an error and returns with the dialog still open so the user
        ' can correct it.
        If mStadium.City = "" Or mStadium.Name = "" Or mStadium.Weather = 0 Then
            RooMessage("Stadium Error", "Ensure Name, City and Weather profile are entered", "", 2, True)
            Exit Sub
        End If

        ' A new stadium appends the working object itself. ShowEditStadium creates a new mStadium
        ' each time it opens, so later dialogs do not alter the appended entry through this
        ' module.
        If mID = 0 Then 'add new stadium
            If glUserOpt.College = True Then
                glStadiumsCDB.Add(mStadium)
            Else
                glStadiumsPDB.Add(mStadium)
            End If
        Else
            ' An existing entry is updated field by field in place, so the stored object stays at
            ' its index until the sort below.
            If glUserOpt.College = True Then
                glStadiumsCDB(mID).Capacity = mStadium.Capacity
                glStadiumsCDB(mID).City = mStadium.City
                glStadiumsCDB(mID).Dome = mStadium.Dome
                glStadiumsCDB(mID).Name = mStadium.Name
                glStadiumsCDB(mID).Surface = mStadium.Surface
                glStadiumsCDB(mID).Team = mStadium.Team
                glStadiumsCDB(mID).Weather = mStadium.Weather
                glStadiumsCDB(mID).Years = mStadium.Years
            Else
                glStadiumsPDB(mID).Capacity = mStadium.Capacity
                glStadiumsPDB(mID).City = mStadium.City
                glStadiumsPDB(mID).Dome = mStadium.Dome
                glStadiumsPDB(mID).Name = mStadium.Name
                glStadiumsPDB(mID).Surface = mStadium.Surface
                glStadiumsPDB(mID).Team = mStadium.Team
                glStadiumsPDB(mID).Weather = mStadium.Weather
                glStadiumsPDB(mID).Years = mStadium.Years
            End If
        End If
        ' The sort runs after the add or update, so mID still points at the right entry for the
        ' update, and before saving, so the file is written in sorted order.
        SortStadiums(glUserOpt.College)
        SaveStadiums()
        ' 1 tells the caller the list was changed and saved.
        glGlobal.MessageReturn = 1
        msg.Close()
        ShowSeasonTools()
    End Sub
    '-------------------------------------------------------------------------------
    'SaveStadiums
    '-------------------------------------------------------------------------------
    Public Sub SaveStadiums()
        ' The pro path is the default and is replaced for college, so the file written matches the
        ' list picked by the same College flag.
        Dim spath As String = glUserPath & "Data\" & "StadiumsP.s10"
        If glUserOpt.College = True Then
            spath = glUserPath & "Data\" & "StadiumsC.s10"
            LSBinary(glStadiumsCDB, spath)

        Else
            LSBinary(glStadiumsPDB, spath)
        End If

    End Sub
    '-------------------------------------------------------------------------------
    'EditStad_Click
    '-------------------------------------------------------------------------------
    Public Sub EditStad_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Handles both Checked and Unchecked for the two checkboxes, which are told apart by their
        ' string Tag.
        Dim Value As Object
        Value = CType(sender, FrameworkElement).Tag
        If Value = "1" Then
            ' 3 - Surface swaps 1 and 2, so each check or uncheck of Grass turns 1 into 2 and 2
            ' into 1. Grass shows as checked only for 1.
            mStadium.Surface = 3 - mStadium.Surface
        ElseIf Value = "2" Then
            ' Dome is clamped to 0..1 before it is flipped, so any stored value ends as 0 or 1;
            ' for example, 5 is clamped to 1 and then flipped to 0.
            If mStadium.Dome > 1 Then
                mStadium.Dome = 1
            End If
            If mStadium.Dome < 0 Then
                mStadium.Dome = 0
            End If
            mStadium.Dome = 1 - mStadium.Dome
        End If
    End Sub
    '-------------------------------------------------------------------------------
    'Stadium_Name_Change
    '-------------------------------------------------------------------------------
    Private Sub Stadium_Name_Change(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        ' Marks the routed TextChanged event handled so that ordinary handlers on containing
        ' elements do not also run. sender is late bound to the text box that raised the event.
        e.Handled = True
        mStadium.Name = sender.text
    End Sub
    '-------------------------------------------------------------------------------
    'Stadium_City_Change
    '-------------------------------------------------------------------------------
    Private Sub Stadium_City_Change(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        e.Handled = True
        mStadium.City = sender.text
    End Sub
    '-------------------------------------------------------------------------------
    'Stadium_Team_Change
    '-------------------------------------------------------------------------------
    Private Sub Stadium_Team_Change(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        e.Handled = True
        mStadium.Team = sender.text
    End Sub
    '-------------------------------------------------------------------------------
    'Stadium_Years_Change
    '-------------------------------------------------------------------------------
    Private Sub Stadium_Years_Change(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        e.Handled = True
        ' Years is stored exactly as typed, with no parsing.
        mStadium.Years = sender.text
    End Sub
    '-------------------------------------------------------------------------------
    'Stadium_Capacity_Change
    '-------------------------------------------------------------------------------
    Private Sub Stadium_Capacity_Change(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        e.Handled = True
        ' Val reads the leading number, skipping spaces, and stops at the first character it
        ' cannot use. For example, "45000 seats" gives 45000, "45,000" gives 45, and text with no
        ' leading digits gives 0.
        mStadium.Capacity = Val(sender.text)

    End Sub
End Module
