' Builds and runs an editable grid of teams in glSeasonW.g_Team_Edit, one grid row for each team
' from sort position 1 upward, in glGlobal.TeamSort order. ShowTeamEdit creates each row's
' controls and keeps the stadium text blocks and colour swatches in module arrays indexed by sort
' position, so later handlers can update them in place. Each control's Tag carries its sort
' position, plus a column, colour kind or option number, which the handlers split apart to find
' the c_TeamDB record and write the edit straight into glTeamDB. A stadium change goes through a
' modal dialog: TeStadium_Click sets mStadiumteam and mStadium, TEStadium_Change tracks the pick,
' and TEStadiumChange_Click applies it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Display_Team_FullEdit

    ''' <summary>
    ''' Colour swatch for each row, indexed by sort position. Element 0 is never filled because rows
    ''' start at 1. TE_HomeColor_Click repaints these swatches.
    ''' </summary>
    Dim mHome() As Border
    Dim mRoad() As Border

    ''' <summary>
    ''' Stadium name text block for each sort position, which TEStadiumChange_Click rewrites after a
    ''' change.
    ''' </summary>
    Dim mStadiumT() As TextBlock
    ''' <summary>
    ''' Stadium id chosen in the dialog, not its list position. It is 0 until the dialog sets it.
    ''' </summary>
    Dim mStadium As Integer
    ''' <summary>
    ''' Sort position of the team whose stadium dialog is open. All three stadium handlers share it.
    ''' </summary>
    Dim mStadiumteam As Integer

    ''' <summary>
    ''' While this is True, TE_TB_Changed returns without writing anything.
    ''' </summary>
    Dim mLock As Boolean = False

    ''' <summary>
    ''' The stadium dialog currently open. TEStadiumChange_Click closes it.
    ''' </summary>
    Dim msg As New w_message

    Public Sub ShowTeamEdit()

        ' Everything is rebuilt from scratch, and the module arrays are re-dimensioned below, so a
        ' second call drops references to the previous row controls.
        SetGrid(glSeasonW.g_Team_Edit, glTeamDB.Count - 1, 10, 0, "262779444466")
        glSeasonW.g_Team_Edit.Children.Clear()

        glSeasonW.g_Team_Edit.Margin = New Thickness(GetThickness(3))

        ' The column fractions add up to 0.9 of this width. For example, a 1000 px window gives
        ' fWidth 950, so column 1 gets 95 px, column 5 gets 190 px and all ten columns together
        ' get 855 px.
        Dim fWidth As Single = CSng(glSeasonW.ActualWidth * 0.95)

        ReDim mHome(glTeamDB.Count - 1)
        ReDim mRoad(glTeamDB.Count - 1)
        ReDim mStadiumT(glTeamDB.Count - 1)

        glSeasonW.g_Team_Edit.ColumnDefinitions(0).Width = New GridLength(fWidth * 0.05)
        glSeasonW.g_Team_Edit.ColumnDefinitions(1).Width = New GridLength(fWidth * 0.1)
        glSeasonW.g_Team_Edit.ColumnDefinitions(2).Width = New GridLength(fWidth * 0.1)
        glSeasonW.g_Team_Edit.ColumnDefinitions(3).Width = New GridLength(fWidth * 0.05)
        glSeasonW.g_Team_Edit.ColumnDefinitions(4).Width = New GridLength(fWidth * 0.1)
        glSeasonW.g_Team_Edit.ColumnDefinitions(5).Width = New GridLength(fWidth * 0.2)
        glSeasonW.g_Team_Edit.ColumnDefinitions(6).Width = New GridLength(fWidth * 0.075)
        glSeasonW.g_Team_Edit.ColumnDefinitions(7).Width = New GridLength(fWidth * 0.075)
        glSeasonW.g_Team_Edit.ColumnDefinitions(8).Width = New GridLength(fWidth * 0.075)
        glSeasonW.g_Team_Edit.ColumnDefinitions(9).Width = New GridLength(fWidth * 0.075)

        ' Grid row intRow-1 shows team glGlobal.TeamSort(intRow), while the module arrays and the
        ' control tags use intRow itself.
        For intRow As Integer = 1 To glTeamDB.Count - 1

            Dim t As c_TeamDB = glTeamDB(glGlobal.TeamSort(intRow))

            ' Set before the row's text boxes are filled. TE_TB_Changed ignores changes while it
            ' is True.
            mLock = True

            ' Even rows get Back_VD and odd rows get Back_D. A column span of 99 stretches the
            ' shading across all ten columns.
            If intRow Mod 2 = 0 Then
                AddBorder(glSeasonW.g_Team_Edit, intRow - 1, 0, Colors.Transparent, glSkin.Back_VD, 1, 99)

            Else
                AddBorder(glSeasonW.g_Team_Edit, intRow - 1, 0, Colors.Transparent, glSkin.Back_D, 1, 99)

            End If

            For intCol As Integer = 0 To 4

                Dim TB As TextBox = Display_Exhibition.GetTextBox
                TB.VerticalAlignment = Windows.VerticalAlignment.Center
                Grid.SetRow(TB, intRow - 1)
                Grid.SetColumn(TB, intCol)
                ' This Tag is "column:row", the reverse of the "row:…" order used by the buttons
                ' and checkboxes. TE_TB_Changed splits it in this order.
                TB.Tag = Format(intCol, "") + ":" + Format(intRow, "")

                ' Each text is assigned before its TextChanged handler is attached, so filling the
                ' box does not write back into glTeamDB.
                Select Case intCol
                    Case 0
                        TB.Text = t.Year
                        AddHandler TB.TextChanged, AddressOf TE_TB_Changed
                    Case 1
                        TB.Text = t.Name
                        AddHandler TB.TextChanged, AddressOf TE_TB_Changed
                    Case 2
                        TB.Text = t.Nickname
                        AddHandler TB.TextChanged, AddressOf TE_TB_Changed
                    Case 3
                        TB.Text = t.sName
                        AddHandler TB.TextChanged, AddressOf TE_TB_Changed
                    Case 4
                        TB.Text = t.AKA
                        AddHandler TB.TextChanged, AddressOf TE_TB_Changed
                End Select

                TB.HorizontalAlignment = Windows.HorizontalAlignment.Stretch

                glSeasonW.g_Team_Edit.Children.Add(TB)

                mLock = False

            Next

            ' t.Stadium is an id into the college or pro stadium table, chosen by
            ' glUserOpt.College.
            Dim strStadium As String = ""

            If glUserOpt.College Then
                strStadium = glStadiumsCDB(t.Stadium).Name

            Else
                strStadium = glStadiumsPDB(t.Stadium).Name

            End If

            ' The Tag holds the sort position as text, and TeStadium_Click reads a sender's Tag
            ' back as the team's sort position.
            AddGridTB(glSeasonW.g_Team_Edit, "  " + strStadium, glGlobal.fBrush, intRow - 1, 5, "L", 16, 1, 1, Format(intRow, ""), "", 28, 0, 0)
            mStadiumT(intRow) = New TextBlock
            ' Takes the grid's newest child, so the reference points at the text block AddGridTB
            ' just added. This works only if nothing is added between the two calls.
            mStadiumT(intRow) = glSeasonW.g_Team_Edit.Children(glSeasonW.g_Team_Edit.Children.Count - 1)

            mHome(intRow) = New Border
            ' The swatch uses colour kind 2 for its fill, kind 3 for its outline and kind 1 for
            ' its caption. These are the same numbers the F, B and H buttons carry in their tags.
            mHome(intRow).Background = New SolidColorBrush(GetTeamColor(glGlobal.TeamSort(intRow), 2))
            mHome(intRow).BorderBrush = New SolidColorBrush(GetTeamColor(glGlobal.TeamSort(intRow), 3))
            mHome(intRow).BorderThickness = New Thickness(GetThickness(3))
            mHome(intRow).Margin = New Thickness(GetThickness(1))
            mHome(intRow).Height = glSeasonW.ActualHeight / 40
            mHome(intRow).HorizontalAlignment = Windows.HorizontalAlignment.Center
            Grid.SetRow(mHome(intRow), intRow - 1)
            Grid.SetColumn(mHome(intRow), 6)
            glSeasonW.g_Team_Edit.Children.Add(mHome(intRow))

            Dim TBC As New TextBlock
            TBC.FontSize = GetFontSize(14)
            TBC.Text = " TEAM COLORS "
            TBC.HorizontalAlignment = Windows.HorizontalAlignment.Center
            TBC.TextAlignment = TextAlignment.Center
            TBC.VerticalAlignment = Windows.VerticalAlignment.Center
            TBC.Foreground = New SolidColorBrush(GetTeamColor(glGlobal.TeamSort(intRow), 1))
            TBC.Tag = Format(intRow, "")
            mHome(intRow).Child = TBC

            Dim st As New StackPanel
            st.Orientation = Orientation.Horizontal

            ' Button tags are "row:kind", with kind 1, 2 or 3. TE_HomeColor_Click splits them to
            ' pick FColour, BColour or HColour.
            st.Children.Add(AddButton("F", Format(intRow, "") + ":1", 212, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 70), 1, False, False, False, False, 1, ""))
            st.Children.Add(AddButton("B", Format(intRow, "") + ":2", 212, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 70), 1, False, False, False, False, 1, ""))
            st.Children.Add(AddButton("H", Format(intRow, "") + ":3", 212, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 70), 1, False, False, False, False, 1, ""))

            st.HorizontalAlignment = Windows.HorizontalAlignment.Center
            st.VerticalAlignment = Windows.VerticalAlignment.Center
            st.Margin = New Thickness(GetThickness(2))
            Grid.SetRow(st, intRow - 1)
            Grid.SetColumn(st, 7)
            glSeasonW.g_Team_Edit.Children.Add(st)

            ' Adds two checkboxes, in grid columns 8 and 9.
            For intCol As Integer = 1 To 2

                Dim Chk As New CheckBox
                Grid.SetRow(Chk, intRow - 1)
                Grid.SetColumn(Chk, 7 + intCol)
                Chk.Foreground = glGlobal.fBrush
                Chk.HorizontalAlignment = Windows.HorizontalAlignment.Center
                Chk.VerticalAlignment = Windows.VerticalAlignment.Center
                Chk.Margin = New Thickness(GetThickness(3))

                Dim txt As New TextBlock
                txt.TextWrapping = TextWrapping.Wrap
                txt.FontSize = GetFontSize(14)
                txt.TextWrapping = TextWrapping.Wrap
                txt.VerticalAlignment = Windows.VerticalAlignment.Center
                txt.TextAlignment = Windows.TextAlignment.Left

                Select Case intCol
                    Case 1
                        txt.Text = "Control Team"
                    Case 2
                        txt.Text = "No AI Injuries"
                End Select

                Chk.Content = txt
                ' The Tag is "row:option", where option 1 is ControlNew and option 2 is
                ' ManualInjuries, as read by TE_TeamOpt_Click.
                Chk.Tag = Format(intRow, "") + ":" + Format(intCol, "")

                ' IsChecked is set before the Checked and Unchecked handlers are attached, so
                ' showing the stored state does not flip the flag.
                Select Case intCol
                    Case 1
                        Chk.IsChecked = t.ControlNew
                    Case 2
                        Chk.IsChecked = t.ManualInjuries
                End Select

                AddHandler Chk.Checked, AddressOf TE_TeamOpt_Click
                AddHandler Chk.Unchecked, AddressOf TE_TeamOpt_Click
                glSeasonW.g_Team_Edit.Children.Add(Chk)

            Next

            t = Nothing

        Next

    End Sub

    ''' <summary>
    ''' Opens a modal stadium picker for the team at the sort position in the sender's Tag. The
    ''' choice is applied later by TEStadiumChange_Click through the shared module fields.
    ''' </summary>
    Public Sub TeStadium_Click(ByVal sender As Object, ByVal e As Input.MouseButtonEventArgs)

        e.Handled = True

        Dim iStadiumTeam As Integer = CInt(Val(CType(sender, FrameworkElement).Tag))

        mStadium = 0
        mStadiumteam = iStadiumTeam

        msg = New w_message

        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            .Width = glSeasonW.ActualWidth / 3
            ' The dialog height equals the four grid rows below, each ActualHeight/30 tall.
            .Height = glSeasonW.ActualHeight / 30 * 4

            Dim G As New Grid

            .bdr_message.Child = G

            For intRow As Integer = 1 To 4
                Dim Row As New RowDefinition
                Row.Height = New GridLength(glSeasonW.ActualHeight / 30)
                G.RowDefinitions.Add(Row)
            Next

            AddGridTB(G, "Select Stadium", glGlobal.hbrush, 0, 0, "CB", 17, 1, 2, "", "", 0, 0, 0)

            Dim CB As ComboBox = GetNewComboBox()
            CB.Background = New SolidColorBrush(glSkin.Back_L)
            CB.Margin = New Thickness(2)
            CB.FontSize = GetFontSize(14)
            CB.Foreground = Brushes.Black
            G.Children.Add(CB)
            Grid.SetRow(CB, 1)

            Dim item As New ComboBoxItem

            CB.Width = glSeasonW.ActualWidth / 4
            CB.Tag = Format(iStadiumTeam, "")

            ' Stadiums are listed from table index 1 to Count-1 in sorted order, so combo index i
            ' holds sort entry i+1.
            Dim intCount As Integer = glStadiumsPDB.Count - 1

            If glUserOpt.College Then intCount = glStadiumsCDB.Count - 1

            Dim SelectedIndex As Integer = 0

            For intRow As Integer = 1 To intCount

                item = New ComboBoxItem

                item.FontSize = GetFontSize(14)
                item.Margin = New Thickness(2, 2, 5, 2)
                item.Foreground = Brushes.Black
                item.Background = New SolidColorBrush(glSkin.Back_L)

                Dim iRow As Integer = 0

                If glUserOpt.College Then
                    iRow = glStadiumSortC(intRow)

                Else
                    iRow = glStadiumSortP(intRow)

                End If

                ' Preselects the team's current stadium. If no entry matches, SelectedIndex stays
                ' 0 and the first sorted stadium is shown.
                If iRow = glTeamDB(glGlobal.TeamSort(iStadiumTeam)).Stadium Then SelectedIndex = intRow - 1
                item.Content = GetStadiumName(iRow)
                ' The Tag keeps the real stadium id, so the preselection can be applied without
                ' going through the sort table.
                item.Tag = iRow
                CB.Items.Add(item)

            Next

            CB.SelectedIndex = SelectedIndex
            ' Change without a new pick applies the preselected stadium.
            If CB.SelectedIndex >= 0 Then mStadium = CInt(CType(CB.SelectedItem, ComboBoxItem).Tag)
            ' The handler is attached after the preselection, so it only reacts to the user's own
            ' picks.
            AddHandler CB.SelectionChanged, AddressOf TEStadium_Change

            Dim St As New StackPanel
            Grid.SetRow(St, 3)
            Grid.SetColumnSpan(St, 2)
            St.Orientation = Orientation.Horizontal
            St.HorizontalAlignment = Windows.HorizontalAlignment.Center
            G.Children.Add(St)

            ' Tags 1 and 2 tell TEStadiumChange_Click whether to apply the choice or discard it.
            St.Children.Add(AddButton("Change", "1", 116, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))
            St.Children.Add(AddButton("Cancel", "2", 116, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))
        End With

        msg.Owner = glSeasonW
        ' ShowDialog blocks until one of the buttons closes the window.
        msg.ShowDialog()

    End Sub
    ''' <summary>
    ''' Turns the combo position into a stadium id. For example, picking the third item gives
    ''' SelectedIndex 2, so the sort position is 3 and mStadium becomes glStadiumSortP(3) (or
    ''' glStadiumSortC(3) in college mode).
    ''' </summary>
    Public Sub TEStadium_Change(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)

        e.Handled = True

        Dim Tag As Integer = CInt(Val(CType(sender, FrameworkElement).Tag))
        mStadium = CInt(sender.selectedindex + 1)

        ' A SelectedIndex of -1 gives 0, which skips the mapping and leaves mStadium at 0.
        If mStadium > 0 Then
            If glUserOpt.College Then
                mStadium = glStadiumSortC(mStadium)

            Else
                mStadium = glStadiumSortP(mStadium)

            End If

        End If

    End Sub
    Public Sub TEStadiumChange_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        e.Handled = True

        Dim intID As Integer = CInt(Val(CType(sender, FrameworkElement).Tag))

        ' The dialog closes first, and then the chosen action runs against the shared fields.
        msg.Close()

        Select Case intID
            Case 1

                ''now change the team stadium
                For intCount As Integer = 1 To glScheduleDB.Count - 1

                    Dim sdb As c_ScheduleDB = glScheduleDB(intCount)
                    ' Only schedule entries whose t(1) is this team are considered.
                    If sdb.t(1) = glGlobal.TeamSort(mStadiumteam) Then

                        ' Only entries still set to the team's old stadium are moved. Entries at
                        ' any other stadium keep theirs.
                        If glTeamDB(glGlobal.TeamSort(mStadiumteam)).Stadium = sdb.Stadium Then
                            sdb.Stadium = mStadium

                        End If

                    End If
                    sdb = Nothing
                Next

                glTeamDB(glGlobal.TeamSort(mStadiumteam)).Stadium = mStadium

                Dim strStadium As String = ""

                If glUserOpt.College Then
                    strStadium = glStadiumsCDB(mStadium).Name

                Else
                    strStadium = glStadiumsPDB(mStadium).Name

                End If

                mStadiumT(mStadiumteam).Text = strStadium

            ' Cancel makes no change.
            Case 2


        End Select

    End Sub
    ''' <summary>
    ''' Adds a background border to grid g at the given cell and spans. Note flags can be combined:
    ''' "O" lowers the background opacity to 0.2, "ML" or "MR" widens the left or right margin, and
    ''' "=" makes the whole border 0.2 opaque.
    ''' </summary>
    Public Sub AddBorder(ByVal g As Grid, _
                          ByVal iRow As Integer, _
                          ByVal iCol As Integer, _
                          ByVal color As Color, _
                          ByVal BackColor As Color, _
                Optional ByVal iRowSpan As Integer = 1, _
                Optional ByVal iColSpan As Integer = 1, _
                Optional ByVal Width As Single = 1, _
                Optional ByVal Note As String = "")

        Dim bdr As New Border
        With bdr
            .Padding = New Thickness(0)
            .Margin = New Thickness(0)
            .BorderBrush = New SolidColorBrush(color)
            .Background = New SolidColorBrush(BackColor)
            .BorderThickness = New Thickness(Width)
            .Background.Opacity = 0.75
            ' A Z-index of -100 keeps the border behind controls placed in the same cells.
            Panel.SetZIndex(bdr, -100)
            .SnapsToDevicePixels = True
            If InStr(Note, "O") > 0 Then
                .Background.Opacity = 0.2

            End If
            If InStr(Note, "ML") > 0 Then
                .Margin = New Thickness(2, 1, 1, 1)
            End If
            ' This test runs after the "ML" test, so a Note containing both flags ends up with the
            ' "MR" margin.
            If InStr(Note, "MR") > 0 Then
                .Margin = New Thickness(1, 1, 2, 1)
            End If
            If InStr(Note, "=") > 0 Then
                .Opacity = 0.2
            End If
        End With

        Grid.SetRow(bdr, iRow)
        Grid.SetColumn(bdr, iCol)
        Grid.SetRowSpan(bdr, iRowSpan)
        Grid.SetColumnSpan(bdr, iColSpan)

        g.Children.Add(bdr)

    End Sub
    ''' <summary>
    ''' Flips ControlNew or ManualInjuries instead of reading IsChecked. Each Checked or Unchecked
    ''' event therefore counts as exactly one toggle, which keeps the flag in step with the box.
    ''' </summary>
    Public Sub TE_TeamOpt_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim str() As String = Split(CType(sender, CheckBox).Tag, ":")

        Dim db As c_TeamDB = glTeamDB(glGlobal.TeamSort(CInt(Val(str(0)))))

        Dim iType As Double = Val(str(1))

        Select Case iType

            Case 1
                db.ControlNew = Not db.ControlNew

            Case 2
                db.ManualInjuries = Not db.ManualInjuries

        End Select

        db = Nothing

    End Sub
    ''' <summary>
    ''' Shows a colour picker preset to the team's current colour of the kind in the button Tag (1
    ''' F, 2 B, 3 H). On OK, it stores the new colour in both elements 0 and 1 of that colour array.
    ''' </summary>
    Public Sub TE_HomeColor_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim str() As String = Split(CType(sender, FrameworkElement).Tag, ":")

        Dim cpsd As New ColorPickerControls.Dialogs.ColorPickerStandardDialog

        cpsd.InitialColor = GetTeamColor(glGlobal.TeamSort(CInt(Val(str(0)))), CInt(Val(str(1))))
        cpsd.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen

        If cpsd.ShowDialog.GetValueOrDefault = True Then

            Select Case Val(str(1))

                Case 1
                    ' Packs the colour as B*65536 + G*256 + R. For example, R=255, G=128, B=0
                    ' gives 0 + 32768 + 255 = 33023.
                    glTeamDB(glGlobal.TeamSort(CInt(Val(str(0))))).FColour(0) = (cpsd.SelectedColor.B * 256 * 256) + (cpsd.SelectedColor.G * 256) + cpsd.SelectedColor.R
                    glTeamDB(glGlobal.TeamSort(CInt(Val(str(0))))).FColour(1) = (cpsd.SelectedColor.B * 256 * 256) + (cpsd.SelectedColor.G * 256) + cpsd.SelectedColor.R

                Case 2
                    glTeamDB(glGlobal.TeamSort(CInt(Val(str(0))))).BColour(0) = (cpsd.SelectedColor.B * 256 * 256) + (cpsd.SelectedColor.G * 256) + cpsd.SelectedColor.R
                    glTeamDB(glGlobal.TeamSort(CInt(Val(str(0))))).BColour(1) = (cpsd.SelectedColor.B * 256 * 256) + (cpsd.SelectedColor.G * 256) + cpsd.SelectedColor.R

                Case 3
                    glTeamDB(glGlobal.TeamSort(CInt(Val(str(0))))).HColour(0) = (cpsd.SelectedColor.B * 256 * 256) + (cpsd.SelectedColor.G * 256) + cpsd.SelectedColor.R
                    glTeamDB(glGlobal.TeamSort(CInt(Val(str(0))))).HColour(1) = (cpsd.SelectedColor.B * 256 * 256) + (cpsd.SelectedColor.G * 256) + cpsd.SelectedColor.R

            End Select


        End If

        ' The swatch is repainted even when the picker is cancelled. In that case it just redraws
        ' the unchanged colours.
        mHome(CInt(Val(str(0)))).Background = New SolidColorBrush(GetTeamColor(glGlobal.TeamSort(CInt(Val(str(0)))), 2))
        mHome(CInt(Val(str(0)))).BorderBrush = New SolidColorBrush(GetTeamColor(glGlobal.TeamSort(CInt(Val(str(0)))), 3))

        Dim TB As TextBlock = CType(mHome(CInt(Val(str(0)))).Child, TextBlock)

        TB.Foreground = New SolidColorBrush(GetTeamColor(glGlobal.TeamSort(CInt(Val(str(0)))), 1))

    End Sub
    ''' <summary>
    ''' Writes a text box edit into the matching team field. The field is chosen by the column
    ''' number and the team by the sort position, both taken from the "column:row" Tag.
    ''' </summary>
    Public Sub TE_TB_Changed(ByVal sender As Object, ByVal e As TextChangedEventArgs)

        e.Handled = True

        If mLock Then Exit Sub

        Dim str As String = CType(sender, TextBox).Text

        Dim aStr() As String = Split(CType(sender, TextBox).Tag, ":")

        Dim Col As Integer = CInt(Val(aStr(0)))
        Dim Row As Integer = CInt(Val(aStr(1)))

        ' The edit is stored on every keystroke, with no checks on the text.
        With glTeamDB(glGlobal.TeamSort(Row))

            Select Case Col
                Case 0
                    .Year = str

                Case 1
                    .Name = str

                Case 2
                    .Nickname = str

                Case 3
                    .sName = str

                Case 4
                    .AKA = str

            End Select

        End With

    End Sub


End Module
