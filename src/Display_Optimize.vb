' Season optimisation and season start-date tools for the season window, all sharing one
' module-level message window, msg. DisplayOptimize shows three checkboxes whose Checked and
' Unchecked events flip mOppS, mRPMix and mPF. ActuallyOptimize_Click then runs OptimizeSeason,
' BalanceRPMix, or both. OptimizeSeason does opponent-based offensive adjustments through
' OptimizeOffense, then schedule-based weather through OptimizeWeather. BalanceRPMix resets and
' autoplays the season on each pass and tunes run/pass and pace adjustments toward each team's
' stored totals. DisplayChangeDate records a calendar pick in mDate through EditSeasonDate, and
' ChangeDate_Click moves every scheduled game relative to it; the click handlers close msg before
' any routine reassigns it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Display_Optimize
    ''' <summary>
    ''' Set by the Optimize_Click toggles and read by ActuallyOptimize_Click. DisplayChangeDate and
    ''' DisplayOptimize clear all three, so they match a new dialog whose checkboxes start
    ''' unchecked.
    ''' </summary>
    Dim mOppS As Boolean
    Dim mRPMix As Boolean
    Dim mPF As Boolean
    ''' <summary>
    ''' Progress line of BalanceRPMix's window, rewritten with "Pass k of n" on each pass.
    ''' </summary>
    Dim mTB As TextBlock
    ''' <summary>
    ''' The one window shared by every dialog and progress display here. Each routine replaces it,
    ''' so handlers close the current one first.
    ''' </summary>
    Dim msg As New w_message
    ''' <summary>
    ''' Start date picked in the calendar. It is seeded with the first schedule entry's date, so
    ''' Change Date without a pick measures from that date.
    ''' </summary>
    Dim mDate As Date = Nothing

    ''' <summary>
    ''' Shows a non-modal progress window, then runs the offense pass and the weather pass for the
    ''' whole league before closing it. Show is used rather than ShowDialog so the work continues on
    ''' this thread.
    ''' </summary>
    Public Sub OptimizeSeason()
        msg = New w_message
        With msg
            .bdr_message.Child = Nothing

            SetMsgFormat(msg)
            Dim g As New Grid
            .bdr_message.Child = g
            For r = 0 To 4
                Dim row As New RowDefinition
                g.RowDefinitions.Add(row)
            Next
            AddGridTB(g, "Optimising " & glGlobal.Year, glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
        End With
        msg.Owner = glSeasonW
        msg.Show()
        ' College seasons skip the offensive adjustment; weather is still recomputed.
        If glUserOpt.College = True Then

        Else
            OptimizeOffense()
        End If

        OptimizeWeather()
        msg.Close()


    End Sub
    ''' <summary>
    ''' For each team, rebuilds the OAdj adjustments from the gap between the team's stored averages
    ''' and what its scheduled opponents' defenses allowed. It swaps those adjustments into its QB
    ''' and rushing ratings, then re-rates the team while Avg_Stats temporarily holds its opponents'
    ''' offensive averages.
    ''' </summary>
    Sub OptimizeOffense()
        Dim t, tt, p As Integer
        Dim AvgP(12) As Single

        For t = 1 To glTeamDB.Count - 1
            SetTeamDefAdjust(0)

            ' Saved so that the Avg_Stats overwritten below can be restored after RateTeam.
            For p = 0 To 12
                AvgP(p) = glTeamDB(t).Avg_Stats(p)
            Next

            ' Undoes the adjustment applied on a previous run before a new one is computed, so
            ' repeated runs replace, rather than stack, the values stored in the OAdj fields.
            For p = 1 To glPlayersDB.Count - 1
                With glPlayersDB(p)
                    If .Team = t Then
                        If .QB.IsQB = True Then
                            .QB.PC(5) -= glTeamDB(t).OAdjPC
                            .QB.PC(4) -= glTeamDB(t).OAdjPC
                            .QB.PC(3) -= glTeamDB(t).OAdjPC
                            .QB.PC(2) -= glTeamDB(t).OAdjPC
                            .QB.PC(1) -= glTeamDB(t).OAdjPC

                            .QB.Intercept += glTeamDB(t).OAdjInt
                            .QB.Sack += glTeamDB(t).OAdjSack
                        End If
                        ' Rushing ratings are adjusted for quarterbacks as well as for players
                        ' with an RB position.
                        If .QB.IsQB = True Or .RB.Pos > 0 Then
                            .RB.BaseRat -= glTeamDB(t).OAdjRush
                            .RB.Rat -= glTeamDB(t).OAdjRush
                            .RB.RatO -= glTeamDB(t).OAdjRush
                            .RB.RatI -= glTeamDB(t).OAdjRush
                        End If

                    End If
                End With
            Next

            Dim Team(90) As Single
            Dim CTeam(90) As Single

            ' Opponent w is whichever side of the game is not t; games without t leave w at 0 and
            ' are ignored. Each meeting adds again, so an opponent played twice weighs double.
            For tt = 1 To glScheduleDB.Count - 1
                Dim w As Integer = 0
                If glScheduleDB(tt).t(0) = t Then w = glScheduleDB(tt).t(1)
                If glScheduleDB(tt).t(1) = t Then w = glScheduleDB(tt).t(0)
                If w > 0 Then
                    ' Team(60) counts t's games. CTeam sums the defensive stats the opponents
                    ' allowed, and Team sums their offensive stats.
                    Team(60) += 1
                    CTeam(15) += glTeamDB(w).StatsD(15)
                    CTeam(16) += glTeamDB(w).StatsD(16)
                    CTeam(8) += glTeamDB(w).StatsD(8)
                    CTeam(9) += glTeamDB(w).StatsD(9)
                    CTeam(14) += glTeamDB(w).StatsD(14)
                    CTeam(12) += glTeamDB(w).StatsD(12)
                    CTeam(11) += glTeamDB(w).StatsD(11)
                    Team(1) += glTeamDB(w).StatsO(1)
                    Team(15) += glTeamDB(w).StatsO(15)
                    Team(16) += glTeamDB(w).StatsO(16)
                    Team(8) += glTeamDB(w).StatsO(8)
                    Team(9) += glTeamDB(w).StatsO(9)
                    Team(10) += glTeamDB(w).StatsO(10)
                    Team(14) += glTeamDB(w).StatsO(14)
                    Team(12) += glTeamDB(w).StatsO(12)
                    Team(11) += glTeamDB(w).StatsO(11)
                    Team(59) += glTeamDB(w).StatsO(59)
                End If
            Next

            ' Cleared so that a team with no games, or with zero opponent totals, ends with no
            ' adjustment.
            glTeamDB(t).OAdjRush = 0
            glTeamDB(t).OAdjPC = 0
            glTeamDB(t).OAdjInt = 0
            glTeamDB(t).OAdjSack = 0
            If Team(60) > 0 Then
                ' These gaps use the team's original Avg_Stats, which is why they are computed
                ' before Avg_Stats is overwritten below.
                If CTeam(15) > 0 Then
                    ' Example: team average 4.4, opponents allowed 16/15 = 4.0 per carry, so (4.4
                    ' − 4.0) / 0.2 = 2.0 rating points.
                    glTeamDB(t).OAdjRush = CTeam(16) / CTeam(15)
                    glTeamDB(t).OAdjRush = glTeamDB(t).Avg_Stats(0) - glTeamDB(t).OAdjRush
                    glTeamDB(t).OAdjRush = Math.Round(glTeamDB(t).OAdjRush / 0.2, 1)
                End If
                If CTeam(8) > 0 Then
                    ' Avg_Stats(1) and Avg_Stats(3) are stored as fractions and scaled to percent
                    ' here, while Avg_Stats(4) is already per 100 attempts. Example: 0.62
                    ' completion against opponents allowing 60% gives 62 − 60 = 2.0.
                    glTeamDB(t).OAdjPC = CTeam(9) / CTeam(8) * 100
                    glTeamDB(t).OAdjPC = glTeamDB(t).Avg_Stats(1) * 100 - glTeamDB(t).OAdjPC
                    glTeamDB(t).OAdjPC = Math.Round(glTeamDB(t).OAdjPC, 1)
                    glTeamDB(t).OAdjInt = CTeam(14) / CTeam(8) * 100
                    glTeamDB(t).OAdjInt = glTeamDB(t).Avg_Stats(3) * 100 - glTeamDB(t).OAdjInt
                    glTeamDB(t).OAdjInt = Math.Round(glTeamDB(t).OAdjInt, 1)
                    glTeamDB(t).OAdjSack = CTeam(12) / CTeam(8) * 100
                    glTeamDB(t).OAdjSack = glTeamDB(t).Avg_Stats(4) - glTeamDB(t).OAdjSack
                    glTeamDB(t).OAdjSack = Math.Round(glTeamDB(t).OAdjSack, 1)
                End If
                ' From here Avg_Stats holds the opponents' offensive averages for RateTeam,
                ' rounded the same way as the originals.
                If Team(15) > 0 Then
                    glTeamDB(t).Avg_Stats(0) = Math.Round(Team(16) / Team(15), 1)
                End If
                If Team(8) > 0 Then
                    glTeamDB(t).Avg_Stats(1) = Math.Round(Team(9) / Team(8), 3)
                    glTeamDB(t).Avg_Stats(2) = Math.Round(Team(10) / Team(9), 1)
                    glTeamDB(t).Avg_Stats(3) = Math.Round(Team(14) / Team(8), 3)
                    glTeamDB(t).Avg_Stats(4) = Math.Round((Team(12) / Team(8)) * 100, 1)
                End If
                If Team(1) > 0 Then glTeamDB(t).Avg_Stats(12) = Math.Round((Team(59) / Team(1)), 1)
            End If

            ' Applies the new adjustments with the opposite signs to the removal above.
            For p = 1 To glPlayersDB.Count - 1
                With glPlayersDB(p)
                    If .Team = t Then
                        If .QB.IsQB = True Then
                            .QB.PC(5) += glTeamDB(t).OAdjPC
                            .QB.PC(4) += glTeamDB(t).OAdjPC
                            .QB.PC(3) += glTeamDB(t).OAdjPC
                            .QB.PC(2) += glTeamDB(t).OAdjPC
                            .QB.PC(1) += glTeamDB(t).OAdjPC

                            .QB.Intercept -= glTeamDB(t).OAdjInt
                            .QB.Sack -= glTeamDB(t).OAdjSack
                        End If
                        If .QB.IsQB = True Or .RB.Pos > 0 Then
                            .RB.BaseRat += glTeamDB(t).OAdjRush
                            .RB.Rat += glTeamDB(t).OAdjRush
                            .RB.RatO += glTeamDB(t).OAdjRush
                            .RB.RatI += glTeamDB(t).OAdjRush
                        End If
                    End If
                End With
            Next

            ' RateTeam runs with glGlobal.Team set and the substituted averages in place; the
            ' originals are restored right after.
            glGlobal.Team = t
            SetRealGLs()

            RateTeam(glGlobal.Team)

            For p = 0 To 12
                glTeamDB(t).Avg_Stats(p) = AvgP(p)
            Next
        Next

    End Sub
    ''' <summary>
    ''' For each team, averages nine monthly weather values over the venues of all its scheduled
    ''' games. It stores the negated average, rounded to one decimal, in Weather(1..9).
    ''' </summary>
    Sub OptimizeWeather()
        Dim t, tt, r, f As Integer
        Dim d As String
        Dim tGArch As Integer
        For t = 1 To glTeamDB.Count - 1

            Dim Weat(9) As Single
            tGArch = 0

            For tt = 1 To glScheduleDB.Count - 1
                Dim w As Integer = 0
                If glScheduleDB(tt).t(0) = t Then w = glScheduleDB(tt).t(1)
                If glScheduleDB(tt).t(1) = t Then w = glScheduleDB(tt).t(0)
                ' The stadium table depends on college versus pro and is indexed by the game's
                ' stadium, so both home and road games count.
                Dim s As New c_StadiumDB
                If glUserOpt.College = True Then
                    s = glStadiumsCDB(glScheduleDB(tt).Stadium)
                Else
                    s = glStadiumsPDB(glScheduleDB(tt).Stadium)
                End If

                If w > 0 Then
                    Dim m As Integer
                    tGArch += 1
                    m = glScheduleDB(tt).Month
                    f = FreeFile()

                    Dim z As Integer = s.Weather
                    ' Domed stadiums always use weather zone 0.
                    If s.Dome > 0 Then z = 0
                    d = glPath & "data\WeatherAverages.dat"
                    If glUserOpt.College = True Then d = glPath & "data\WeatherAveragesC.dat"

                    Dim fs As System.IO.FileStream = New System.IO.FileStream(d, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    Dim sr As System.IO.StreamReader = New System.IO.StreamReader(fs)
                    Dim myStr() As String = Split("", ",")
                    ' The data file holds 12 monthly lines per weather zone, so reading z*12+m
                    ' lines leaves myStr as that zone's row for the month. Example: zone 2 in
                    ' November reads 35 lines. The file is reopened for every game.
                    For r = 1 To z * 12 + m
                        myStr = Split(sr.ReadLine(), ",")
                    Next
                    sr.Close()
                    fs.Close()
                    ' Fields 0 to 8 of the row feed Weat(1..9).
                    For r = 1 To 9
                        Weat(r) = Weat(r) + Val(myStr(r - 1))
                    Next r
                End If

            Next

            ' Example: two games whose first field is 40 and 50 give Weather(1) = −45.0. Teams
            ' with no games keep their old values.
            If tGArch > 0 Then
                For r = 1 To 9
                    glTeamDB(t).Weather(r) = -Math.Round(Weat(r) / tGArch, 1)
                Next r

            End If

        Next

    End Sub
    ''' <summary>
    ''' Builds a modal dialog with a calendar preset to the first schedule entry's date. Picks reach
    ''' mDate through EditSeasonDate, and the dialog's buttons carry tags 1 and 2.
    ''' </summary>
    Public Sub DisplayChangeDate()
        Dim g As Grid
        msg = New w_message
        mOppS = False
        mRPMix = False
        mPF = False

        With msg
            g = New Grid
            SetMsgFormat(msg)
            .bdr_message.Child = g
            .AllowsTransparency = True
            .Background = New SolidColorBrush(Colors.Transparent)

            For r = 0 To 3
                Dim row As New RowDefinition
                g.RowDefinitions.Add(row)
            Next r
            ' Row 2 holds the calendar and is a third of the season window's height; the single
            ' column is a third of its width.
            g.RowDefinitions(2).Height = New GridLength(glSeasonW.ActualHeight / 3)
            g.Margin = New Thickness(GetThickness(10))
            g.ColumnDefinitions.Add(New ColumnDefinition)
            g.ColumnDefinitions(0).Width = New GridLength(glSeasonW.ActualWidth / 3)
            AddGridTB(g, "Season Starting date Change", New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(g, "To change the start date of the season, set the calendar to the date of the Sunday of week 1. The program will keep the same weekdays for games after changing the date.", New SolidColorBrush(glSkin.High), 1, 0, "LIW", 15, 1, 1, "", "", 0, 0, 0)

            Dim c As New Calendar
            c.SelectionMode = CalendarSelectionMode.SingleDate
            c.SelectedDate = New Date(glScheduleDB(1).Year, glScheduleDB(1).Month, glScheduleDB(1).Day)
            c.DisplayDate = New Date(glScheduleDB(1).Year, glScheduleDB(1).Month, glScheduleDB(1).Day)
            mDate = c.DisplayDate
            c.BorderThickness = New Thickness(0)
            c.FontSize = GetFontSize(14, False)
            AddHandler c.SelectedDatesChanged, AddressOf EditSeasonDate
            Grid.SetRow(c, 2)
            Grid.SetColumn(c, 0)
            g.Children.Add(c)

            Dim sp As New StackPanel
            ' Row 12 is beyond the four rows defined, so WPF places the button panel in the last
            ' row, row 3.
            Grid.SetRow(sp, 12)
            sp.Orientation = Orientation.Horizontal
            sp.HorizontalAlignment = HorizontalAlignment.Center
            g.Children.Add(sp)
            sp.Children.Add(AddButton("Change Date", "1", 926, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, True, False, False, 1, ""))
            sp.Children.Add(AddButton("Cancel", "2", 926, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))

            .SizeToContent = SizeToContent.WidthAndHeight
        End With
        ' Dims the season window before the modal dialog opens; ChangeDate_Click restores it with
        ' BrightScreen.
        DimScreen()
        msg.Owner = glSeasonW : msg.ShowDialog()

    End Sub
    ''' <summary>
    ''' Only a non-null selection updates mDate, so clearing the calendar selection keeps the last
    ''' date.
    ''' </summary>
    Public Sub EditSeasonDate(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim cal As Calendar = CType(sender, Calendar)
        If cal.SelectedDate.HasValue Then mDate = cal.SelectedDate.Value
    End Sub
    ''' <summary>
    ''' Moves every schedule entry to mDate plus 7 days for each week after the first, shifted back
    ''' so it keeps its current weekday. mDate is treated as the Sunday of week 1.
    ''' </summary>
    Public Sub ChangeDate_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        msg.Close()
        For a = 1 To glScheduleDB.Count - 1
            With glScheduleDB(a)
                ' This numeric string is replaced by the month-name form built below before it is
                ' used.
                Dim d As String = Format(.Day, "") & "/" & Format(.Month, "") & "/" & Format(.Year, "")
                Dim mn As String = ""

                Select Case .Month
                    Case 1
                        mn = "January "
                    Case 2
                        mn = "February "
                    Case 3
                        mn = "March "
                    Case 4
                        mn = "April "
                    Case 5
                        mn = "May "
                    Case 6
                        mn = "June "
                    Case 7
                        mn = "July "
                    Case 8
                        mn = "August "
                    Case 9
                        mn = "September "
                    Case 10
                        mn = "October "
                    Case 11
                        mn = "November "
                    Case 12
                        mn = "December "
                End Select
                d = mn & Format(.Day, "") & "," & Format(.Year, "")

                ' Weekday with Sunday first gives 1 for Sunday through 7 for Saturday.
                Dim wd As Integer = Weekday(CDate(d), FirstDayOfWeek.Sunday)
                Dim d1 As New Date
                d1 = mDate.AddDays(7 * (.Week - 1))
                ' Sunday games land on mDate plus whole weeks; other days go 8 − wd days earlier.
                ' Example: mDate a Sunday, week 2 Thursday (wd 5): 7 − 3 = 4 days later, a
                ' Thursday. Weekdays are kept only when mDate is a Sunday.
                Select Case wd
                    Case 1
                        d1 = mDate.AddDays(7 * (.Week - 1))
                    Case 2 To 7
                        d1 = mDate.AddDays(7 * (.Week - 1) - (8 - wd))
                End Select
                .Day = d1.Day
                .Month = d1.Month
                .Year = d1.Year
                ' Forecasts are regenerated only when KeepWeather is off and the game is neither
                ' archived nor in progress, so played games keep their weather.
                If glGlobalOpt.KeepWeather = False And .Archived = False And .InProgress = False Then
                    .Weather.Cloud = -99
                    SetWeatherForecast(a)
                End If
            End With
        Next
        BrightScreen()

    End Sub
    ''' <summary>
    ''' Builds the modal optimisation dialog: three checkboxes tagged 1 to 3, each followed by a
    ''' description row, plus Optimize and Cancel buttons tagged 1 and 2.
    ''' </summary>
    Public Sub DisplayOptimize()
        Dim g As Grid
        Dim r As Integer
        Dim sp As StackPanel
        msg = New w_message
        mOppS = False
        mRPMix = False
        mPF = False

        With msg
            g = New Grid
            SetMsgFormat(msg)
            .bdr_message.Child = g
            .AllowsTransparency = True
            .Background = New SolidColorBrush(Colors.Transparent)

            Dim row As RowDefinition
            For r = 0 To 13
                row = New RowDefinition
                ' Rows 2, 5, 8, 11 and 13 are fixed spacers, each 1/30 of the season window's
                ' height; the other rows size to content.
                Select Case r
                    Case 2, 5, 8, 11, 13
                        row.Height = New GridLength(glSeasonW.ActualHeight / 30)
                End Select
                g.RowDefinitions.Add(row)
            Next r
            g.Margin = New Thickness(GetThickness(10))
            g.ColumnDefinitions.Add(New ColumnDefinition)
            g.ColumnDefinitions(0).Width = New GridLength(glSeasonW.ActualWidth / 3)
            AddGridTB(g, "Season Optimizing", New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(g, "This option should ONLY be used if you are creating a REAL season from scratch, having also created the teams through the editing suite.  It should NOT be used for stock seasons or user-created seasons using exisiting teams.  These teams have already been optimised.", New SolidColorBrush(glSkin.High), 1, 0, "LIW", 15, 1, 1, "", "", 0, 0, 0)
            For i = 1 To 3
                Dim c As New CheckBox
                ' Checkbox i goes in row 3, 6 or 9, and its description goes in the row after it.
                Grid.SetRow(c, 3 + (i - 1) * 3)
                g.Children.Add(c)
                c.Tag = Format(i, "")
                c.Foreground = glGlobal.fBrush
                c.VerticalAlignment = VerticalAlignment.Bottom
                c.Margin = New Thickness(fGetMargin(15), 0, 0, 0)

                Dim t As New TextBlock
                t.TextWrapping = TextWrapping.Wrap
                t.FontSize = GetFontSize(16, False)
                t.TextWrapping = TextWrapping.Wrap
                t.VerticalAlignment = VerticalAlignment.Center
                t.TextAlignment = TextAlignment.Left
                t.FontWeight = FontWeights.Bold

                Select Case i
                    Case 1
                        t.Text = "Optimise Teams for Opponents\Schedule"
                    Case 2
                        t.Text = "Optimise Teams for Run/Pass Mix"
                    Case 3
                        t.Text = "Optimise Teams for Play Frequency"
                End Select
                c.Content = t
                ' Set before the handlers are attached and matching the cleared flags, so no
                ' toggle fires here.
                c.IsChecked = False
                ' Both events go to the same toggle. Each state change raises exactly one of them,
                ' so the flag tracks the box.
                AddHandler c.Checked, AddressOf Optimize_Click
                AddHandler c.Unchecked, AddressOf Optimize_Click

                Select Case i
                    Case 1
                        AddGridTB(g, "Checking this box will recalculate team defense based on their opponents.  It will also calculate weather adjustments based on the schedule.", New SolidColorBrush(glSkin.Fore), 4 + (i - 1) * 3, 0, "LW", 16, 1, 1, "", "", 0, 0, 0)
                    Case 2
                        AddGridTB(g, "This option will autoplay the season SIX times and from the results adjust a team's tendency to run or pass.  Using the actual run/pass mix can be inaccurate due to the AI's situational decisions.", New SolidColorBrush(glSkin.Fore), 4 + (i - 1) * 3, 0, "LW", 16, 1, 1, "", "", 0, 0, 0)
                    Case 3
                        AddGridTB(g, "This option will autoplay the season THREE times and from the results create a timing adjustment to mimic a team's tendency to play at a fast or slow pace.", New SolidColorBrush(glSkin.Fore), 4 + (i - 1) * 3, 0, "LW", 16, 1, 1, "", "", 0, 0, 0)
                End Select
            Next

            sp = New StackPanel
            Grid.SetRow(sp, 12)
            sp.Orientation = Orientation.Horizontal
            sp.HorizontalAlignment = HorizontalAlignment.Center
            g.Children.Add(sp)
            sp.Children.Add(AddButton("Optimize", "1", 920, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, True, False, False, 1, ""))
            sp.Children.Add(AddButton("Cancel", "2", 920, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))

            .SizeToContent = SizeToContent.WidthAndHeight
        End With
        DimScreen()
        msg.Owner = glSeasonW : msg.ShowDialog()

    End Sub
    ''' <summary>
    ''' Only tag 1 runs anything, and msg is closed first because OptimizeSeason and BalanceRPMix
    ''' each replace it. Opponent optimisation runs first, then BalanceRPMix in mode 1 (both), 2
    ''' (run/pass) or 3 (pace), according to the flags.
    ''' </summary>
    Public Sub ActuallyOptimize_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        msg.Close()
        Select Case Val(sender.Tag)
            Case 1
                If mOppS = True Then OptimizeSeason()
                If mRPMix = True And mPF = True Then
                    BalanceRPMix(1)
                ElseIf mRPMix = True Then
                    BalanceRPMix(2)
                ElseIf mPF = True Then
                    BalanceRPMix(3)
                End If
        End Select
        BrightScreen()

    End Sub
    ''' <summary>
    ''' Resets and autoplays the season once per pass and compares the simulated play mix with each
    ''' team's stored totals. Passes 1 to 3 set DefRCAdj, passes 4 to 6 set RCAdj, and passes 7 to 9
    ''' set PlayAdj. sWhich picks the range: 1 runs passes 1 to 9, 2 runs 1 to 6, and 3 runs 7 to 9.
    ''' </summary>
    Public Sub BalanceRPMix(sWhich As Integer)
        Dim sTeam(,) As Single
        Dim sDef(,) As Single
        Dim a, SeasLength As Integer
        Dim sTTeam(,) As Single
        Dim sTTime(,) As Single
        Dim a1 As Integer = 1
        Dim a2 As Integer = 9
        If sWhich = 3 Then a1 = 7
        If sWhich = 2 Then a2 = 6
        Dim sPT(), sAttT() As Integer

        ' College seasons process only the first FreeTeams teams.
        SeasLength = glTeamDB.Count - 1
        If glUserOpt.College = True Then SeasLength = glSeasonOpt.FreeTeams

        ReDim sTeam(SeasLength, 3)
        ReDim sDef(SeasLength, 3)
        ReDim sTTeam(SeasLength, 3)
        ReDim sTTime(SeasLength, 3)
        ReDim sAttT(SeasLength)
        ReDim sPT(SeasLength)


        For a = 1 To SeasLength
            With glTeamDB(a)
                ' Mode 1 clears the three adjustments and mode 3 clears only PlayAdj. Mode 2 adds its corrections onto
                ' the current RCAdj and DefRCAdj and leaves PlayAdj as it is.
                If sWhich <> 2 Then
                    .PlayAdj = 0
                    If sWhich <> 3 Then
                        .RCAdj = 0
                        .DefRCAdj = 0
                    End If
                End If
                ' Stored totals are items 15, 8 and 12 of StatsO (offense) and StatsD (defense); a
                ' zero item 12 is replaced by item 13 divided by 8.
                sTTeam(a, 1) = .StatsO(15)
                sTTeam(a, 2) = .StatsO(8)
                sTTeam(a, 3) = .StatsO(12)
                If .StatsO(12) = 0 Then sTTeam(a, 3) = .StatsO(13) / 8

                sTTime(a, 1) = .StatsD(15)
                sTTime(a, 2) = .StatsD(8)
                sTTime(a, 3) = .StatsD(12)
                sAttT(a) = .StatsO(62) + .StatsD(62)
                sPT(a) = .StatsO(60)

                If .StatsD(12) = 0 Then sTTime(a, 3) = .StatsD(13) / 8

                ' Target run share in percent. Pro: 15/(15+8+12), so 450, 550 and 40 give 450/1040
                ' = 43.3. College subtracts item 12 from item 15 and leaves it out of the
                ' denominator: (450 − 40)/1000 = 41.0.
                If glUserOpt.College = True Then
                    sTTeam(a, 0) = (sTTeam(a, 1) - sTTeam(a, 3)) / (sTTeam(a, 1) + sTTeam(a, 2)) * 100
                    sTTime(a, 0) = (sTTime(a, 1) - sTTime(a, 3)) / (sTTime(a, 1) + sTTime(a, 2)) * 100
                Else
                    sTTeam(a, 0) = sTTeam(a, 1) / (sTTeam(a, 1) + sTTeam(a, 2) + sTTeam(a, 3)) * 100
                    sTTime(a, 0) = sTTime(a, 1) / (sTTime(a, 1) + sTTime(a, 2) + sTTime(a, 3)) * 100
                End If
            End With
        Next

        msg = New w_message
        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            Dim g As New Grid
            .bdr_message.Child = g
            For r = 0 To 4
                Dim row As New RowDefinition
                g.RowDefinitions.Add(row)
            Next
            AddGridTB(g, "Optimizing " & glGlobal.Year, glGlobal.hbrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(g, "", glGlobal.fBrush, 2, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
            ' Takes the grid's last child, so it must directly follow the AddGridTB it refers to;
            ' the same holds for V9Msg.
            mTB = g.Children(g.Children.Count - 1)
            AddGridTB(g, "", glGlobal.fBrush, 3, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)
            glGlobal.V9Msg = g.Children(g.Children.Count - 1)
        End With
        msg.Owner = glSeasonW
        msg.Show()

        For h = a1 To a2
            ' Counts from 1 within the range, so mode 3 shows "Pass 1 of 3" at h = 7.
            mTB.Text = "Pass " & Format(h - (a1 - 1), "") & " of " & Format(a2 - (a1 - 1), "")
            mTB.Refresh()
            glGlobal.V9Msg.Text = ""
            glGlobal.V9Msg.Refresh()
            ResetSeason(glSeasonOpt.KeepInj, glSeasonOpt.KeepQBStarts, False, False, False)
            AutoPlayGame(False, False, False, True)
            For t = 1 To SeasLength
                ' Teams with no glTStatsO(43) in this pass are skipped. sTeam and sDef accumulate
                ' across passes until they are cleared at pass 3.
                If glTStatsO(43, t) > 0 Then
                    sTeam(t, 1) = sTeam(t, 1) + glTStatsO(43, t)
                    sTeam(t, 2) = sTeam(t, 2) + glTStatsO(34, t)
                    sTeam(t, 3) = sTeam(t, 3) + glTStatsO(41, t)
                    sDef(t, 1) = sDef(t, 1) + glTStatsD(43, t)
                    sDef(t, 2) = sDef(t, 2) + glTStatsD(34, t)
                    sDef(t, 3) = sDef(t, 3) + glTStatsD(41, t)
                    If glUserOpt.College = True Then
                        sTeam(t, 0) = (sTeam(t, 1) - sTeam(t, 3)) / (sTeam(t, 1) + sTeam(t, 2)) * 100
                        sDef(t, 0) = (sDef(t, 1) - sDef(t, 3)) / (sDef(t, 1) + sDef(t, 2)) * 100
                    Else
                        sTeam(t, 0) = sTeam(t, 1) / (sTeam(t, 1) + sTeam(t, 2) + sTeam(t, 3)) * 100
                        sDef(t, 0) = sDef(t, 1) / (sDef(t, 1) + sDef(t, 2) + sDef(t, 3)) * 100
                    End If

                    ' After three passes the defensive adjustment moves by target minus simulated
                    ' share. For example, a target of 43.3 and a simulated 45.0 lower DefRCAdj by
                    ' 1.7. The totals then restart, so passes 4 to 6 reflect that change.
                    If h = 3 Then
                        glTeamDB(t).DefRCAdj = glTeamDB(t).DefRCAdj + (sTTime(t, 0) - sDef(t, 0))
                        sTeam(t, 1) = 0
                        sTeam(t, 2) = 0
                        sTeam(t, 3) = 0
                        sDef(t, 1) = 0
                        sDef(t, 2) = 0
                        sDef(t, 3) = 0
                    End If
                    ' Because of the reset at pass 3, pass 6 uses only the totals from passes 4 to
                    ' 6.
                    If h = 6 Then glTeamDB(t).RCAdj = glTeamDB(t).RCAdj + (sTTeam(t, 0) - sTeam(t, 0))
                    If h > 6 Then
                        If h = 7 Then
                            ' Pass 7 sets PlayAdj and passes 8 and 9 add to it. Each step is Int
                            ' of the stored item-62 total minus the simulated item-29 total
                            ' (offense plus defense), divided by StatsO(60). Int rounds down, so
                            ' 100/16 gives 6 but −100/16 gives −7.
                            glTeamDB(t).PlayAdj = Int((sAttT(t) - (glTStatsO(29, t) + glTStatsD(29, t))) / sPT(t))
                        Else
                            glTeamDB(t).PlayAdj = glTeamDB(t).PlayAdj + Int((sAttT(t) - (glTStatsO(29, t) + glTStatsD(29, t))) / sPT(t))
                        End If
                    End If
                End If
            Next
            ' Lets the window repaint between passes.
            DoEvents()
        Next h

        ' Leaves the season reset after the last simulated pass.
        ResetSeason(glSeasonOpt.KeepInj, glSeasonOpt.KeepQBStarts, False, False, False)
        msg.Close()
        BrightScreen()
    End Sub
    ''' <summary>
    ''' Tags 1 to 3 match the checkbox order; any other tag changes nothing.
    ''' </summary>
    Public Sub Optimize_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        Select Case Val(sender.Tag)
            Case 1
                mOppS = Not mOppS
            Case 2
                mRPMix = Not mRPMix
            Case 3
                mPF = Not mPF
        End Select
    End Sub
End Module
