' Builds the season window's team comparison table: a two-row header, one row per team with 22
' stat columns, and an average row, all redrawn into glSeasonW.dp_TeamStuff on each call.
' ShowTeamComparison first has SetTeamRatings_New rank the teams by a chosen column through the
' shared sort helpers, then has SetTeamRatings_New_Totals fill the module array mTotal, and only
' then lays out the grid. The team rows follow glSortTeamNo and the last row reads mTotal. Header
' cells carry their column number as Tag, which TeamComp_Click turns into a sort selector. Five
' stat cells carry a "team:field" Tag that OnTeamEdit_Click uses to step that team's value by one.
' fGetPV totals player PV values for a team.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Module Display_Team_Comparison
    ''' <summary>
    ''' Per-column sums, then averages, indexed 1 to 22 like the grid columns, with index 0 unused;
    ''' rebuilt on every redraw by SetTeamRatings_New_Totals.
    ''' </summary>
    Dim mTotal As Single()
    Dim mSort As Single()
    Dim mTeam(,) As Single
    Public Sub TeamComp_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True
        ' Val gives 0 for a missing or non-numeric Tag, and 0 selects the default order in
        ' SetTeamRatings_New.
        ShowTeamComparison(Val(CType(sender, System.Windows.FrameworkElement).Tag))
    End Sub
    ''' <summary>
    ''' The sort must run before the grid is built, because the team rows are read from the order it
    ''' leaves in glSortTeamNo. The totals must also be ready, because the final row reads mTotal.
    ''' </summary>
    Public Sub ShowTeamComparison(Optional bSort As Integer = 0)
        System.Windows.Input.Mouse.OverrideCursor = Cursors.Wait

        SetTeamRatings_New(bSort)

        SetTeamRatings_New_Totals()

        Dim dp As DockPanel = glSeasonW.dp_TeamStuff
        ' Clears the previous table so that each sort click or redraw replaces the view instead of
        ' stacking a second grid.
        dp.Children.Clear()

        Dim RowSplit As Integer = 42
        Dim grid1 As Grid = New Grid
        SetGrid(grid1, 2, (RowSplit - 19), glSeasonW.ActualHeight / RowSplit, "411111111111111111111111")
        grid1.Background = GetSkinBrushTBD()
        grid1.Background.Opacity = 0.6
        grid1.Margin = New Thickness(GetThickness(4))
        glSeasonW.dp_TeamStuff.Children.Add(grid1)

        ' Splitting on "*" yields indices 0 to 22, one per column. Only indices 8 and 9 ("OFF")
        ' and 10 and 11 ("DEF") are non-empty, grouping the two offensive and two defensive fumble
        ' columns below them.
        Dim zLabel() As String = Split("********OFF*OFF*DEF*DEF***********", "*")
        For t As Integer = 0 To UBound(zLabel)
            ' Each header cell's Tag is its column index as text, the same number the Select Case
            ' in SetTeamRatings_New uses as its sort key.
            AddGridTB(grid1, zLabel(t), glGlobal.hbrush, 0, t, "R%", 16, 1, 1, Format(t, ""), "", 29)
        Next

        Dim s1() As String = Split("  Team*Run*PC%*MLPD*LPD*YDS*INT*SACK*FUMB*LOSE*FUMB*REC*PEN*CGF*RZ*KR*PR*PV*W*L*T*PF*PA", "*")
        ' In college mode, column 17 shows the SAGSOS value (labelled SOS) instead of the PV total
        ' from fGetPV. The data row, the average row and the sort all follow the same switch.
        If glUserOpt.College = True Then s1(17) = "SOS"
        For t As Integer = 0 To UBound(s1)
            If t = 0 Then
                AddGridTB(grid1, s1(t), glGlobal.hbrush, 1, t, "L%", 16, 1, 1, Format(t, ""), "", 29)
            Else
                AddGridTB(grid1, s1(t), glGlobal.hbrush, 1, t, "R%", 16, 1, 1, Format(t, ""), "", 29)
            End If
        Next

        Dim RowCnt As Integer = 0

        ' glSortTeamNo holds team numbers in display order from index 1. Each row's height is the
        ' window height divided by RowSplit, so an 840-pixel window gives 20-pixel rows.
        For y As Integer = 1 To UBound(glSortTeamNo)
            grid1.RowDefinitions.Add(New RowDefinition())
            grid1.RowDefinitions(grid1.RowDefinitions.Count - 1).Height = New GridLength(glSeasonW.ActualHeight / RowSplit)
            RowCnt = grid1.RowDefinitions.Count - 1

            Dim mTDB As c_TeamDB = glTeamDB(glSortTeamNo(y))

            AddGridTB(grid1, "  " & fGetYearTeam(glSortTeamNo(y)), glGlobal.fBrush, RowCnt, 0, "L", 16, 1, 1, "", "", 0)

            Dim PlayAdj As Integer = fGetPV(glSortTeamNo(y))

            Dim zCB As Boolean = False
            Dim zTag As String = ""

            ' Columns 1 to 22 here line up one-to-one with the header labels in s1.
            For t As Integer = 1 To 22
                Dim zStr As String = ""
                zCB = False
                zTag = ""
                Select Case t

                    Case 1
                        zStr = Format(mTDB.RunDef, "#0.0")
                    Case 2
                        zStr = Format(mTDB.PC, "#0.0")
                    Case 3
                        zStr = Format(mTDB.MLPD, "")
                    Case 4
                        zStr = Format(mTDB.LPD, "")
                    Case 5
                        zStr = Trim(mTDB.Yds)
                    Case 6
                        zStr = Format(mTDB.Intercept, "#0.0")
                    Case 7
                        zStr = Format(mTDB.Sack, "")
                    Case 8
                        zStr = Format(mTDB.OffFumb + mTDB.FumbleAdj, "#0")
                    Case 9
                        zStr = Format(mTDB.OffFumbL, "#0")
                    Case 10
                        zStr = Format(mTDB.DefFumb, "#0")
                    Case 11
                        zStr = Format(mTDB.DefFumbL, "#0")
                    Case 12
                        ' Columns 12 to 16 are editable. Their Tag field codes do not follow
                        ' column order: Pen 1, CGF 2, KOR 3, PR 4, YPP 5, with YPP shown in column
                        ' 14.
                        zCB = True
                        zTag = glSortTeamNo(y) & ":1"
                        zStr = Format(mTDB.Pen, "")
                    Case 13
                        zCB = True
                        zTag = glSortTeamNo(y) & ":2"
                        zStr = Format(mTDB.CGF, "#0.0")
                    Case 14
                        zCB = True
                        zTag = glSortTeamNo(y) & ":5"
                        zStr = Format(mTDB.YPP, "#,##0")
                    Case 15
                        zCB = True
                        zTag = glSortTeamNo(y) & ":3"
                        zStr = Format(mTDB.KOR, "#,##0")
                    Case 16
                        zCB = True
                        zTag = glSortTeamNo(y) & ":4"
                        zStr = Format(mTDB.PR, "#,##0")
                    Case 17
                        If glUserOpt.College = True Then
                            zStr = Format(mTDB.SAGSOS, "#0.00")
                        Else
                            zStr = Format(PlayAdj, "#,##0")
                        End If
                    Case 18
                        zStr = Format(mTDB.StatsO(37), "")
                    Case 19
                        zStr = Format(mTDB.StatsO(38), "")
                    Case 20
                        zStr = Format(mTDB.StatsO(39), "")
                    Case 21
                        zStr = Format(mTDB.StatsO(1), "")
                    Case 22
                        zStr = Format(mTDB.StatsD(1), "")
                End Select

                Dim AR As Integer = 0

                ' Editable cells pass -5 instead of 0 as the last argument, alongside their Tag.
                If zCB = True Then AR = -5

                AddGridTB(grid1, zStr, glGlobal.fBrush, RowCnt, t, "%R", 16, 1, 1, zTag, "", AR)

            Next

            ' With FreeTeams = 1, an empty row is inserted after the first listed team, setting it
            ' apart from the rest.
            If y = 1 And glSeasonOpt.FreeTeams = 1 Then
                grid1.RowDefinitions.Add(New RowDefinition())
                grid1.RowDefinitions(grid1.RowDefinitions.Count - 1).Height = New GridLength(glSeasonW.ActualHeight / RowSplit)

            End If

            mTDB = Nothing
        Next

        grid1.RowDefinitions.Add(New RowDefinition())
        grid1.RowDefinitions(grid1.RowDefinitions.Count - 1).Height = New GridLength(glSeasonW.ActualHeight / RowSplit)
        RowCnt = grid1.RowDefinitions.Count - 1

        ' With FreeTeams = 1, team 1 is left out of mTotal, so the row is labelled as the average
        ' of its opponents.
        If glSeasonOpt.FreeTeams = 1 Then
            AddGridTB(grid1, "  Opponent Average", glGlobal.hbrush, RowCnt, 0, "L", 16, 1, 1, "", "", 0)
        Else
            AddGridTB(grid1, "  Average", glGlobal.hbrush, RowCnt, 0, "L", 16, 1, 1, "", "", 0)
        End If

        For t As Integer = 1 To 22
            Dim zStr As String = ""
            ' Column 5 (Yds) is never summed into mTotal, so its average cell stays blank.
            If t <> 5 Then
                Select Case t
                    Case 17
                        If glUserOpt.College = True Then
                            zStr = Format(mTotal(t), "#0.00")
                        Else
                            zStr = Format(mTotal(t), "#,##0")
                        End If
                    ' These columns use one decimal, matching the format of the team rows. The
                    ' remaining columns are rounded to whole numbers.
                    Case 1, 2, 6, 13
                        zStr = Format(mTotal(t), "#0.0")
                    Case Else
                        zStr = Format(mTotal(t), "#0")
                End Select
            End If

            AddGridTB(grid1, zStr, glGlobal.hbrush, RowCnt, t, "%R", 16, 1, 1, "", "", 0)

        Next

        dp = Nothing
        System.Windows.Input.Mouse.OverrideCursor = Nothing

    End Sub

    Public Sub OnTeamEdit_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)

        ' MouseButtonState.Pressed converts to True, so a right click gives +1 and any other
        ' button gives -1.
        Dim bRight As Boolean = e.RightButton

        e.Handled = True
        Dim ss() As String = Split(CType(sender, System.Windows.FrameworkElement).Tag, ":")

        Dim zT As Integer = Val(ss(0))
        Dim zP As Integer = Val(ss(1))

        Dim diff As Integer = -1
        If bRight = True Then diff = 1
        Dim tb As TextBlock = sender

        ' The new text comes from the displayed value plus the step, not from glTeamDB. For
        ' example, a left click on a PEN cell showing 7 stores Pen - 1 and shows 6. The average
        ' row is not recomputed until ShowTeamComparison runs again.
        Dim zV As Single = Val(tb.Text)
        zV = zV + diff

        Select Case zP

            Case 1
                glTeamDB(zT).Pen += diff
                tb.Text = Format(zV, "")
            Case 2
                glTeamDB(zT).CGF += diff
                tb.Text = Format(zV, "#0.0")
            Case 3
                glTeamDB(zT).KOR += diff
                tb.Text = Format(zV, "#,##0")
            Case 4
                glTeamDB(zT).PR += diff
                tb.Text = Format(zV, "#,##0")
            Case 5
                glTeamDB(zT).YPP += diff
                tb.Text = Format(zV, "#,##0")

        End Select

    End Sub

    ''' <summary>
    ''' Sums columns 1 to 22 over the included teams, then divides only columns 1 to 17 by the team
    ''' count. W, L, T, PF and PA (18 to 22) stay as league totals.
    ''' </summary>
    Sub SetTeamRatings_New_Totals()
        ReDim mTotal(22)

        Dim EY As Integer = glSeasonOpt.FreeTeams
        ' A FreeTeams value of 2 or more limits the set to team numbers up to that value.
        ' Otherwise every team in glTeamDB (from index 1) is included.
        If EY < 2 Then EY = glTeamDB.Count - 1

        Dim freeTeam As Integer
        If glSeasonOpt.FreeTeams = 1 Then freeTeam = 1

        For y As Integer = 1 To glTeamDB.Count - 1
            ' With FreeTeams = 1, team 1 is skipped here and the divisor is reduced below. For
            ' example, 32 teams give a divisor of 31.
            If glGlobal.TeamSort(y) <= EY And Not (glGlobal.TeamSort(y) = 1 And freeTeam = 1) Then
                Dim mTDB As c_TeamDB = glTeamDB(glGlobal.TeamSort(y))
                mTotal(1) += mTDB.RunDef
                mTotal(2) += mTDB.PC
                mTotal(3) += mTDB.MLPD
                mTotal(4) += mTDB.LPD
                mTotal(6) += mTDB.Intercept
                mTotal(7) += mTDB.Sack
                mTotal(8) += mTDB.OffFumb + mTDB.FumbleAdj
                mTotal(9) += mTDB.OffFumbL
                mTotal(10) += mTDB.DefFumb
                mTotal(11) += mTDB.DefFumbL
                mTotal(12) += mTDB.Pen
                mTotal(13) += mTDB.CGF
                mTotal(14) += mTDB.YPP
                mTotal(15) += mTDB.KOR
                mTotal(16) += mTDB.PR
                If glUserOpt.College = True Then
                    mTotal(17) += (mTDB.SAGSOS)
                Else
                    mTotal(17) += fGetPV(glGlobal.TeamSort(y))
                End If
                mTotal(18) += mTDB.StatsO(37)
                mTotal(19) += mTDB.StatsO(38)
                mTotal(20) += mTDB.StatsO(39)
                mTotal(21) += mTDB.StatsO(1)
                mTotal(22) += mTDB.StatsD(1)
                mTDB = Nothing
            End If
        Next

        If freeTeam = 1 Then EY = EY - 1
        ' Example: with FreeTeams = 10, teams 1 to 10 are summed and each of columns 1 to 17 is
        ' divided by 10.
        For x As Integer = 1 To 17
            mTotal(x) = mTotal(x) / EY
        Next

    End Sub
    ''' <summary>
    ''' Rebuilds the team sort list, giving each included team a numeric key from the column chosen
    ''' by sSort, then hands the ordering to SortItTeam.
    ''' </summary>
    Sub SetTeamRatings_New(Optional sSort As Integer = 0)

        ' The list is cleared first, so keys from an earlier sort don't mix with the new ones.
        ClearTeamSort()

        Dim EY As Integer = glSeasonOpt.FreeTeams
        If EY < 2 Then EY = glTeamDB.Count - 1

        For y As Integer = 1 To glTeamDB.Count - 1
            If glGlobal.TeamSort(y) <= EY Then

                Dim mTDB As c_TeamDB = glTeamDB(glGlobal.TeamSort(y))

                ' Team 1 in FreeTeams mode gets the fixed key 32000 instead of a stat value, so
                ' its place does not depend on the chosen column.
                If glSeasonOpt.FreeTeams = 1 And glGlobal.TeamSort(y) = 1 Then
                    AddTeamSort(1, 32000)
                Else
                    Select Case sSort
                        Case 0
                            ' Key 1000 - y keeps the existing TeamSort order. For example,
                            ' position 1 gets 999 and position 2 gets 998.
                            AddTeamSort(glGlobal.TeamSort(y), 1000 - y)
                        Case 1
                            ' Keys are scaled by 100 so two decimal places survive as whole
                            ' numbers, and negation reverses direction. For example, RunDef 3.25
                            ' gives -325. Columns without a minus sign order the opposite way.
                            AddTeamSort(glGlobal.TeamSort(y), -mTDB.RunDef * 100)
                        Case 2
                            AddTeamSort(glGlobal.TeamSort(y), -mTDB.PC * 100)
                        Case 3
                            AddTeamSort(glGlobal.TeamSort(y), -mTDB.MLPD * 100)
                        ' Column 5 (YDS) has no key of its own and sorts by LPD, like column 4.
                        Case 4, 5
                            AddTeamSort(glGlobal.TeamSort(y), -mTDB.LPD * 100)
                        Case 6
                            AddTeamSort(glGlobal.TeamSort(y), mTDB.Intercept * 100)
                        Case 7
                            AddTeamSort(glGlobal.TeamSort(y), Int(mTDB.Sack * 100))
                        Case 8
                            AddTeamSort(glGlobal.TeamSort(y), -(mTDB.OffFumb + mTDB.FumbleAdj))
                        Case 9
                            AddTeamSort(glGlobal.TeamSort(y), -Int(mTDB.OffFumbL * 100))
                        Case 10
                            AddTeamSort(glGlobal.TeamSort(y), -Int(mTDB.DefFumb * 100))
                        Case 11
                            AddTeamSort(glGlobal.TeamSort(y), -Int(mTDB.DefFumbL * 100))
                        Case 12
                            AddTeamSort(glGlobal.TeamSort(y), -Int(mTDB.Pen * 100))
                        Case 13
                            AddTeamSort(glGlobal.TeamSort(y), Int(mTDB.CGF * 100))
                        Case 14
                            AddTeamSort(glGlobal.TeamSort(y), -Int(mTDB.YPP * 100))
                        Case 15
                            AddTeamSort(glGlobal.TeamSort(y), 0 - mTDB.KOR)
                        Case 16
                            AddTeamSort(glGlobal.TeamSort(y), 0 - mTDB.PR)
                        Case 17
                            If glUserOpt.College = True Then
                                AddTeamSort(glGlobal.TeamSort(y), Int(mTDB.SAGSOS * 100))
                            Else
                                AddTeamSort(glGlobal.TeamSort(y), fGetPV(glGlobal.TeamSort(y)))
                            End If

                        Case 18
                            AddTeamSort(glGlobal.TeamSort(y), Int(mTDB.StatsO(37)))
                        Case 19
                            AddTeamSort(glGlobal.TeamSort(y), Int(-mTDB.StatsO(38)))
                        Case 20
                            AddTeamSort(glGlobal.TeamSort(y), Int(mTDB.StatsO(39)))
                        Case 21
                            AddTeamSort(glGlobal.TeamSort(y), Int(mTDB.StatsO(1)))
                        Case 22
                            AddTeamSort(glGlobal.TeamSort(y), -Int(mTDB.StatsD(1)))
                        Case 23
                            AddTeamSort(glGlobal.TeamSort(y), Int(mTDB.PlayAdj * 100))
                    End Select
                End If

                mTDB = Nothing
            End If
        Next

        SortItTeam(sSort)

    End Sub

    ''' <summary>
    ''' Adds the PV of every entry in glPlayersDB with Team = sT, plus the PV of glDefDB entries for
    ''' that team whose CrossSkill is 0. Both lists are scanned from index 1, and each call scans
    ''' every player, for every team the display, sort and totals touch.
    ''' </summary>
    Function fGetPV(ByVal sT As Integer) As Integer
        Dim PlayAdj As Integer = 0

        For x As Integer = 1 To glPlayersDB.Count - 1

            Dim mPDB As c_PlayersDB = glPlayersDB(x)

            If mPDB.Team = sT Then
                PlayAdj += mPDB.PV
            End If

            mPDB = Nothing
        Next

        For y As Integer = 1 To glDefDB.Count - 1
            Dim mPDef As c_PlayersDefDB = glDefDB(y)
            ' Defensive entries with a nonzero CrossSkill are excluded from the total.
            If mPDef.Team = sT And mPDef.CrossSkill = 0 Then
                PlayAdj += mPDef.PV
            End If

            mPDef = Nothing
        Next

        Return PlayAdj
    End Function
End Module
