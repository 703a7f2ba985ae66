' Builds a playoff-only season from the finished regular season's champions and wildcards.
' PopulateAutoPlayoff fills the shared glSeasonCreation record with a start date and per-year
' defaults. ShowAutoPlayoff then opens a modal dialog whose controls write their changes back into
' glSeasonCreation through the handlers below. Its Create button runs SetUpAutoPlayoff, which
' places teams into bracket slots taken from layout files, clears the season, builds one playoff
' conference and division, creates the playoff and carries selected options and rules into it.
' Every dialog control reads its starting value from glSeasonCreation, so PopulateAutoPlayoff must
' run first.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Grid
Imports System.Windows.Input
Imports System.Windows.Media

Module Create_AutoPlayoff

    ''' <summary>
    ''' Held at module level so PlayoffAP_Create can close the window that ShowAutoPlayoff opened.
    ''' </summary>
    Dim msg As New w_message

    Public Sub PopulateAutoPlayoff()
        ' Each line is colon-separated: a year key, the wildcard count, the title game name, then
        ' optionally eight stadium fields.
        Dim sr As New IO.FileStream(glPath & "data\playoff\auto_playoffs.dat", IO.FileMode.Open, IO.FileAccess.Read)
        Dim r As New IO.StreamReader(sr)
        Dim switch() As String

        ' A fresh record is created on every call, so values from an earlier creation do not carry
        ' over.
        glSeasonCreation = New c_SeasonCreation
        glSeasonCreation.NoTeams = 62

        With glSeasonCreation
            ' The start date comes from the last entry in glScheduleDB, so the schedule must hold
            ' at least one game.
            .Day = glScheduleDB(glScheduleDB.Count - 1).Day
            .Month = glScheduleDB(glScheduleDB.Count - 1).Month
            .Year = glScheduleDB(glScheduleDB.Count - 1).Year

            ' The playoffs start one week after the last scheduled game.
            .Day += 7

            ' Rollover is checked only past day 28, since no month is shorter. February is always
            ' treated as 28 days. For example, a last game on December 28 gives day 35, which
            ' becomes January 4 of the next year.
            If .Day > 28 Then
                Select Case .Month
                    Case 4, 6, 9, 11
                        If .Day > 30 Then
                            .Day -= 30
                            .Month += 1
                            If .Month > 12 Then
                                .Month = 1
                                .Year += 1
                            End If
                        End If
                    Case 2
                        If .Day > 28 Then
                            .Day -= 28
                            .Month += 1
                            If .Month > 12 Then
                                .Month = 1
                                .Year += 1
                            End If
                        End If
                    Case Else
                        If .Day > 31 Then
                            .Day -= 31
                            .Month += 1
                            If .Month > 12 Then
                                .Month = 1
                                .Year += 1
                            End If
                        End If
                End Select
            End If
        End With

        ' Every line is scanned, so a later matching line overwrites an earlier one. If no line
        ' matches, WC, TitleGame and ChampStadium keep the defaults of the new record.
        While r.EndOfStream = False
            switch = Split(r.ReadLine, ":")

            If switch(0) = glGlobal.Year Then
                glSeasonCreation.WC = Val(switch(1))
                glSeasonCreation.TitleGame = switch(2)
                ' Stadium data is optional, but once present it is read through index 10, so such
                ' lines need all eleven fields.
                If UBound(switch) > 2 Then
                    Dim s As New c_StadiumDB
                    With s
                        .Team = switch(3)
                        .Capacity = Val(switch(4))
                        .City = switch(5)
                        .Name = switch(6)
                        .Surface = Val(switch(7))
                        .Weather = Val(switch(8))
                        .Dome = Val(switch(9))
                        .Years = switch(10)
                    End With
                    ' The stadium described in the file is resolved to an id and stored. Only then
                    ' are the stadiums sorted, ahead of the venue list the dialog builds from
                    ' glStadiumSortC or glStadiumSortP.
                    glSeasonCreation.ChampStadium = FindStadiumID(s)
                    SortStadiums(glUserOpt.College)
                End If
            End If

        End While

        r.Close()
        sr.Close()

        ShowAutoPlayoff()
    End Sub

    Public Sub ShowAutoPlayoff()

        ' A new window is built on every call, and msg is replaced so the button handler closes
        ' this instance.
        msg = New w_message
        With msg
            Dim gridMessage As New Grid
            .bdr_message.Child = gridMessage

            SetMsgFormat(msg)

            .AllowsTransparency = True
            .Background = New SolidColorBrush(Colors.Transparent)

            .bdr_message.CornerRadius = New CornerRadius(GetThickness(30), GetThickness(30), _
                                                  GetThickness(10), GetThickness(10))

            .bdr_message.Background = GetSkinBrushTB()

            ' Message Box
            SetGrid(gridMessage, 16, 2, 0, "11")

            .Width = glSeasonW.ActualWidth / 3.2

            AddGridTB(gridMessage, "Create Auto Playoff", New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 3, "", "", 0, 0, 0)

            AddGridTB(gridMessage, "Championship Game Name", New SolidColorBrush(glSkin.High), 1, 0, "C", 16, 1, 3, "", "", 0, 0, 0)

            Dim gtbChampName As New TextBox

            gtbChampName.Background = New SolidColorBrush(glSkin.Back_VD)
            gtbChampName.Foreground = New SolidColorBrush(glSkin.Fore)

            gtbChampName.VerticalAlignment = Windows.VerticalAlignment.Bottom
            gtbChampName.HorizontalAlignment = Windows.HorizontalAlignment.Center
            gtbChampName.FontSize = GetFontSize(14, False)
            gtbChampName.HorizontalContentAlignment = Windows.HorizontalAlignment.Left
            gtbChampName.Margin = New Thickness(GetThickness(5))
            gtbChampName.Width = glSeasonW.ActualWidth / 6

            SetRow(gtbChampName, 2)
            SetColumn(gtbChampName, 0)
            SetColumnSpan(gtbChampName, 2)

            ' The box starts with the title read from the data file. The handler is attached
            ' afterwards, so the initial text does not trigger AP_Name_Change.
            gtbChampName.Text = glSeasonCreation.TitleGame

            gridMessage.Children.Add(gtbChampName)

            AddHandler gtbChampName.TextChanged, AddressOf AP_Name_Change

            ' Add 7 radiobuttons + 0

            Dim confcount(16) As Integer

            ' Counts divisions per conference. Index 0 of glDivDB is skipped, and Conf values must
            ' stay within 0 to 16.
            For i As Integer = 1 To glDivDB.Count - 1
                confcount(glDivDB(i).Conf) += 1
            Next
            Dim maxc As Integer = 0
            For i As Integer = 1 To 16
                If confcount(i) > maxc Then maxc = confcount(i)
            Next
            ' Caps the wildcard choices at 8 minus the largest division count, never more than 7.
            ' With four divisions in the largest conference, radio buttons 0 to 4 are offered in
            ' rows 4 to 8.
            Dim maxwc As Integer = 8 - maxc
            If maxwc > 7 Then maxwc = 7

            ' Wildcard choice is offered only when Playoff_Stadium is zero or positive. In the
            ' negative mode, SetUpAutoPlayoff takes wildcards from AutoPlayoffWC.dat instead.
            If glSeasonOpt.Playoff_Stadium >= 0 Then
                AddGridTB(gridMessage, "# Wildcard", New SolidColorBrush(glSkin.High), 3, 0, "C", 16, 1, 1, "", "", 0, 0, 0)

                For i As Integer = 0 To maxwc
                    Dim radioW As RadioButton = GetOptionsRadioButton(Format(i, ""))
                    radioW.Tag = Format(i, "")
                    radioW.GroupName = "WC"
                    radioW.HorizontalAlignment = Windows.HorizontalAlignment.Center
                    ' IsChecked is set before the handler is attached, so marking the current
                    ' value does not call WC_Checked.
                    radioW.IsChecked = (glSeasonCreation.WC = i)
                    AddHandler radioW.Checked, AddressOf WC_Checked
                    SetRow(radioW, 4 + i)
                    gridMessage.Children.Add(radioW)
                Next
            End If

            ' Without the wildcard column, the date and bye controls move into column 0.
            Dim iCol As Integer = 1
            If glSeasonOpt.Playoff_Stadium < 0 Then iCol = 0

            AddGridTB(gridMessage, "Start Date", New SolidColorBrush(glSkin.High), 3, iCol, "L", 16, 1, 1, "", "", 0, 0, 0)

            Dim spDateFriday As New StackPanel

            Dim gridDate As New Grid

            SetGrid(gridDate, 1, 2, 0, "11")
            SetRow(gridDate, 4)
            SetColumn(gridDate, iCol)
            gridMessage.Children.Add(gridDate)

            AddGridTB(gridDate, "M: ", New SolidColorBrush(glSkin.Fore), 0, 0, "L", 16, 1, 1, "", "", 0, 0, 0)

            Dim gtbdate As TextBox = GetTextBox()

            gtbdate.TextAlignment = Windows.TextAlignment.Right
            gtbdate.HorizontalAlignment = Windows.HorizontalAlignment.Left
            gtbdate.Width = glSeasonW.ActualWidth / 30
            ' Zero counts as unset and is replaced by today's date part. The day and year boxes
            ' below follow the same rule.
            If glSeasonCreation.Month = 0 Then
                glSeasonCreation.Month = Today.Month
            End If
            gtbdate.Text = glSeasonCreation.Month
            AddHandler gtbdate.TextChanged, AddressOf Season_Month_Change
            SetColumn(gtbdate, 1)
            gridDate.Children.Add(gtbdate)

            gridDate = New Grid

            SetGrid(gridDate, 1, 2, 0, "11")
            SetRow(gridDate, 5)
            SetColumn(gridDate, iCol)
            gridMessage.Children.Add(gridDate)

            AddGridTB(gridDate, "D: ", New SolidColorBrush(glSkin.Fore), 0, 0, "L", 16, 1, 1, "", "", 0, 0, 0)

            gtbdate = GetTextBox()

            gtbdate.TextAlignment = Windows.TextAlignment.Right
            gtbdate.HorizontalAlignment = Windows.HorizontalAlignment.Left
            gtbdate.Width = glSeasonW.ActualWidth / 30
            If glSeasonCreation.Day = 0 Then
                glSeasonCreation.Day = Today.Day
            End If
            gtbdate.Text = glSeasonCreation.Day
            AddHandler gtbdate.TextChanged, AddressOf Season_Day_Change
            SetColumn(gtbdate, 1)
            gridDate.Children.Add(gtbdate)

            gridDate = New Grid

            SetGrid(gridDate, 1, 2, 0, "11")
            SetRow(gridDate, 6)
            SetColumn(gridDate, iCol)
            gridMessage.Children.Add(gridDate)

            AddGridTB(gridDate, "Y: ", New SolidColorBrush(glSkin.Fore), 0, 0, "L", 16, 1, 1, "", "", 0, 0, 0)

            gtbdate = GetTextBox()

            gtbdate.TextAlignment = Windows.TextAlignment.Right
            gtbdate.HorizontalAlignment = Windows.HorizontalAlignment.Left
            gtbdate.Width = glSeasonW.ActualWidth / 25
            If glSeasonCreation.Year = 0 Then
                glSeasonCreation.Year = Today.Year
            End If
            ' This handler is attached before Text is assigned, so Season_Year_Change runs once
            ' with the initial year. The month and day handlers are attached after their text is
            ' set.
            AddHandler gtbdate.TextChanged, AddressOf Season_Year_Change
            gtbdate.Text = glSeasonCreation.Year
            SetColumn(gtbdate, 1)
            gridDate.Children.Add(gtbdate)

            Dim chkByeWeek As New CheckBox
            SetRow(chkByeWeek, 8)
            SetColumn(chkByeWeek, iCol)
            gridMessage.Children.Add(chkByeWeek)
            With chkByeWeek
                .Foreground = glGlobal.fBrush
                .VerticalAlignment = Windows.VerticalAlignment.Bottom
                .Margin = New Windows.Thickness(fGetMargin(15), 0, 0, 0)
                Dim tb2 As New TextBlock
                With tb2
                    .TextWrapping = TextWrapping.Wrap
                    .FontSize = GetFontSize(16, False)
                    .TextWrapping = Windows.TextWrapping.Wrap
                    .VerticalAlignment = Windows.VerticalAlignment.Center
                    .TextAlignment = Windows.TextAlignment.Left
                    .Text = "Bye Week"
                End With
                ' IsChecked matches Bye before both handlers are attached. APBye_Click can
                ' therefore toggle Bye rather than read the box.
                .IsChecked = glSeasonCreation.Bye
                .Content = tb2
                AddHandler .Checked, AddressOf APBye_Click
                AddHandler .Unchecked, AddressOf APBye_Click


            End With

            AddGridTB(gridMessage, "Championship Game Venue", New SolidColorBrush(glSkin.High), 12, 0, "CB", 16, 1, 3, "", "", 0, 0, 0)

            Dim cmbstadium As ComboBox = GetNewComboBox()

            cmbstadium.Background = New SolidColorBrush(glSkin.Back_L)
            cmbstadium.Margin = New Thickness(2)
            cmbstadium.FontSize = GetFontSize(14, False)
            cmbstadium.Foreground = Brushes.Black

            Dim cbi As New ComboBoxItem

            cmbstadium.MinWidth = glSeasonW.ActualWidth / 4

            ' Uses the college or the pro stadium list, whichever matches glUserOpt.College.
            Dim max As Integer = glStadiumsPDB.Count - 1
            If glUserOpt.College Then max = glStadiumsCDB.Count - 1

            Dim q As Integer = 0

            cbi.FontSize = GetFontSize(14, False)
            cbi.Margin = New Windows.Thickness(2, 2, 5, 2)
            cbi.Foreground = Brushes.Black
            cbi.Background = New SolidColorBrush(glSkin.Back_L)
            cbi.Content = "Home Team Stadium"
            cbi.Tag = "0"
            ' A height of 1 keeps the home-stadium item in the list while making it practically
            ' unselectable. This preserves the match between item index and sort-table position.
            If glSeasonOpt.Playoff_Stadium < 0 Then cbi.Height = 1

            cmbstadium.Items.Add(cbi)

            q = 1

            ' Item i holds the stadium at sort position i. EditAPStadium depends on this to map a
            ' selected index back to a stadium id.
            For i As Integer = 1 To max
                cbi = New ComboBoxItem
                cbi.FontSize = GetFontSize(14, False)
                cbi.Margin = New Windows.Thickness(2, 2, 5, 2)
                cbi.Foreground = Brushes.Black
                cbi.Background = New SolidColorBrush(glSkin.Back_L)
                Dim ii As Integer = 0
                If glUserOpt.College Then
                    ii = glStadiumSortC(i)
                Else
                    ii = glStadiumSortP(i)
                End If
                cbi.Content = GetStadiumName(ii)
                ' If no listed stadium matches ChampStadium, q stays 1, so the first sorted
                ' stadium is preselected.
                If ii = glSeasonCreation.ChampStadium Then
                    q = i
                End If
                cbi.Tag = ii
                cmbstadium.Items.Add(cbi)
            Next

            ' Selection is set before the handler is attached, so this initial choice is not
            ' written to ChampStadium until the user changes it.
            If glSeasonOpt.Playoff_Stadium < 0 Then
                cmbstadium.SelectedIndex = 1
            Else
                cmbstadium.SelectedIndex = q
            End If

            AddHandler cmbstadium.SelectionChanged, AddressOf EditAPStadium

            SetRow(cmbstadium, 13)
            SetColumnSpan(cmbstadium, 2)
            gridMessage.Children.Add(cmbstadium)

            ' Close Buttons

            Dim sp As New StackPanel


            SetRow(sp, 15)
            SetColumnSpan(sp, 2)

            sp.Orientation = Controls.Orientation.Horizontal
            sp.HorizontalAlignment = Windows.HorizontalAlignment.Center

            gridMessage.Children.Add(sp)

            ' The tags "0" and "1" are the values PlayoffAP_Create switches on.
            sp.Children.Add(AddButton("Create", "0", 82, 0, 0, True, False, False, _
                False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
            sp.Children.Add(AddButton("Cancel", "1", 82, 0, 0, True, False, False, _
                False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))

        End With
        ' The screen is dimmed only while the modal dialog is open. ShowDialog blocks until the
        ' dialog closes.
        msg.Owner = glSeasonW
        DimScreen()
        msg.ShowDialog()
        BrightScreen()

    End Sub

    ''' <summary>
    ''' Shared by both buttons and told apart by Tag. Any other tag does nothing.
    ''' </summary>
    Public Sub PlayoffAP_Create(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        Select Case CStr(CType(sender, FrameworkElement).Tag)
            Case "1" ' Cancel
                msg.Close()
            Case "0" ' Create
                msg.Close()
                SetUpAutoPlayoff()
        End Select

    End Sub

    ''' <summary>
    ''' Toggles on both Checked and Unchecked, which keeps Bye in step with the box as long as they
    ''' started equal.
    ''' </summary>
    Public Sub APBye_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        glSeasonCreation.Bye = Not glSeasonCreation.Bye

    End Sub

    ''' <summary>
    ''' Tags are the strings "0" up to maxwc, and Val turns them into the wildcard count.
    ''' </summary>
    Public Sub WC_Checked(sender As Object, e As RoutedEventArgs)
        Dim t = CType(e.Source, FrameworkElement).Tag
        glSeasonCreation.WC = Val(t)
    End Sub

    Private Sub AP_Name_Change(sender As Object, e As TextChangedEventArgs)
        ' sender is late-bound, so it must be an object with a text property, here the title
        ' TextBox.
        glSeasonCreation.TitleGame = sender.text
    End Sub
    ''' <summary>
    ''' Index 0 means the home team's stadium and is stored as 0. Index k above 0 becomes the
    ''' stadium id at sort position k, mirroring how the list was filled. An index of -1, meaning no
    ''' selection, is ignored.
    ''' </summary>
    Public Sub EditAPStadium(sender As Object, e As SelectionChangedEventArgs)
        e.Handled = True
        If sender.selectedindex < 0 Then Exit Sub

        glSeasonCreation.ChampStadium = sender.selectedindex
        If glSeasonCreation.ChampStadium > 0 Then
            If glUserOpt.College Then
                glSeasonCreation.ChampStadium = glStadiumSortC(glSeasonCreation.ChampStadium)
            Else
                glSeasonCreation.ChampStadium = glStadiumSortP(glSeasonCreation.ChampStadium)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs after the dialog closes. It validates the name and date, builds the bracket into
    ''' glSeasonCreation, then replaces the current season with the playoff season.
    ''' </summary>
    Public Sub SetUpAutoPlayoff()
        Dim curyear As String = (glGlobal.Year)

        Dim divcount(8) As Integer

        Dim playersper(2) As Integer

        Dim wccount(8) As Integer

        Dim tc As New c_SeasonRulesDB
        Dim [to] As New c_SeasonOptionsDB

        Dim teams(8, 2), divteams(8, 2) As Integer

        Dim folder As String = glUserPath & fSeasonDir() & "\" & glGlobal.Year

        ' The current season's options and rules are read before ClearSeason, so selected settings
        ' can be reapplied at the end.
        LSBinary([to], folder & "\options.s10", True)
        DeSerializexml(tc, folder & "\rules.xml")

        glSeasonCreation.Name = curyear & " Playoffs"

        ' Either check failing leaves the season untouched, because nothing has been cleared yet.
        If fNameOK() = False Then Exit Sub

        If fDateOK(glSeasonCreation.Day, glSeasonCreation.Month, glSeasonCreation.Year) = False Then
            RooMessage("Season Creation", "Invalid Date", "Please enter valid date", 2, True)
            Exit Sub
        End If

        LoadSaveSeason(False, False)

        Dim fBWC As Boolean = False

        Dim wcmax As Integer = 0

        ' A negative Playoff_Stadium selects the fixed-bracket mode. Its size is encoded in the
        ' value, and wildcard slots come from a layout file.
        If glSeasonOpt.Playoff_Stadium < 0 Then
            fBWC = True
            ' For example, -160 gives t = 16 and wcmax = 2. Any value outside the 8, 16 and 32
            ' cases leaves wcmax at 0, so t2 stays empty and no slots are filled.
            Dim t As Double = Int(-glSeasonOpt.Playoff_Stadium / 10)
            If t = 8 Then
                wcmax = 1
            ElseIf t = 16 Then
                wcmax = 2
            ElseIf t = 32 Then
                wcmax = 3
            End If


            ' Divteams
            Dim sr As New IO.FileStream(glPath & "data\playoff\AutoPlayoffWC.dat", IO.FileMode.Open, IO.FileAccess.Read)
            Dim r As New IO.StreamReader(sr)

            Dim t2 As String = ""

            ' Only line number wcmax is kept; earlier lines are read and discarded.
            For i As Integer = 1 To wcmax
                t2 = r.ReadLine
            Next

            r.Close()
            sr.Close()

            ' The first half of the line holds two-character division-champion slots and the
            ' second half holds wildcard slots. A 16-character line gives four of each: characters
            ' 1–8 and 9–16.
            For i As Double = 1 To Len(t2) / 4
                divcount(i) = Val(Mid(t2, 1 + (i - 1) * 2, 2))
            Next

            For i As Double = 1 To Len(t2) / 4
                wccount(i) = Val(Mid(t2, Len(t2) / 2 + 1 + (i - 1) * 2, 2))
            Next

            Dim d As Integer = 0
            For i As Integer = 1 To glConfDB.Count - 1
                For j As Integer = 1 To 8
                    ' divcount is zeroed after use, so only the first champion found in each
                    ' division is placed. A slot of 0 means that division gets no champion.
                    If glChampP(j, i).id > 0 Then

                        d = glTeamDB(glChampP(j, i).id).Div

                        If divcount(d) > 0 Then
                            glSeasonCreation.TeamID(divcount(d)) = glChampP(j, i).id
                            glSeasonCreation.TeamYear(divcount(d)) = glGlobal.Year
                            divcount(d) = 0
                        End If

                    End If
                Next

            Next

            For i As Integer = 1 To glConfDB.Count - 1
                For j As Integer = 1 To 16
                    ' The same rule applies to wildcards: at most one per division, placed in the
                    ' slot given by wccount.
                    If glWCP(j, i).id > 0 Then

                        d = glTeamDB(glWCP(j, i).id).Div

                        If wccount(d) > 0 Then
                            glSeasonCreation.TeamID(wccount(d)) = glWCP(j, i).id
                            glSeasonCreation.TeamYear(wccount(d)) = glGlobal.Year
                            wccount(d) = 0
                        End If

                    End If
                Next

            Next

        Else

            Dim t As Integer = 0

            ' Collects each conference's champions in order, so their position becomes their seed.
            ' playersper and teams allow only conferences 1 and 2, with up to 8 teams each.
            For i As Integer = 1 To glConfDB.Count - 1
                For j As Integer = 1 To 8
                    t = glChampP(j, i).id
                    If t > 0 Then
                        playersper(i) += 1
                        teams(playersper(i), i) = t
                        divteams(playersper(i), i) = glTeamDB(t).Div
                    End If
                Next
            Next

            If glSeasonCreation.WC > 0 Then
                ' Wildcard
                For i As Integer = 1 To glConfDB.Count - 1
                    ' The target is the champion count plus the chosen wildcard count. With 4
                    ' champions and WC = 3, the loop stops after the seventh team.
                    Dim wcmax2 As Integer = playersper(i) + glSeasonCreation.WC
                    For j As Integer = 1 To 16
                        t = glWCP(j, i).id
                        If t > 0 Then
                            playersper(i) += 1
                            teams(playersper(i), i) = t
                            divteams(playersper(i), i) = glTeamDB(t).Div
                        End If
                        If playersper(i) = wcmax2 Then Exit For
                    Next
                Next
            End If

            ' With one conference, the layout line is the one whose number equals the team count.
            If glConfDB.Count - 1 = 1 Then
                ' divteams
                Dim sr As New IO.FileStream(glPath & "data\playoff\AutoPlayoff1.dat", IO.FileMode.Open, IO.FileAccess.Read)
                Dim r As New IO.StreamReader(sr)

                Dim t2 As String = ""

                For i As Integer = 1 To playersper(1)
                    t2 = r.ReadLine
                Next

                r.Close()
                sr.Close()

                For i As Integer = 1 To playersper(1)
                    ' Field i of the line, characters 2i−1 and 2i, gives team i's bracket slot.
                    ' That team also receives seed i.
                    glSeasonCreation.TeamID(Val(Mid(t2, 1 + (i - 1) * 2, 2))) = teams(i, 1)
                    glSeasonCreation.Seeds(Val(Mid(t2, 1 + (i - 1) * 2, 2))) = i
                    glSeasonCreation.TeamYear(Val(Mid(t2, 1 + (i - 1) * 2, 2))) = glGlobal.Year
                Next
            End If

            ' With two conferences, the line is chosen by conference 1's team count, and
            ' conference 2's fields follow immediately after.
            If glConfDB.Count - 1 = 2 Then
                Dim sr As New IO.FileStream(glPath & "data\playoff\AutoPlayoff2.dat", IO.FileMode.Open, IO.FileAccess.Read)
                Dim r As New IO.StreamReader(sr)

                Dim t2 As String = ""

                For i As Integer = 1 To playersper(1)
                    t2 = r.ReadLine
                Next

                r.Close()
                sr.Close()

                Dim t3 As Integer = 0

                For i As Integer = 1 To 2
                    For j As Integer = 1 To playersper(i)
                        ' For example, with 6 teams per conference, conference 2's team 2 gives t3
                        ' = 8 and reads characters 15–16. Its seed is 2 within its own conference.
                        t3 = j + (i - 1) * playersper(1)
                        glSeasonCreation.TeamID(Val(Mid(t2, 1 + (t3 - 1) * 2, 2))) = teams(j, i)
                        glSeasonCreation.Seeds(Val(Mid(t2, 1 + (t3 - 1) * 2, 2))) = j
                        glSeasonCreation.TeamYear(Val(Mid(t2, 1 + (t3 - 1) * 2, 2))) = glGlobal.Year
                    Next
                Next

            End If

        End If

        ' Round 5 is always the title game. The earlier round names depend on the mode and the
        ' number of conferences.
        If fBWC = True Then
            glSeasonCreation.RoundName(4) = "The Semi-Finals"
            glSeasonCreation.RoundName(3) = "The Quarter-Finals"
            glSeasonCreation.RoundName(2) = "The Last Sixteen"
        Else
            If glConfDB.Count - 1 = 1 Then
                glSeasonCreation.RoundName(4) = "The Divisional Playoffs"
                glSeasonCreation.RoundName(3) = "The Wild-Card Round"
            Else
                glSeasonCreation.RoundName(4) = "The Conference Championship"
                glSeasonCreation.RoundName(3) = "The Divisional Playoffs"
                glSeasonCreation.RoundName(2) = "The Wild-Card Round"
            End If
        End If

        ' Seeding is set only in the layout-file-per-team-count mode, where Seeds were filled
        ' above.
        If fBWC = False Then glSeasonCreation.Seeding = True
        glSeasonCreation.RoundName(5) = glSeasonCreation.TitleGame

        ClearSeason()

        ' Set again after ClearSeason, ahead of the playoff structure built below.
        glSeasonCreation.NoTeams = 62

        ' The playoff season has one conference and one division, and all 62 team slots are
        ' assigned to them.
        glConfDB.Add(New c_ConfDB)
        glConfDB(glConfDB.Count - 1).Name = "Playoff"
        glConfDB(glConfDB.Count - 1).sName = "Pl"

        glDivDB.Add(New c_DivDB)
        glDivDB(glDivDB.Count - 1).Name = "Division " & Format(glDivDB.Count - 1)
        glDivDB(glDivDB.Count - 1).sName = "Div " & Format(glDivDB.Count - 1)
        glDivDB(glDivDB.Count - 1).Conf = 1

        For i As Integer = 1 To 62
            glSeasonCreation.TeamConf(i) = 1
            glSeasonCreation.TeamDiv(i) = 1
        Next

        ' Builds the playoff from the slots, seeds and round names prepared above.
        CreatePlayoff(True, fBWC, False)

        Mouse.SetCursor(Cursors.Wait)

        ' Recomputed after CreatePlayoff, so it uses glGlobal.Year as it stands now.
        folder = glUserPath & fSeasonDir() & "\" & glGlobal.Year

        ' Overtime is always enabled. The two named playoff years switch to the OT2022 rule and
        ' clear the older overtime flags.
        tc.OT = True
        If glGlobal.Year = "2022 Playoffs" Then
            tc.OT2022 = True
            tc.OT2010 = False
            tc.OT10 = False
        End If
        If glGlobal.Year = "2023 Playoffs" Then
            tc.OT2022 = True
            tc.OT2010 = False
            tc.OT10 = False
        End If

        ' The new season's options are loaded, seven play-rule flags are copied from the old
        ' season's options, and the result is saved back.
        LSBinary(glSeasonOpt, folder & "\options.s10", True)
        With glSeasonOpt
            .FBNeeded = [to].FBNeeded
            .OptionPlay = [to].OptionPlay
            .NoDB = [to].NoDB
            .ReducedxDB = [to].ReducedxDB
            .TE3 = [to].TE3
            .Wildcat = [to].Wildcat
            .Y50 = [to].Y50
        End With
        LSBinary(glSeasonOpt, folder & "\options.s10", False)
        Serializexml(tc, folder & "\rules.xml")
        ' The season is saved before switching to season menu 1, so the menu shows the newly
        ' created playoff season.
        LoadSaveSeason(True, False)
        glGlobal.Menu = 1
        SetSeasonMenu(1)

        Mouse.SetCursor(Nothing)

    End Sub

End Module
