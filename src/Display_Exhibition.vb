' Builds and runs a modal dialog for setting up a one-off exhibition game between two teams, then
' turns the choices into a new single-game season on disk. DisplayExhibition lays out the controls
' and wires their events. The handlers copy each choice into the module-level fields: name, rules
' year, date, option flags, stadium, and each side's season and team. Choosing a season or team
' folder for a side refills that side's team list, and Save appears only once both sides have a
' team. Ex_GO and Ex_Cancel act on the same shared msg window, so DisplayExhibition must have
' built it first.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input

Module Display_Exhibition
    ''' <summary>
    ''' The dialog window shared by the layout code, Ex_GO and Ex_Cancel; DisplayExhibition replaces
    ''' it each time it runs.
    ''' </summary>
    Dim msg As New w_message
    Dim mInj As Boolean = False
    Dim mDate As Date = Nothing
    ''' <summary>
    ''' Per side (0 visitors, 1 home): either a season name, or a negative team-folder number held
    ''' as a string when a team folder was picked instead.
    ''' </summary>
    Dim mYear(1) As String
    ''' <summary>
    ''' Each side's team list, kept so ShowTeamTeam and ShowTeamYear can refill it later.
    ''' </summary>
    Dim TeamCB(1) As ComboBox
    ''' <summary>
    ''' Per side selected team: a team id for a season pick or a full .T10 file path for a folder
    ''' pick; an empty string means not chosen yet.
    ''' </summary>
    Dim mTeam(1) As String
    ''' <summary>
    ''' Save button, kept hidden until both entries of mTeam are filled.
    ''' </summary>
    Dim mButton As New Border
    Dim mExName As String
    Dim mExRules As String
    Dim mExGameName As String
    Dim mSwapHA As Boolean
    Dim mNight As Boolean
    Dim mNeutral As Boolean
    ''' <summary>
    ''' Set while a team list is being refilled, so ExTeamChange ignores the selection changes that
    ''' the refill causes.
    ''' </summary>
    Dim mBlock As Boolean
    ''' <summary>
    ''' 0 means use the home team's own stadium; any other value is a stadium id taken from the sort
    ''' tables.
    ''' </summary>
    Dim mStadium As Integer

    Public Sub DisplayExhibition()
        ' The grid has iH rows, each 1/28 of the main window height, and the dialog height is
        ' sized to exactly that many rows.
        Dim iH As Integer = 16
        ' Clearing both teams keeps Save hidden until the user picks again.
        mTeam(0) = ""
        mTeam(1) = ""
        mStadium = 0

        msg = New w_message
        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            .Width = glSeasonW.ActualWidth / 3
            .Height = glSeasonW.ActualHeight / 28 * iH

            Dim B As New Grid
            .bdr_message.Child = B

            Dim i As Integer
            For i = 1 To iH
                Dim RD As New RowDefinition
                RD.Height = New GridLength(glSeasonW.ActualHeight / 28)
                B.RowDefinitions.Add(RD)
            Next i

            B.ColumnDefinitions.Add(New ColumnDefinition)
            B.ColumnDefinitions.Add(New ColumnDefinition)

            'Name
            Dim stk As New StackPanel()
            stk.Orientation = Orientation.Vertical
            stk.HorizontalAlignment = HorizontalAlignment.Center
            AddStkTB(stk, "Exhibition Name", 0, "Y")
            Dim T As TextBox = GetTextBox()

            T.HorizontalAlignment = Windows.HorizontalAlignment.Center
            T.Width = glSeasonW.ActualWidth / 8
            mExName = "Exhibition Game"
            T.Text = mExName
            ' Row 0 title spans both columns.
            AddGridTB(B, "Exhibition Game Setup", glGlobal.hbrush, 0, 0, "CB", 15,   , 2)

            stk.Children.Add(T)
            ' The right-column stack spans rows 1 to 8 and holds the name, title, rules year and
            ' option check boxes.
            Grid.SetRow(stk, 1)
            Grid.SetRowSpan(stk, 8)
            Grid.SetColumn(stk, 1)
            B.Children.Add(stk)

            AddHandler T.TextChanged, AddressOf Ex_Name_Change

            AddStkTB(stk, "Game Title (Optional)", 0, "Y")
            T = GetTextBox()

            T.HorizontalAlignment = Windows.HorizontalAlignment.Center
            T.Width = glSeasonW.ActualWidth / 8
            mExGameName = ""
            T.Text = mExGameName
            stk.Children.Add(T)

            AddHandler T.TextChanged, AddressOf Ex_GameName_Change

            AddStkTB(stk, "Rules Year", 0, "Y")
            T = GetTextBox()

            T.Width = glSeasonW.ActualWidth / 12
            ' Free text; Ex_GO converts it with Val, so non-numeric text gives a base year of 0.
            mExRules = "2012"
            T.Text = mExRules
            stk.Children.Add(T)

            AddHandler T.TextChanged, AddressOf Ex_Rules_Change

            ' Each box's Tag is its number, and EditEx_Click toggles the matching flag. The flags
            ' start False to match the unchecked boxes, and because Checked and Unchecked
            ' alternate, toggling keeps them in step.
            For j As Integer = 1 To 3
                Dim CB1 As New CheckBox
                CB1.Foreground = glGlobal.fBrush
                CB1.VerticalAlignment = Windows.VerticalAlignment.Bottom
                CB1.Margin = New Thickness(fGetMargin(15), 0, 0, 0)
                stk.Children.Add(CB1)

                Dim T2 As New TextBlock

                T2.TextWrapping = TextWrapping.Wrap
                T2.FontSize = GetFontSize(16)
                T2.TextWrapping = TextWrapping.Wrap
                T2.VerticalAlignment = VerticalAlignment.Center
                T2.TextAlignment = TextAlignment.Left

                Select Case j
                    Case 1 : T2.Text = "Night Game"
                        CB1.IsChecked = False
                        mNight = False
                    Case 2 : T2.Text = "Neutral Venue"
                        CB1.IsChecked = False
                        mNeutral = False
                    Case 3 : T2.Text = "Enable Injuries"
                        CB1.IsChecked = False
                        mInj = False
                    Case 4 : T2.Text = "Swap H/A Uniforms"
                        CB1.IsChecked = False
                        mSwapHA = False

                End Select
                CB1.Content = T2
                CB1.Tag = Format(j, "")
                AddHandler CB1.Checked, AddressOf EditEx_Click
                AddHandler CB1.Unchecked, AddressOf EditEx_Click

            Next j

            ' Calendar in the left column, rows 1 to 6. mDate starts at today.
            Dim C As New Calendar
            C.SelectionMode = CalendarSelectionMode.SingleDate
            C.SelectedDate = Today
            C.DisplayDate = Today
            mDate = C.DisplayDate
            C.BorderThickness = New Thickness(0)
            C.FontSize = GetFontSize(14)
            AddHandler C.SelectedDatesChanged, AddressOf Ex_Date

            Grid.SetRow(C, 1)
            Grid.SetRowSpan(C, 6)
            B.Children.Add(C)

            Dim CB As ComboBox = GetNewComboBox()
            Dim CBI As New ComboBoxItem

            ' lc 0 builds the visitors column and lc 1 builds the home column.
            For lc As Integer = 0 To 1

                If lc = 0 Then
                    AddGridTB(B, "Visitors", glGlobal.hbrush, 8, lc, "CB", 14)
                Else
                    AddGridTB(B, "Home", glGlobal.hbrush, 8, lc, "CB", 14)
                End If

                CB = GetNewComboBox()
                CBI = New ComboBoxItem
                Dim iA As Integer = 0

                CB = GetNewComboBox()
                CB.Background = New SolidColorBrush(glSkin.Back_L)
                CB.Margin = New Thickness(2)
                CB.FontSize = GetFontSize(14)
                CB.Foreground = Brushes.Black
                CBI = New ComboBoxItem
                CBI.FontSize = GetFontSize(14)
                CBI.Margin = New Thickness(2, 2, 5, 2)
                CBI.Foreground = Brushes.Black
                CBI.Background = New SolidColorBrush(glSkin.Back_L)
                ' Placeholder at index 0 with a height of 0, so it shows as the initial text but
                ' cannot be seen in the drop-down.
                CBI.Content = "Select Season"

                CB.Width = glSeasonW.ActualWidth / 8
                CBI.Visibility = Windows.Visibility.Visible
                CBI.Height = 0
                CB.Items.Add(CBI)
                ' The Tag holds data parallel to the items. The first token is the side, then each
                ' later item adds one token, so token k belongs to item k. For example, visitors
                ' with qualifying seasons 3 and 5 and files only in folder 2 gives "0#3#5#-2#".
                CB.Tag = Format(lc, "") & "#"

                For iA = 0 To glSeasons.Count - 1
                    ' Only seasons that match the pro or college mode and have Type below 8 are
                    ' offered; each one's token is its index into glSeasons.
                    If glUserOpt.College = Not (glSeasons(iA).Pro) And glSeasons(iA).Type < 8 Then
                        CBI = New ComboBoxItem
                        CBI.FontSize = GetFontSize(14)
                        CBI.Margin = New Thickness(2, 2, 5, 2)
                        CBI.Foreground = Brushes.Black
                        CBI.Background = New SolidColorBrush(glSkin.Back_L)
                        CBI.Content = glSeasons(iA).Name
                        msg.FontSize = GetFontSize(14)

                        CB.Tag += Format(iA, "") & "#"
                        CB.Items.Add(CBI)
                    End If
                Next iA

                ' Team folders 1 to 34 from TeamDir are listed only if they hold at least one .T10
                ' file. Each token is the negated folder number, so ExSeasonChange can tell
                ' folders from seasons.
                For iA = 1 To 34

                    Dim sF As String = glUserPath & "teams"
                    If glUserOpt.College Then
                        sF = sF & "_C"
                    End If
                    sF = sF & "\" & TeamDir(iA)
                    Dim D1 As New IO.DirectoryInfo(sF)
                    Dim F2 As IO.FileInfo() = D1.GetFiles("*.T10")
                    If F2.Length > 0 Then

                        CBI = New ComboBoxItem
                        CBI.FontSize = GetFontSize(14)
                        CBI.Margin = New Thickness(2, 2, 5, 2)
                        CBI.Foreground = Brushes.Black
                        CBI.Background = New SolidColorBrush(glSkin.Back_L)
                        CBI.Content = "Team - " & TeamDir(iA)
                        msg.FontSize = GetFontSize(14)
                        CB.Tag += Format(-iA, "") & "#"
                        CB.Items.Add(CBI)
                    End If

                Next iA
                ' The placeholder is selected before the handler is attached, so this does not
                ' fire ExSeasonChange.
                CB.SelectedIndex = 0
                Grid.SetRow(CB, 9)
                Grid.SetColumn(CB, lc)
                B.Children.Add(CB)

                AddHandler CB.SelectionChanged, AddressOf ExSeasonChange

                ' The row 10 team list stays hidden until a season or folder is chosen for that
                ' side.
                TeamCB(lc) = GetNewComboBox()
                TeamCB(lc).Background = New SolidColorBrush(glSkin.Back_L)
                TeamCB(lc).Margin = New Thickness(2)
                TeamCB(lc).FontSize = GetFontSize(14)
                TeamCB(lc).Width = glSeasonW.ActualWidth / 8

                TeamCB(lc).Foreground = Brushes.Black
                TeamCB(lc).Visibility = Windows.Visibility.Hidden

                Grid.SetRow(TeamCB(lc), 10)
                Grid.SetColumn(TeamCB(lc), lc)
                B.Children.Add(TeamCB(lc))

                AddHandler TeamCB(lc).SelectionChanged, AddressOf ExTeamChange

            Next lc

            AddGridTB(B, "Select Stadium", glGlobal.hbrush, 11, 0, "CB", 17,   , 2)
            CB = GetNewComboBox()
            CB.Background = New SolidColorBrush(glSkin.Back_L)
            CB.Margin = New Thickness(2)
            CB.FontSize = GetFontSize(14)
            CB.Foreground = Brushes.Black
            B.Children.Add(CB)
            Grid.SetRow(CB, 12)
            Grid.SetColumnSpan(CB, 2)

            CBI = New ComboBoxItem
            CB.Width = glSeasonW.ActualWidth / 4
            ' Highest stadium index for the current mode; index 0 of the stadium DB is skipped and
            ' the list starts at 1.
            Dim lStad As Integer
            lStad = glStadiumsPDB.Count - 1
            If glUserOpt.College Then lStad = glStadiumsCDB.Count - 1

            CBI = New ComboBoxItem
            CBI.FontSize = GetFontSize(14)
            CBI.Margin = New Thickness(2, 2, 5, 2)
            CBI.Foreground = Brushes.Black
            CBI.Background = New SolidColorBrush(glSkin.Back_L)
            ' Tag 0 corresponds to mStadium 0, meaning the home team's own stadium.
            CBI.Content = "Home Team Stadium"
            CBI.Tag = "0"
            CB.Items.Add(CBI)
            For lc As Integer = 1 To lStad

                CBI = New ComboBoxItem
                CBI.FontSize = GetFontSize(14)
                CBI.Margin = New Thickness(2, 2, 5, 2)
                CBI.Foreground = Brushes.Black
                CBI.Background = New SolidColorBrush(glSkin.Back_L)

                Dim lt As Integer = 0
                If glUserOpt.College Then
                    ' The sort table turns list position lc into a stadium id; EditExStadium
                    ' repeats this mapping from the selected index.
                    lt = glStadiumSortC(lc)
                Else
                    lt = glStadiumSortP(lc)
                End If
                CBI.Content = GetStadiumName(lt)
                CBI.Tag = lt
                CB.Items.Add(CBI)
            Next lc
            CB.SelectedIndex = 0
            AddHandler CB.SelectionChanged, AddressOf EditExStadium

            Dim stpX As New StackPanel
            Grid.SetRow(stpX, 14)
            Grid.SetColumnSpan(stpX, 2)
            stpX.Orientation = Orientation.Horizontal
            stpX.HorizontalAlignment = Windows.HorizontalAlignment.Center
            B.Children.Add(stpX)
            stpX.Children.Add(AddButton("Save", "", 36, 0, 0, True, , , , , , CInt(glSeasonW.ActualWidth / 15)))
            ' The Save button is the last child just added.
            mButton = stpX.Children(stpX.Children.Count - 1)
            mButton.Visibility = Windows.Visibility.Hidden

            stpX.Children.Add(AddButton("Cancel", "", 37, 0, 0, True, , , , , , CInt(glSeasonW.ActualWidth / 15)))


        End With
        msg.Owner = glSeasonW
        ' ShowDialog blocks until Ex_GO or Ex_Cancel closes msg.
        msg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Turns the selected position into a stadium id using the same sort table that filled the
    ''' list, while position 0 stays 0. For example, picking index 3 in pro mode sets mStadium to
    ''' glStadiumSortP(3).
    ''' </summary>
    Sub EditExStadium(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        mStadium = sender.selectedindex
        If mStadium > 0 Then
            If glUserOpt.College Then
                mStadium = glStadiumSortC(mStadium)
            Else
                mStadium = glStadiumSortP(mStadium)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Toggles the flag whose number is in the sender's Tag. It is attached to both Checked and
    ''' Unchecked, so each click flips the flag once.
    ''' </summary>
    Public Sub EditEx_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Select Case CType(sender, FrameworkElement).Tag
            Case "1"
                mNight = Not mNight
            Case "2"
                mNeutral = Not mNeutral
            Case "3"
                mInj = Not mInj
            Case "4"
                mSwapHA = Not mSwapHA
        End Select
    End Sub

    ''' <summary>
    ''' Maps folder numbers 1 to 34 to subfolder names under the teams folder; any other number
    ''' returns an empty string. Callers pass the loop counter, or the negation of a negative mYear
    ''' token.
    ''' </summary>
    Public Function TeamDir(iLoop As Integer) As String
        Dim sTeam As String = ""
        Select Case iLoop
            Case 1 : sTeam = "1900-1949"
            Case 2 : sTeam = "1950-1959"
            Case 3 : sTeam = "1960-1969"
            Case 4 : sTeam = "1970-1979"
            Case 5 : sTeam = "1980-1989"

            Case 6 : sTeam = "1990-1994"
            Case 7 : sTeam = "1995-1999"
            Case 8 : sTeam = "2000"
            Case 9 : sTeam = "2001"
            Case 10 : sTeam = "2002"
            Case 11 : sTeam = "2003"
            Case 12 : sTeam = "2004"
            Case 13 : sTeam = "2005"
            Case 14 : sTeam = "2006"
            Case 15 : sTeam = "2007"
            Case 16 : sTeam = "2008"
            Case 17 : sTeam = "2009"
            Case 18 : sTeam = "2010"
            Case 19 : sTeam = "2011"
            Case 20 : sTeam = "2012"
            Case 21 : sTeam = "2013"
            Case 22 : sTeam = "2014"
            Case 23 : sTeam = "2015"
            Case 24 : sTeam = "2016"
            Case 25 : sTeam = "2017"
            Case 26 : sTeam = "2018"
            Case 27 : sTeam = "2019"
            Case 28 : sTeam = "2020"
            Case 29 : sTeam = "2021"
            Case 30 : sTeam = "2022"
            Case 31 : sTeam = "2023"
            Case 32 : sTeam = "2024"
            Case 33 : sTeam = "2025"
            Case 34 : sTeam = "Other"
        End Select
        Return sTeam
    End Function

    ''' <summary>
    ''' True if Name contains any character that is invalid in a file name. An empty name returns
    ''' False, so Ex_GO tests for a blank name separately.
    ''' </summary>
    Public Function IsInvalidDir(ByVal Name As String) As Boolean

        Dim InvalidChars() = IO.Path.GetInvalidFileNameChars()
        For Each C In InvalidChars
            'If the name contains an invalid character
            If InStr(Name, C) > 0 Then
                Return True
            End If
        Next
        Return False

    End Function

    Public Sub Ex_GO()
        ' The name becomes the season folder name, so it must be usable as a directory.
        If IsInvalidDir(mExName) OrElse Trim(mExName) = "" Then
            RooMessage("Exhibition Creation", "Invalid Season Name (<>:" & Chr(34) & "/\|?*$@)", "Please enter new name")
            Return
        End If
        If IO.Directory.Exists(glUserPath & fGetSeasonDir() & "\" & mExName) Then
            RooMessage("Exhibition Creation", "Exhibition game already exists", "Overwrite?", 1)
            ' A MessageReturn of 2 from the overwrite question abandons creation; any other answer
            ' goes on and overwrites.
            If glGlobal.MessageReturn = 2 Then
                Return
            End If
        End If

        With msg

            ' Reuses the open dialog as a progress panel. V9Msg points to the last TextBlock added
            ' (row 2) and is refreshed between stages.
            .bdr_message.Child = Nothing
            Dim B As New Grid
            .bdr_message.Child = B

            For j As Integer = 0 To 4
                Dim C As New RowDefinition
                B.RowDefinitions.Add(C)
            Next j

            AddGridTB(B, "Exhibition Creation", New SolidColorBrush(glSkin.High), 0, 0)
            AddGridTB(B, "", glGlobal.fBrush, 1)
            AddGridTB(B, "", glGlobal.fBrush, 2, 0, "CI")

            glGlobal.V9Msg = B.Children(B.Children.Count - 1)
            glGlobal.V9Msg.Text = "Creating"
            glGlobal.V9Msg.Refresh()

            ' glGlobal.Year also serves as the season folder name used in every path below.
            glGlobal.Year = mExName

            glSeasonRules = New c_SeasonRulesDB
            glSeasonOpt = New c_SeasonOptionsDB
            ' BaseYear is set before OptionsFromYearSet runs.
            glSeasonRules.BaseYear = Val(mExRules)
            OptionsFromYearSet()
            glSeasonOpt.Exhibition = True
            glGlobalOpt.SATLineGames = 20
            LoadGlobalOptions()

            ' An existing season with the same name is deleted before its folders are recreated.
            If IO.Directory.Exists(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year) Then
                DeleteSeason(glGlobal.Year)
            End If

            CreateDir(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year)
            CreateDir(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Boxscore")
            CreateDir(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\SaveGame")
            CreateDir(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Stats")

            'Reset DB
            glPlayersDB.Clear()
            glPlayersDB.Add(New c_PlayersDB)
            glDefDB.Clear()
            glDefDB.Add(New c_PlayersDefDB)
            glTeamDB.Clear()
            glTeamDB.Add(New c_TeamDB)
            glTeamDB(glTeamDB.Count - 1).PlayCalling = New c_PlayCalling
            glScheduleDB.Clear()
            glScheduleDB.Add(New c_ScheduleDB)
            glScheduleDB.Add(New c_ScheduleDB)
            glScheduleNos.Clear()
            glScheduleNos.Add(0)
            glScheduleNos.Add(1)

            For lc As Integer = 0 To 1
                ' Each side is added either from a season (season in mYear, id in mTeam) or from a
                ' .T10 file (path in mTeam). It then gets id lc+1 and is placed in conference 1,
                ' division 1.
                If fTeamFile(mTeam(lc)) = False Then
                    AddTeam(mYear(lc), CInt(mTeam(lc)))
                Else
                    AddTeamFile(mTeam(lc))
                End If
                glTeamDB(lc + 1).id = lc + 1
                glTeamDB(lc + 1).Conf = 1
                glTeamDB(lc + 1).Div = 1
                If fTeamFile(mTeam(lc)) = False Then
                    AddTeamPlayers(mYear(lc), CInt(mTeam(lc)), lc + 1, False)
                Else
                    AddTeamFilePlayers(mTeam(lc), lc + 1, False)
                End If
            Next

            glSeasonOpt.Day = mDate.Day
            glSeasonOpt.Month = mDate.Month
            glSeasonOpt.Year = mDate.Year

            ' The single scheduled game has t(0) as visiting team 1 and t(1) as home team 2.
            With glScheduleDB(1)
                .Day = mDate.Day
                .id = 1
                .Month = mDate.Month
                .Year = mDate.Year
                .Week = 1
                .Name = mExGameName
                .WeekDay = mDate.DayOfWeek
                .t(0) = 1
                .t(1) = 2
                .Night = mNight
                .Neutral = mNeutral
                .SwapHA = mSwapHA
                ' With no stadium chosen, team 2's stadium is used; the Neutral flag is stored
                ' separately and does not change this choice.
                If mStadium = 0 Then
                    .Stadium = glTeamDB(2).Stadium
                Else
                    .Stadium = mStadium
                End If
                .Weather.Cloud = -99
            End With

            SetWeatherForecast()

            ' Index 0 is a placeholder, and entry 1 is the "Exhibition" division and conference
            ' that match the Conf and Div of 1 given to both teams.
            glDivDB.Clear()
            glDivDB.Add(New c_DivDB)
            glDivDB.Add(New c_DivDB)
            glDivDB(1).Conf = 1
            glDivDB(1).Name = "Exhibition"
            glDivDB(1).sName = "Ex"
            glConfDB.Clear()
            glConfDB.Add(New c_ConfDB)
            glConfDB.Add(New c_ConfDB)
            glConfDB(1).Name = "Exhibition"
            glConfDB(1).sName = "Ex"

            glGlobal.V9Msg.Text = "Resetting"
            glGlobal.V9Msg.Refresh()

            Dim lm As Integer

            'Remove cross training for extra players
            For lm = 1 To glPlayersDB.Count - 1
                glPlayersDB(lm).CrossDef = 0
            Next lm

            'Refresh the cross training into the def db
            For lm = 1 To glDefDB.Count - 1
                glDefDB(lm).CrossSkill = CrossSkill(lm)
            Next lm

            ' CheckQB runs after each UID step and again before ResetSeason.
            CheckQB()

            ResetUIDFull()

            CheckQB()

            CrossUID()

            CheckQB()

            DisplayUID()

            CheckQB()

            'Check this one here for QBs
            CheckQB()

            ResetSeason()

            glGlobal.V9Msg.Text = "Saving"
            glGlobal.V9Msg.Refresh()

            ' The season is saved first. GetSeasons then refreshes the season list, and only after
            ' the dialog closes is the season loaded back and season menu 1 shown.
            LoadSaveSeason(False)

            'Get the new file date
            GetSeasons()

            msg.Close()
            ' The wait cursor covers the reload and is cleared once the menu is set.
            Mouse.SetCursor(Cursors.Wait)
            LoadSaveSeason(True, False)
            glGlobal.Menu = 1
            SetSeasonMenu(1)

            Mouse.SetCursor(Nothing)
        End With

    End Sub

    ''' <summary>
    ''' Closes the dialog. The fields keep their values until DisplayExhibition resets them on its
    ''' next run.
    ''' </summary>
    Public Sub Ex_Cancel()
        msg.Close()
    End Sub

    ''' <summary>
    ''' Reads the side from Tag token 0 and the chosen item's data from token SelectedIndex. A
    ''' negative token is a team folder: it is stored as-is in mYear and ShowTeamTeam lists that
    ''' folder's files. Otherwise the token is a glSeasons index: its name is stored and
    ''' ShowTeamYear lists that season's teams. For example, Tag "1#4#-3#" with index 2 sets
    ''' mYear(1) to "-3". In both cases the side's team is cleared and Save is hidden.
    ''' </summary>
    Public Sub ExSeasonChange(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim sSplit() As String = Split(CStr(CType(sender, FrameworkElement).Tag), "#")
        If Val(sSplit(sender.selectedindex)) < 0 Then
            mYear(Val(sSplit(0))) = Val(sSplit(sender.selectedindex))
            mTeam(Val(sSplit(0))) = ""
            ShowTeamTeam(Val(sSplit(0)))
        Else
            mYear(Val(sSplit(0))) = glSeasons(Val(sSplit(sender.selectedindex))).Name
            mTeam(Val(sSplit(0))) = ""
            ShowTeamYear(Val(sSplit(0)))
        End If
        mButton.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Ignored while mBlock is set. For a folder pick (negative mYear) the stored token is the file
    ''' path string; otherwise it is the team id passed through Val. Save shows only when both sides
    ''' have a team.
    ''' </summary>
    Public Sub ExTeamChange(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        If mBlock Then
            Return
        End If
        Try
            Dim sSplit() As String = Split(CStr(CType(sender, FrameworkElement).Tag), "#")

            If Val(mYear(Val(sSplit(0)))) < 0 Then
                mTeam(Val(sSplit(0))) = sSplit(sender.selectedindex)
            Else
                mTeam(Val(sSplit(0))) = Val(sSplit(sender.selectedindex))
            End If

            If mTeam(0) <> "" And mTeam(1) <> "" Then
                mButton.Visibility = Windows.Visibility.Visible
            Else
                mButton.Visibility = Windows.Visibility.Hidden
            End If
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Fills side iW's team list with the .T10 files of the folder numbered -mYear(iW). Each item
    ''' text is the file name with underscores turned into spaces and the last four characters
    ''' removed, so "Big_City.T10" shows as "Big City". The Tag holds the side, then each file's
    ''' full path.
    ''' </summary>
    Sub ShowTeamTeam(ByVal iW As Integer)
        Dim CB As ComboBox
        CB = TeamCB(iW)
        CB.Visibility = Windows.Visibility.Visible
        CB.Items.Clear()
        CB.Tag = ""

        Dim sF As String = glUserPath & "teams"
        If glUserOpt.College Then
            sF = sF & "_C"
        End If
        sF = sF & "\" & TeamDir(-mYear(iW))

        Dim DirInfo As New IO.DirectoryInfo(sF)
        Dim F2 As IO.FileInfo() = DirInfo.GetFiles("*.T10")

        Dim CBI As ComboBoxItem

        CBI = New ComboBoxItem
        CBI.FontSize = GetFontSize(14)
        CBI.Margin = New Thickness(2, 2, 5, 2)
        CBI.Foreground = Brushes.Black
        CBI.Background = New SolidColorBrush(glSkin.Back_L)
        CBI.Content = "Select Team"

        CBI.Visibility = Windows.Visibility.Visible
        CBI.Height = 0
        CB.Items.Add(CBI)
        CB.Tag = Format(iW, "") & "#"


        For Each FF In F2
            CBI = New ComboBoxItem
            CBI.FontSize = GetFontSize(14)
            CBI.Margin = New Thickness(2, 2, 5, 2)
            CBI.Foreground = Brushes.Black
            CBI.Background = New SolidColorBrush(glSkin.Back_L)

            Dim s As String = Replace(FF.Name, "_", " ")
            s = Left(s, Len(s) - 4)
            CBI.Content = s
            CB.FontSize = GetFontSize(14)
            CB.Tag += FF.FullName & "#"
            CB.Items.Add(CBI)

        Next FF

        ' mBlock stops the reset to the placeholder from reaching ExTeamChange.
        mBlock = True
        CB.SelectedIndex = 0
        mBlock = False

        CB = Nothing

    End Sub

    ''' <summary>
    ''' Loads the season's team.s10 into glTeamDB, replacing the global list, which Ex_GO clears
    ''' again before building the game. After SortTeamNames, teams are listed in glGlobal.TeamSort
    ''' order. Tag token k is TeamSort(k), the team id for item k. mBlock is held for the whole
    ''' refill.
    ''' </summary>
    Sub ShowTeamYear(ByVal iW As Integer)
        mBlock = True
        Dim CB As ComboBox
        CB = TeamCB(iW)

        CB.Visibility = Windows.Visibility.Visible
        CB.Items.Clear()

        CB.Tag = ""

        Dim sF As String = glUserPath & fSeasonDir() & "\" & mYear(iW)

        LSBinary(glTeamDB, sF & "\team.s10", True)

        SortTeamNames()
        Dim CBI As ComboBoxItem
        CBI = New ComboBoxItem
        CBI.FontSize = GetFontSize(14)
        CBI.Margin = New Thickness(2, 2, 5, 2)
        CBI.Foreground = Brushes.Black
        CBI.Background = New SolidColorBrush(glSkin.Back_L)
        CBI.Content = "Select Team"

        CBI.Visibility = Windows.Visibility.Visible
        CBI.Height = 0
        CB.Items.Add(CBI)
        CB.Tag = Format(iW, "") & "#"

        For lc As Integer = 1 To glTeamDB.Count - 1

            CBI = New ComboBoxItem
            CBI.FontSize = GetFontSize(14)
            CBI.Margin = New Thickness(2, 2, 5, 2)
            CBI.Foreground = Brushes.Black
            CBI.Background = New SolidColorBrush(glSkin.Back_L)
            CBI.Content = glTeamDB(glGlobal.TeamSort(lc)).Year & " " & glTeamDB(glGlobal.TeamSort(lc)).Name & " " & glTeamDB(glGlobal.TeamSort(lc)).Nickname
            CB.FontSize = GetFontSize(14)
            CB.Tag += Format(glGlobal.TeamSort(lc), "") & "#"
            CB.Items.Add(CBI)

        Next lc


        CB.SelectedIndex = 0

        CB = Nothing
        mBlock = False
    End Sub

    ''' <summary>
    ''' Only a selected date updates mDate; clearing the selection keeps the previous date.
    ''' </summary>
    Public Sub Ex_Date(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)

        If CType(sender, Controls.Calendar).SelectedDate.HasValue Then mDate = CType(sender, Controls.Calendar).SelectedDate.Value

    End Sub

    ''' <summary>
    ''' The text handlers copy each box into its field on every change, and Ex_GO reads the fields
    ''' only when saving.
    ''' </summary>
    Private Sub Ex_Rules_Change(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs)
        e.Handled = True
        mExRules = sender.text
    End Sub

    Private Sub Ex_Name_Change(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs)
        e.Handled = True
        mExName = sender.text
    End Sub
    Private Sub Ex_GameName_Change(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs)
        e.Handled = True
        mExGameName = sender.text
    End Sub

    ''' <summary>
    ''' Shared styling for the dialog's text boxes; callers set width and alignment afterwards.
    ''' </summary>
    Public Function GetTextBox() As TextBox

        Dim T As New TextBox
        T.Background = New SolidColorBrush(glSkin.Back_VD)
        T.Foreground = New SolidColorBrush(glSkin.Fore)
        T.VerticalAlignment = Windows.VerticalAlignment.Bottom
        T.HorizontalAlignment = Windows.HorizontalAlignment.Left
        T.FontSize = GetFontSize(16)
        T.HorizontalContentAlignment = Windows.HorizontalAlignment.Left
        T.Margin = New Thickness(GetThickness(1))
        Return T

    End Function


End Module
