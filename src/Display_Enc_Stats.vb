' Builds the encyclopedia statistics screen. The screen has a three-way view menu (overall, by
' year, by team), combo boxes for the report, a franchise or year filter and regular season versus
' playoffs, a real-stats check box, and a DataGrid of player stat lines. DisplayEncStats rebuilds
' the menu through ShowEncStatsMenu and ShowEncStatCombos, sets up glReport, then calls
' GetEncReport and ShowMainEncReport in that order. GetEncReport resets glEncStatSortNo and its
' companion arrays, feeds the qualifying records to AddEncSort or AddEncSortS and sorts them, and
' ShowMainEncReport turns that list into a table bound to the grid. Every handler changes shared
' state in mWhichStat, mRep, glReport, glGlobal.EncStatsShowing or glEnc.ShowRealStats, then
' reruns the same pair of calls.
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Display_Enc_Stats
    ' mwhichstat
    ' 0 overall
    ' 1 - by year
    ' 2 - by team
    ' 300 show alt of this
    Private mWhichStat As Int32 = 0

    ''' <summary>
    ''' Rebuilds the whole screen from the module state. Passing True starts over in the overall
    ''' view with report 0 (Passing in the report box); otherwise the current view and report are
    ''' kept, which is how the menu handler redraws after a view change.
    ''' </summary>
    Public Sub DisplayEncStats(Optional bNew As Boolean = False)
        If bNew = True Then
            mWhichStat = 0
            mRep = 0
        End If

        glSeasonW.lblEncstatsName.Content = glGlobal.Enc & " Statistics"
        glSeasonW.lblEncstatsName.FontSize = GetFontSize(20)

        SetHeader(glSeasonW.bdrEncstats, True, glSeasonW.imgEncstatsLogo)
        glSeasonW.imgEncstatsLogo.Tag = "230702"
        glSeasonW.imgEncstatsLogo.Cursor = Cursors.Hand


        ' The menu and its combo boxes are rebuilt first; they preselect from mWhichStat, mRep and
        ' the current season choice.
        ShowEncStatsMenu()

        ' The sort comes from the real-stat definition only when real stats are on and playoffs
        ' are not showing, the same test ShowMainEncReport uses to pick the definition, so the
        ' sort code matches a column of the grid being built.
        glReport = New c_Report
        glReport.ID = mRep
        glReport.Team = False
        glReport.Real = glEnc.ShowRealStats
        If glEnc.ShowRealStats = True And glGlobal.EncStatsShowing <> 1 Then
            glReport.Sort = glRepReal(glReport.ID).Sort
        Else
            glReport.Sort = glRep(glReport.ID).Sort
        End If

        ' Order matters: GetEncReport rebuilds glEncStatSortNo, and ShowMainEncReport walks that
        ' list to fill the rows.
        GetEncReport()
        ShowMainEncReport()

        glSeasonW.g_Encstatsheader.Visibility = Windows.Visibility.Visible
        glSeasonW.g_Encstatsdg.Visibility = Windows.Visibility.Visible

        ' The stats grid has a thin row above and below a main row of 75% of the window height,
        ' and its total height is the main row plus the two thin rows; an 800-pixel window gives
        ' rows of 20, 600 and 20, for 640 in all.
        glSeasonW.g_Encstatsdg.RowDefinitions(0).Height = New GridLength(glSeasonW.ActualHeight / 40)
        glSeasonW.g_Encstatsdg.Height = glSeasonW.ActualHeight * 0.75 + glSeasonW.ActualHeight / 20
        glSeasonW.g_Encstatsdg.RowDefinitions(2).Height = New GridLength(glSeasonW.ActualHeight / 40)
        glSeasonW.g_Encstatsdg.RowDefinitions(0).Height = New GridLength(glSeasonW.ActualHeight / 40)
        glSeasonW.g_Encstatsdg.RowDefinitions(1).Height = New GridLength(glSeasonW.ActualHeight * 0.75)

        ' The DataGrid fills exactly the main row.
        glSeasonW.dg_EncStats.Height = glSeasonW.ActualHeight * 0.75
    End Sub
    ''' <summary>
    ''' Clears the menu panel and fills it with the three view choices, highlighting the one equal
    ''' to mWhichStat, then appends the combo boxes and real-stats check box from ShowEncStatCombos.
    ''' </summary>
    Public Sub ShowEncStatsMenu()
        Dim sp As StackPanel
        Dim s() As String, sl As String = ""
        Dim fs As Int32 = 0
        Dim mw As Single

        sp = glSeasonW.stk_Encstats_menu
        sp.Children.Clear()
        sl = "Overall:By Year:By Team"


        ' Font size for the menu items is a fifteenth of the window width, converted to Int32 with
        ' rounding; a 1200-pixel window gives 80.
        fs = glSeasonW.ActualWidth / 15
        s = Split(sl, ":")
        For i = 0 To UBound(s)
            ' Each item is passed its index as text, "0" to "2"; EncStatsMenu_Click turns the
            ' clicked element's Tag back into the view number with Val.
            sp.Children.Add(MenuBorder(Format(i, ""), s(i), i = mWhichStat, "ENCSTATS", fs, 0))
        Next

        sp = Nothing

        mw = 0
        For i = 0 To 11
            Select Case i
                Case 0
                    mw = mw + glSeasonW.ActualWidth / 12
                Case 1 To 7
                    mw = mw + glSeasonW.ActualWidth / 25
                Case Else
                    mw = mw + glSeasonW.ActualWidth / 20
            End Select
        Next

        ' The panel takes 80% of the window width, left aligned, with a small top margin.
        glSeasonW.stk_Encstats_menu.Width = glSeasonW.ActualWidth * 0.8
        glSeasonW.stk_Encstats_menu.HorizontalAlignment = HorizontalAlignment.Left
        glSeasonW.stk_Encstats_menu.Margin = New Thickness(0, GetThickness(5), 0, 0)

        ' The combos go in after the three menu items, so the panel order is menu, report box,
        ' optional filter box, season box, check box.
        ShowEncStatCombos()
    End Sub
    ''' <summary>
    ''' Switches view and redraws without bNew, so the chosen report in mRep stays; a Tag that Val
    ''' cannot read as a number gives 0, the overall view.
    ''' </summary>
    Public Sub EncStatsMenu_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim w As Int32

        e.Handled = True
        w = Val(CType(sender, FrameworkElement).Tag)
        mWhichStat = w
        DisplayEncStats()
    End Sub
    ''' <summary>
    ''' Adds the controls that choose what the grid shows. Each box's selection is set before its
    ''' handler is attached, so building the controls does not fire EncStatIndDD,
    ''' EncStatFilter_Click, EncStatsYear_Click, EncStatsPOFilter or EncRealStats_Click.
    ''' </summary>
    Public Sub ShowEncStatCombos()
        Dim c As System.Windows.Controls.ComboBox = New ComboBox
        Dim item As System.Windows.Controls.ComboBoxItem
        Dim s() As String
        Dim amy As System.Windows.Controls.CheckBox
        Dim l As TextBlock

        c = GetNewComboBox()
        c.Background = New SolidColorBrush(glSkin.Back_L)
        c.Margin = New Thickness(2)
        c.FontSize = GetFontSize(14)
        c.Foreground = Brushes.Black
        item = New ComboBoxItem()

        c.MinWidth = glSeasonW.ActualWidth / 10

        c = GetNewComboBox()
        c.Background = New SolidColorBrush(glSkin.Back_L)
        c.Margin = New Thickness(2)
        c.FontSize = GetFontSize(14)
        c.Foreground = Brushes.Black
        item = New ComboBoxItem()

        c.MinWidth = glSeasonW.ActualWidth / 10
        c.MaxDropDownHeight = glSeasonW.ActualHeight * 0.75

        ' Index 0 is a placeholder that is collapsed in the drop-down, so a user can only pick
        ' indexes 1 to 11, and EncStatIndDD ignores index 0.
        s = Split("Select Report*Passing*Rushing*Receiving*Scoring*Defense*Kickoffs*Field Goals*Punting*Kickoff Returns*Punt Returns*Fumbles", "*")

        For w = 0 To UBound(s)
            item = New ComboBoxItem
            item.FontSize = GetFontSize(14)
            item.Margin = New Thickness(2, 2, 5, 2)
            item.Background = New SolidColorBrush(glSkin.Back_VD)
            If w = 0 Then
                item.Visibility = Windows.Visibility.Collapsed
            End If
            item.Content = s(w)
            ' The Tag packs one two-character report ID per list index, read with Mid from
            ' character 1 + index * 2. Index 0 holds "-1", Passing at index 1 reads "00", and
            ' Field Goals at index 7 reads characters 15 and 16, "04", so picking it selects
            ' report 4.
            c.Tag = "-10001020903100405060708"
            c.Items.Add(item)
        Next

        ' mRep holds a report ID, so the item shown is the one whose Tag slot holds that ID.
        For w = 1 To UBound(s)
            ' With mRep 0 this selects Passing; an ID found in no slot leaves the box with no
            ' selection.
            If Val(Mid(c.Tag, 1 + w * 2, 2)) = mRep Then c.SelectedIndex = w
        Next
        AddHandler c.SelectionChanged, AddressOf EncStatIndDD
        glSeasonW.stk_Encstats_menu.Children.Add(c)
        ' The by-team view adds a franchise box. Index 0 means no filter, and index w lists
        ' franchise glEncFranchiseSort(w), the same mapping EncStatFilter_Click uses to turn the
        ' picked index back into glReport.Filter.
        If mWhichStat = 2 Then
            c = New ComboBox
            c = GetNewComboBox()
            c.Background = New SolidColorBrush(glSkin.Back_L)
            c.Margin = New Thickness(2)
            c.FontSize = GetFontSize(14)
            c.Foreground = Brushes.Black
            item = New ComboBoxItem()

            c.MinWidth = glSeasonW.ActualWidth / 10

            c = GetNewComboBox()
            c.Background = New SolidColorBrush(glSkin.Back_L)
            c.Margin = New Thickness(2)
            c.FontSize = GetFontSize(14)
            c.Foreground = Brushes.Black
            item = New ComboBoxItem()

            c.MinWidth = glSeasonW.ActualWidth / 10
            c.MaxDropDownHeight = glSeasonW.ActualHeight * 0.75
            item = New ComboBoxItem
            item.FontSize = GetFontSize(14)
            item.Margin = New Thickness(1, 1, 1, 1)
            item.Background = New SolidColorBrush(glSkin.Back_VD)
            If glEnc.Franchise = True Then
                item.Content = "All Franchises"
            Else
                item.Content = "All Teams"
            End If
            c.Tag = "0"
            c.Items.Add(item)
            c.SelectedIndex = 0
            For w = 1 To glEncFranchises.Count - 1
                item = New ComboBoxItem
                item.FontSize = GetFontSize(14)
                item.Margin = New Thickness(1, 1, 1, 1)
                item.Background = New SolidColorBrush(glSkin.Back_VD)
                item.Content = glEncFranchises(glEncFranchiseSort(w)).AKA
                c.Tag = glEncFranchiseSort(w)
                If glEncFranchiseSort(w) = glReport.Filter Then
                    c.SelectedIndex = w
                End If
                c.Items.Add(item)
            Next
            AddHandler c.SelectionChanged, AddressOf EncStatFilter_Click
            glSeasonW.stk_Encstats_menu.Children.Add(c)
        End If
        ' The by-year view adds a year box whose index w is the glEncYear index itself, so
        ' EncStatsYear_Click can store the picked index straight into glReport.Year. Index 0, All
        ' Years, gives 0, which GetEncReport treats as no year filter.
        If mWhichStat = 1 Then
            c = New ComboBox
            c = GetNewComboBox()
            c.Background = New SolidColorBrush(glSkin.Back_L)
            c.Margin = New Thickness(2)
            c.FontSize = GetFontSize(14)
            c.Foreground = Brushes.Black
            item = New ComboBoxItem()

            c.MinWidth = glSeasonW.ActualWidth / 10

            c = GetNewComboBox()
            c.Background = New SolidColorBrush(glSkin.Back_L)
            c.Margin = New Thickness(2)
            c.FontSize = GetFontSize(14)
            c.Foreground = Brushes.Black
            item = New ComboBoxItem()

            c.MinWidth = glSeasonW.ActualWidth / 10
            c.MaxDropDownHeight = glSeasonW.ActualHeight * 0.75
            item = New ComboBoxItem
            item.FontSize = GetFontSize(14)
            item.Margin = New Thickness(1, 1, 1, 1)
            item.Background = New SolidColorBrush(glSkin.Back_VD)
            item.Content = "All Years"
            c.Tag = "0"
            c.Items.Add(item)
            c.SelectedIndex = 0
            For w = 1 To glEncYear.Count - 1
                item = New ComboBoxItem
                item.FontSize = GetFontSize(14)
                item.Margin = New Thickness(1, 1, 1, 1)
                item.Background = New SolidColorBrush(glSkin.Back_VD)
                item.Content = glEncYear(w).Name
                c.Tag = w
                If w = glEncReport.Year Then
                    c.SelectedIndex = w
                End If
                c.Items.Add(item)
            Next
            AddHandler c.SelectionChanged, AddressOf EncStatsYear_Click
            glSeasonW.stk_Encstats_menu.Children.Add(c)
        End If

        c = GetNewComboBox()
        c.Background = New SolidColorBrush(glSkin.Back_L)
        c.Margin = New Thickness(2)
        c.FontSize = GetFontSize(14)
        c.Foreground = Brushes.Black
        item = New ComboBoxItem()

        c.MinWidth = glSeasonW.ActualWidth / 10

        c = GetNewComboBox()
        c.Background = New SolidColorBrush(glSkin.Back_L)
        c.Margin = New Thickness(2)
        c.FontSize = GetFontSize(14)
        c.Foreground = Brushes.Black
        item = New ComboBoxItem()

        c.MinWidth = glSeasonW.ActualWidth / 10
        c.MaxDropDownHeight = glSeasonW.ActualHeight * 0.75

        ' Index 0 is the regular season and 1 the playoffs; EncStatsPOFilter stores the picked
        ' index as glGlobal.EncStatsShowing, which then picks between glEncPlayerStats and
        ' glEncPlayerStatsPO.
        s = Split("Regular Season*Playoffs", "*")
        ' Resetting EncStatsShowing before SelectedIndex is set keeps that index inside the
        ' one-item list.
        If glEncGamesP.Count = 1 Then
            glGlobal.EncStatsShowing = 0 ' must be the regular season
            s = Split("Regular Season", "*") ' don't show playoffs either
        End If

        For w = 0 To UBound(s)
            item = New ComboBoxItem
            item.FontSize = GetFontSize(14)
            item.Margin = New Thickness(2, 2, 5, 2)
            item.Background = New SolidColorBrush(glSkin.Back_VD)
            item.Content = s(w)
            c.Tag = "0001"
            c.Items.Add(item)
        Next

        c.SelectedIndex = glGlobal.EncStatsShowing
        AddHandler c.SelectionChanged, AddressOf EncStatsPOFilter
        glSeasonW.stk_Encstats_menu.Children.Add(c)
        amy = New CheckBox
        glSeasonW.stk_Encstats_menu.Children.Add(amy)
        amy.Foreground = glGlobal.fBrush
        amy.VerticalAlignment = VerticalAlignment.Bottom
        amy.Margin = New Thickness(fGetMargin(15), 0, 0, 0)

        l = New TextBlock
        l.TextWrapping = TextWrapping.Wrap
        l.FontSize = GetFontSize(16)
        l.TextWrapping = TextWrapping.Wrap
        l.VerticalAlignment = VerticalAlignment.Center
        l.TextAlignment = TextAlignment.Left
        l.Text = "Real Stats"
        ' Both Checked and Unchecked go to EncRealStats_Click, which flips glEnc.ShowRealStats
        ' rather than reading IsChecked. IsChecked is set from the flag before the handlers are
        ' attached, so box and flag start in step.
        amy.IsChecked = glEnc.ShowRealStats
        amy.Content = l
        AddHandler amy.Checked, AddressOf EncRealStats_Click
        AddHandler amy.Unchecked, AddressOf EncRealStats_Click

    End Sub

    ''' <summary>
    ''' A negative index, as when the selection is cleared, is ignored; otherwise the season choice
    ''' is stored and the report rebuilt and redrawn.
    ''' </summary>
    Public Sub EncStatsPOFilter(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim sFil As String

        sFil = CType(sender, FrameworkElement).Tag
        e.Handled = True
        If sender.selectedindex < 0 Then
            Exit Sub
        End If
        glGlobal.EncStatsShowing = sender.selectedindex
        ' With real stats on, the grid switches definition (real ones only in the regular season),
        ' so the sort code is taken from the definition now in use.
        If glEnc.ShowRealStats = True Then
            ' With real stats on, the grid switches definition between the real one (regular
            ' season) and the normal one (playoffs), so the sort code is taken from whichever
            ' definition is now in use.
            If glGlobal.EncStatsShowing = 0 Then
                glReport.Sort = glRepReal(glReport.ID).Sort
            Else
                glReport.Sort = glRep(glReport.ID).Sort
            End If
        End If
        GetEncReport()
        ShowMainEncReport()
    End Sub
    ''' <summary>
    ''' Turns the picked position back into a franchise number through glEncFranchiseSort, the order
    ''' in which ShowEncStatCombos listed them, then rebuilds the report.
    ''' </summary>
    Public Sub EncStatFilter_Click(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim sFil As String

        sFil = CType(sender, FrameworkElement).Tag
        e.Handled = True
        If sender.selectedindex < 0 Then
            Exit Sub
        End If
        glReport.Filter = glEncFranchiseSort(sender.selectedindex)
        GetEncReport()
        ShowMainEncReport()
    End Sub
    ''' <summary>
    ''' The picked index is the glEncYear index, stored as the year filter.
    ''' </summary>
    Public Sub EncStatsYear_Click(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim sFil As String

        sFil = CType(sender, FrameworkElement).Tag
        e.Handled = True
        If sender.selectedindex < 0 Then
            Exit Sub
        End If
        glReport.Year = sender.selectedindex
        GetEncReport()
        ShowMainEncReport()
    End Sub
    ''' <summary>
    ''' Report ID kept across redraws, so the report box and glReport.ID survive view changes; only
    ''' DisplayEncStats(True) resets it to 0.
    ''' </summary>
    Private mRep As Int32
    ''' <summary>
    ''' Handles the report box. The picked index becomes a report ID through the two-character slots
    ''' in the box's Tag, and the report's default sort is taken from the real or normal definition,
    ''' the same choice ShowMainEncReport makes for the columns.
    ''' </summary>
    Public Sub EncStatIndDD(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim fTemp As Single
        Dim sFil As String

        sFil = CType(sender, FrameworkElement).Tag
        e.Handled = True
        ' Index 0 is the hidden placeholder, and a cleared box gives -1; both leave the report
        ' unchanged.
        If sender.selectedindex <= 0 Then
            Exit Sub
        End If
        ' Example: index 4, Scoring, reads characters 9 and 10, "09", so report 9.
        fTemp = Val(Mid(sFil, 1 + sender.selectedindex * 2, 2))
        If fTemp < 0 Then
            Exit Sub
        End If

        glReport.ID = fTemp
        mRep = fTemp
        glReport.Team = False
        glReport.Real = glEnc.ShowRealStats
        If glEnc.ShowRealStats = True And glGlobal.EncStatsShowing = 0 Then
            glReport.Sort = glRepReal(glReport.ID).Sort
        Else
            glReport.Sort = glRep(glReport.ID).Sort
        End If
        GetEncReport()
        ShowMainEncReport()
    End Sub
    ''' <summary>
    ''' Flips the real-stats flag, passes glEnc and the encyclopedia's Enc.e10 path to LSBinary, and
    ''' redraws. During playoffs the grid keeps the normal definition, so the sort is left alone
    ''' there.
    ''' </summary>
    Public Sub EncRealStats_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
        glEnc.ShowRealStats = Not glEnc.ShowRealStats
        LSBinary(glEnc, glUserPath & "Encyclopedia\" & glGlobal.Enc & "\Enc.e10")
        glReport.Real = glEnc.ShowRealStats
        ' In the regular season the grid switches definition, so the sort code follows it.
        If glGlobal.EncStatsShowing = 0 Then
            If glEnc.ShowRealStats = True Then
                glReport.Sort = glRepReal(glReport.ID).Sort
            Else
                glReport.Sort = glRep(glReport.ID).Sort
            End If
        End If
        GetEncReport()
        ShowMainEncReport()
    End Sub
    ''' <summary>
    ''' Turns the records listed in glEncStatSortNo into a DataTable with text columns for player,
    ''' year and team plus one column per stat of the chosen report definition. It then rebuilds the
    ''' DataGrid columns and binds the table.
    ''' </summary>
    Public Sub ShowMainEncReport()
        Dim rep As c_Rep = New c_Rep
        Dim rc As Int32 = 0
        Dim dt As DataTable
        Dim dr As DataRow
        Dim col As DataColumn

        ' The real-stat definition is used only when real stats are on and the regular season is
        ' showing; playoffs always use the normal one.
        rep = glRep(glReport.ID)
        If glReport.Real = True And glGlobal.EncStatsShowing = 0 Then
            rep = glRepReal(glReport.ID)
        End If
        rc = 0
        dt = New DataTable("Stats")
        col = New DataColumn

        ' show players
        Dim sh As String, s() As String, v() As String
        Dim [cStr]() As String
        Dim cb() As Boolean
        Dim t As String, temp As String, pb As c_EncPlayerStats

        glEncRepSort.Clear()

        ' The header text splits on "*" into one title per stat column, so table column n gets
        ' title s(n - 3).
        sh = rep.Header(1)

        s = Split(sh, "*")

        For col1 As Int32 = 1 To 3
            col = New DataColumn
            col.DataType = GetType(String)
            dt.Columns.Add(col)
        Next

        ' rep.DP holds one digit per stat column giving its display style. Styles 3, 4 and 9 show
        ' two values joined with a dash, so they need text columns; every other style is numeric.
        For col1 As Int32 = 1 To Len(rep.DP)
            col = New DataColumn
            If Mid(rep.DP, col1, 1) = "3" Or Mid(rep.DP, col1, 1) = "9" Then
                col.DataType = GetType(String)
            ElseIf Mid(rep.DP, col1, 1) = "4" Then
                col.DataType = GetType(String)
            Else
                col.DataType = GetType(Single)
            End If
            dt.Columns.Add(col)
        Next

        rc = dt.Columns.Count
        ' cStr holds each column's display format and cb marks columns that show real stats.
        ' ColSort is remade at the same size to record, per column, the sort code that column
        ' stands for.
        ReDim [cStr](rc)
        ReDim cb(rc)
        If glReport.Real = True And glGlobal.EncStatsShowing = 0 Then
            ReDim glRepReal(glReport.ID).ColSort(rc)
        Else
            ReDim glRep(glReport.ID).ColSort(rc)
        End If

        t = ""
        ' Rows follow the order of glEncStatSortNo from index 1, and each entry indexes the
        ' playoff or regular-season list to match EncStatsShowing, the same list GetEncReport
        ' used. glEncRepSort gets each row's player ID in the same order.
        For i = 1 To UBound(glEncStatSortNo)
            pb = New c_EncPlayerStats
            If glGlobal.EncStatsShowing = 1 Then
                pb = glEncPlayerStatsPO(glEncStatSortNo(i))
            Else
                pb = glEncPlayerStats(glEncStatSortNo(i))
            End If
            With pb
                glEncRepSort.Add(.ID)
                temp = fGetEncNameP(.ID)
                t = temp

                temp = ""
                ' Year and team cells stay blank for records with a zero year or franchise, such
                ' as career totals.
                If .Year > 0 Then
                    temp = Format(glEncYear(.Year).Year, "")
                End If
                ' The row is carried as one colon-separated string and split into cells after all
                ' stat columns are appended.
                t = t & ":" & temp
                temp = ""
                If .Franchise > 0 Then
                    temp = glEncFranchises(.Franchise).AKA
                End If
                t = t & ":" & temp

                ' The fixed columns get sort code 1000 for the player and 1000 + (3 - mWhichStat)
                ' for year and team. That gives 1002 in the by-year view and 1001 in the by-team
                ' view, the codes GetEncReport treats as year and franchise sorts, and 1003 in the
                ' overall view.
                If glReport.Real = True And glGlobal.EncStatsShowing = 0 Then
                    glRepReal(glReport.ID).ColSort(0) = 1000
                    glRepReal(glReport.ID).ColSort(1) = 1000 + (3 - mWhichStat)
                    glRepReal(glReport.ID).ColSort(2) = 1000 + (3 - mWhichStat)
                Else
                    glRep(glReport.ID).ColSort(0) = 1000
                    glRep(glReport.ID).ColSort(1) = 1000 + (3 - mWhichStat)
                    glRep(glReport.ID).ColSort(2) = 1000 + (3 - mWhichStat)
                End If

                For c As Int32 = 1 To Len(rep.Stats) / 3
                    Dim d, e As Int32
                    Dim s1 As Double

                    ' Each stat takes three characters of rep.Stats. A positive code reads .Data;
                    ' a negative one reads .RealStats at its magnitude and marks the column as
                    ' real. With Stats "012-05", column 3 shows Data(12) and column 4 shows
                    ' RealStats(5).
                    d = Val(Mid(rep.Stats, 1 + (c - 1) * 3, 3))
                    e = Val(Mid(rep.DP, c, 1))
                    s1 = 0
                    If d > 0 Then
                        s1 = .Data(d)
                    Else
                        cb(c + 2) = True ' this is a real stat
                        s1 = .RealStats(0 - d)
                    End If
                    temp = Format(s1, "")
                    ' Whole numbers with thousands separators, unless the style below changes it.
                    [cStr](c + 2) = "#,###,##0"

                    If glReport.Real = True And glGlobal.EncStatsShowing = 0 Then
                        glRepReal(glReport.ID).ColSort(c + 2) = d
                    Else
                        glRep(glReport.ID).ColSort(c + 2) = d
                    End If

                    ' Style 1 shows one decimal, and style 2 multiplies by 100 first, so 0.625
                    ' shows as 62.5. Styles 3, 4 and 9 join the value with a second one at code +
                    ' 1, code - 5 or code - 1, as text with no format. For real stats the offset
                    ' applies to the magnitude, so d = -20 with style 3 shows
                    ' RealStats(20)-RealStats(21).
                    Select Case e
                        Case 1
                            temp = Format(s1, "")
                            [cStr](c + 2) = "#,##0.0"
                        Case 2
                            s1 = s1 * 100
                            temp = Format(s1, "")
                            [cStr](c + 2) = "#,##0.0"
                        Case 3
                            If d > 0 Then
                                temp = Format(s1, "") & "-" & Format(.Data(d + 1), "")
                                [cStr](c + 2) = ""
                            Else
                                temp = Format(s1, "") & "-" & Format(.RealStats(0 - d + 1), "")
                                [cStr](c + 2) = ""
                            End If
                        Case 4
                            If d > 0 Then
                                temp = Format(s1, "") & "-" & Format(.Data(d - 5), "")
                                [cStr](c + 2) = ""
                            Else
                                temp = Format(s1, "") & "-" & Format(.RealStats(0 - d - 5), "")
                                [cStr](c + 2) = ""
                            End If
                        Case 9
                            If d > 0 Then
                                temp = Format(s1, "") & "-" & Format(.Data(d - 1), "")
                                [cStr](c + 2) = ""
                            Else
                                temp = Format(s1, "") & "-" & Format(.RealStats(0 - d - 1), "")
                                [cStr](c + 2) = ""
                            End If
                    End Select


                    t = t & ":" & temp

                Next
                dr = dt.NewRow
                ' Cell n of the new row takes field n of the split string.
                v = Split(t, ":")
                For rr = 0 To UBound(v)
                    dr(rr) = v(rr)
                Next

                dt.Rows.Add(dr)

            End With
        Next

        With glSeasonW.dg_EncStats

            Dim col4 As DataGridTextColumn
            Dim br As System.Windows.Media.Brush

            ' The DataGrid columns are rebuilt from scratch on every call, after the header grid
            ' above it is laid out with the report title.
            .Columns.Clear()
            .SnapsToDevicePixels = True
            col4 = New DataGridTextColumn()

            .CellStyle = .FindResource("CellStyle")
            br = Brushes.Black
            SetGrid(glSeasonW.g_Encstats_header, 1, rc + 1, glSeasonW.ActualHeight / 40, "1111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111111")
            glSeasonW.g_Encstats_header.ColumnDefinitions(0).Width = New GridLength(glSeasonW.ActualWidth / 10)
            ' Header columns 1 and 2 are widened by view: column 1 only in the overall view, and
            ' column 2 in every view but by-team.
            If mWhichStat = 0 Then
                glSeasonW.g_Encstats_header.ColumnDefinitions(1).Width = New GridLength(glSeasonW.ActualWidth / 10)
            End If
            If mWhichStat <> 2 Then
                glSeasonW.g_Encstats_header.ColumnDefinitions(2).Width = New GridLength(glSeasonW.ActualWidth / 10)
            End If
            ' The title comes from the normal definition even when the real one supplies the
            ' columns.
            temp = "  Individual - " & glRep(glReport.ID).Title
            AddGridTB(glSeasonW.g_Encstats_header, temp, br, 1, 0, "LB", 16, 1)

            For intC As Int32 = 0 To rc - 1

                col4 = New DataGridTextColumn

                'Create the Header
                If intC = 0 Then

                    col4.Header = "Player "
                    col4.HeaderStyle = .FindResource("ColumnHeaderLeftStats")
                    col4.Width = glSeasonW.ActualWidth / 6
                    col4.CellStyle = .FindResource("CellStyle")

                ElseIf intC = 1 Then

                    col4.Header = "Year(s) "
                    col4.HeaderStyle = .FindResource("ColumnHeaderRightStats")
                    col4.Width = glSeasonW.ActualWidth / 20
                    ' The year column shows only in the by-year view and the team column only in
                    ' the by-team view. In other views they keep their place with zero width and
                    ' an empty header, so table column numbers do not shift.
                    If mWhichStat <> 1 Then
                        col4.Header = ""
                        col4.Width = 0
                    End If
                    col4.CellStyle = .FindResource("RightCellStyle")


                ElseIf intC = 2 Then

                    col4.Header = "Team "
                    col4.Width = glSeasonW.ActualWidth / 15
                    If mWhichStat <> 2 Then
                        col4.Header = ""
                        col4.Width = 0
                    End If
                    col4.HeaderStyle = .FindResource("ColumnHeaderLeftStats")
                    col4.CellStyle = .FindResource("CellStyle")
                Else
                    glSeasonW.g_Encstats_header.ColumnDefinitions(intC).Width = New GridLength(glSeasonW.ActualWidth / 22)
                    col4.HeaderStyle = .FindResource("ColumnHeaderRightStats")
                    col4.Header = s(intC - 1 - 2) & " "


                    col4.Width = glSeasonW.ActualWidth / 22
                    If cb(intC) Then
                        col4.CellStyle = .FindResource("RightCellStyleReal")
                    Else
                        col4.CellStyle = .FindResource("RightCellStyle")
                    End If


                End If


                ' The DataColumns were added without names, so the DataTable named them Column1,
                ' Column2 and so on, and the binding uses those generated names.
                Dim binding1 As System.Windows.Data.Binding = New System.Windows.Data.Binding(dt.Columns(intC).ColumnName)

                col4.Binding = binding1

                col4.FontSize = GetFontSize(14)
                ' The column whose recorded sort code equals the current sort is shown in bold.
                If rep.ColSort(intC) = glReport.Sort Then
                    col4.FontWeight = FontWeights.Bold
                End If
                ' Stat columns use the format chosen above; the three fixed columns never got one.
                col4.Binding.StringFormat = [cStr](intC)

                .Columns.Add(col4)

            Next
            .DataContext = dt
            .RowStyle = glSeasonW.dg_EncStats.FindResource("UnRealRow")


            .Style = .FindResource("DefaultDataGrid")
            .HorizontalScrollBarVisibility = ScrollBarVisibility.Hidden
            .FontSize = GetFontSize(14)
            .HeadersVisibility = DataGridHeadersVisibility.Column

            .RowHeight = glSeasonW.ActualHeight / 40
            ' With more than one row, the grid scrolls to the last row, runs a layout pass and
            ' scrolls back to the first, leaving the new data shown from the top.
            If .Items.Count - 1 > 0 Then
                .ScrollIntoView(.Items(.Items.Count - 1))
                .UpdateLayout()
                .ScrollIntoView(.Items(0))
            End If

            .Visibility = Windows.Visibility.Visible

        End With
    End Sub
    ''' <summary>
    ''' Picks the stat records that fit the current view and filters, works out whether each meets
    ''' the report's minimum, and feeds them with their sort value to AddEncSort or AddEncSortS,
    ''' then sorts. The index lists are first cut back to a single slot, since ShowMainEncReport
    ''' reads them from index 1.
    ''' </summary>
    Public Sub GetEncReport()
        ReDim glEncStatSortNo(0)
        ReDim glEncStatSortCrit(0)
        ReDim glEncStatSortCritS(0)
        ReDim glEncStatSortQual(0)

        Dim thisP As c_EncPlayerStats = New c_EncPlayerStats

        ' Records are read from index 1, from the playoff list when EncStatsShowing is 1 and from
        ' the regular-season list otherwise.
        Dim c As Int32 = glEncPlayerStats.Count - 1
        If glGlobal.EncStatsShowing = 1 Then
            c = glEncPlayerStatsPO.Count - 1
        End If
        For i = 1 To c
            If glGlobal.EncStatsShowing = 1 Then
                thisP = glEncPlayerStatsPO(i)
            Else
                thisP = glEncPlayerStats(i)
            End If

            With thisP
                Dim bChk As Boolean = False
                ' A record's Year, Franchise and Team say what it totals. Zero year with zero
                ' franchise and team marks a career record, which only the overall view takes.
                Select Case mWhichStat
                    Case 0
                        'league players
                        bChk = .Year = 0 And .Franchise = 0 And .Team = 0
                    Case 1
                        'per year
                        bChk = .Year > 0 And .Franchise = 0 And .Team = 0
                    Case 2
                        'per team
                        bChk = .Year = 0 And (.Franchise > 0 Or .Team > 0)
                End Select
                ' A franchise or year filter of 0 means no filter; any other value drops records
                ' whose franchise or year differs.
                If glReport.Filter > 0 Then
                    If .Franchise <> glReport.Filter Then
                        bChk = False
                    End If
                End If

                If glReport.Year > 0 Then
                    If .Year <> glReport.Year Then
                        bChk = False
                    End If
                End If
                If bChk = True Then
                    ' The qualifying minimum is scaled by the career modifier for career records
                    ' and by the team modifier for franchise records. Playoffs always use 0.1875,
                    ' so the 200 of the Qualify 2 test becomes 37.5 and a record needs at least
                    ' 38.
                    Dim fMod As Single = 1
                    If .Year = 0 And .Franchise = 0 Then
                        ' career mod
                        fMod = glEnc.CareerModifier
                    End If
                    If .Year = 0 And .Franchise > 0 Then
                        ' team mod
                        fMod = glEnc.TeamModifier
                    End If
                    If glGlobal.EncStatsShowing = 1 Then
                        fMod = 0.1875
                    End If
                    ' The report's Qualify code names the stat that must be above zero for the
                    ' record to be listed. A positive code is a .Data index, and -1, -2 and -3 add
                    ' up the fixed sets of .Data values below.
                    Dim qCrit As Int32 = glRep(glReport.ID).Qualify
                    Dim total As Int32 = 0
                    If qCrit > 0 Then
                        total = .Data(glRep(glReport.ID).Qualify)
                    Else
                        Select Case qCrit
                            Case -1
                                'denominator is attempts, receptions, handoffs, FG att, XPA
                                total = .Data(20)
                                total = total + .Data(24)
                                total = total + .Data(28)
                                total = total + .Data(30)
                                total = total + .Data(31)
                                total = total + .Data(32)
                                total = total + .Data(35)
                            Case -2
                                'games played FG
                                total = .Data(36)
                                total = total + .Data(48)
                            Case -3
                                'defensive games played
                                total = .Data(15)
                                total = total + .Data(16)
                                total = total + .Data(17)
                                total = total + .Data(18)
                                total = total + .Data(19)
                                total = total + .Data(20)
                                total = total + .Data(90)
                        End Select
                    End If
                    Dim q As Boolean = False
                    ' Records whose total is zero are left out entirely. q, the minimum-met flag
                    ' passed to AddEncSort, is true only for the report and sort pairs listed here
                    ' and false in every other case.
                    If total > 0 Then
                        Select Case glRep(glReport.ID).Qualify
                            Case 2
                                'avg thing
                                If glReport.Sort = -11 Or glReport.Sort = -4 Or (glReport.Sort >= 91 And glReport.Sort <= 98) Then
                                    q = .Data(2) >= 200 * fMod
                                End If
                            Case 10
                                'rushing att, comp, rec
                                If glReport.Sort = -14 Or (glReport.Sort >= 99 And glReport.Sort <= 101) Then
                                    q = .Data(10) >= 100 * fMod
                                End If
                            Case -2
                                'fg, xp made pct
                                Select Case glReport.Sort
                                    Case -55, 105
                                        q = .Data(36) >= 16 * fMod
                                    Case -56, 106
                                        q = .Data(48) >= 16 * fMod
                                End Select
                            Case 78
                                ' kickoff return yd
                                Select Case glReport.Sort
                                    Case -19, 102, 103
                                        q = .Data(78) >= 24 * fMod
                                End Select
                            Case 68
                                ' punt return yd
                                Select Case glReport.Sort
                                    Case -40, -39, 107, 108
                                        q = .Data(68) >= 40 * fMod
                                End Select
                            Case 59
                                'yards per punt
                                Select Case glReport.Sort
                                    Case -30, 109
                                        q = .Data(59) >= 24 * fMod
                                End Select
                            Case 63
                                'yards per punt
                                Select Case glReport.Sort
                                    Case -24, 110
                                        q = .Data(63) >= 24 * fMod
                                End Select
                        End Select
                        Dim val As Single

                        ' Codes 1000 to 1002 sort by name plus year, by franchise name, or by the
                        ' negated year. Other codes sort on .Data or, when negative, on .RealStats
                        ' at the magnitude.
                        If glReport.Sort = 1000 Then
                            AddEncSortS(i, glEncPlayers(.ID).sName & glEncPlayers(.ID).cName & Format(glEncYear(.Year).Year, ""))
                        ElseIf glReport.Sort = 1001 Then 'franchise
                            AddEncSortS(i, glEncFranchises(.Franchise).AKA)
                        ElseIf glReport.Sort = 1002 Then
                            AddEncSort(i, 0 - glEncYear(.Year).Year)
                        Else
                            If glReport.Sort < 0 Then
                                Dim v(0) As Single
                                val = .RealStats(0 - glReport.Sort)
                            Else
                                val = .Data(glReport.Sort)
                            End If

                            If glReport.Sort = 93 Then
                                'reverse sort for fastest 40s
                                val = 0 - val
                            End If
                            AddEncSort(i, val, q)
                        End If
                    End If
                End If
            End With
        Next
        ' Only the two text keys need the string sort; the year code 1002 was stored as a number.
        If glReport.Sort = 1000 Or glReport.Sort = 1001 Then
            SortItEncStatsS()
        Else
            SortItEncStats()
        End If
    End Sub
End Module
