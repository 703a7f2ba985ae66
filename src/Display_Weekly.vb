' Builds the weekly summary page of the season window from the global season data for
' glSeasonOpt.CurrentWeek. ShowWeekly checks whether any game of that week is archived; if none
' is, it shows only a "No Games Completed" message, otherwise it fills stk_Weekly1 with a college
' poll, playoff results or division standings, stk_Weekly2 and stk_Weekly3 with player-of-the-week
' cards and performance highlights, and stk_Weekly4 with stat leaders. Every box is a Grid inside
' a Border from GetWeeklyBorder, with row heights derived from the window's ActualHeight and cells
' added through AddGridTB. The panels are appended to rather than rebuilt, so the clearing and
' call order in ShowWeekly decide what ends up on screen. ShowWeeklyGames lists the week's games
' in glScheduleNos order and is not reached from ShowWeekly.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Display_Weekly

    ''' <summary>
    ''' Entry point for the weekly view: decides between the empty message and the full summary,
    ''' then switches the visible scroll viewers in both cases.
    ''' </summary>
    Public Sub ShowWeekly()
        Dim bnew As Boolean = False

        ' Scanning starts at index 1, so slot 0 of glScheduleDB is never consulted; the loop exits
        ' at the first archived game of the current week, since one completed game is enough to
        ' show the summary.
        For iCount As Integer = 1 To glScheduleDB.Count - 1
            If glScheduleDB(iCount).Week = glSeasonOpt.CurrentWeek Then
                If glScheduleDB(iCount).Archived Then
                    bnew = True
                    Exit For
                End If
            End If
        Next iCount
        ' With no archived game, all four panels are emptied and only the message goes into
        ' stk_Weekly3. In the other branch stk_Weekly1 is not cleared here because each of the
        ' three panel-1 builders clears it itself.
        If Not bnew Then
            glSeasonW.stk_Weekly3.Children.Clear()
            glSeasonW.stk_Weekly4.Children.Clear()
            glSeasonW.stk_Weekly2.Children.Clear()
            glSeasonW.stk_Weekly1.Children.Clear()

            AddStkTB(glSeasonW.stk_Weekly3, "No Games Completed", 0, "CB", "")
        Else
            ' Playoff takes precedence over the poll: a college league with the poll enabled still
            ' gets the playoff view once Playoff is set. Example: College True, CollegePoll True,
            ' Playoff True skips the first test and lands in ShowWeeklyPlayoff; all three false
            ' lands in ShowWeeklyStandings.
            If glUserOpt.College And glSeasonOpt.CollegePoll And Not glSeasonOpt.Playoff Then
                ShowWeeklyPoll()
            ElseIf glSeasonOpt.Playoff Then
                ShowWeeklyPlayoff()
            Else
                ShowWeeklyStandings()
            End If

            ' The MVP, highlight and leader methods only append, so these panels must be emptied
            ' first or repeated calls would stack duplicate boxes.
            glSeasonW.stk_Weekly3.Children.Clear()
            glSeasonW.stk_Weekly2.Children.Clear()
            glSeasonW.stk_Weekly4.Children.Clear()
            ' Order fixes the layout: MVP(1) goes to stk_Weekly2 above the passing, rushing and
            ' receiving highlights, MVP(2) goes to stk_Weekly3 ahead of the defensive highlights,
            ' and ShowWeeklyHighlights inserts MVP(3) before the field-goal box.
            ShowWeeklyMVP(1)
            ShowWeeklyMVP(2)
            ShowWeeklyHighlights()
            ShowWeeklyLeaders()
        End If
        ' Runs for both branches: the schedule viewer is collapsed and the weekly viewer and
        ' autoplay panel are shown.
        With glSeasonW
            .sv_Weekly.Visibility = Windows.Visibility.Visible
            .sv_Weekly.Background = Brushes.Transparent
            .sv_schedule.Visibility = Windows.Visibility.Collapsed
            .stk_autoplay.Visibility = Visibility.Visible
            .g_Weekly.Background = Brushes.Transparent

        End With
    End Sub
    ''' <summary>
    ''' Sorts glPoll in place by glCollPoll(team, 0), highest first, then lists up to 40 teams with
    ''' record and poll value in stk_Weekly1.
    ''' </summary>
    Sub ShowWeeklyPoll()
        Dim sTemp As String
        Dim bsorted As Boolean
        Dim iteamtemp As Integer
        Dim iLimit As Integer
        Dim bTie As Boolean

        ' Bubble sort over positions 1 to FreeTeams: each pass swaps neighbours whose poll values
        ' are in ascending order and the loop repeats until a pass makes no swap. Equal values are
        ' never swapped, so ties keep their previous order; position 0 of glPoll is untouched.
        Do
            bsorted = True
            For iCount As Integer = 1 To glSeasonOpt.FreeTeams - 1
                If glCollPoll(glPoll(iCount), 0) < glCollPoll(glPoll(iCount + 1), 0) Then
                    iteamtemp = glPoll(iCount)
                    glPoll(iCount) = glPoll(iCount + 1)
                    glPoll(iCount + 1) = iteamtemp
                    bsorted = False
                End If
            Next iCount
        Loop Until bsorted

        ' Caps the list at 40, or at the upper bound of glPoll when smaller. Example: UBound 25
        ' gives iLimit 25 and the title "Top 25 - Rankings".
        iLimit = 40
        If UBound(glPoll) < 40 Then iLimit = UBound(glPoll)

        sTemp = "Top " + Format(iLimit) + " - Rankings"

        With glSeasonW.stk_Weekly1
            .Children.Clear()
            Dim bdr As Border = GetWeeklyBorder(True)
            Dim grd As New Grid
            bdr.Child = grd
            ' The table has five columns, or six when the OT rule is off so a tie column fits; the
            ' six-column SetGrid call follows the five-column one on the same grid.
            SetGrid(grd, 2, 5, glSeasonW.ActualHeight / 35, "13111")
            If Not glSeasonRules.OT Then SetGrid(grd, 2, 6, glSeasonW.ActualHeight / 35, "131111")
            grd.Margin = New Thickness(GetThickness(2))
            .Children.Add(bdr)

            AddGridTB(grd, sTemp, glGlobal.hbrush, 0, 0, "CB", 16, , 5)

            ' The first header is empty because column 0 holds the rank; the T header appears only
            ' when OT is off, matching the extra grid column.
            Dim saheader As String() = Split(":TEAM:W:L:Pts", ":")
            If Not glSeasonRules.OT Then saheader = Split(":TEAM:W:L:T:Pts", ":")
            For iCount As Integer = 0 To UBound(saheader)
                Dim sAlign As String = "C"
                If iCount = 1 Then sAlign = "L"
                AddGridTB(grd, saheader(iCount), glGlobal.fBrush, 1, iCount, sAlign + "B", 16)
            Next iCount

            ' Rows 0 and 1 hold the title and the headers, and ir is incremented before each use,
            ' so the first team lands in row 2.
            Dim ir As Integer = 1

            If Not glSeasonOpt.Playoff Then
                For iCount As Integer = 1 To iLimit
                    ' Teams with a poll value of zero or less are skipped. Because glPoll was just
                    ' sorted highest first, once one value fails this test every later one does
                    ' too, so the "#" ranks shown stay consecutive.
                    If glCollPoll(glPoll(iCount), 0) > 0 Then
                        With glStandingsDB(glPoll(iCount))
                            sTemp = fGetYearTeam(.id, False, False)

                            AddGridRow(grd, glSeasonW.ActualHeight / 35)

                            ir += 1
                            AddGridTB(grd, "#" + Format(iCount), glGlobal.fBrush, ir, 0, "C", 16)
                            AddGridTB(grd, fGetYearName(.id), glGlobal.fBrush, ir, 1, "L", 16, , , Format(.id), , 1)
                            AddGridTB(grd, Format(.W), glGlobal.fBrush, ir, 2, "C", 16)
                            AddGridTB(grd, Format(.L), glGlobal.fBrush, ir, 3, "C", 16)
                            If Not glSeasonRules.OT Then
                                AddGridTB(grd, Format(.t), glGlobal.fBrush, ir, 4, "C", 16)
                                ' The points column shows the poll value times 1000 through the
                                ' "####" format, so a value of 0.912 displays as 912; its column
                                ' is 5 with the tie column and 4 without.
                                AddGridTB(grd, Format(glCollPoll(glPoll(iCount), 0) * 1000, "####"), glGlobal.fBrush, ir, 5, "C", 16)
                            Else
                                AddGridTB(grd, Format(glCollPoll(glPoll(iCount), 0) * 1000, "####"), glGlobal.fBrush, ir, 4, "C", 16)
                            End If
                        End With
                    End If
                Next iCount
            End If


        End With

    End Sub
    ''' <summary>
    ''' Builds one player-of-the-week card: iMVP 1, 2 and 3 pick the offensive, defensive and
    ''' special-teams header and the matching MVPO, MVPD or MVPST stats. iMVP must be 1 to 3 because
    ''' it indexes the three-item header array. Data(0) is the key into glUIDDB and Data(1) is
    ''' passed to the team name and logo lookups.
    ''' </summary>
    Sub ShowWeeklyMVP(ByVal iMVP As Integer)
        Dim iHeight As Integer = glSeasonW.ActualHeight / 40
        Dim ioff As Integer = 0
        Dim hbrush As Brush = New SolidColorBrush(glSkin.High)
        Dim fbrush As Brush = New SolidColorBrush(glSkin.Fore)

        Dim bdr As Border = GetWeeklyBorder()
        Dim grd As New Grid
        bdr.Child = grd
        ' Four rows by three columns: the name lines sit in the middle column, with the player
        ' picture placed in column 0 and the team logo in column 2 at 3.8 row heights. Example:
        ' ActualHeight 800 gives iHeight 20, so each image is 76 high.
        SetGrid(grd, 4, 3, iHeight, "121")
        grd.Margin = New Thickness(GetThickness(2))

        ' Offensive cards go to stk_Weekly2; defensive and special-teams cards both go to
        ' stk_Weekly3, where the caller's order places them.
        Select Case iMVP
            Case 1
                glSeasonW.stk_Weekly2.Children.Add(bdr)
            Case 2
                glSeasonW.stk_Weekly3.Children.Add(bdr)
            Case 3
                glSeasonW.stk_Weekly3.Children.Add(bdr)
        End Select


        Dim saHeader As String() = Split("OFFENSIVE:DEFENSIVE:SPECIAL TEAMS", ":")
        AddGridTB(grd, saHeader(iMVP - 1) + " POTW", hbrush, 0, 1, "CB", 16)

        ' Starts from the offensive collection and replaces it only for iMVP 2 or 3.
        Dim colstats As c_Stats1_COL = glWeekDB(glSeasonOpt.CurrentWeek).MVP.MVPO
        If iMVP = 2 Then colstats = glWeekDB(glSeasonOpt.CurrentWeek).MVP.MVPD
        If iMVP = 3 Then colstats = glWeekDB(glSeasonOpt.CurrentWeek).MVP.MVPST

        With colstats
            Dim sTemp As String = ""
            AddGridTB(grd, glUIDDB(.Data(0)).cName, fbrush, 1, 1, "CB", 16, , , .Data(0), , 100)
            AddGridTB(grd, glUIDDB(.Data(0)).sName, fbrush, 2, 1, "CB", 16, , , .Data(0), , 100)
            AddGridTB(grd, fGetYearNameS(.Data(1)), fbrush, 3, 1, "CB", 16)

            sTemp = fGetTeamLogo(.Data(1), False)
            ' Each image is added only when its lookup returns a non-empty path, so a missing logo
            ' or picture simply leaves that column blank.
            If sTemp <> "" Then AddGridImage(grd, sTemp, 0, 2, 4, 1, iHeight * 3.8, 0)
            sTemp = fGetPPic(.Data(0), .Data(1))
            If sTemp <> "" Then AddGridImage(grd, sTemp, 0, 0, 4, 1, iHeight * 3.8, 0)

        End With
    End Sub
    ''' <summary>
    ''' Adds up to eight highlight boxes for the current week in a fixed category order, skipping
    ''' categories with no entries. The first three go to stk_Weekly2 below the offensive card; the
    ''' rest go to stk_Weekly3 after the defensive card.
    ''' </summary>
    Sub ShowWeeklyHighlights()
        Dim iHeight As Integer = glSeasonW.ActualHeight / 40
        Dim ioff As Integer = 0
        Dim hbrush As Brush = New SolidColorBrush(glSkin.High)
        Dim fbrush As Brush = New SolidColorBrush(glSkin.Fore)

        For iCount As Integer = 1 To 8
            ' This test comes before the empty-category skip, so the special-teams card appears
            ' even when the field-goal list is empty.
            If iCount = 6 Then ShowWeeklyMVP(3)
            Dim colstats As New Collection(Of c_Stats1_COL)
            ' ilimit holds Count - 1 of the chosen collection, so an empty collection gives -1 and
            ' the category is skipped below. The new collection is only a placeholder replaced by
            ' the week's own collection.
            Dim ilimit As Integer = 0

            With glWeekDB(glSeasonOpt.CurrentWeek).Performance
                Select Case iCount
                    Case 1
                        ilimit = .Pass300.Count - 1
                        colstats = .Pass300
                    Case 2
                        ilimit = .Rush100.Count - 1
                        colstats = .Rush100
                    Case 3
                        ilimit = .Rec8.Count - 1
                        colstats = .Rec8
                    Case 4
                        ilimit = .Int2.Count - 1
                        colstats = .Int2
                    Case 5
                        ilimit = .Sack2.Count - 1
                        colstats = .Sack2
                    Case 6
                        ilimit = .FG5.Count - 1
                        colstats = .FG5
                    Case 7
                        ilimit = .KR200.Count - 1
                        colstats = .KR200
                    Case 8
                        ilimit = .PR100.Count - 1
                        colstats = .PR100
                End Select
            End With
            If ilimit < 0 Then Continue For

            Dim bdr As Border = GetWeeklyBorder(True)
            Dim grd As New Grid
            bdr.Child = grd
            SetGrid(grd, 1, 4, iHeight, "1211")
            grd.Margin = New Thickness(GetThickness(5))

            Select Case iCount
                Case 1, 2, 3
                    glSeasonW.stk_Weekly2.Children.Add(bdr)
                Case Else
                    glSeasonW.stk_Weekly3.Children.Add(bdr)
            End Select

            ' The header is picked by iCount - 1, so this list must stay in the same order as the
            ' Select Case above.
            Dim saheader As String = Split("300 YARDS PASSING:100 YARDS RUSHING:8+ RECEPTIONS:2+ INTERCEPTIONS:3+ SACKS:5+ FIELD GOALS:200 YARDS KICK RETURN:100 YARDS PUNT RETURN", ":")(iCount - 1)
            AddGridTB(grd, saheader, hbrush, 0, 1, "LB", 16, , 4)

            ' One row per entry: Data(3) goes to the team-name lookup, Data(0) to the player name,
            ' Data(1) is the stat shown, and Data(2) builds the box-score tag. The first entry of
            ' the collection is drawn with the highlight brush at size 18, the rest at 16.
            For iCol As Integer = 0 To ilimit
                With colstats.Item(iCol)
                    AddGridRow(grd, iHeight)
                    AddGridTB(grd, fGetYearNameS(.Data(3)), fbrush, grd.RowDefinitions.Count - 1, 0, "L", 16)
                    AddGridTB(grd, fGetPlayerNameY(.Data(0)), fbrush, grd.RowDefinitions.Count - 1, 1, "L", 16, , , .Data(0), , 100)

                    If iCol = 0 Then
                        AddGridTB(grd, Format(.Data(1)), hbrush, grd.RowDefinitions.Count - 1, 2, "RB", 18)
                    Else
                        AddGridTB(grd, Format(.Data(1)), fbrush, grd.RowDefinitions.Count - 1, 2, "R", 16)
                    End If
                    ' The tag has the same "1:" prefix that ShowWeeklyPlayoff combines with a
                    ' schedule index for its box-score link.
                    AddGridTB(grd, "Box", fbrush, grd.RowDefinitions.Count - 1, 3, "CIU", 14, , , "1:" + Format(Format(.Data(2))), , 2)
                End With

            Next iCol
        Next iCount

    End Sub
    ''' <summary>
    ''' Always adds eight leader boxes to stk_Weekly4, one per category, each with up to three
    ''' ranked rows. The leader arrays are read as (rank 1 to 3, 0) for the player and (rank, 1) for
    ''' the value; rank 0 is not read. A rank whose player value is zero or less gets no row, so a
    ''' box can end up holding only its title.
    ''' </summary>
    Sub ShowWeeklyLeaders()
        Dim iHeight As Integer = glSeasonW.ActualHeight / 40
        Dim ioff As Integer = 0
        Dim hbrush As Brush = New SolidColorBrush(glSkin.High)
        Dim fbrush As Brush = New SolidColorBrush(glSkin.Fore)

        For iCount As Integer = 1 To 8

            Dim saheader As String = Split("PASSING:RUSHING:RECEIVING:INTERCEPTION:SACK:POINTS:KO RETURNS:PUNT RETURNS", ":")(iCount - 1)
            Dim bdr As Border = GetWeeklyBorder(True)
            Dim grd As New Grid
            bdr.Child = grd
            SetGrid(grd, 1, 3, iHeight, "1211")
            grd.Margin = New Thickness(GetThickness(5))


            glSeasonW.stk_Weekly4.Children.Add(bdr)
            AddGridTB(grd, saheader + " LEADERS", hbrush, 0, 1, "LB", 16, , 4)

            ' All eight cases lay out the same three cells and differ only in which array they
            ' read; a change to one case has to be repeated in the others to keep the boxes alike.
            With glWeekDB(glSeasonOpt.CurrentWeek).Leaders
                For iCol As Integer = 1 To 3
                    Select Case iCount
                        Case 1
                            If .PassP(iCol, 0) > 0 Then
                                AddGridRow(grd, iHeight)
                                AddGridTB(grd, fGetTeamP(.PassP(iCol, 0)), fbrush, grd.RowDefinitions.Count - 1, 0, "L", 16)
                                AddGridTB(grd, fGetPlayerNameY(.PassP(iCol, 0)), fbrush, grd.RowDefinitions.Count - 1, 1, "L", 16, , , .PassP(iCol, 0), , 100)
                                If iCol = 1 Then
                                    AddGridTB(grd, Format(.PassP(iCol, 1)), hbrush, grd.RowDefinitions.Count - 1, 2, "RB", 18)
                                Else
                                    AddGridTB(grd, Format(.PassP(iCol, 1)), fbrush, grd.RowDefinitions.Count - 1, 2, "R", 16)
                                End If
                            End If
                        Case 2
                            If .RushP(iCol, 0) > 0 Then
                                AddGridRow(grd, iHeight)
                                AddGridTB(grd, fGetTeamP(.RushP(iCol, 0)), fbrush, grd.RowDefinitions.Count - 1, 0, "L", 16)
                                AddGridTB(grd, fGetPlayerNameY(.RushP(iCol, 0)), fbrush, grd.RowDefinitions.Count - 1, 1, "L", 16, , , .RushP(iCol, 0), , 100)
                                If iCol = 1 Then
                                    AddGridTB(grd, Format(.RushP(iCol, 1)), hbrush, grd.RowDefinitions.Count - 1, 2, "RB", 18)
                                Else
                                    AddGridTB(grd, Format(.RushP(iCol, 1)), fbrush, grd.RowDefinitions.Count - 1, 2, "R", 16)
                                End If
                            End If
                        Case 3
                            If .RecP(iCol, 0) > 0 Then
                                AddGridRow(grd, iHeight)
                                AddGridTB(grd, fGetTeamP(.RecP(iCol, 0)), fbrush, grd.RowDefinitions.Count - 1, 0, "L", 16)
                                AddGridTB(grd, fGetPlayerNameY(.RecP(iCol, 0)), fbrush, grd.RowDefinitions.Count - 1, 1, "L", 16, , , .RecP(iCol, 0), , 100)
                                If iCol = 1 Then
                                    AddGridTB(grd, Format(.RecP(iCol, 1)), hbrush, grd.RowDefinitions.Count - 1, 2, "RB", 18)
                                Else
                                    AddGridTB(grd, Format(.RecP(iCol, 1)), fbrush, grd.RowDefinitions.Count - 1, 2, "R", 16)
                                End If
                            End If
                        Case 4
                            If .IntP(iCol, 0) > 0 Then
                                AddGridRow(grd, iHeight)
                                AddGridTB(grd, fGetTeamP(.IntP(iCol, 0)), fbrush, grd.RowDefinitions.Count - 1, 0, "L", 16)
                                AddGridTB(grd, fGetPlayerNameY(.IntP(iCol, 0)), fbrush, grd.RowDefinitions.Count - 1, 1, "L", 16, , , .IntP(iCol, 0), , 100)
                                If iCol = 1 Then
                                    AddGridTB(grd, Format(.IntP(iCol, 1)), hbrush, grd.RowDefinitions.Count - 1, 2, "RB", 18)
                                Else
                                    AddGridTB(grd, Format(.IntP(iCol, 1)), fbrush, grd.RowDefinitions.Count - 1, 2, "R", 16)
                                End If
                            End If
                        Case 5
                            If .SackP(iCol, 0) > 0 Then
                                AddGridRow(grd, iHeight)
                                AddGridTB(grd, fGetTeamP(.SackP(iCol, 0)), fbrush, grd.RowDefinitions.Count - 1, 0, "L", 16)
                                AddGridTB(grd, fGetPlayerNameY(.SackP(iCol, 0)), fbrush, grd.RowDefinitions.Count - 1, 1, "L", 16, , , .SackP(iCol, 0), , 100)
                                If iCol = 1 Then
                                    AddGridTB(grd, Format(.SackP(iCol, 1)), hbrush, grd.RowDefinitions.Count - 1, 2, "RB", 18)
                                Else
                                    AddGridTB(grd, Format(.SackP(iCol, 1)), fbrush, grd.RowDefinitions.Count - 1, 2, "R", 16)
                                End If
                            End If
                        Case 6
                            If .Pts(iCol, 0) > 0 Then
                                AddGridRow(grd, iHeight)
                                AddGridTB(grd, fGetTeamP(.Pts(iCol, 0)), fbrush, grd.RowDefinitions.Count - 1, 0, "L", 16)
                                AddGridTB(grd, fGetPlayerNameY(.Pts(iCol, 0)), fbrush, grd.RowDefinitions.Count - 1, 1, "L", 16, , , .Pts(iCol, 0), , 100)
                                If iCol = 1 Then
                                    AddGridTB(grd, Format(.Pts(iCol, 1)), hbrush, grd.RowDefinitions.Count - 1, 2, "RB", 18)
                                Else
                                    AddGridTB(grd, Format(.Pts(iCol, 1)), fbrush, grd.RowDefinitions.Count - 1, 2, "R", 16)
                                End If
                            End If
                        Case 7
                            If .KR(iCol, 0) > 0 Then
                                AddGridRow(grd, iHeight)
                                AddGridTB(grd, fGetTeamP(.KR(iCol, 0)), fbrush, grd.RowDefinitions.Count - 1, 0, "L", 16)
                                AddGridTB(grd, fGetPlayerNameY(.KR(iCol, 0)), fbrush, grd.RowDefinitions.Count - 1, 1, "L", 16, , , .KR(iCol, 0), , 100)
                                If iCol = 1 Then
                                    AddGridTB(grd, Format(.KR(iCol, 1)), hbrush, grd.RowDefinitions.Count - 1, 2, "RB", 18)
                                Else
                                    AddGridTB(grd, Format(.KR(iCol, 1)), fbrush, grd.RowDefinitions.Count - 1, 2, "R", 16)
                                End If
                            End If
                        Case 8
                            If .PR(iCol, 0) > 0 Then
                                AddGridRow(grd, iHeight)
                                AddGridTB(grd, fGetTeamP(.PR(iCol, 0)), fbrush, grd.RowDefinitions.Count - 1, 0, "L", 16)
                                AddGridTB(grd, fGetPlayerNameY(.PR(iCol, 0)), fbrush, grd.RowDefinitions.Count - 1, 1, "L", 16, , , .PR(iCol, 0), , 100)
                                If iCol = 1 Then
                                    AddGridTB(grd, Format(.PR(iCol, 1)), hbrush, grd.RowDefinitions.Count - 1, 2, "RB", 18)
                                Else
                                    AddGridTB(grd, Format(.PR(iCol, 1)), fbrush, grd.RowDefinitions.Count - 1, 2, "R", 16)
                                End If
                            End If
                    End Select
                Next iCol
            End With
        Next iCount
    End Sub
    ''' <summary>
    ''' Creates a fresh rounded Border with a skin foreground outline on each call. bLight True
    ''' gives the GetSkinBrushTBL background used for tables and highlight lists; the default gives
    ''' GetSkinBrushTBD, used for the MVP cards and game boxes.
    ''' </summary>
    Function GetWeeklyBorder(Optional ByVal bLight As Boolean = False) As Border
        Dim bdr As New Border
        bdr.BorderBrush = New SolidColorBrush(glSkin.Fore)
        bdr.CornerRadius = New CornerRadius(GetThickness(2))
        bdr.BorderThickness = New Thickness(GetThickness(2))
        bdr.Margin = New Thickness(GetThickness(2))
        If bLight Then
            bdr.Background = GetSkinBrushTBL()
        Else
            bdr.Background = GetSkinBrushTBD()
        End If

        Return bdr
    End Function
    ''' <summary>
    ''' Lists the current week's playoff games in stk_Weekly1 under a round title. The title comes
    ''' from fGetRound in tourney mode, otherwise from Playoff_Round indexed by the week.
    ''' </summary>
    Sub ShowWeeklyPlayoff()
        Dim iHeight As Integer = glSeasonW.ActualHeight / 40
        Dim ioff As Integer = 0
        Dim hbrush As Brush = New SolidColorBrush(glSkin.High)
        Dim fbrush As Brush = New SolidColorBrush(glSkin.Fore)

        With glSeasonW.stk_Weekly1
            .Children.Clear()
            Dim bdr As Border = GetWeeklyBorder(True)
            Dim grd As New Grid
            bdr.Child = grd
            SetGrid(grd, 1, 5, iHeight, "1311")
            grd.Margin = New Thickness(GetThickness(2))

            .Children.Add(bdr)
            If glSeasonOpt.Tourney Then
                AddGridTB(grd, fGetRound(glSeasonOpt.CurrentWeek), hbrush, 0, 0, "CB", 16, , 5)
            Else
                AddGridTB(grd, glSeasonOpt.Playoff_Round(glSeasonOpt.CurrentWeek), hbrush, 0, 0, "CB", 16, , 5)
            End If

            ' iCount tracks the grid row, starting at the title row 0. Each game uses three rows:
            ' the first team, the second team and a quarter-height spacer, so game one takes rows
            ' 1 to 3 and game two rows 4 to 6.
            Dim iCount As Integer = 0
            ioff = 0
            For iGame As Integer = 1 To glScheduleDB.Count - 1
                With glScheduleDB(iGame)
                    ' Games are listed only when both team slots are greater than zero.
                    If .Week = glSeasonOpt.CurrentWeek And .t(0) > 0 And .t(1) > 0 Then
                        Dim sAlign As String = ""
                        AddGridRow(grd, iHeight)
                        iCount += 1

                        ' SBQ(0, 0) and SBQ(0, 1) are the scores shown for the two teams; the
                        ' higher one gets "B" appended to its style code, and on equal scores
                        ' neither does.
                        If .SBQ(0, 0) > .SBQ(0, 1) Then
                            sAlign = "B"
                        End If
                        AddGridTB(grd, fGetYearName(.t(0)), fbrush, iCount, 1, "L" + sAlign, 16, , , Format(.t(0)), , 1)
                        AddGridTB(grd, Format(.SBQ(0, 0)), fbrush, iCount, 2, "R", 16)

                        AddGridRow(grd, iHeight)
                        iCount += 1
                        sAlign = ""
                        If .SBQ(0, 0) < .SBQ(0, 1) Then
                            sAlign = "B"
                        End If

                        AddGridTB(grd, fGetYearName(.t(1)), fbrush, iCount, 1, "L" + sAlign, 16, , , Format(.t(1)), , 1)
                        AddGridTB(grd, Format(.SBQ(0, 1)), fbrush, iCount, 2, "R", 16)
                        ' The OT marker and the box-score link go on the first team's row (iCount
                        ' - 1); the link tag is "1:" plus the schedule index iGame.
                        If .OT Then AddGridTB(grd, "OT", fbrush, iCount - 1, 1, "C", 16, 2)
                        AddGridTB(grd, "Box", fbrush, iCount - 1, 0, "CIU", 14, 2, , "1:" + Format(iGame), , 2)

                        AddGridRow(grd, iHeight / 4)
                        iCount += 1

                    End If
                End With
            Next iGame

        End With

    End Sub
    ''' <summary>
    ''' Builds one standings box per division index from 1 to glDivDB.Count - 1, listing the teams
    ''' of the week's standings snapshot whose glTeamDB division equals that index.
    ''' </summary>
    Sub ShowWeeklyStandings()
        Dim iHeight As Integer = glSeasonW.ActualHeight / 40
        Dim ioff As Integer = 0
        Dim hbrush As Brush = New SolidColorBrush(glSkin.High)
        Dim fbrush As Brush = New SolidColorBrush(glSkin.Fore)

        With glSeasonW.stk_Weekly1
            .Children.Clear()

            For iCount As Integer = 1 To glDivDB.Count - 1
                Dim bdr As Border = GetWeeklyBorder(True)
                Dim grd As New Grid
                bdr.Child = grd
                SetGrid(grd, 2, 5, iHeight, "31111")
                grd.Margin = New Thickness(GetThickness(2))

                .Children.Add(bdr)
                AddGridTB(grd, glDivDB(iCount).Name, hbrush, 0, 0, "CB", 16, , 5)
                Dim saheader As String() = Split("TEAM:W:L:T:PCT", ":")
                For iCol As Integer = 0 To 4
                    Dim sAlign As String = "C"
                    If iCol = 0 Then sAlign = "L"
                    AddGridTB(grd, saheader(iCol), fbrush, 1, iCol, sAlign + "B", 16)
                Next iCol

                ' Row 1 holds the headers, and ioff is incremented before each team, so the first
                ' team goes to row 2.
                ioff = 1
                ' During playoffs, or when FreeTeams is 1, the boxes keep only their title and
                ' headers. Standings is read for every index up to glTeamDB.Count - 1, so the
                ' snapshot needs that many entries.
                If Not glSeasonOpt.Playoff And glSeasonOpt.FreeTeams <> 1 Then
                    For iLoop As Integer = 1 To glTeamDB.Count - 1
                        With glWeekDB(glSeasonOpt.CurrentWeek).Standings(iLoop)
                            If glTeamDB(.Team).Div = iCount Then
                                AddGridRow(grd, iHeight)
                                ioff += 1
                                AddGridTB(grd, fGetYearName(.Team), fbrush, ioff, 0, "L", 16, , , Format(.Team), , 1)
                                AddGridTB(grd, Format(.Win), fbrush, ioff, 1, "C", 16)
                                AddGridTB(grd, Format(.Loss), fbrush, ioff, 2, "C", 16)
                                AddGridTB(grd, Format(.Tie), fbrush, ioff, 3, "C", 16)
                                ' "#.000" shows three decimals with no leading zero below one:
                                ' 0.75 displays as .750 and 1 as 1.000.
                                AddGridTB(grd, Format(.Pct, "#.000"), fbrush, ioff, 4, "C", 16)
                            End If
                        End With
                    Next iLoop
                End If
            Next iCount
            Debug.Print(glWeekDB.Count - 1)
        End With

    End Sub
    ''' <summary>
    ''' Lists every game of the current week in stk_Weekly1, one dark box each, walking glScheduleDB
    ''' through glScheduleNos so the boxes follow that order.
    ''' </summary>
    Sub ShowWeeklyGames()
        Dim iHeight As Integer = glSeasonW.ActualHeight / 50
        Dim ioff As Integer = 0
        Dim hbrush As Brush = New SolidColorBrush(glSkin.High)
        Dim fbrush As Brush = New SolidColorBrush(glSkin.Fore)


        With glSeasonW.stk_Weekly1
            .Children.Clear()

            For iCount As Integer = 1 To glScheduleDB.Count - 1
                ' glScheduleNos maps each position to a schedule index, so it needs entries from 1
                ' to glScheduleDB.Count - 1.
                Dim iSched As Integer = glScheduleNos(iCount)
                If glScheduleDB(iSched).Week = glSeasonOpt.CurrentWeek Then
                    Dim bdr As Border = GetWeeklyBorder()
                    Dim grd As New Grid
                    bdr.Child = grd
                    ' Two rows, one per team, with the name in column 0, the OT marker in column 1
                    ' and the score in column 2.
                    SetGrid(grd, 2, 3, iHeight, "311")
                    grd.Margin = New Thickness(GetThickness(2))
                    .Children.Add(bdr)


                    With glScheduleDB(iSched)
                        AddGridTB(grd, fGetYearNameS(.t(0)), fbrush, 0, 0, "L", 16)
                        AddGridTB(grd, fGetYearNameS(.t(1)), fbrush, 1, 0, "L", 16)
                        ' Scores and the OT marker appear only for archived games; unplayed games
                        ' show just the two team names.
                        If .Archived Then
                            AddGridTB(grd, .SBQ(0, 0), fbrush, 0, 2, "C", 16)
                            AddGridTB(grd, .SBQ(0, 1), fbrush, 1, 2, "C", 16)
                            If .OT Then
                                AddGridTB(grd, "OT", fbrush, 0, 1, "C", 16, 2)
                            End If
                        End If
                    End With
                End If
            Next iCount
        End With

    End Sub

End Module
