' Rebuilds the team stuff panel of the season window as a vertical list of cards, one for each
' scheduled game the current team plays in. Each card shows the result letter, home or away
' marker, opponent logo and name, and, for archived games, quarter scores, totals, attendance and
' a line of standout player performances. Archived cards can open the box score through
' BoxScore_Click unless the view was reached from a game.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Module Display_TeamSchedule


    Public Sub ShowTeamSchedule()
        With Globals.glSeasonW.dp_TeamStuff
            ' Clearing first means that calling this again replaces the list instead of appending
            ' a second copy.
            .Children.Clear()

            Dim dp As New StackPanel
            glSeasonW.dp_TeamStuff.Children.Add(dp)

            ' Position 0 is skipped, and glScheduleNos maps each position to a key in
            ' glScheduleDB. With a Count of 0 or 1 no cards are built.
            For sch As Integer = 1 To (glScheduleDB.Count - 1)
                With glScheduleDB.Item(glScheduleNos(sch))
                    ' A game is kept when the current team is either t(0) or t(1). All other games
                    ' are ignored.
                    If .t(0) = glGlobal.Team Or .t(1) = glGlobal.Team Then


                        Dim b As New Border
                        b.Width = glSeasonW.ActualWidth * 0.95

                        b.HorizontalAlignment = HorizontalAlignment.Left
                        dp.Children.Add(b)
                        ' 0 is Visibility.Visible.
                        b.Visibility = 0
                        b.Background = GetSkinBrushTBD()
                        b.VerticalAlignment = VerticalAlignment.Top
                        b.Background.Opacity = 0.6
                        b.Margin = New Thickness(GetThickness(2))
                        b.BorderBrush = glGlobal.hBrush
                        b.BorderThickness = New Thickness(GetThickness(2))

                        ' The tag holds "1:" followed by the schedule key, so BoxScore_Click can
                        ' find which game was clicked.
                        If .Archived And Not glGlobal.TeamFromGame Then
                            b.Tag = "1:" & Format(glScheduleNos(sch), "")
                            b.Cursor = Cursors.Hand
                            AddHandler b.MouseDown, AddressOf BoxScore_Click
                        End If

                        Dim g As New Grid
                        b.Child = g
                        g.Margin = New Thickness(GetThickness(10), 0, 0, 0)

                        SetGrid(g, 2, 12, 0, "112611111129")
                        g.ColumnDefinitions(11).Width = New GridLength(16, GridUnitType.Star)

                        ' ofs is the current team's side index (0 or 1), and 1 - ofs is the
                        ' opponent's. For example, if the team is t(1), then ofs = 1 and the
                        ' opponent is t(0).
                        Dim ofs As Integer = 1
                        If .t(0) = glGlobal.Team Then ofs = 0

                        g.RowDefinitions.Add(New RowDefinition)
                        g.RowDefinitions.Add(New RowDefinition)

                        Dim ss As String = "W"
                        ' Index 0 of sbq holds the final score. For example, 17 against 24 gives
                        ' "L", and 21 against 21 gives "T". Games not yet played show no letter,
                        ' whatever their scores.
                        If .sbq(0, ofs) < .sbq(0, (1 - ofs)) Then ss = "L"
                        If .sbq(0, ofs) = .sbq(0, (1 - ofs)) Then ss = "T"
                        If .Archived = False Then ss = ""
                        AddGridTB(g, ss, glGlobal.fBrush, 0, 0, "CB", 22, 2)

                        ' The team that is t(0) is shown as "@" the opponent, and the team that is
                        ' t(1) as "vs".
                        ss = "@"
                        If ofs = 1 Then ss = "vs"
                        AddGridTB(g, ss, glGlobal.fBrush, 0, 1, "CB", 16, 2)

                        ss = fGetTeamLogo(.t(1 - ofs), False)
                        ' The logo is only added when fGetTeamLogo returns a non-empty path.
                        If ss <> "" Then AddGridImage(g, ss, 0, 2, 2, 1, , glSeasonW.ActualHeight / 20)

                        ss = fGetYearName(.t(1 - ofs))
                        AddGridTB(g, ss, glGlobal.fBrush, 0, 3, "LB", 16, 2)

                        If .Archived Then
                            ' Row id follows the schedule's side order, not ofs, so row 0 is
                            ' always t(0)'s line.
                            For id As Integer = 0 To 1

                                Dim ex As Integer = 4
                                ' Overtime adds a fifth period. Periods 1 to 5 fill columns 4 to
                                ' 8, and the total goes in column 9.
                                If .OT Then ex = 5

                                For qtr As Integer = 1 To ex
                                    AddGridTB(g, Format(.SBQ(qtr, id), ""),
                                                             glGlobal.fBrush, id, 3 + qtr, "C", 16)
                                Next
                                AddGridTB(g, Format(.SBQ(0, id), ""),
                                                         glGlobal.hBrush, id, 9, "CB", 18)
                            Next

                            ' The attendance label and value are added only when attendance is
                            ' positive, so 0 leaves both cells empty.
                            If .Attendance > 0 Then
                                AddGridTB(g, "Attendance", glGlobal.fBrush, 0, 10, "C", 14)
                                AddGridTB(g, Format(.Attendance, "#,###,##0"), glGlobal.hBrush, 1, 10, "CB", 14)
                            End If


                            ' The highlight sentence is built up for the current team only. Each
                            ' part is added only when it passes its threshold: 300 passing yards,
                            ' 100 rushing, receiving, kick-return or punt-return yards, at least
                            ' one interception or sack, or 10 kicking points.
                            ss = ""
                            With .QB(ofs)
                                If .Yds >= 300 Then
                                    ss = (fGetNameP(.UID) & ", Passing: " & Format(.Cmp, "") & "-" & Format(.Att, "") & "-" & Format(.Yds, ""))
                                    If .TD > 0 Then ss = ss & ", " & Format(.TD, "") & " TD"
                                    If .Ints > 0 Then ss = ss & ", " & Format(.Ints, "") & " INT"
                                    ss = ss & ". "
                                End If
                            End With
                            With .RB(ofs)
                                If .Yds >= 100 Then
                                    ss = ss & (fGetNameP(.UID) & ", Rushing: " & Format(.Att, "") & "-" & Format(.Yds, ""))
                                    If .TD > 0 Then ss = ss & ", " & Format(.TD, "") & " TD"
                                    ss = ss & ". "
                                End If
                            End With
                            With .WR(ofs)
                                If .Yds >= 100 Then
                                    ss = ss & (fGetNameP(.UID) & ", Receiving: " & Format(.Att, "") & "-" & Format(.Yds, ""))
                                    If .TD > 0 Then ss = ss & ", " & Format(.TD, "") & " TD"
                                    ss = ss & ". "
                                End If
                            End With
                            ' Interceptions and sacks are credited to separate player IDs (UIDI
                            ' and UIDS), so they may name different players.
                            With .Def(ofs)
                                If .Ints >= 1 Then
                                    ss = ss & (fGetNameP(.UIDI) & ", Interceptions: " & Format(.Ints, ""))
                                    ss = ss & ". "
                                End If
                                If .Sacks >= 1 Then
                                    ss = ss & (fGetNameP(.UIDS) & ", Sacks: " & Format(.Sacks, ""))
                                    ss = ss & ". "
                                End If
                            End With

                            With .sT(ofs)
                                If .YdsKR >= 100 Then
                                    ss = ss & (fGetNameP(.UIDKR) & ", KR: " & Format(.AttKR, "") & "-" & Format(.YdsKR, ""))
                                    If .TDKR > 0 Then ss = ss & ", " & Format(.TDKR, "") & " TD"
                                    ss = ss & ". "
                                End If
                                If .YdsPR >= 100 Then
                                    ss = ss & (fGetNameP(.UIDPR) & ", PR: " & Format(.AttPR, "") & "-" & Format(.YdsPR, ""))
                                    If .TDPR > 0 Then ss = ss & ", " & Format(.TDPR, "") & " TD"
                                    ss = ss & ". "
                                End If
                                ' The kicker line shows field goals made and attempted, then the
                                ' total points. For example, 3-4 with 12 points gives "3-4, 12
                                ' pts".
                                If .Pts >= 10 Then
                                    ss = ss & (fGetNameP(.UIDK) & ", Kicking: " & Format(.FGM, "") & "-" & Format(.FGA, ""))
                                    ss = ss & ", " & Format(.Pts, "") & " pts"
                                    ss = ss & ". "
                                End If

                            End With

                            ' If no threshold was met, ss is empty and a blank text cell is still
                            ' added.
                            AddGridTB(g, ss, glGlobal.fBrush, 0, 12, "LW", 15, 2)
                        End If
                    End If
                End With
            Next
        End With

    End Sub


End Module
