' Runs a modal dialog that adds one team to the current season, taken either from a saved season's
' team list or from a .T10 file in a team directory. Add_Team builds a source combo box whose
' "#"-separated Tag holds a season index or a negated directory index for each item. Choosing a
' source sets mYear and refills TeamCB through ShowTeamTeam or ShowTeamYear. Choosing a team sets
' mTeam and shows the Add Team button. Add_Team_Click then appends the team and grows the
' standings and stats stores. The module fields carry state between these handlers, so Add_Team
' must run first.
Imports System.Windows
Imports System.Windows.Controls

Module Display_AddTeam
    ''' <summary>
    ''' Second combo box, hidden until a source is chosen; its Tag holds either file paths or team
    ''' indexes from the chosen season, one per item.
    ''' </summary>
    Private TeamCB As System.Windows.Controls.ComboBox

    ''' <summary>
    ''' Dialog window, recreated on each Add_Team call and closed by Add_Team_Click.
    ''' </summary>
    Private msg As New w_message
    ' ComboBox
    ' 0 = Select Season
    '-1 = Team
    '1+ = Season

    Private mButton As System.Windows.Controls.Border ' Use Add Team Button 

    ''' <summary>
    ''' Holds either a season name or, for a team directory, the negated directory index as text,
    ''' such as "-3"; AddTeamChange and ShowTeamTeam rely on that sign.
    ''' </summary>
    Private mYear As String
    ''' <summary>
    ''' Empty until a team is picked; then either a .T10 file path or a team index within the chosen
    ''' season, as text.
    ''' </summary>
    Private mTeam As String

    Public Sub Add_Team()
        msg = New w_message
        ' no main frame icon
        With msg
            .bdr_message.Child = Nothing
        End With
        SetMsgFormat(msg)

        ' Width is a third of the season window; height is six rows, each 1/28 of the window
        ' height, matching the six grid rows below.
        msg.Width = glSeasonW.ActualWidth / 3
        msg.Height = (glSeasonW.ActualHeight / 28) * 6


        Dim MenuGrid As New Grid
        msg.bdr_message.Child = MenuGrid

        For mIndex = 1 To 6
            Dim MenuCol As New RowDefinition
            MenuCol.Height = New GridLength(glSeasonW.ActualHeight / 28)
            MenuGrid.RowDefinitions.Add(MenuCol)
        Next
        MenuGrid.ColumnDefinitions.Add(New ColumnDefinition)

        ' Title
        AddGridTB(MenuGrid, "Add Team to Season", glGlobal.hbrush, 0, 0, "CB", 16)

        Dim TempCB As System.Windows.Controls.ComboBox = GetNewComboBox()
        Dim TempCBItem As New ComboBoxItem

        TempCB = GetNewComboBox()
        TempCBItem = New ComboBoxItem
        Dim ComboIndex As Integer = 0

        TempCB.Background = New System.Windows.Media.SolidColorBrush(glSkin.Back_L)
        TempCB.Margin = New Thickness(2)
        TempCB.FontSize = GetFontSize(14)
        TempCB.Foreground = System.Windows.Media.Brushes.Black


        TempCBItem = New ComboBoxItem
        TempCBItem.FontSize = GetFontSize(14)
        TempCBItem.Margin = New Thickness(2, 2, 5, 2)
        TempCBItem.Foreground = System.Windows.Media.Brushes.Black
        TempCBItem.Background = New System.Windows.Media.SolidColorBrush(glSkin.Back_L)
        TempCBItem.Content = "Select Season"
        TempCB.Width = glSeasonW.ActualWidth / 8
        TempCBItem.Visibility = Windows.Visibility.Visible
        ' The placeholder has zero height, so it never shows in the drop-down but stays at index
        ' 0; every real item at combo index i therefore maps to Tag part i-1.
        TempCBItem.Height = 0
        TempCB.Items.Add(TempCBItem)
        ' Each added item appends "value#", so the Tag ends with a trailing "#" and an empty last
        ' part.
        TempCB.Tag = ""

        For mIndex = 0 To glSeasons.Count - 1
            ' Seasons are filtered on the college option, the Pro flag and a Type below 8.
            If glUserOpt.College = Not glSeasons(mIndex).Pro And glSeasons(mIndex).Type < 8 Then
                TempCBItem = New ComboBoxItem
                TempCBItem.FontSize = GetFontSize(14)
                TempCBItem.Margin = New Thickness(2, 2, 5, 2)
                TempCBItem.Foreground = System.Windows.Media.Brushes.Black
                TempCBItem.Background = New System.Windows.Media.SolidColorBrush(glSkin.Back_L)
                TempCBItem.Content = glSeasons(mIndex).Name
                msg.FontSize = GetFontSize(14)

                ' Seasons kept at glSeasons indexes 2 and 5 give the Tag "2#5#".
                TempCB.Tag &= Format(mIndex, "") & "#"


                TempCB.Items.Add(TempCBItem)
            End If
        Next

        ' Team directories 1 to 34 are scanned, and only those holding at least one .T10 file get
        ' an item.
        For DirIndex = 1 To 34
            Dim FilesDir As String = glUserPath & "teams"
            If glUserOpt.College Then FilesDir &= "_C"
            FilesDir &= "\" & TeamDir(DirIndex)

            Dim temp1 As New System.IO.DirectoryInfo(FilesDir)
            Dim fiArr1 As System.IO.FileInfo() = temp1.GetFiles("*.T10")
            If fiArr1.Length > 0 Then
                TempCBItem = New ComboBoxItem
                TempCBItem.FontSize = GetFontSize(14)
                TempCBItem.Margin = New Thickness(2, 2, 5, 2)
                TempCBItem.Foreground = System.Windows.Media.Brushes.Black
                TempCBItem.Background = New System.Windows.Media.SolidColorBrush(glSkin.Back_L)
                TempCBItem.Content = "Team - " & TeamDir(DirIndex)
                msg.FontSize = GetFontSize(14)

                ' Directory 3 appends "-3#"; continuing the example, "2#5#-3#" makes combo index 3
                ' read part 2, which is "-3".
                TempCB.Tag &= Format(0 - DirIndex, "") & "#"


                TempCB.Items.Add(TempCBItem)
            End If
        Next
        ' This is set before the handler is attached, so it does not call AddTeamSeasonChange.
        TempCB.SelectedIndex = 0
        Grid.SetRow(TempCB, 2)
        MenuGrid.Children.Add(TempCB)
        AddHandler TempCB.SelectionChanged, AddressOf AddTeamSeasonChange


        ' Hide Combo Box to select Team
        TeamCB = GetNewComboBox()

        TeamCB.Background = New System.Windows.Media.SolidColorBrush(glSkin.Back_L)
        TeamCB.Margin = New Thickness(2)
        TeamCB.FontSize = GetFontSize(14)
        TeamCB.Width = glSeasonW.ActualWidth / 8
        TeamCB.Foreground = System.Windows.Media.Brushes.Black
        TeamCB.Visibility = Windows.Visibility.Hidden
        Grid.SetRow(TeamCB, 3)
        MenuGrid.Children.Add(TeamCB)
        AddHandler TeamCB.SelectionChanged, AddressOf AddTeamChange

        Dim SP As New StackPanel
        Grid.SetRow(SP, 4)
        SP.Orientation = Orientation.Horizontal
        SP.HorizontalAlignment = Windows.HorizontalAlignment.Center
        MenuGrid.Children.Add(SP)

        SP.Children.Add(AddButton("Add Team", "1", 924, 0, 0, True, , , , , , CInt(glSeasonW.ActualWidth / 15)))
        ' The Add Team button is the last child added; it stays hidden until AddTeamChange sees a
        ' team.
        mButton = SP.Children(SP.Children.Count - 1) ' Use Add Team Button 
        ' The buttons are tagged "1" and "2", the values Add_Team_Click dispatches on.
        mButton.Visibility = Windows.Visibility.Hidden

        SP.Children.Add(AddButton("Cancel", "2", 924, 0, 0, True, , , , , , CInt(glSeasonW.ActualWidth / 15)))


        ' message frame (empty)
        msg.Owner = glSeasonW
        ' ShowDialog blocks until msg closes, so BrightScreen runs only after the dialog ends.
        DimScreen()
        msg.ShowDialog()
        BrightScreen()
    End Sub

    ''' <summary>
    ''' Reads the chosen source's Tag part, records it in mYear, clears mTeam and refills TeamCB for
    ''' that source.
    ''' </summary>
    Public Sub AddTeamSeasonChange(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        ' Index 0 is the hidden placeholder and -1 means no selection; neither chooses a source.
        If sender.selectedindex < 1 Then Exit Sub

        Dim TagParts() As String = Split(CType(sender, FrameworkElement).Tag, "#")

        ' A negative value marks a team directory, and the number itself is kept in mYear for
        ' ShowTeamTeam.
        If Val(TagParts(sender.selectedindex - 1)) < 0 Then
            mYear = Val(TagParts(sender.selectedindex - 1))
            mTeam = ""
            ShowTeamTeam()

        Else
            ' A non-negative value indexes glSeasons, and the season's name becomes the folder
            ' name that ShowTeamYear reads.
            mYear = glSeasons(Val(TagParts(sender.selectedindex - 1))).Name
            mTeam = ""
            ShowTeamYear()
        End If
    End Sub

    Public Sub AddTeamChange(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        e.Handled = True
        ' ShowTeamTeam and ShowTeamYear clear this list, which raises this handler with index -1.
        ' The guard hides Add Team and otherwise ignores that.
        If sender.selectedindex < 1 Then
            mButton.Visibility = Windows.Visibility.Hidden ' Add Team Button
            Exit Sub
        End If

        Dim TagParts() As String = Split(CType(sender, FrameworkElement).Tag, "#")

        ' For a directory source the Tag part is the full file path; for a season source Val turns
        ' the part into the team's index in that season, such as "7".
        If Val(mYear) < 0 Then
            mTeam = TagParts(sender.selectedindex - 1)
        Else
            mTeam = Val(TagParts(sender.selectedindex - 1))
        End If
        If mTeam <> "" Then
            mButton.Visibility = Windows.Visibility.Visible ' Add Team Button
        Else
            mButton.Visibility = Windows.Visibility.Hidden ' Add Team Button
        End If


    End Sub

    ''' <summary>
    ''' Case 1 adds the chosen team and Case 2 cancels; both sort the team names and close the
    ''' dialog.
    ''' </summary>
    Public Sub Add_Team_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
        Select Case Val(CType(sender, FrameworkElement).Tag)
            Case 1
                ' A zero count is replaced by the number of teams present before this addition,
                ' counting from index 1 as the loops here do.
                If glSeasonOpt.FreeTeams = 0 Then glSeasonOpt.FreeTeams = glTeamDB.Count - 1


                If Not fTeamFile(mTeam) Then
                    AddTeam(mYear, mTeam)
                Else
                    AddTeamFile(mTeam)
                End If

                ' The new team is read back as the last glTeamDB entry.
                Dim tempTD As c_TeamDB = glTeamDB(glTeamDB.Count - 1)
                ' Compares against every earlier team from index 1, excluding the new last entry.
                ' A match on name, nickname and year removes the new entry and exits before
                ' standings or stats grow, leaving the dialog open.
                For mIndex = 1 To glTeamDB.Count - 2
                    If glTeamDB(mIndex).Name = tempTD.Name Then
                        If glTeamDB(mIndex).Nickname = tempTD.Nickname Then
                            If glTeamDB(mIndex).Year = tempTD.Year Then
                                glTeamDB.RemoveAt(glTeamDB.Count - 1)
                                RooMessage("Duplicate Team", "This team already exists in the season.")
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                ' The team's id equals its position in glTeamDB.
                tempTD.id = glTeamDB.Count - 1
                tempTD.Conf = 0
                tempTD.Div = 0
                glStandingsDB.Add(New c_StandingsDB)
                glStandingsDB(glStandingsDB.Count - 1).id = glTeamDB.Count - 1
                ' ReDim Preserve may change only the last dimension, sized to teams plus
                ' conferences; with 11 team entries and 4 conference entries the upper bound
                ' becomes 10 + 3 = 13.
                ReDim Preserve glTStatsO(200, glTeamDB.Count - 1 + (glConfDB.Count - 1))
                ReDim Preserve glTStatsD(200, glTeamDB.Count - 1 + (glConfDB.Count - 1))
                If glUserOpt.College Then
                    glStandingsConfDB.Add(New c_StandingsDB)
                    glStandingsConfDB(glStandingsConfDB.Count - 1).id = glTeamDB.Count - 1
                End If
                ' Players are added after the team row and standings exist, using the new team's
                ' index.
                If Not fTeamFile(mTeam) Then
                    AddTeamPlayers(mYear, mTeam, glTeamDB.Count - 1, True)
                Else
                    AddTeamFilePlayers(mTeam, glTeamDB.Count - 1, True)
                End If
                CrossUID()
                DisplayUID()

                ' Cross skill is recomputed for each defense entry from index 1 after the new
                ' players are added.
                For mIndex = 1 To glDefDB.Count - 1
                    glDefDB(mIndex).CrossSkill = CrossSkill(mIndex)
                Next

                If glUserOpt.College Then
                    AddTeamUID(Trim(glTeamDB(glTeamDB.Count - 1).AKA), , glTeamDB(glTeamDB.Count - 1).Franchise, glTeamDB.Count - 1, glTeamDB(glTeamDB.Count - 1).Year)
                End If

                SortTeamNames()
                ' Add_Team calls BrightScreen again once ShowDialog returns.
                msg.Close()
                BrightScreen()
            Case 2
                SortTeamNames()
                msg.Close()
                BrightScreen()
        End Select
    End Sub

    ''' <summary>
    ''' Lists the .T10 files of the directory whose index is the negation of mYear, storing each
    ''' full path in the Tag.
    ''' </summary>
    Public Sub ShowTeamTeam()
        With TeamCB
            .Visibility = Windows.Visibility.Visible
            .Items.Clear()

            .Tag = ""
            Dim FilesDir As String = glUserPath & "teams"
            If glUserOpt.College Then FilesDir &= "_C"
            FilesDir &= "\" & TeamDir(-CDbl(mYear))

            Dim temp1 As New System.IO.DirectoryInfo(FilesDir)
            Dim fiInfo As System.IO.FileInfo
            Dim fiArr1 As System.IO.FileInfo() = temp1.GetFiles("*.T10")

            'teams
            Dim TempCBItem As New ComboBoxItem
            TempCBItem.FontSize = GetFontSize(14)
            TempCBItem.Margin = New Thickness(2, 2, 5, 2)
            TempCBItem.Foreground = System.Windows.Media.Brushes.Black
            TempCBItem.Background = New System.Windows.Media.SolidColorBrush(glSkin.Back_L)
            TempCBItem.Content = "Select Team"
            TempCBItem.Visibility = Windows.Visibility.Visible
            TempCBItem.Height = 0
            .Items.Add(TempCBItem)

            For Each fiInfo In fiArr1
                TempCBItem = New ComboBoxItem
                TempCBItem.FontSize = GetFontSize(14)
                TempCBItem.Margin = New Thickness(2, 2, 5, 2)
                TempCBItem.Foreground = System.Windows.Media.Brushes.Black
                TempCBItem.Background = New System.Windows.Media.SolidColorBrush(glSkin.Back_L)
                Dim temp As String = Replace(fiInfo.Name, "_", " ")
                ' Underscores become spaces and the four-character extension is cut, so
                ' "Big_Reds.T10" shows as "Big Reds".
                temp = Left(temp, Len(temp) - 4)
                TempCBItem.Content = temp
                .FontSize = GetFontSize(14)
                .Tag &= fiInfo.FullName & "#"
                .Items.Add(TempCBItem)
            Next

            ' Clearing the items fires AddTeamChange with -1, and selecting the placeholder fires
            ' it with 0; both hide the Add Team button.
            .SelectedIndex = 0

        End With
    End Sub

    ''' <summary>
    ''' Loads the chosen season's team.s10 into SarTD and lists its teams from index 1, sorted by
    ''' AKA and then by Year.
    ''' </summary>
    Public Sub ShowTeamYear()
        With TeamCB
            .Visibility = Windows.Visibility.Visible
            .Items.Clear()
            .Tag = ""

            Dim SarTD As New System.Collections.ObjectModel.Collection(Of c_TeamDB)
            Dim FileDir = glUserPath & fSeasonDir() & "\" & mYear

            LSBinary(SarTD, FileDir & "\team.s10", True)

            ' The shared glGlobal.TeamSort is overwritten here with the identity order 1 to
            ' Count-1; slot 0 is not used.
            ReDim glGlobal.TeamSort(SarTD.Count - 1)
            For mIndex = 1 To (SarTD.Count - 1)
                glGlobal.TeamSort(mIndex) = mIndex
            Next
            Dim tmp As Integer
            Dim sorted As Boolean
            ' Bubble sort on the index array: passes repeat until none swaps, so "B" 1990 ahead of
            ' "A" 1995 is swapped, and two "A" entries are ordered by year.
            Do
                sorted = True
                For SortIndex = 1 To (SarTD.Count - 2)
                    Dim Swap As Boolean = False
                    If SarTD(glGlobal.TeamSort(SortIndex)).AKA > SarTD(glGlobal.TeamSort(SortIndex + 1)).AKA Then Swap = True
                    If SarTD(glGlobal.TeamSort(SortIndex)).AKA = SarTD(glGlobal.TeamSort(SortIndex + 1)).AKA Then
                        If SarTD(glGlobal.TeamSort(SortIndex)).Year > SarTD(glGlobal.TeamSort(SortIndex + 1)).Year Then Swap = True
                    End If
                    If Swap = True Then
                        tmp = glGlobal.TeamSort(SortIndex)
                        glGlobal.TeamSort(SortIndex) = glGlobal.TeamSort(SortIndex + 1)
                        glGlobal.TeamSort(SortIndex + 1) = tmp
                        sorted = False
                    End If
                Next SortIndex
            Loop Until sorted = True

            'teams
            Dim TempCBItem As New ComboBoxItem
            TempCBItem.FontSize = GetFontSize(14)
            TempCBItem.Margin = New Thickness(2, 2, 5, 2)
            TempCBItem.Foreground = System.Windows.Media.Brushes.Black
            TempCBItem.Background = New System.Windows.Media.SolidColorBrush(glSkin.Back_L)
            TempCBItem.Content = "Select Team"
            TempCBItem.Visibility = Windows.Visibility.Visible
            TempCBItem.Height = 0
            .Items.Add(TempCBItem)

            For TeamIndex = 1 To SarTD.Count - 1
                TempCBItem = New ComboBoxItem
                TempCBItem.FontSize = GetFontSize(14)
                TempCBItem.Margin = New Thickness(2, 2, 5, 2)
                TempCBItem.Foreground = System.Windows.Media.Brushes.Black
                TempCBItem.Background = New System.Windows.Media.SolidColorBrush(glSkin.Back_L)
                TempCBItem.Content = SarTD(glGlobal.TeamSort(TeamIndex)).Year & " " & SarTD(glGlobal.TeamSort(TeamIndex)).Name & " " & SarTD(glGlobal.TeamSort(TeamIndex)).Nickname
                .FontSize = GetFontSize(14)
                ' The Tag stores the original SarTD index rather than the sorted position, so
                ' AddTeamChange gets the team's index in the season file.
                .Tag &= Format(glGlobal.TeamSort(TeamIndex), "") & "#"
                .Items.Add(TempCBItem)
            Next

            .SelectedIndex = 0

        End With
    End Sub
End Module
