' Builds the team statistics screen of the season window: a header row of five tabs with a "Real
' Stats" checkbox, then either a team-versus-opponents summary grid (tab 1) or one or more player
' stat tables (tabs 2–5). ShowTeamStats draws the header and dispatches on glGlobal.TeamStatsMenu.
' A tab click stores the tab number from the sender's Tag and redraws everything, while the
' checkbox flips a saved option and redraws only the content. The summary takes its row layout
' from fixed-width data files, and each player table renders rows from glSortNo and glPStats after
' GetReport runs. Real-stat values come from module arrays filled by GetRealPlayerStatsT and
' GetRealTeamStatsT.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Display_TeamStats

    Public Sub ShowTeamStats()

        ' Zero means no tab has been chosen yet, so the screen opens on the Team summary tab.
        If glGlobal.TeamStatsMenu = 0 Then glGlobal.TeamStatsMenu = 1

        Mouse.OverrideCursor = Cursors.Wait

        With glSeasonW.stk_Team_Roster_Header

            .Children.Clear()
            ' The header strip is one thirty-sixth of the window height, and each tab is one
            ' twentieth of its width.
            .Height = glSeasonW.ActualHeight / 36

            ' The first argument carries the tab number as text, which TeamStats_Click turns back
            ' into a number with Val; only the tab equal to the current menu is drawn as selected.
            For k As Integer = 1 To 5
                Dim mSplit() As String = Split("Team:Offense:Defense:Sp. Teams:Scoring", ":")
                .Children.Add(MenuBorder(Format(k), mSplit(k - 1), k = glGlobal.TeamStatsMenu, "TEAMSTATS", glSeasonW.ActualWidth / 20))
            Next

            Dim mCheck As New CheckBox
            .Children.Add(mCheck)

            mCheck.Foreground = glGlobal.fBrush
            mCheck.VerticalAlignment = VerticalAlignment.Bottom
            mCheck.Margin = New Thickness(fGetMargin(15), 0, 0, 0)

            Dim tb As New TextBlock
            With tb
                .TextWrapping = TextWrapping.Wrap
                .FontSize = GetFontSize(16)
                .TextWrapping = TextWrapping.Wrap
                .VerticalAlignment = VerticalAlignment.Center
                .TextAlignment = TextAlignment.Left
                .Text = "Real Stats"
            End With

            ' The state is set before the handlers are attached, so this assignment does not fire
            ' RealStatsT_Click.
            mCheck.IsChecked = glGlobalOpt.ShowRealStatsT
            mCheck.Content = tb
            ' Both events go to one handler, which toggles the stored option rather than reading
            ' IsChecked, so the box and the option stay in step only while every change comes
            ' through these events.
            AddHandler mCheck.Checked, AddressOf RealStatsT_Click
            AddHandler mCheck.Unchecked, AddressOf RealStatsT_Click

        End With

        ' Tab 1 is the summary grid; any other value, including out-of-range ones, goes to the
        ' player report path.
        Select Case glGlobal.TeamStatsMenu
            Case 1 : ShowTeamSummaryStats()
            Case Else : ShowTeamPlayerStats()
        End Select

        Mouse.OverrideCursor = Nothing

    End Sub

    ''' <summary>
    ''' The option is toggled, saved, and copied into glReport.Real, and then only the content area
    ''' is rebuilt, leaving the header and this checkbox in place.
    ''' </summary>
    Public Sub RealStatsT_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        glGlobalOpt.ShowRealStatsT = Not glGlobalOpt.ShowRealStatsT
        SaveGlobalOptions()

        glReport.Real = glGlobalOpt.ShowRealStatsT
        Select Case glGlobal.TeamStatsMenu
            Case 1 : ShowTeamSummaryStats()
            Case Else : ShowTeamPlayerStats()
        End Select
    End Sub
    Public Sub TeamStats_Click(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
        ' Val of a missing or non-numeric Tag gives 0, which ShowTeamStats then resets to tab 1.
        glGlobal.TeamStatsMenu = Val(CType(sender, FrameworkElement).Tag)
        ShowTeamStats()
    End Sub

    Public Sub ShowTeamSummaryStats()

        With glSeasonW.stk_Team_Roster

            .Children.Clear()
            .Width = glSeasonW.ActualWidth

            Dim mBorder As Border = GetRosterBorder()
            Dim mGrid As New Grid

            ' The widths are then set explicitly: the centre label column gets one fifth of the
            ' window and the four value columns one tenth each.
            SetGrid(mGrid, 1, 5, 0, "11311")

            mGrid.ColumnDefinitions(0).Width = New GridLength(glSeasonW.ActualWidth / 10)
            mGrid.ColumnDefinitions(1).Width = New GridLength(glSeasonW.ActualWidth / 10)
            mGrid.ColumnDefinitions(2).Width = New GridLength(glSeasonW.ActualWidth / 5)
            mGrid.ColumnDefinitions(3).Width = New GridLength(glSeasonW.ActualWidth / 10)
            mGrid.ColumnDefinitions(4).Width = New GridLength(glSeasonW.ActualWidth / 10)

            mBorder.Child = mGrid
            mGrid.HorizontalAlignment = Windows.HorizontalAlignment.Center
            .Children.Add(mBorder)

            ' The team name heads column 1 and "Opponents" heads column 3, with the stat labels in
            ' column 2 between them.
            AddGridTB(mGrid, Trim(glTeamDB(glGlobal.Team).Nickname), New SolidColorBrush(glSkin.High), 0, 1, "CB", 16)
            AddGridTB(mGrid, "Opponents", New SolidColorBrush(glSkin.High), 0, 3, "CB", 16)

            ' The first pass shows game stats; a second pass runs only when real stats are on and
            ' fills the outer columns.
            Dim tPasses As Integer = 1 : If glGlobalOpt.ShowRealStatsT Then tPasses = 2

            For k As Integer = 1 To tPasses

                Dim tFile As String = glPath & "data\Stats\TSRepTeam.dat"
                If k = 2 Then tFile = glPath & "data\Stats\TSRepTeamReal.dat"

                Dim safs As New IO.FileStream(tFile, IO.FileMode.Open, IO.FileAccess.Read)
                Dim Mrsr As New IO.StreamReader(safs)
                Dim mC As Integer = 0

                Do Until Mrsr.EndOfStream

                    ' Rows are created only on the first pass, so the real-stats file is expected
                    ' to list the same lines in the same order as the game file.
                    If k = 1 Then mGrid.RowDefinitions.Add(New RowDefinition)

                    mC += 1
                    Dim tLine As String = Mrsr.ReadLine
                    ' Each line is fixed width: characters 1–30 hold the label, 31–33 the main
                    ' stat index, 34–36 an optional second index, 37 a highlight flag, 38 a format
                    ' type and 39 a one-decimal flag for the second value.
                    Dim mText As String = Trim(Left(tLine, 30))
                    Dim isGrossPassing As Boolean = mText = "Gross Passing Yards"
                    ' A flag of 1 draws the whole row, label and values, with the highlight brush
                    ' instead of the normal one.
                    Dim mInjutoday As Boolean = Val(Mid(tLine, 37, 1)) = 1
                    Dim mType As Integer = Val(Mid(tLine, 38, 1))
                    Dim isDiv As Integer = Val(Mid(tLine, 39, 1))
                    Dim tArray As Integer = Val(Mid(tLine, 31, 3))
                    Dim tArrayA As Integer = Val(Mid(tLine, 34, 3))

                    Dim tFore As Brush = glGlobal.fBrush
                    If mInjutoday Then tFore = glGlobal.hbrush

                    If k = 1 Then AddGridTB(mGrid, mText, tFore, mC, 2, "CB", 16)

                    Dim tValue As Single = 0
                    Dim tValueA As Single = 0

                    For n As Integer = 0 To 1

                        If k = 1 Then
                            If n = 0 Then
                                ' On the game pass, n = 0 reads the team's own offensive array and
                                ' n = 1 its defensive array, both indexed by stat and then team.
                                tValue = glTStatsO(tArray, glGlobal.Team) : tValueA = glTStatsO(tArrayA, glGlobal.Team)
                            Else
                                tValue = glTStatsD(tArray, glGlobal.Team) : tValueA = glTStatsD(tArrayA, glGlobal.Team)
                            End If

                            ' This row ignores the file's indices for its value, summing indices
                            ' 31 and 42, and clears the second value so no "-x" suffix is
                            ' appended.
                            If isGrossPassing Then
                                If n = 0 Then
                                    tValue = glTStatsO(31, glGlobal.Team) + glTStatsO(42, glGlobal.Team)
                                Else
                                    tValue = glTStatsD(31, glGlobal.Team) + glTStatsD(42, glGlobal.Team)
                                End If
                                tValueA = 0
                            End If
                        Else
                            If n = 0 Then
                                ' The real pass reads the same indices from the team database
                                ' record instead of the game arrays.
                                tValue = glTeamDB(glGlobal.Team).StatsO(tArray)
                                tValueA = glTeamDB(glGlobal.Team).StatsO(tArrayA)
                            Else
                                tValue = glTeamDB(glGlobal.Team).StatsD(tArray)
                                tValueA = glTeamDB(glGlobal.Team).StatsD(tArrayA)
                            End If
                        End If

                        ' Index 119 is shown as minutes and seconds: 1865 gives Int(31.08) = 31
                        ' and 1865 − 1860 = 5, so "31:05".
                        If tArray = 119 Then
                            mText = Format(Int(tValue / 60), "#0")
                            mText &= ":"
                            mText &= Format(tValue - Int(tValue / 60) * 60, "00")
                        Else
                            ' Type 2 is a percentage (0.456 becomes "45.6"), type 1 keeps one
                            ' decimal, and anything else uses general formatting.
                            If mType = 2 Then
                                mText = Format(tValue * 100, "##0.0")
                            ElseIf mType = 1 Then
                                mText = Format(tValue, "##0.0")
                            Else
                                mText = Format(tValue, "")
                            End If
                            ' With a second index the value becomes a pair, so 5 and 3 show as
                            ' "5-3", or "5-3.0" when the one-decimal flag is set.
                            If tArrayA > 0 Then
                                If isDiv = 1 Then mText &= "-" & Format(tValueA, "##0.0") Else mText &= "-" & Format(tValueA, "")
                            End If
                        End If

                        ' The column is 1 + 2n + tID: game values land in columns 1 and 3, while
                        ' real values shift outward to columns 0 (offence) and 4 (opponents).
                        Dim tID As Integer = 0
                        If k = 2 Then
                            tID = 1 : If n = 0 Then tID = -1
                        End If

                        ' In the real opponents column, indices 28 and 55 are blanked; index 0
                        ' marks a row with no value in every column.
                        If (k = 2 And n = 1) = True Then If tArray = 28 Or tArray = 55 Then mText = "-"
                        If tArray = 0 Then mText = "-"
                        Dim iID As String = ""
                        ' Real-pass cells get an extra "I" in the format code passed to AddGridTB,
                        ' which sets them apart from game values.
                        If k = 2 Then iID = "I"
                        AddGridTB(mGrid, mText, tFore, mC, 1 + (n * 2) + tID, "C" & iID, 16)
                    Next
                Loop
                Mrsr.Close()
                safs.Close()
            Next
        End With
    End Sub

    ''' <summary>
    ''' Tab 2 shows report IDs 0–2, tab 3 ID 3, tab 4 IDs 4–8 and tab 5 ID 9. Each table gets a
    ''' fresh glReport filtered to the current team and using the sort stored in its glRep
    ''' definition. GetReport and TeamStatReport both read that shared object, so each table must be
    ''' built before the next iteration replaces it.
    ''' </summary>
    Public Sub ShowTeamPlayerStats()

        With glSeasonW.stk_Team_Roster
            .Children.Clear()
            .Width = glSeasonW.ActualWidth

            Select Case glGlobal.TeamStatsMenu
                Case 2
                    For k As Integer = 0 To 2
                        glReport = New c_Report
                        glReport.ID = k
                        glReport.Team = False
                        glReport.Filter = glGlobal.Team
                        glReport.Real = glGlobalOpt.ShowRealStatsT
                        glReport.Sort = glRep(glReport.ID).Sort
                        GetReport()
                        .Children.Add(TeamStatReport())
                    Next
                Case 3
                    glReport = New c_Report
                    glReport.ID = 3
                    glReport.Team = False
                    glReport.Filter = glGlobal.Team
                    glReport.Real = glGlobalOpt.ShowRealStatsT
                    glReport.Sort = glRep(glReport.ID).Sort
                    GetReport()
                    .Children.Add(TeamStatReport())
                Case 4
                    For k As Integer = 0 To 4
                        glReport = New c_Report
                        glReport.ID = k + 4
                        glReport.Team = False
                        glReport.Filter = glGlobal.Team
                        glReport.Real = glGlobalOpt.ShowRealStatsT
                        glReport.Sort = glRep(glReport.ID).Sort
                        GetReport()
                        .Children.Add(TeamStatReport())
                    Next
                Case 5
                    glReport = New c_Report
                    glReport.ID = 9
                    glReport.Team = False
                    glReport.Filter = glGlobal.Team
                    glReport.Real = glGlobalOpt.ShowRealStatsT
                    glReport.Sort = glRep(glReport.ID).Sort
                    GetReport()
                    .Children.Add(TeamStatReport())
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Builds one table inside a roster border: a header row, one row per sorted player, then a
    ''' team totals row framed by rules and an opponents row, all from the same report definition.
    ''' </summary>
    Public Function TeamStatReport() As Border

        Dim mBorder As Border = GetRosterBorder()
        Dim mGrid As New Grid
        Dim mRep As New c_Rep

        ' Real mode uses the glRepReal definitions so columns can point at real-stat indices
        ' instead of game ones.
        If glReport.Real Then mRep = glRepReal(glReport.ID) Else mRep = glRep(glReport.ID)

        ' DP holds one format digit per stat column, so the grid has that many value columns plus
        ' the name column.
        Dim gridL As Integer = Len(mRep.DP) + 1

        SetGrid(mGrid, 1, gridL, 0, StrDup(gridL, "1"))
        mGrid.Margin = New Thickness(GetThickness(5), 0, 0, 0)

        mGrid.ColumnDefinitions(0).Width = New GridLength(glSeasonW.ActualWidth / 28 * 5)
        For k As Integer = 1 To gridL - 1
            mGrid.ColumnDefinitions(k).Width = New GridLength(glSeasonW.ActualWidth / 22)
        Next

        mBorder.Child = mGrid

        Dim mSplit() As String = Split(mRep.Header(0), "*")          ' Find out the split for one line
        mSplit = Split(mRep.Header(1), "*")                          ' Find out the split for the 2nd (multi) line

        ' Stats holds three-character codes, one per column; a negative code marks a column read
        ' from real stats, and its header gets the extra "I!" flag.
        For k As Integer = 0 To UBound(mSplit)
            Dim tFirstChar As String = "RU"
            Dim mView As Integer = Val(Mid(mRep.Stats, 1 + k * 3, 3))
            If mView < 0 Then tFirstChar &= "I!"
            AddGridTB(mGrid, mSplit(k), New SolidColorBrush(glSkin.High), 0, k + 1, tFirstChar, 16)
        Next

        AddGridTB(mGrid, mRep.Title, New SolidColorBrush(glSkin.High), 0, 0, "LB", 16)

        Dim fore As Brush = New SolidColorBrush(glSkin.Fore)
        Dim tRepLine As Integer

        ' Row order follows glSortNo from index 1 upward; index 0 is not drawn.
        For k As Integer = 1 To UBound(glSortNo)

            mGrid.RowDefinitions.Add(New RowDefinition)
            tRepLine = mGrid.RowDefinitions.Count - 1
            Dim tWpnFire As String = ""

            With glPStats(glSortNo(k))
                ' In real mode the player's real stats are reloaded into mRealStatsP before his
                ' row, so each row reads its own values.
                If glReport.Real Then GetRealPlayerStatsT(CInt(.Data(0)), mRealStatsP)
                AddGridTB(mGrid, fGetPlayerNameY(CInt(.Data(0))), fore, tRepLine, 0, "L", 16, 1, 1, Format(.Data(0)), "", 100)
                ' The column count is the number of three-character codes, e.g. a 24-character
                ' string gives 8 columns.
                Dim dCount As Integer = Len(mRep.Stats) / 3

                For j As Integer = 1 To dCount
                    Dim dType As Integer = Val(Mid(mRep.Stats, 1 + (j - 1) * 3, 3))
                    Dim DP As Integer = Val(Mid(mRep.DP, j, 1))

                    Dim tValue As Single = 0
                    ' A code of zero or less reads mRealStatsP at the negated code, e.g. "-05"
                    ' reads index 5; a zero code is then shown as "-".
                    If dType <= 0 Then
                        tValue = mRealStatsP(-dType) : tWpnFire = "I!"
                    Else
                        tValue = .Data(dType) : tWpnFire = ""
                    End If
                    Dim tString As String = Format(tValue, "#,###,##0")
                    ' DP 0 is a whole number with thousands separators, 1 keeps one decimal, 2 is
                    ' a percentage, 3 pairs the value with the next index, 4 with the index five
                    ' below, and 9 with the index one below; e.g. DP 3 on index 12 with 20 and 85
                    ' shows "20-85".
                    Select Case DP
                        Case 1 : tString = Format(tValue, "#,##0.0")
                        Case 2
                            tValue *= 100
                            tString = Format(tValue, "#,##0.0")
                        Case 3
                            If dType < 0 Then
                                tString = Format(tValue, "") & "-" & Format(mRealStatsP(-dType + 1), "")
                            Else
                                tString = Format(tValue, "") & "-" & Format(.Data(dType + 1), "")
                            End If
                        Case 4
                            If dType < 0 Then
                                tString = Format(tValue, "") & "-" & Format(mRealStatsP(-dType - 5), "")
                            Else
                                tString = Format(tValue, "") & "-" & Format(.Data(dType - 5), "")
                            End If
                        Case 9
                            If dType < 0 Then
                                tString = Format(tValue, "") & "-" & Format(mRealStatsP(-dType - 1), "")
                            Else
                                tString = Format(tValue, "") & "-" & Format(.Data(dType - 1), "")
                            End If
                    End Select

                    If dType = 0 Then tString = "-"
                    AddGridTB(mGrid, tString, fore, tRepLine, j, "R" & tWpnFire, 16)
                Next
            End With
        Next

        ' The team's real totals are computed once, after all player rows, because only the two
        ' summary rows below use them.
        If glReport.Real Then GetRealTeamStatsT()

        mGrid.RowDefinitions.Add(New RowDefinition)

        ' The border spans every column of the totals row, drawing rules above and below it; it is
        ' added before the row's texts so they render over it.
        Dim mLine As New Border
        Grid.SetRow(mLine, tRepLine)
        tRepLine = mGrid.RowDefinitions.Count - 1
        Grid.SetRow(mLine, tRepLine)
        Grid.SetColumnSpan(mLine, gridL)
        mLine.BorderThickness = New Thickness(0, GetThickness(1), 0, GetThickness(1))
        mLine.BorderBrush = glGlobal.fBrush

        fore = New SolidColorBrush(glSkin.High)
        mGrid.Children.Add(mLine)

        AddGridTB(mGrid, fGetYearTeamN(glGlobal.Team, False, False), fore, tRepLine, 0, "L", 16)
        Dim dCount1 As Integer = Len(mRep.Stats) / 3
        For j As Integer = 1 To dCount1

            ' The team rows take their codes from TStats but their count from Stats, so TStats
            ' must hold at least as many three-character codes as Stats.
            Dim dType As Integer = Val(Mid(mRep.TStats, 1 + (j - 1) * 3, 3))
            Dim DP As Integer = Val(Mid(mRep.DP, j, 1))

            Dim tValue As Single = 0
            Dim tWpnFire As String = ""
            ' A zero code falls into the real branch but is replaced by "-" further down.
            If dType > 0 Then tValue = glTStatsO(dType, glGlobal.Team) Else tWpnFire = "!I" : tValue = mRealStatsO(-dType)
            Dim tString As String = Format(tValue, "#,###,##0")
            Select Case DP
                Case 1 : tString = Format(tValue, "#,##0.0")
                Case 2
                    tValue *= 100
                    tString = Format(tValue, "#,##0.0")
                Case 3
                    If dType < 0 Then
                        tString = Format(tValue, "") & "-" & Format(mRealStatsO(-dType + 1), "")
                    Else
                        tString = Format(tValue, "") & "-" & Format(glTStatsO(dType + 1, glGlobal.Team), "")
                    End If
                Case 4
                    If dType < 0 Then
                        tString = Format(tValue, "") & "-" & Format(mRealStatsO(-dType - 5), "")
                    Else
                        tString = Format(tValue, "") & "-" & Format(glTStatsO(dType - 5, glGlobal.Team), "")
                    End If
                Case 9
                    If dType < 0 Then
                        tString = Format(tValue, "") & "-" & Format(mRealStatsO(-dType - 1), "")
                    Else
                        tString = Format(tValue, "") & "-" & Format(glTStatsO(dType - 1, glGlobal.Team), "")
                    End If
            End Select
            If dType = 0 Then tString = "-"
            AddGridTB(mGrid, tString, fore, tRepLine, j, "R" & tWpnFire, 16)
        Next

        mGrid.RowDefinitions.Add(New RowDefinition)
        tRepLine = mGrid.RowDefinitions.Count - 1

        fore = New SolidColorBrush(glSkin.Fore)
        ' The opponents row mirrors the totals row but reads the defensive arrays, so a team's
        ' offence and what it allowed line up column by column.
        AddGridTB(mGrid, "Opponents", fore, tRepLine, 0, "LI", 16)

        Dim dCount2 As Integer = Len(mRep.Stats) / 3
        For j As Integer = 1 To dCount2

            Dim tWpnFire As String = ""
            Dim dType As Integer = Val(Mid(mRep.TStats, 1 + (j - 1) * 3, 3))
            Dim DP As Integer = Val(Mid(mRep.DP, j, 1))

            Dim tValue As Single = 0
            If dType > 0 Then tValue = glTStatsD(dType, glGlobal.Team) Else tValue = mRealStatsD(-dType) : tWpnFire = "!I"
            Dim tString As String = Format(tValue, "#,###,##0")
            Select Case DP
                Case 1 : tString = Format(tValue, "#,##0.0")
                Case 2
                    tValue *= 100
                    tString = Format(tValue, "#,##0.0")
                Case 3
                    If dType < 0 Then
                        tString = Format(tValue, "") & "-" & Format(mRealStatsD(-dType + 1), "")
                    Else
                        tString = Format(tValue, "") & "-" & Format(glTStatsD(dType + 1, glGlobal.Team), "")
                    End If
                Case 4
                    If dType < 0 Then
                        tString = Format(tValue, "") & "-" & Format(mRealStatsD(-dType - 5), "")
                    Else
                        tString = Format(tValue, "") & "-" & Format(glTStatsD(dType - 5, glGlobal.Team), "")
                    End If
                Case 9
                    If dType < 0 Then
                        tString = Format(tValue, "") & "-" & Format(mRealStatsD(-dType - 1), "")
                    Else
                        tString = Format(tValue, "") & "-" & Format(glTStatsD(dType - 1, glGlobal.Team), "")
                    End If
            End Select
            If dType = 0 Then tString = "-"
            AddGridTB(mGrid, tString, fore, tRepLine, j, "RI" & tWpnFire, 16)
        Next

        Return mBorder

    End Function

    ''' <summary>
    ''' Shared scratch arrays: mRealStatsP holds the current player's real stats, while mRealStatsO
    ''' and mRealStatsD hold the team's offensive and defensive real totals.
    ''' </summary>
    Private mRealStatsP(), mRealStatsO(), mRealStatsD() As Single

    Public Sub GetRealTeamStatsT()

        ' ReDim zeroes both arrays, so the += below simply copies each value and the max test for
        ' 46–50 keeps a value only when it is above zero.
        ReDim mRealStatsO(90)
        ReDim mRealStatsD(90)

        For k As Integer = 0 To 90
            Select Case k
                Case 46 To 50
                    If glTeamDB(glGlobal.Team).StatsO(k) > mRealStatsO(k) Then mRealStatsO(k) = glTeamDB(glGlobal.Team).StatsO(k)
                    If glTeamDB(glGlobal.Team).StatsD(k) > mRealStatsD(k) Then mRealStatsD(k) = glTeamDB(glGlobal.Team).StatsD(k)
                Case Else
                    mRealStatsO(k) += glTeamDB(glGlobal.Team).StatsO(k)
                    mRealStatsD(k) += glTeamDB(glGlobal.Team).StatsD(k)
            End Select
        Next

        ' Called once with each array first, so each side's totals are set with the other side's
        ' array as the second argument.
        SetRealTotals(mRealStatsO, mRealStatsD)
        SetRealTotals(mRealStatsD, mRealStatsO)

    End Sub

    ''' <summary>
    ''' Looks for the player by UID on the current team, first among offensive then defensive
    ''' records; if neither matches, Stats stays all zero and every derived value below is skipped.
    ''' </summary>
    Public Sub GetRealPlayerStatsT(ByVal pID As Integer, ByRef Stats() As Single)

        ReDim Stats(70)
        Dim PlayerFound As Boolean = False

        ' Index 0 of each player list is skipped.
        For k As Integer = 1 To glPlayersDB.Count - 1
            If glPlayersDB(k).UID = pID Then
                If glPlayersDB(k).Team = glGlobal.Team Then
                    PlayerFound = True
                    For j As Integer = 0 To 70
                        Stats(j) = glPlayersDB(k).RealStatsT(j)
                    Next
                    Exit For
                End If
            End If
        Next

        If PlayerFound = False Then

            For k As Integer = 1 To glDefDB.Count - 1
                If glDefDB(k).UID = pID Then
                    If glDefDB(k).Team = glGlobal.Team Then
                        PlayerFound = True
                        For j As Integer = 0 To 70
                            Stats(j) = glDefDB(k).RealStatsT(j)
                        Next
                        Exit For
                    End If
                End If
            Next
        End If

        ' Every ratio is guarded by its denominator being positive, so a player with zero in index
        ' 2 keeps zeros instead of dividing by zero.
        If Stats(2) > 0 Then
            Stats(4) = Stats(3) / Stats(2)
            Stats(6) = Stats(5) / Stats(2)

            Dim pFact(4) As Single
            ' College mode sums 100·s3/s2, 3.3·100·s7/s2, −2·100·s8/s2 and 8.4·s5/s2; with s2=20,
            ' s3=12, s5=150, s7=1 and s8=1 that is 60 + 16.5 − 10 + 63 = 129.5.
            If glUserOpt.College Then
                pFact(1) = Stats(3) / Stats(2) * 100
                pFact(4) = Stats(5) / Stats(2)
                pFact(2) = Stats(7) / Stats(2) * 100
                pFact(3) = Stats(8) * 100 / Stats(2)

                Stats(11) = Math.Round(pFact(1) + pFact(2) * 3.3 - 2 * pFact(3) + 8.4 * pFact(4), 1)
            Else


                ' Each of the four factors is clamped to 0–2.375 and their sum is scaled by 100/6,
                ' so the result runs from 0 to 158.3. With the same inputs: 1.5 + 1.125 + 1.0 +
                ' 1.125 = 4.75, giving 79.2.
                pFact(1) = (Stats(3) / Stats(2) * 100 - 30) * 0.05
                If pFact(1) < 0 Then pFact(1) = 0
                If pFact(1) > 2.375 Then pFact(1) = 2.375
                pFact(2) = (Stats(5) / Stats(2) - 3) * 0.25
                If pFact(2) < 0 Then pFact(2) = 0
                If pFact(2) > 2.375 Then pFact(2) = 2.375

                pFact(3) = Stats(7) / Stats(2) * 100 * 0.2
                If pFact(3) < 0 Then pFact(3) = 0
                If pFact(3) > 2.375 Then pFact(3) = 2.375

                pFact(4) = 2.375 - (Stats(8) * 100 / Stats(2)) * 0.25
                If pFact(4) < 0 Then pFact(4) = 0
                If pFact(4) > 2.375 Then pFact(4) = 2.375

                Stats(11) = Math.Round((pFact(1) + pFact(2) + pFact(3) + pFact(4)) / 6 * 100, 1)

            End If

        End If

        If Stats(12) > 0 Then
            Stats(14) = Stats(13) / Stats(12)
        End If
        If Stats(17) > 0 Then
            Stats(19) = Stats(18) / Stats(17)
        End If
        If Stats(22) > 0 Then
            Stats(24) = Stats(23) / Stats(22)
        End If
        If Stats(28) > 0 Then
            Stats(30) = Stats(29) / Stats(28)
        End If

        If Stats(33) > 0 Then
            ' Index 39 is the rate with index 57 taken out of the total, and index 40 the plain
            ' rate over index 33.
            Stats(39) = (Stats(34) - Stats(57)) / Stats(33)
            Stats(40) = Stats(34) / Stats(33)
        End If

        If Stats(43) > 0 Then
            ' Indices 55 and 56 are per-unit rates over indices 43 and 45, each set only when its
            ' divisor is positive.
            Stats(55) = Stats(42) / Stats(43)
        End If

        If Stats(45) > 0 Then
            Stats(56) = Stats(44) / Stats(45)
        End If

    End Sub
End Module
