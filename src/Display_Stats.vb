' Builds the season statistics page. A row of combo boxes and a real-stats checkbox picks a
' report, and the chosen report is rebuilt into a DataTable bound to the stats DataGrid, with a
' header line and a totals footer. Each selection handler fills the shared glReport (ID, Team,
' Off, Filter, Real, Sort), runs a Get routine that orders the rows, then runs the matching Show
' routine, which walks glSortNo from index 1; the Show step only renders what the Get step left
' behind. The conference choice lives in mConfFilter so that a new report keeps it. The real-stats
' arrays are refilled by GetRealTeamStats and GetRealPlayerStats while a report is drawn.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Display_Stats
    ''' <summary>
    ''' Real stats of one player, 71 slots. GetRealPlayerStats reallocates and refills it for each
    ''' row of an individual report, and a column with a negative code reads the slot given by minus
    ''' that code.
    ''' </summary>
    Dim mRealStatsP() As Single
    ''' <summary>
    ''' Offense totals of real stats over the teams that pass the filter, 91 slots, rebuilt by
    ''' GetRealTeamStats. The individual and offense footers read it for negative column codes.
    ''' </summary>
    Dim mRealStatsO() As Single
    ''' <summary>
    ''' Defense counterpart of mRealStatsO, filled in the same pass and read by the defense footer.
    ''' </summary>
    Dim mRealStatsD() As Single

    ''' <summary>
    ''' Conference filter kept across report changes: 0 means no filter, otherwise it is 200 plus
    ''' the conference number. StatConfFilter sets it and each new c_Report copies it into Filter.
    ''' </summary>
    Dim mConfFilter As Integer = 0
    ''' <summary>
    ''' Resets the page to the default report: Team Offense report 0 with no conference filter, its
    ''' sort column taken from the real or plain offense definition to match the saved real-stats
    ''' option. The combos are rebuilt so their collapsed title items show again, and mConfFilter is
    ''' cleared so it agrees with the new Filter of 0.
    ''' </summary>
    Public Sub DisplayStats()
        'Sets up page and shows overall stats.
        'USED BY:  frmSeason.tmrLoad_Tick & Season_Career.btnStats_click & tmrControl_elapsed

        glSeasonW.lblstatsName.Content = glGlobal.Year & " Statistics"
        glSeasonW.lblstatsName.FontSize = GetFontSize(20, False)
        SetHeader(glSeasonW.bdrstats, True, glSeasonW.imgstatsLogo)
        glSeasonW.imgstatsLogo.Tag = "120207"
        glSeasonW.imgstatsLogo.Cursor = Cursors.Hand

        ' Cleared here and in glReport below, so the rebuilt conference combo, with nothing
        ' chosen, and the report start out in agreement.
        mConfFilter = 0
        ShowStatCombos()

        glReport = New c_Report
        glReport.ID = 0
        glReport.Team = True
        glReport.Off = True
        glReport.Filter = 0
        ' Real follows the saved option, and the checkbox built in ShowStatCombos starts from that
        ' same option, so the box and the first report match.
        glReport.Real = glGlobalOpt.ShowRealStats
        If glReport.Real Then
            glReport.Sort = glRepTOReal(glReport.ID).Sort
        Else
            glReport.Sort = glRepTO(glReport.ID).Sort
        End If

        ' The Get step must run before the Show step, because the Show routine only renders the
        ' rows the Get step ordered.
        GetReportTeamOff(False)
        ShowMainTeamReportO()

        glSeasonW.g_statsheader.Visibility = Windows.Visibility.Visible
        glSeasonW.g_statsdg.Visibility = Windows.Visibility.Visible

        ' Rows 0 and 2 each take a fortieth of the window height and row 1 takes three quarters,
        ' so a grid height of 0.75H + H/20 is exactly their sum. With a window height of 800 that
        ' is 20 + 600 + 20 = 640.
        glSeasonW.g_statsdg.RowDefinitions(0).Height = New GridLength((glSeasonW.ActualHeight / 40))
        glSeasonW.g_statsdg.Height = glSeasonW.ActualHeight * 0.75 + (glSeasonW.ActualHeight / 20)
        glSeasonW.g_statsdg.RowDefinitions(2).Height = New GridLength((glSeasonW.ActualHeight / 40))

        ' The row heights are set again after the grid height, and the DataGrid itself gets the
        ' same height as the middle row.
        glSeasonW.g_statsdg.RowDefinitions(0).Height = New GridLength((glSeasonW.ActualHeight / 40))
        glSeasonW.g_statsdg.RowDefinitions(1).Height = New GridLength((glSeasonW.ActualHeight * 0.75))
        glSeasonW.dg_Stats.Height = glSeasonW.ActualHeight * 0.75
    End Sub
    ''' <summary>
    ''' Rebuilds the control strip from scratch: three report combos, the conference combo and the
    ''' real-stats checkbox, in that order. Each combo's item 0 is a collapsed title that stays
    ''' selected until the user picks something. The report handlers read the pick and then put the
    ''' selection back to 0, so the title shows again.
    ''' </summary>
    Public Sub ShowStatCombos()
        'Setup ComboBoxes
        'Shows Report Combobox, Orders-Off, Conference Filter, Individual Filter, Real Only Checkbox

        glSeasonW.stk_stats.Children.Clear()

        Dim cbo As New ComboBox
        Dim cboitem As ComboBoxItem

        'Add Team Offense Combobox
        cbo = GetNewComboBox()
        cbo.Background = New SolidColorBrush(glSkin.Back_L)
        cbo.Margin = New Thickness(2)
        cbo.FontSize = GetFontSize(14, False)
        cbo.Foreground = Brushes.Black
        cboitem = New ComboBoxItem
        cbo.MinWidth = glSeasonW.ActualWidth / 10

        ' Entry 0 is the title and is collapsed below. Entries from 1 on map to report IDs through
        ' the combo's Tag.
        Dim vString() As String = Split("Team-Offense*Total*Passing*Rushing*Receiving*Kicking*Returns*Scoring*Punting*Field Goals*Turnovers*Efficiency", "*")
        For i = 0 To UBound(vString)
            cboitem = New ComboBoxItem
            cboitem.FontSize = GetFontSize(14, False)
            cboitem.Margin = New Thickness(2, 2, 5, 2)
            Select Case i
                Case 0
                    cboitem.Visibility = Windows.Visibility.Collapsed
            End Select
            cboitem.Content = vString(i)
            ' The Tag holds two characters per item: item k reads characters 2k+1 and 2k+2, so
            ' item 1 gives 00, item 2 gives 01 and so on, and item 0 would read -1. The Tag is
            ' rewritten on every pass but always holds the same text.
            cbo.Tag = "-1000102030405060708091011"
            cbo.Items.Add(cboitem)
        Next
        ' Index 0 puts the collapsed title on the combo's face.
        cbo.SelectedIndex = 0
        cbo.MaxDropDownHeight = glSeasonW.ActualHeight * 0.75
        AddHandler cbo.SelectionChanged, AddressOf StatTeamOff
        glSeasonW.stk_stats.Children.Add(cbo)

        'Add Team Defense Combobox
        cbo = GetNewComboBox()
        cbo.Background = New SolidColorBrush(glSkin.Back_L)
        cbo.Margin = New Thickness(2)
        cbo.FontSize = GetFontSize(14, False)
        cbo.Foreground = Brushes.Black
        cboitem = New ComboBoxItem
        cbo.MinWidth = glSeasonW.ActualWidth / 10

        ' The defense list has the same length as the offense list, so it uses the same Tag text,
        ' and item k again gives report ID k - 1.
        vString = Split("Team-Defense*Total*Defense*Passing*Rushing*Receiving*Kicking*Returns*Scoring*Punting*Field Goals*Efficiency", "*")
        For i = 0 To UBound(vString)
            cboitem = New ComboBoxItem
            cboitem.FontSize = GetFontSize(14, False)
            cboitem.Margin = New Thickness(2, 2, 5, 2)
            Select Case i
                Case 0
                    cboitem.Visibility = Windows.Visibility.Collapsed
            End Select
            cboitem.Content = vString(i)
            cbo.Tag = "-1000102030405060708091011"
            cbo.Items.Add(cboitem)
        Next
        cbo.SelectedIndex = 0
        cbo.MaxDropDownHeight = glSeasonW.ActualHeight * 0.75
        AddHandler cbo.SelectionChanged, AddressOf StatTeamDef
        glSeasonW.stk_stats.Children.Add(cbo)

        'Add Individual Report Combobox
        cbo = GetNewComboBox()
        cbo.Background = New SolidColorBrush(glSkin.Back_L)
        cbo.Margin = New Thickness(2)
        cbo.FontSize = GetFontSize(14, False)
        cbo.Foreground = Brushes.Black
        cboitem = New ComboBoxItem
        cbo.MinWidth = glSeasonW.ActualWidth / 10
        cbo.MaxDropDownHeight = glSeasonW.ActualHeight * 0.75

        ' Unlike the team lists, item order and report ID differ here; the Tag maps one to the
        ' other.
        vString = Split("Player*Passing*Rushing*Receiving*Scoring*Defense*Kickoffs*Field Goals*Punting*Kickoff Returns*Punt Returns*Fumbles", "*")
        For i = 0 To UBound(vString)
            cboitem = New ComboBoxItem
            cboitem.FontSize = GetFontSize(14, False)
            cboitem.Margin = New Thickness(2, 2, 5, 2)
            cboitem.Background = New SolidColorBrush(glSkin.Back_VD)
            Select Case i
                Case 0
                    cboitem.Visibility = Windows.Visibility.Collapsed
            End Select
            cboitem.Content = vString(i)
            ' Traced through the Mid in StatIndDD: items 1 to 3 give 00 to 02, item 4 gives 09,
            ' item 5 gives 03, item 6 gives 10, and items 7 to 11 give 04 to 08.
            cbo.Tag = "-10001020903100405060708"
            cbo.Items.Add(cboitem)
        Next
        cbo.SelectedIndex = 0
        AddHandler cbo.SelectionChanged, AddressOf StatIndDD
        glSeasonW.stk_stats.Children.Add(cbo)

        'Add Confernce cbo
        cbo = GetNewComboBox()
        cbo.Background = New SolidColorBrush(glSkin.Back_L)
        cbo.Margin = New Thickness(2)
        cbo.FontSize = GetFontSize(14, False)
        cbo.Foreground = Brushes.Black
        cboitem = New ComboBoxItem
        cbo.MinWidth = glSeasonW.ActualWidth / 10
        cbo.MaxDropDownHeight = glSeasonW.ActualHeight * 0.75

        ' Builds one more item than there are conferences. Item 0 is the collapsed title, item 1
        ' is ALL, and item i from 2 on shows glConfDB(i - 1). This lines up with StatConfFilter,
        ' which turns index i into filter 199 + i, that is, conference i - 1.
        For i = 0 To glConfDB.Count

            cboitem = New ComboBoxItem
            cboitem.FontSize = GetFontSize(14, False)
            cboitem.Margin = New Thickness(2, 2, 5, 2)
            cboitem.Background = New SolidColorBrush(glSkin.Back_VD)
            Select Case i
                Case 0
                    cboitem.Content = "Conference"
                    cboitem.Visibility = Windows.Visibility.Collapsed
                Case 1
                    cboitem.Content = "ALL"
                Case Else
                    cboitem.Content = glConfDB(i - 1).sName
            End Select
            cbo.Items.Add(cboitem)
        Next
        ' Unlike the report combos, this one is not reset by its handler, so the chosen conference
        ' stays on its face.
        cbo.SelectedIndex = 0
        AddHandler cbo.SelectionChanged, AddressOf StatConfFilter
        glSeasonW.stk_stats.Children.Add(cbo)

        'Add Real Only Checkbox
        Dim tb As TextBlock
        Dim ch As New CheckBox
        glSeasonW.stk_stats.Children.Add(ch)
        ch.Foreground = glGlobal.fBrush
        ch.VerticalAlignment = Windows.VerticalAlignment.Bottom
        ch.Margin = New Thickness(fGetMargin(15), 0, 0, 0)

        tb = New TextBlock
        tb.TextWrapping = TextWrapping.Wrap
        tb.FontSize = GetFontSize(16, False)
        tb.TextWrapping = TextWrapping.Wrap
        tb.VerticalAlignment = Windows.VerticalAlignment.Center
        tb.TextAlignment = TextAlignment.Left
        tb.Text = "Real Stats"
        ' IsChecked is set before the handlers are attached, so setting this start value does not
        ' toggle the option.
        ch.IsChecked = glGlobalOpt.ShowRealStats
        ch.Content = tb
        ' Both events go to one handler, which flips the stored option instead of reading
        ' IsChecked. The two stay in step only because the box starts from that same option.
        AddHandler ch.Checked, AddressOf RealStats_Click
        AddHandler ch.Unchecked, AddressOf RealStats_Click

    End Sub
    ''' <summary>
    ''' Starts a new individual report from the chosen item, keeping the current conference filter
    ''' and real-stats choice, then runs GetReport and ShowMainReport in that order.
    ''' </summary>
    Public Sub StatIndDD(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        'They selected from the Indivitual combobox
        'USED BY: ShowStatCombos
        Dim vID As Single
        Dim value As String = CType(sender, FrameworkElement).Tag
        e.Handled = True
        ' Putting the selection back to 0 below raises SelectionChanged again with index 0, and
        ' this early exit ends that nested call.
        If sender.selectedindex <= 0 Then Exit Sub
        ' Item k reads the pair at characters 2k+1 and 2k+2 of the Tag. With the individual Tag,
        ' item 4 reads characters 9 and 10, "09", so vID is 9.
        vID = Val(Mid(value, 1 + (sender.selectedindex * 2), 2))

        sender.selectedindex = 0

        ' In these Tags only the leading -1 pair is negative.
        If vID < 0 Then Exit Sub

        ' A fresh c_Report drops the previous report's sort. The default sort column comes from
        ' the chosen definition in either the real set or the plain set.
        glReport = New c_Report
        glReport.ID = vID
        glReport.Team = False
        glReport.Filter = mConfFilter
        glReport.Real = glGlobalOpt.ShowRealStats
        If glGlobalOpt.ShowRealStats Then
            glReport.Sort = glRepReal(glReport.ID).Sort
        Else
            glReport.Sort = glRep(glReport.ID).Sort
        End If

        GetReport()
        ShowMainReport()
    End Sub
    ''' <summary>
    ''' Redraws the current report, whatever its kind, under the new filter. glReport keeps its ID
    ''' and sort; only Filter changes.
    ''' </summary>
    Public Sub StatConfFilter(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        'Redo report with diffent conference filter

        e.Handled = True
        ' Index 0 is the collapsed title, so choosing it changes nothing.
        If sender.selectedindex <= 0 Then Exit Sub
        ' Index i becomes 199 + i: ALL at index 1 gives 200, which is turned into 0 for no filter,
        ' and index 2 gives 201, the first conference item.
        mConfFilter = sender.selectedindex + 199
        If mConfFilter = 200 Then mConfFilter = 0

        glReport.Filter = mConfFilter
        ' Team and Off on glReport decide which Get and Show pair redraws the report, the same
        ' dispatch RealStats_Click uses.
        If glReport.Team = False Then
            GetReport()
            ShowMainReport()
        Else
            If glReport.Off Then
                GetReportTeamOff(False)
                ShowMainTeamReportO()
            Else
                GetReportTeamDef(False)
                ShowMainTeamReportD()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Flips and saves the real-stats option, then redraws the current report from the real or
    ''' plain data.
    ''' </summary>
    Public Sub RealStats_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
        glGlobalOpt.ShowRealStats = Not glGlobalOpt.ShowRealStats
        SaveGlobalOptions()
        ' Only Real changes on glReport; ID, Filter and Sort stay as they were, so the sort column
        ' is not reloaded from the other definition set.
        glReport.Real = glGlobalOpt.ShowRealStats

        If glReport.Team = False Then
            GetReport()
            ShowMainReport()
        Else
            If glReport.Off Then
                GetReportTeamOff(False)
                ShowMainTeamReportO()
            Else
                GetReportTeamDef(False)
                ShowMainTeamReportD()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow as StatIndDD for the offense combo. Item k gives report ID k - 1 through the
    ''' shared Tag; for example, Passing at item 2 reads "01".
    ''' </summary>
    Public Sub StatTeamOff(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        'They selected from the Team Offense Combobox
        'USED BY: ShowStatCombos
        Dim vID As Single
        Dim value As String = CType(sender, FrameworkElement).Tag
        e.Handled = True
        If sender.selectedindex <= 0 Then Exit Sub
        vID = Val(Mid(value, 1 + (sender.selectedindex * 2), 2))
        sender.selectedindex = 0
        If vID < 0 Then Exit Sub

        glReport = New c_Report
        glReport.ID = vID
        glReport.Team = True
        glReport.Off = True
        glReport.Filter = mConfFilter
        glReport.Real = glGlobalOpt.ShowRealStats
        If glReport.Real Then
            glReport.Sort = glRepTOReal(glReport.ID).Sort
        Else
            glReport.Sort = glRepTO(glReport.ID).Sort
        End If

        GetReportTeamOff(False)
        ShowMainTeamReportO()

    End Sub
    ''' <summary>
    ''' Defense counterpart of StatTeamOff. Off is set to False, so the conference and real-stats
    ''' handlers later redraw the defense report.
    ''' </summary>
    Public Sub StatTeamDef(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        'They selected from the Team Defense Combobox
        'USED BY: ShowStatCombos
        Dim vID As Single
        Dim value As String = CType(sender, FrameworkElement).Tag
        e.Handled = True
        If sender.selectedindex <= 0 Then Exit Sub
        sender.Items(1).BringIntoView()
        vID = Val(Mid(value, 1 + (sender.selectedindex * 2), 2))
        sender.selectedindex = 0
        If vID < 0 Then Exit Sub

        glReport = New c_Report
        glReport.ID = vID
        glReport.Team = True
        glReport.Off = False
        glReport.Filter = mConfFilter
        glReport.Real = glGlobalOpt.ShowRealStats
        If glReport.Real Then
            glReport.Sort = glRepTDReal(glReport.ID).Sort
        Else
            glReport.Sort = glRepTD(glReport.ID).Sort
        End If

        GetReportTeamDef(False)
        ShowMainTeamReportD()

    End Sub
    ''' <summary>
    ''' Totals real team stats into mRealStatsO and mRealStatsD for the footers. It walks teams 1 to
    ''' Count - 1, and only the first FreeTeams of them when FreeTeams is not 0. With Filter 0 every
    ''' walked team counts; otherwise only teams whose Conf equals Filter - 200 count.
    ''' </summary>
    Public Sub GetRealTeamStats()
        Dim i As Integer
        Dim n As Integer
        ' ReDim clears both arrays, so each call starts its sums and maxima from 0 rather than
        ' adding to the last report's totals.
        ReDim mRealStatsO(90), mRealStatsD(90)

        For i = 1 To glTeamDB.Count - 1
            If i <= glSeasonOpt.FreeTeams Or glSeasonOpt.FreeTeams = 0 Then
                If glReport.Filter = 0 Then
                    For n = 0 To 90
                        Select Case n
                            ' Slots 46 to 51 keep the highest single-team value instead of a sum.
                            Case 46 To 51
                                If glTeamDB(i).StatsO(n) > mRealStatsO(n) Then mRealStatsO(n) = glTeamDB(i).StatsO(n)
                                If glTeamDB(i).StatsD(n) > mRealStatsD(n) Then mRealStatsD(n) = glTeamDB(i).StatsD(n)
                            Case Else
                                mRealStatsO(n) += glTeamDB(i).StatsO(n)
                                mRealStatsD(n) += glTeamDB(i).StatsD(n)
                        End Select

                    Next
                Else
                    ' Filter holds 200 plus the conference, so a filter of 203 keeps the teams of
                    ' conference 3.
                    If glTeamDB(i).Conf = glReport.Filter - 200 Then
                        For n = 0 To 90
                            Select Case n
                                Case 46 To 51
                                    If glTeamDB(i).StatsO(n) > mRealStatsO(n) Then mRealStatsO(n) = glTeamDB(i).StatsO(n)
                                    If glTeamDB(i).StatsD(n) > mRealStatsD(n) Then mRealStatsD(n) = glTeamDB(i).StatsD(n)
                                Case Else
                                    mRealStatsO(n) += glTeamDB(i).StatsO(n)
                                    mRealStatsD(n) += glTeamDB(i).StatsD(n)
                            End Select

                        Next
                    End If
                End If
            End If
        Next
        ' Runs once with offense first and once with defense first, after every team has been
        ' added in.
        SetRealTotals(mRealStatsO, mRealStatsD)
        SetRealTotals(mRealStatsD, mRealStatsO)
    End Sub
    ''' <summary>
    ''' Fills Stats with a player's real stats, 71 slots, then derives the ratio slots. glPlayersDB
    ''' is searched first, and glDefDB only when no row there has the UID. With no filter, the
    ''' RealStatsS row is copied; with a conference filter, RealStatsT is merged from the matching
    ''' rows.
    ''' </summary>
    Public Sub GetRealPlayerStats(ByVal pID As Integer, ByRef Stats() As Single)
        Dim i As Integer
        Dim n As Integer
        ' ReDim replaces the caller's array with a zeroed one, so a player who is not found, or is
        ' outside the conference, comes back all zeros, and the sums below start from 0.
        ReDim Stats(70)

        Dim ifound As Boolean = False
        For i = 1 To glPlayersDB.Count - 1
            If glPlayersDB(i).UID = pID Then
                ' Set on any UID match, even when the conference test then fails, so glDefDB is
                ' not searched once a glPlayersDB row matches.
                ifound = True
                If glReport.Filter = 0 Then

                    For n = 0 To 70
                        Stats(n) = glPlayersDB(i).RealStatsS(n)
                    Next
                    ' The unfiltered branch stops at the first match. The filtered branch keeps
                    ' scanning, so every row with this UID in the conference is added in.
                    Exit For
                Else
                    If glTeamDB(glPlayersDB(i).Team).Conf = glReport.Filter - 200 Then
                        For n = 0 To 70
                            Select Case n
                                ' These slots keep the largest value seen instead of a sum, as
                                ' slots 46 to 51 do in the team totals.
                                Case 16, 21, 26, 31, 41, 50
                                    If glPlayersDB(i).RealStatsT(n) > Stats(n) Then Stats(n) = glPlayersDB(i).RealStatsT(n)

                                Case Else
                                    Stats(n) += glPlayersDB(i).RealStatsT(n)
                            End Select

                        Next

                    End If
                End If
            End If
        Next

        ' Same search over glDefDB, with the same copy and merge rules.
        If ifound = False Then
            For i = 1 To glDefDB.Count - 1
                If glDefDB(i).UID = pID Then
                    ifound = True
                    If glReport.Filter = 0 Then

                        For n = 0 To 70
                            Stats(n) = glDefDB(i).RealStatsS(n)
                        Next
                        Exit For
                    Else
                        If glTeamDB(glDefDB(i).Team).Conf = glReport.Filter - 200 Then
                            For n = 0 To 70
                                Select Case n
                                    Case 16, 21, 26, 31, 41, 50
                                        If glDefDB(i).RealStatsT(n) > Stats(n) Then Stats(n) = glDefDB(i).RealStatsT(n)
                                    Case Else
                                        Stats(n) += glDefDB(i).RealStatsT(n)
                                End Select

                            Next

                        End If
                    End If
                End If
            Next


        End If

        ' The ratios are derived only when their divisor slot is above 0, so a player with none
        ' keeps 0 in them rather than dividing by zero.
        If Stats(2) > 0 Then
            Stats(4) = Stats(3) / Stats(2)
            Stats(6) = Stats(5) / Stats(2)
            Dim vRating(4) As Single
            ' College rating: Stats(3)/Stats(2)*100 + 3.3 times Stats(7)/Stats(2)*100, minus 2
            ' times Stats(8)/Stats(2)*100, plus 8.4 times Stats(5)/Stats(2), rounded to one place.
            ' With 100, 60, 750, 5 and 2 in slots 2, 3, 5, 7 and 8, that is 60 + 16.5 - 4 + 63 =
            ' 135.5.
            If glUserOpt.College Then
                vRating(1) = (Stats(3) / Stats(2) * 100)
                vRating(4) = Stats(5) / Stats(2)
                vRating(2) = Stats(7) / Stats(2) * 100
                vRating(3) = Stats(8) * 100 / Stats(2)
                Stats(11) = Math.Round(vRating(1) + vRating(2) * 3.3 - (2 * vRating(3)) + (8.4 * vRating(4)), 1)
            Else
                ' Otherwise four parts, each clamped to 0 through 2.375, are summed, divided by 6
                ' and scaled by 100. The same numbers give parts of 1.5, 1.125, 1.0 and 1.875, a
                ' sum of 5.5 and a rating of 91.7. The upper clamps cap the rating at 158.3.
                vRating(1) = (((Stats(3) / Stats(2)) * 100) - 30) * 0.05
                If vRating(1) < 0 Then vRating(1) = 0
                If vRating(1) > 2.375 Then vRating(1) = 2.375
                vRating(2) = (((Stats(5) / Stats(2))) - 3) * 0.25
                If vRating(2) < 0 Then vRating(2) = 0
                If vRating(2) > 2.375 Then vRating(2) = 2.375
                vRating(3) = (Stats(7) / Stats(2)) * 100 * 0.2
                If vRating(3) < 0 Then vRating(3) = 0
                If vRating(3) > 2.375 Then vRating(3) = 2.375
                vRating(4) = 2.375 - (((Stats(8) * 100) / Stats(2)) * 0.25)
                If vRating(4) < 0 Then vRating(4) = 0
                If vRating(4) > 2.375 Then vRating(4) = 2.375
                Stats(11) = Math.Round((vRating(1) + vRating(2) + vRating(3) + vRating(4)) / 6 * 100, 1)
            End If

        End If
        ' The remaining averages use the same guard: a zero or negative count leaves the derived
        ' slot at 0.
        If Stats(12) > 0 Then Stats(14) = Stats(13) / Stats(12)
        If Stats(17) > 0 Then Stats(19) = Stats(18) / Stats(17)
        If Stats(22) > 0 Then Stats(24) = Stats(23) / Stats(22)
        If Stats(28) > 0 Then Stats(30) = Stats(29) / Stats(28)
        If Stats(33) > 0 Then
            ' Stats(39) divides Stats(34) less Stats(57) by Stats(33), while Stats(40) divides
            ' Stats(34) alone by the same count.
            Stats(39) = (Stats(34) - Stats(57)) / Stats(33)
            Stats(40) = Stats(34) / Stats(33)
        End If
        ' Here the divisor is the higher slot: Stats(55) is Stats(42) over Stats(43), and
        ' Stats(56) is Stats(44) over Stats(45).
        If Stats(43) > 0 Then Stats(55) = Stats(42) / Stats(43)
        If Stats(45) > 0 Then Stats(56) = Stats(44) / Stats(45)

    End Sub
    ''' <summary>
    ''' Player report glReport.ID: glSortNo gets the glPStats rows of glReport.Filter (0 the season
    ''' totals, a team number, or 200 + conference) sorted on glReport.Sort, through the same
    ''' qualifying rules as the season summary.
    ''' </summary>
    Public Sub GetReport()
        ' The only difference between the two paths is which definition set GetSSReport receives,
        ' chosen by glReport.Real.
        If glReport.Real Then
            GetSSReport(glRepReal)
        Else
            GetSSReport(glRep)
        End If
    End Sub

    ''' <summary>
    ''' Team offense report: glSortNo gets the teams of glReport.Filter, most first on
    ''' glReport.Sort, or fewest first when bLow is set.
    ''' </summary>
    Public Sub GetReportTeamOff(ByVal bLow As Boolean)
        GetReportTeam(True, bLow)
    End Sub

    ''' <summary>
    ''' Team defense report: the stats are the opponents', so the fewest come first, or the most
    ''' when bHigh is set. As in SortTeamsDB, the columns where more is good turn that round.
    ''' </summary>
    Public Sub GetReportTeamDef(ByVal bHigh As Boolean)
        ' For these sort columns the sense is flipped first. With bHigh False, sort 15 ends with
        ' bLow False, while sort 5 ends with bLow True.
        Select Case glReport.Sort
            Case 15, 17, 19, 20, 40 To 42, 77
                bHigh = Not bHigh
        End Select
        GetReportTeam(False, Not bHigh)
    End Sub

    ''' <summary>
    ''' A negative sort reads the team's real StatsO or StatsD, as the report columns do. The
    ''' filter and the FreeTeams limit match GetRealTeamStats.
    ''' </summary>
    Private Sub GetReportTeam(ByVal bOff As Boolean, ByVal bLow As Boolean)
        ' The sort buffer is cleared, gets one value per kept team, and is then ordered by SortIt.
        ClearSort()
        For i As Integer = 1 To glTeamDB.Count - 1
            If i <= glSeasonOpt.FreeTeams Or glSeasonOpt.FreeTeams = 0 Then
                Dim bOK As Boolean = True
                ' Filter rules: above 200 keeps conference Filter - 200; 1 to 199 keeps only that
                ' team number; 0, or exactly 200, keeps every team.
                If glReport.Filter > 200 Then bOK = glTeamDB(i).Conf = glReport.Filter - 200
                If glReport.Filter > 0 And glReport.Filter < 200 Then bOK = i = glReport.Filter
                If bOK Then
                    Dim v As Single
                    ' A code of -12 reads StatsO(12) or StatsD(12) of the glTeamDB entry, while 12
                    ' reads row 12 of glTStatsO or glTStatsD for team i.
                    If glReport.Sort < 0 Then
                        If bOff Then v = glTeamDB(i).StatsO(-glReport.Sort) Else v = glTeamDB(i).StatsD(-glReport.Sort)
                    Else
                        If bOff Then v = glTStatsO(glReport.Sort, i) Else v = glTStatsD(glReport.Sort, i)
                    End If
                    ' Negating the value reverses the order SortIt produces without a second sort
                    ' path; for example, 30 and 10 become -30 and -10.
                    If bLow Then v = -v
                    AddSort(i, v)
                End If
            End If
        Next
        SortIt()
    End Sub
    ''' <summary>
    ''' Renders the individual report for the players in glSortNo. Column 0 holds name and team;
    ''' each further column comes from one three-character code in the definition's Stats string,
    ''' formatted by the DP digit at the same place. glRepSort gets the player IDs in row order, and
    ''' the definition's ColSort gets each column's code so the sort column can be bolded. When Real
    ''' is set, negative codes read each row's real stats.
    ''' </summary>
    Public Sub ShowMainReport()
        'Finds what player to start and how many stats can fit on the screen.
        'Gets the sort level
        'Makes the datatable
        'Loads the datatable
        'Binds the datatable to the display.
        'Sets report sort index
        'USED BY: StatIndDD

        Dim vRep As c_Rep = New c_Rep
        ' The plain definition is loaded first and replaced by the real one when glReport.Real is
        ' set.
        vRep = glRep(glReport.ID)
        If glReport.Real Then vRep = glRepReal(glReport.ID)
        Dim ColCount As Integer = 0
        Dim dtStats As New DataTable("Stats")
        Dim dcTemp As New DataColumn
        glRepSort.Clear()
        Dim vHeader() As String = Split(vRep.Header(1), "*")
        ' Makes column 0 plus one column per DP digit. Digits 3, 4 and 9 make text columns,
        ' because their cells hold two numbers joined by a dash; every other digit makes a Single
        ' column.
        For n = 0 To Len(vRep.DP)
            dcTemp = New DataColumn
            If n = 0 Then
                dcTemp.DataType = GetType(String)
            ElseIf Mid(vRep.DP, n, 1) = "3" Or Mid(vRep.DP, n, 1) = "9" Then
                dcTemp.DataType = GetType(String)
            ElseIf Mid(vRep.DP, n, 1) = "4" Then
                dcTemp.DataType = GetType(String)
            Else
                dcTemp.DataType = GetType(Single)
            End If
            dtStats.Columns.Add(dcTemp)
        Next
        ColCount = dtStats.Columns.Count
        ' Index i holds the StringFormat for grid column i; text columns get an empty format.
        Dim cStringF(ColCount) As String

        If glReport.Real Then
            ReDim glRepReal(glReport.ID).ColSort(ColCount)
        Else
            ReDim glRep(glReport.ID).ColSort(ColCount)
        End If
        Dim sRowText As String = ""
        ' glSortNo is read from index 1. Its entries index glPStats, and Data(0) of each entry is
        ' the player ID.
        For n = 1 To UBound(glSortNo)
            Dim vStat As c_Stats1_COL = glPStats(glSortNo(n))

            ' IDs are added in row order, so grid row r matches entry r of glRepSort.
            glRepSort.Add(vStat.Data(0))

            Dim v As String = fGetNameP(vStat.Data(0))
            v &= " [" & fGetTeamP(vStat.Data(0)) & "]"
            sRowText = v
            ' Refilled for each row, so mRealStatsP holds the current player's real stats whenever
            ' a negative code is read below.
            If glReport.Real Then GetRealPlayerStats(vStat.Data(0), mRealStatsP)

            ' Stats holds three characters per column, so a 36-character string gives 12 columns.
            ' A code of -05 reads mRealStatsP(5), and 005 reads Data(5).
            For i As Integer = 1 To Len(vRep.Stats) / 3
                Dim sortindex As Integer = Val(Mid(vRep.Stats, 1 + ((i - 1) * 3), 3))
                Dim DPIndex As Integer = Val(Mid(vRep.DP, i, 1))
                Dim value As Single
                value = 0
                If sortindex > 0 Then
                    value = vStat.Data(sortindex)
                Else
                    value = mRealStatsP(-sortindex)
                End If

                v = Format(value)

                cStringF(i) = "#,###,##0"

                If glReport.Real Then
                    glRepReal(glReport.ID).ColSort(i) = sortindex
                Else
                    glRep(glReport.ID).ColSort(i) = sortindex
                End If

                ' DP digits: 1 keeps one decimal; 2 multiplies by 100 and keeps one decimal, so
                ' 0.625 shows as 62.5; 3, 4 and 9 join the value with the slot one after, five
                ' before, or one before it. For example, code 20 with digit 3 shows
                ' Data(20)-Data(21).
                Select Case DPIndex
                    Case 1
                        v = Format(value)
                        cStringF(i) = "#,##0.0"
                    Case 2
                        value = value * 100
                        v = Format(value)
                        cStringF(i) = "#,##0.0"
                    Case 3
                        If sortindex > 0 Then
                            v = Format(value) & "-" & Format(vStat.Data(sortindex + 1))
                            cStringF(i) = ""
                        Else
                            v = Format(value) & "-" & Format(mRealStatsP(-sortindex + 1))
                            cStringF(i) = ""
                        End If
                    Case 4
                        If sortindex > 0 Then
                            v = Format(value) & "-" & Format(vStat.Data(sortindex - 5))
                            cStringF(i) = ""
                        Else
                            v = Format(value) & "-" & Format(mRealStatsP(-sortindex - 5))
                            cStringF(i) = ""
                        End If
                    Case 9
                        If sortindex > 0 Then
                            v = Format(value) & "-" & Format(vStat.Data(sortindex - 1))
                            cStringF(i) = ""
                        Else
                            v = Format(value) & "-" & Format(mRealStatsP(-sortindex - 1))
                            cStringF(i) = ""
                        End If
                End Select

                ' Cells are joined with ':' and split apart again below, so no part of the row
                ' text may contain ':'.
                sRowText &= ":" & v
            Next

            Dim DRR As DataRow = dtStats.NewRow
            Dim vData() As String = Split(sRowText, ":")
            ' The split yields the name cell plus one cell per code, matching the columns made
            ' from DP.
            For x As Integer = 0 To UBound(vData)
                DRR.Item(x) = vData(x)
            Next

            dtStats.Rows.Add(DRR)

            vStat = Nothing

        Next

        ' All three reports reuse the same dg_Stats grid, so its columns are cleared before the
        ' new ones are added.
        Dim dg As DataGrid = glSeasonW.dg_Stats
        dg.Columns.Clear()
        dg.SnapsToDevicePixels = True
        Dim itemTB As New DataGridTextColumn
        dg.CellStyle = dg.FindResource("CellStyle")
        'Add Headers
        Dim FG As Brush = Brushes.Black

        SetGrid(glSeasonW.g_stats_header, 1, ColCount + 1, CSng(glSeasonW.ActualHeight / 40), "1111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111")
        glSeasonW.g_stats_header.ColumnDefinitions(0).Width = New GridLength((glSeasonW.ActualWidth / 10))
        Dim vHead As String
        vHead = "  Individual - " & glRep(glReport.ID).Title
        ' With a conference filter, the title also names that conference, with Filter - 200
        ' indexing glConfDB.
        If glReport.Filter > 200 Then vHead &= " - " & glConfDB(glReport.Filter - 200).Name
        AddGridTB(glSeasonW.g_stats_header, vHead, FG, 1, 0, "LB", 16, 1, 99, "", "", 0, 0, 0)
        For i = 0 To ColCount - 1
            itemTB = New DataGridTextColumn

            If i = 0 Then
                itemTB.Header = "Player "
                itemTB.HeaderStyle = dg.FindResource("ColumnHeaderLeft")
                itemTB.Width = glSeasonW.ActualWidth / 6
                'Add Data
                itemTB.CellStyle = dg.FindResource("CellStyle")
            Else
                ' Each data column is a twenty-second of the window wide, and header grid column i
                ' gets the same width, so headings sit above their values.
                glSeasonW.g_stats_header.ColumnDefinitions(i).Width = New GridLength((glSeasonW.ActualWidth / 22))
                itemTB.HeaderStyle = dg.FindResource("ColumnHeaderRight")
                ' Heading text comes from Header(1) split on '*': entry i - 1 belongs to grid
                ' column i.
                itemTB.Header = vHeader(i - 1) & " "
                itemTB.Width = glSeasonW.ActualWidth / 22
                itemTB.CellStyle = dg.FindResource("RightCellStyle")
            End If
            Dim binding As New System.Windows.Data.Binding(dtStats.Columns(i).ColumnName)

            itemTB.Binding = binding
            itemTB.FontSize = GetFontSize(14, False)
            ' The column whose code equals the report's sort is shown in bold.
            If vRep.ColSort(i) = glReport.Sort Then itemTB.FontWeight = FontWeights.Bold
            itemTB.Binding.StringFormat = cStringF(i)
            dg.Columns.Add(itemTB)

        Next i
        ' Rows reach the grid through DataContext; each column binds to the table's generated
        ' column name.
        dg.DataContext = dtStats
        dg.RowStyle = glSeasonW.dg_Stats.FindResource("UnRealRow")
        dg.Style = dg.FindResource("DefaultDataGrid")
        dg.HorizontalScrollBarVisibility = ScrollBarVisibility.Hidden
        dg.FontSize = GetFontSize(14, False)
        dg.HeadersVisibility = DataGridHeadersVisibility.Column
        dg.RowHeight = glSeasonW.ActualHeight / 40
        ' Scrolling to the last row, laying out, then scrolling back to the first leaves the grid
        ' at the top of the new rows. This is skipped when there are fewer than two rows.
        If dg.Items.Count - 1 > 0 Then
            dg.ScrollIntoView(dg.Items(dg.Items.Count - 1)) 'Bring into views
            dg.UpdateLayout()
            dg.ScrollIntoView(dg.Items(0))
        End If
        dg.Visibility = Windows.Visibility.Visible
        dg = Nothing

        'Show Footer Totals
        If glReport.Real Then GetRealTeamStats()
        ' vTeam 0 reads the all-teams column of glTStatsO. With a conference filter it reads
        ' column Count - 1 + conference, past the last team; for example, 121 entries in glTeamDB
        ' and a filter of 203 give column 123.
        Dim vTeam As Integer = 0
        If glReport.Filter > 200 Then vTeam = glTeamDB.Count - 1 + (glReport.Filter - 200)

        'Add Headers
        SetGrid(glSeasonW.g_stats_footer, 1, ColCount + 1, CSng(glSeasonW.ActualHeight / 40), "1111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111")
        ' Footer column 0 is a sixth of the window wide, like the player column, so the totals
        ' line up under their data columns.
        glSeasonW.g_stats_footer.ColumnDefinitions(0).Width = New GridLength((glSeasonW.ActualWidth / 6))
        glSeasonW.g_stats_footer.Height = (glSeasonW.ActualHeight / 40)

        ' Footer cells take their codes from the definition's TStats, which read offense team
        ' totals, while the column count still comes from Stats. Negative codes read mRealStatsO.
        For i = 1 To Len(vRep.Stats) / 3
            Dim sortindex As Integer = Val(Mid(vRep.TStats, 1 + ((i - 1) * 3), 3))
            Dim DPIndex As Integer = Val(Mid(vRep.DP, i, 1))
            Dim value As Single
            If sortindex < 0 Then
                value = mRealStatsO(-sortindex)
            Else
                value = glTStatsO(sortindex, vTeam)
            End If

            ' Formats are applied straight to the text here, because footer cells are not bound.
            Dim v As String = Format(value, "#,###,##0")

            Select Case DPIndex
                Case 1
                    v = Format(value, "#,##0.0")
                Case 2
                    value = value * 100
                    v = Format(value, "#,##0.0")
                Case 3
                    If sortindex > 0 Then
                        v = Format(value) & "-" & Format(glTStatsO(sortindex + 1, vTeam))
                    Else
                        v = Format(value) & "-" & Format(mRealStatsO(-sortindex + 1))
                    End If
                Case 4
                    If sortindex > 0 Then
                        v = Format(value) & "-" & Format(glTStatsO(sortindex - 5, vTeam))
                    Else
                        v = Format(value) & "-" & Format(mRealStatsO(-sortindex - 5))
                    End If
                Case 9
                    If sortindex > 0 Then
                        v = Format(value) & "-" & Format(glTStatsO(sortindex - 1, vTeam))
                    Else
                        v = Format(value) & "-" & Format(mRealStatsO(-sortindex - 1))
                    End If
            End Select
            AddGridTB(glSeasonW.g_stats_footer, v & " ", Brushes.Black, 0, i, "RB-", 16, 1, 1, "", "", 0, 0, 0)
            glSeasonW.g_stats_footer.ColumnDefinitions(i).Width = New GridLength((glSeasonW.ActualWidth / 22))

        Next

    End Sub
    ''' <summary>
    ''' Renders the team offense report for the teams in glSortNo, in the same shape as
    ''' ShowMainReport. Rows come from glTeamDB and glTStatsO, DP digit 5 shows minutes and seconds,
    ''' and the footer shows totals for all teams or for the filtered conference.
    ''' </summary>
    Public Sub ShowMainTeamReportO()
        'Finds what Team to start and how many stats can fit on the screen.
        'Gets the sort level
        'Makes the datatable
        'Loads the datatable
        'Binds the datatable to the display.
        'Sets report sort index
        'USED BY: StatDefense
        Dim ColCount As Integer = 0
        glRepSort.Clear()
        Dim dtStats As New DataTable("Stats")
        Dim dcTemp As New DataColumn
        Dim vRep As c_Rep = New c_Rep
        If glReport.Real Then
            vRep = glRepTOReal(glReport.ID)
        Else
            vRep = glRepTO(glReport.ID)
        End If

        Dim vHeaderO() As String = Split(vRep.Header(0), "*")
        Dim vHeader() As String = Split(vRep.Header(1), "*")

        'Make the Datacolumns
        For n = 0 To Len(vRep.DP)
            dcTemp = New DataColumn
            If n = 0 Then
                dcTemp.DataType = GetType(String)
            ElseIf Mid(vRep.DP, n, 1) = "3" Or Mid(vRep.DP, n, 1) = "9" Then
                dcTemp.DataType = GetType(String)
            ElseIf Mid(vRep.DP, n, 1) = "4" Then
                dcTemp.DataType = GetType(String)
            ElseIf Mid(vRep.DP, n, 1) = "5" Then
                dcTemp.DataType = GetType(String)
            Else
                dcTemp.DataType = GetType(Single)
            End If
            dtStats.Columns.Add(dcTemp)
        Next
        ColCount = dtStats.Columns.Count
        Dim cStringF(ColCount) As String

        ' ColSort is sized to the table, so index i matches grid column i; it receives each
        ' column's code for the bold test.
        ReDim vRep.ColSort(ColCount)
        Dim sRowText As String = ""
        For n = 1 To UBound(glSortNo)
            Dim vID As Integer = glSortNo(n)
            Dim v As String
            v = fGetYearTeam(vID, False, False)
            sRowText = v
            For i As Integer = 1 To Len(vRep.Stats) / 3
                Dim sortindex As Integer = Val(Mid(vRep.Stats, 1 + ((i - 1) * 3), 3))
                Dim DPIndex As Integer = Val(Mid(vRep.DP, i, 1))
                Dim value As Single
                value = 0
                ' Negative codes read the team's own real StatsO; positive codes read glTStatsO
                ' for team vID.
                If sortindex < 0 Then
                    value = glTeamDB(vID).StatsO(-sortindex)
                Else
                    value = glTStatsO(sortindex, vID)
                End If

                v = Format(value)

                cStringF(i) = "#,###,##0"
                vRep.ColSort(i) = sortindex
                Select Case DPIndex
                    Case 1
                        v = Format(value)
                        cStringF(i) = "#,##0.0"
                    Case 2
                        value = value * 100
                        v = Format(value)
                        cStringF(i) = "#,##0.0"
                    Case 3
                        If sortindex < 0 Then
                            v = Format(value) & "-" & Format(glTeamDB(vID).StatsO(-sortindex + 1))
                        Else
                            v = Format(value) & "-" & Format(glTStatsO(sortindex + 1, vID))
                        End If
                        cStringF(i) = ""
                    Case 4
                        If sortindex < 0 Then
                            v = Format(value) & "-" & Format(glTeamDB(vID).StatsO(-sortindex - 5))
                        Else
                            v = Format(value) & "-" & Format(glTStatsO(sortindex - 5, vID))
                        End If
                        cStringF(i) = ""
                    ' Seconds are shown as minutes and seconds: 1965 gives Int(1965 / 60) = 32 and
                    ' 1965 - 1920 = 45, shown as 32:45.
                    Case 5
                        v = Format(Int(value / 60), "#0")
                        v &= ":"
                        v &= Format(value - (Int(value / 60) * 60), "00")
                        cStringF(i) = ""
                    Case 9
                        If sortindex < 0 Then
                            v = Format(value) & "-" & Format(glTeamDB(vID).StatsO(-sortindex - 1))
                        Else
                            v = Format(value) & "-" & Format(glTStatsO(sortindex - 1, vID))
                        End If
                        cStringF(i) = ""
                End Select
                ' '[' separates the cells here, so team names may contain ':' but not '['.
                sRowText &= "[" & v
            Next

            Dim DRR As DataRow = dtStats.NewRow
            Dim vData() As String = Split(sRowText, "[")
            For x As Integer = 0 To UBound(vData)
                DRR.Item(x) = vData(x)
            Next

            dtStats.Rows.Add(DRR)

        Next

        ' Same reused grid as the other reports, cleared before new columns are added.
        Dim dg As DataGrid = glSeasonW.dg_Stats
        dg.Columns.Clear()
        dg.SnapsToDevicePixels = True
        Dim itemTB As New DataGridTextColumn
        dg.CellStyle = dg.FindResource("CellStyle")
        'Add Headers
        Dim FG As Brush = Brushes.Black
        SetGrid(glSeasonW.g_stats_header, 1, ColCount + 1, CSng(glSeasonW.ActualHeight / 40), "1111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111")
        glSeasonW.g_stats_header.ColumnDefinitions(0).Width = New GridLength((glSeasonW.ActualWidth / 10))
        Dim vHead As String
        vHead = "  Team Offense - " & vRep.Title
        If glReport.Filter > 200 Then vHead &= " - " & glConfDB(glReport.Filter - 200).Name
        AddGridTB(glSeasonW.g_stats_header, vHead, FG, 1, 0, "LB", 16, 1, 99, "", "", 0, 0, 0)
        For i = 0 To ColCount - 1
            itemTB = New DataGridTextColumn

            If i = 0 Then
                itemTB.Header = "Team "
                itemTB.HeaderStyle = dg.FindResource("ColumnHeaderLeft")
                itemTB.Width = glSeasonW.ActualWidth / 10
                'Add Data
                itemTB.CellStyle = dg.FindResource("CellStyle")
            Else
                glSeasonW.g_stats_header.ColumnDefinitions(i).Width = New GridLength((glSeasonW.ActualWidth / 22))
                itemTB.HeaderStyle = dg.FindResource("ColumnHeaderRight")
                itemTB.Header = vHeader(i - 1) & " "
                itemTB.Width = glSeasonW.ActualWidth / 22
                itemTB.CellStyle = dg.FindResource("RightCellStyle")
            End If
            Dim binding As New System.Windows.Data.Binding(dtStats.Columns(i).ColumnName)

            itemTB.Binding = binding
            itemTB.FontSize = GetFontSize(14, False)
            If vRep.ColSort(i) = glReport.Sort Then itemTB.FontWeight = FontWeights.Bold
            itemTB.Binding.StringFormat = cStringF(i)
            dg.Columns.Add(itemTB)

        Next i
        dg.DataContext = dtStats
        dg.RowStyle = glSeasonW.dg_Stats.FindResource("UnRealRow")
        dg.Style = dg.FindResource("DefaultDataGrid")
        dg.HorizontalScrollBarVisibility = ScrollBarVisibility.Hidden
        dg.FontSize = GetFontSize(14, False)
        dg.HeadersVisibility = DataGridHeadersVisibility.Column
        dg.RowHeight = glSeasonW.ActualHeight / 40
        If dg.Items.Count > 0 Then dg.ScrollIntoView(dg.Items(dg.Items.Count - 1))   'Bring into views
        dg.UpdateLayout()
        If dg.Items.Count > 0 Then dg.ScrollIntoView(dg.Items(0))   'Bring into views
        dg.Visibility = Windows.Visibility.Visible

        dg = Nothing

        'Show Footer Totals
        If glReport.Real Then GetRealTeamStats()
        Dim vTeam As Integer = 0
        ' Same conference column rule as the individual footer: past the last team, offset by the
        ' conference number.
        If glReport.Filter > 200 Then vTeam = glTeamDB.Count - 1 + (glReport.Filter - 200)

        'Add Headers
        SetGrid(glSeasonW.g_stats_footer, 1, ColCount + 1, CSng(glSeasonW.ActualHeight / 40), "1111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111")
        glSeasonW.g_stats_footer.ColumnDefinitions(0).Width = New GridLength((glSeasonW.ActualWidth / 10))
        glSeasonW.g_stats_footer.Height = (glSeasonW.ActualHeight / 40)

        ' The footer reads the Stats codes again rather than TStats, and negative codes read the
        ' mRealStatsO totals.
        For i = 1 To Len(vRep.Stats) / 3
            Dim sortindex As Integer = Val(Mid(vRep.Stats, 1 + ((i - 1) * 3), 3))
            Dim DPIndex As Integer = Val(Mid(vRep.DP, i, 1))
            Dim value As Single = 0
            If sortindex < 0 Then
                value = mRealStatsO(-sortindex)
            Else
                value = glTStatsO(sortindex, vTeam)
            End If

            Dim v As String = Format(value, "#,###,##0")

            Select Case DPIndex
                Case 1
                    v = Format(value, "#,##0.0")
                Case 2
                    value = value * 100
                    v = Format(value, "#,##0.0")
                Case 3
                    If sortindex > 0 Then
                        v = Format(value) & "-" & Format(glTStatsO(sortindex + 1, vTeam))
                    Else
                        v = Format(value) & "-" & Format(mRealStatsO(-sortindex + 1))
                    End If
                Case 4
                    If sortindex > 0 Then
                        v = Format(value) & "-" & Format(glTStatsO(sortindex - 5, vTeam))
                    Else
                        v = Format(value) & "-" & Format(mRealStatsO(-sortindex - 5))
                    End If
                Case 5
                    v = Format(Int(value / 60), "#0")
                    v &= ":"
                    v &= Format(value - (Int(value / 60) * 60), "00")
                Case 9
                    If sortindex > 0 Then
                        v = Format(value) & "-" & Format(glTStatsO(sortindex - 1, vTeam))
                    Else
                        v = Format(value) & "-" & Format(mRealStatsO(-sortindex - 1))
                    End If
            End Select
            AddGridTB(glSeasonW.g_stats_footer, v & " ", Brushes.Black, 0, i, "RB-", 16, 1, 1, "", "", 0, 0, 0)
            glSeasonW.g_stats_footer.ColumnDefinitions(i).Width = New GridLength((glSeasonW.ActualWidth / 22))
        Next
    End Sub
    ''' <summary>
    ''' Defense counterpart of ShowMainTeamReportO, reading StatsD, glTStatsD and mRealStatsD in
    ''' place of the offense sources.
    ''' </summary>
    Public Sub ShowMainTeamReportD()
        'Finds what Team to start and how many stats can fit on the screen.
        'Gets the sort level
        'Makes the datatable
        'Loads the datatable
        'Binds the datatable to the display.
        'Sets report sort index
        'USED BY: StatDefense
        Dim ColCount As Integer = 0
        glRepSort.Clear()
        Dim dtStats As New DataTable("Stats")
        Dim dcTemp As New DataColumn
        Dim vRep As c_Rep = New c_Rep
        If glReport.Real Then
            vRep = glRepTDReal(glReport.ID)
        Else
            vRep = glRepTD(glReport.ID)
        End If

        'Make the Datacolumns
        For n = 0 To Len(vRep.DP)
            dcTemp = New DataColumn
            If n = 0 Then
                dcTemp.DataType = GetType(String)
            ElseIf Mid(vRep.DP, n, 1) = "3" Or Mid(vRep.DP, n, 1) = "9" Then
                dcTemp.DataType = GetType(String)
            ElseIf Mid(vRep.DP, n, 1) = "4" Then
                dcTemp.DataType = GetType(String)
            ElseIf Mid(vRep.DP, n, 1) = "5" Then
                dcTemp.DataType = GetType(String)
            Else
                dcTemp.DataType = GetType(Single)
            End If
            dtStats.Columns.Add(dcTemp)
        Next
        ColCount = dtStats.Columns.Count

        ' Only the second header string is used; entry i - 1 heads grid column i.
        Dim vHeader() As String = Split(vRep.Header(1), "*")

        Dim cStringF(ColCount) As String

        ReDim vRep.ColSort(ColCount)
        Dim sRowText As String = ""
        For n = 1 To UBound(glSortNo)
            Dim vID As Integer = glSortNo(n)
            Dim v As String = fGetYearTeam(vID, False, False)
            sRowText = v
            For i As Integer = 1 To Len(vRep.Stats) / 3
                Dim sortindex As Integer = Val(Mid(vRep.Stats, 1 + ((i - 1) * 3), 3))
                Dim DPIndex As Integer = Val(Mid(vRep.DP, i, 1))
                Dim value As Single
                value = 0
                If sortindex < 0 Then
                    value = glTeamDB(vID).StatsD(-sortindex)
                Else
                    value = glTStatsD(sortindex, vID)
                End If
                v = Format(value)

                cStringF(i) = "#,###,##0"
                vRep.ColSort(i) = sortindex
                Select Case DPIndex
                    Case 1
                        v = Format(value)
                        cStringF(i) = "#,##0.0"
                    Case 2
                        value = value * 100
                        v = Format(value)
                        cStringF(i) = "#,##0.0"
                    ' Here digit 3 pairs a value with the slot one before it and digit 9 with the
                    ' slot one after, the reverse of the offense and individual reports. The
                    ' footer below keeps the same pairing.
                    Case 3
                        If sortindex > 0 Then
                            v = Format(value) & "-" & Format(glTStatsD(sortindex - 1, vID))
                        Else

                            v = Format(value) & "-" & Format(glTeamDB(vID).StatsD(-sortindex - 1))
                        End If
                        cStringF(i) = ""
                    Case 4
                        If sortindex > 0 Then
                            v = Format(value) & "-" & Format(glTStatsD(sortindex - 5, vID))
                        Else
                            v = Format(value) & "-" & Format(glTeamDB(vID).StatsD(-sortindex - 5))
                        End If
                        cStringF(i) = ""
                    Case 5
                        v = Format(Int(value / 60), "#0")
                        v &= ":"
                        v &= Format(value - (Int(value / 60) * 60), "00")
                        cStringF(i) = ""
                    Case 9
                        If sortindex > 0 Then
                            v = Format(value) & "-" & Format(glTStatsD(sortindex + 1, vID))
                        Else
                            v = Format(value) & "-" & Format(glTeamDB(vID).StatsD(-sortindex + 1))
                        End If
                        cStringF(i) = ""
                End Select
                sRowText &= "[" & v
            Next

            Dim DRR As DataRow = dtStats.NewRow
            Dim vData() As String = Split(sRowText, "[")
            For x As Integer = 0 To UBound(vData)
                DRR.Item(x) = vData(x)
            Next

            dtStats.Rows.Add(DRR)

        Next

        Dim dg As DataGrid = glSeasonW.dg_Stats
        dg.Columns.Clear()
        dg.SnapsToDevicePixels = True
        Dim itemTB As New DataGridTextColumn
        dg.CellStyle = dg.FindResource("CellStyle")
        'Add Headers
        Dim FG As Brush = Brushes.Black
        SetGrid(glSeasonW.g_stats_header, 1, ColCount + 1, CSng(glSeasonW.ActualHeight / 40), "1111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111")
        glSeasonW.g_stats_header.ColumnDefinitions(0).Width = New GridLength((glSeasonW.ActualWidth / 10))
        Dim vHead As String
        vHead = "  Team Defense - " & vRep.Title
        If glReport.Filter > 200 Then vHead &= " - " & glConfDB(glReport.Filter - 200).Name
        AddGridTB(glSeasonW.g_stats_header, vHead, FG, 1, 0, "LB", 16, 1, 99, "", "", 0, 0, 0)
        For i = 0 To ColCount - 1
            itemTB = New DataGridTextColumn

            If i = 0 Then
                itemTB.Header = "Team "
                itemTB.HeaderStyle = dg.FindResource("ColumnHeaderLeft")
                itemTB.Width = glSeasonW.ActualWidth / 10
                'Add Data
                itemTB.CellStyle = dg.FindResource("CellStyle")
            Else
                glSeasonW.g_stats_header.ColumnDefinitions(i).Width = New GridLength((glSeasonW.ActualWidth / 22))
                itemTB.HeaderStyle = dg.FindResource("ColumnHeaderRight")
                itemTB.Header = vHeader(i - 1) & " "
                itemTB.Width = glSeasonW.ActualWidth / 22
                itemTB.CellStyle = dg.FindResource("RightCellStyle")
            End If
            Dim binding As New System.Windows.Data.Binding(dtStats.Columns(i).ColumnName)

            itemTB.Binding = binding
            itemTB.FontSize = GetFontSize(14, False)
            If vRep.ColSort(i) = glReport.Sort Then itemTB.FontWeight = FontWeights.Bold
            itemTB.Binding.StringFormat = cStringF(i)
            dg.Columns.Add(itemTB)

        Next i
        dg.DataContext = dtStats
        dg.RowStyle = glSeasonW.dg_Stats.FindResource("UnRealRow")
        dg.Style = dg.FindResource("DefaultDataGrid")
        dg.HorizontalScrollBarVisibility = ScrollBarVisibility.Hidden
        dg.FontSize = GetFontSize(14, False)
        dg.HeadersVisibility = DataGridHeadersVisibility.Column
        dg.RowHeight = glSeasonW.ActualHeight / 40
        ' The grid is made visible before the scroll pass, whereas the offense report shows it
        ' afterwards.
        dg.Visibility = Windows.Visibility.Visible
        If dg.Items.Count > 0 Then
            dg.ScrollIntoView(dg.Items(dg.Items.Count - 1))   'Bring into views
            dg.UpdateLayout()
            dg.ScrollIntoView(dg.Items(0))
        End If

        dg = Nothing

        'Show Footer Totals
        If glReport.Real Then GetRealTeamStats()
        Dim vTeam As Integer = 0
        ' Same conference column rule as the other footers.
        If glReport.Filter > 200 Then vTeam = glTeamDB.Count - 1 + (glReport.Filter - 200)

        'Add Headers
        SetGrid(glSeasonW.g_stats_footer, 1, ColCount + 1, CSng(glSeasonW.ActualHeight / 40), "1111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111")
        glSeasonW.g_stats_footer.ColumnDefinitions(0).Width = New GridLength((glSeasonW.ActualWidth / 10))
        glSeasonW.g_stats_footer.Height = (glSeasonW.ActualHeight / 40)

        ' Negative codes read mRealStatsD, which GetRealTeamStats filled just above when Real is
        ' set.
        For i = 1 To Len(vRep.Stats) / 3
            Dim sortindex As Integer = Val(Mid(vRep.Stats, 1 + ((i - 1) * 3), 3))
            Dim DPIndex As Integer = Val(Mid(vRep.DP, i, 1))
            Dim value As Single = 0
            If sortindex < 0 Then
                value = mRealStatsD(-sortindex)
            Else
                value = glTStatsD(sortindex, vTeam)
            End If

            Dim v As String = Format(value, "#,###,##0")

            Select Case DPIndex
                Case 1
                    v = Format(value, "#,##0.0")
                Case 2
                    value = value * 100
                    v = Format(value, "#,##0.0")
                Case 3
                    If sortindex < 0 Then
                        v = Format(value) & "-" & Format(mRealStatsD(-sortindex - 1))
                    Else
                        v = Format(value) & "-" & Format(glTStatsD(sortindex - 1, vTeam))
                    End If
                Case 4
                    If sortindex < 0 Then
                        v = Format(value) & "-" & Format(mRealStatsD(-sortindex - 5))
                    Else
                        v = Format(value) & "-" & Format(glTStatsD(sortindex - 5, vTeam))
                    End If
                Case 5
                    v = Format(Int(value / 60), "#0")
                    v &= ":"
                    v &= Format(value - (Int(value / 60) * 60), "00")
                Case 9
                    If sortindex < 0 Then
                        v = Format(value) & "-" & Format(mRealStatsD(-sortindex + 1))
                    Else
                        v = Format(value) & "-" & Format(glTStatsD(sortindex + 1, vTeam))
                    End If
            End Select
            AddGridTB(glSeasonW.g_stats_footer, v & " ", Brushes.Black, 0, i, "RB-", 16, 1, 1, "", "", 0, 0, 0)
            glSeasonW.g_stats_footer.ColumnDefinitions(i).Width = New GridLength((glSeasonW.ActualWidth / 22))

        Next

    End Sub
End Module
