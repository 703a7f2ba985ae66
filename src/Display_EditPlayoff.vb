' Lets the user rearrange the teams of the current playoff round before any of its games is
' archived. fCanEditPO decides whether editing is allowed. EditPlayoff finds the round from the
' first unarchived paired game, draws one button per team slot in a modal dialog, and keeps the
' buttons in mTeamButton. EditPlayoffTeam_Click swaps two teams by exchanging the button labels
' and the team numbers in their slot:team tags. EditPlayoff_Click writes those tags back into the
' schedule, game by game in slot order, so both routines must map the week to the same block of
' schedule entries.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Display_EditPlayoff
    Private Msg As New w_message
    ''' <summary>
    ''' Team number of the first button clicked in a swap; 0 means nothing is selected.
    ''' </summary>
    Private mTeamSel As Integer = 0
    ''' <summary>
    ''' Slot number of that button, held in an Object and used as an index into mTeamButton.
    ''' </summary>
    Private mButtonSel As Object = 0
    ''' <summary>
    ''' Buttons by slot: slots 1 and 2 are the first game's t(0) and t(1), 3 and 4 belong to the
    ''' second game, and so on. Indexes 0 to 16 cover the 16 slots of an eight-game round.
    ''' </summary>
    Private mTeamButton(16) As Border
    ''' <summary>
    ''' Editing is refused while any game is in progress or when the next unplayed week is week 1.
    ''' Otherwise it is allowed only if no game of that week is archived yet, so a partly played
    ''' round cannot change. iArc is indexed by week, so weeks must stay within 0 to 10.
    ''' It is also refused when no unplayed game is left.
    ''' </summary>
    Public Function fCanEditPO() As Boolean

        fCanEditPO = True
        Dim wk As Integer = 0
        Dim iArc(10) As Boolean
        For i As Integer = 1 To glScheduleDB.Count - 1
            With glScheduleDB(i)
                If .t(0) > 0 And .t(1) > 0 Then
                    If .InProgress Then Return False
                    If Not .Archived Then
                        ' wk stays on the week of the first unarchived game in schedule order. The
                        ' loop keeps running so that archived games later in the list still mark
                        ' iArc.
                        If wk = 0 Then wk = .Week
                        If wk = 1 Then Return False
                    Else
                        iArc(.Week) = True
                    End If

                End If
            End With
        Next i
        fCanEditPO = wk > 0 AndAlso iArc(wk) = False
    End Function
    Public Sub EditPlayoff()
        Dim cnt As Integer = 0
        mTeamSel = 0
        mButtonSel = 0
        Dim l, st, teams As Integer
        Dim round As Integer = 0
        ' The current round is the week of the first paired game not yet archived. Entries with a
        ' team number of 0 are skipped.
        For i As Integer = 1 To glScheduleDB.Count - 1
            With glScheduleDB(i)
                If .t(0) > 0 And .t(1) > 0 Then
                    If Not .Archived Then
                        round = i
                        Exit For
                    End If
                End If
            End With
        Next i
        ' Maps the week to its block of schedule entries: l is the first entry and teams is one
        ' less than the game count. For example, week 3 covers entries 25 to 28, which is four
        ' games and eight slots. Any other week leaves l and teams at 0.
        Select Case glScheduleDB(round).Week
            Case 2
                l = 17
                teams = 7
            Case 3
                l = 25
                teams = 3
            Case 4
                l = 29
                teams = 1
            Case 5
                l = 31
                teams = 0
        End Select
        Msg = New w_message()
        With Msg
            .bdr_message.Child = New Grid()
            SetMsgFormat(Msg)
            .AllowsTransparency = True
            .Background = New SolidColorBrush(Colors.Transparent)
            .bdr_message.CornerRadius = New CornerRadius(GetThickness(30), GetThickness(30), GetThickness(10), GetThickness(10))
            .bdr_message.Background = GetSkinBrushTB()
            Dim gplayoff As Grid = Msg.bdr_message.Child
            ' Grid rows are the title, the header, one row per game in each half, and room for the
            ' Close button. For week 2 this is (7+1)/2+5 = 9; for week 5 the division gives 5.5,
            ' which the Integer assignment rounds to 6.
            Dim half As Integer = ((teams + 1) / 2) + 5
            ' The final has one game, so it uses a single three-column group; other rounds use two
            ' groups side by side.
            If l = 31 Then
                SetGrid(gplayoff, half, 3, glSeasonW.ActualHeight / 30, "515515")
            Else
                SetGrid(gplayoff, half, 6, glSeasonW.ActualHeight / 30, "515515")
            End If
            .Width = glSeasonW.ActualWidth() / 10 * 5
            AddGridTB(gplayoff, "Edit Playoff Bracket", New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 8, "", "", 0, 0, 0)
            Dim stgrid As Integer = 0
            Dim rw As Integer = 1
            Dim tm As String = ""
            stgrid = 0

            If l = 31 Then
                AddGridTB(gplayoff, "Championship Game", New SolidColorBrush(glSkin.High), 1, 0, "CB", 16, 1, 3, "", "", 0, 0, 0)
            Else
                AddGridTB(gplayoff, "Top Half", New SolidColorBrush(glSkin.High), 1, 0, "CB", 16, 1, 3, "", "", 0, 0, 0)
                AddGridTB(gplayoff, "Bottom Half", New SolidColorBrush(glSkin.High), 1, 3, "CB", 16, 1, 3, "", "", 0, 0, 0)
            End If
            ' Games fill the top-half columns until half the slots are placed. When cnt reaches
            ' teams+1, the rest go to the bottom half, starting again at row 2; for week 2 this
            ' happens before the fifth of eight games.
            For j As Integer = l To l + teams
                rw = rw + 1
                If cnt = teams + 1 Then
                    stgrid = 3
                    rw = 2
                End If
                ' Each game is drawn as t(0) at t(1), so t(1) is the home side whose stadium
                ' EditPlayoff_Click uses.
                AddGridTB(gplayoff, "at", glGlobal.fBrush, rw, stgrid + 1, "C", 16, 1, 1, "", "", 0, 0, 0)

                Dim fs As Integer = 83
                ' Tag text is slot:team, for example 1:12 for team 12 in slot 1.
                ' EditPlayoffTeam_Click and EditPlayoff_Click both split it on the colon.
                Dim sz As String = Format((cnt + 1), "") + ":" + Format(glScheduleDB(j).t(0), "")

                ' A team number of 0 is shown as a bye with tag 0:0, and 0 is passed instead of 83
                ' as the third AddButton argument.
                If glScheduleDB(j).t(0) = 0 Then
                    tm = "Bye"
                    sz = "0:0"
                    fs = 0

                Else
                    tm = fGetYearTeam(glScheduleDB(j).t(0), False, False)
                    ' The label is the team's trimmed AKA, followed by its seed in parentheses
                    ' when it has one, for example AKA (3).
                    tm = Trim(glTeamDB(glScheduleDB(j).t(0)).AKA)
                    If glTeamDB(glScheduleDB(j).t(0)).Seed > 0 Then
                        tm = tm + " (" + Format(glTeamDB(glScheduleDB(j).t(0)).Seed, "") + ")"
                    End If


                End If
                gplayoff.Children.Add(AddButton(tm, sz, fs, rw, stgrid, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, False, False, 1, ""))
                mTeamButton(cnt + 1) = New Border()
                ' Keeps the element just added to the grid, so the handlers can reach it by slot
                ' number cnt+1.
                mTeamButton(cnt + 1) = gplayoff.Children(gplayoff.Children.Count - 1)
                st = st + 1
                cnt = cnt + 1
                fs = 83
                ' cnt has already moved on, so this tag carries the next slot, the one for t(1).
                sz = Format((cnt + 1), "") + ":" + Format(glScheduleDB(j).t(1), "")
                If glScheduleDB(j).t(1) = 0 Then
                    tm = "Bye"
                    sz = "0:0"
                    fs = 0

                Else
                    tm = fGetYearTeam(glScheduleDB(j).t(1), False, False)
                    tm = Trim(glTeamDB(glScheduleDB(j).t(1)).AKA)
                    If glTeamDB(glScheduleDB(j).t(1)).Seed > 0 Then
                        tm = tm + " (" + Format(glTeamDB(glScheduleDB(j).t(1)).Seed, "") + ")"
                    End If


                End If

                gplayoff.Children.Add(AddButton(tm, sz, fs, rw, stgrid + 2, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, False, False, 1, ""))

                mTeamButton(cnt + 1) = New Border()
                mTeamButton(cnt + 1) = gplayoff.Children(gplayoff.Children.Count - 1)
                cnt = cnt + 1
            Next j
            ' Leaves one empty row between the last game and the Close button row.
            rw = rw + 2
            Dim stkp As New StackPanel
            Grid.SetRow(stkp, rw)
            Grid.SetColumnSpan(stkp, 6)
            stkp.Orientation = Orientation.Horizontal
            stkp.HorizontalAlignment = Windows.HorizontalAlignment.Center
            gplayoff.Children.Add(stkp)


            stkp.Children.Add(AddButton("Close", "0", 918, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
            Msg.Owner = glSeasonW
            ' ShowDialog blocks until the dialog closes, for example through Msg.Close in
            ' EditPlayoff_Click, so the screen is dimmed only while the dialog is open.
            DimScreen()
            Msg.ShowDialog()
            BrightScreen()
        End With
    End Sub
    Public Sub EditPlayoffTeam_Click(ByVal sender As Object, e As System.Windows.RoutedEventArgs)
        Dim posn As String
        e.Handled = True
        posn = CType(sender, FrameworkElement).Tag
        ' st(0) is the slot index into mTeamButton and st(1) is the team number.
        Dim st() As String = Split(CType(sender, FrameworkElement).Tag, ":")
        ' The first click highlights the chosen button and remembers its team and slot.
        If mTeamSel = 0 Then
            mTeamSel = Val(st(1))
            mButtonSel = Val(st(0))
            mTeamButton(mButtonSel).BorderBrush = glGlobal.hbrush
            Dim bt As Button = mTeamButton(mButtonSel).Child
            bt.Foreground = glGlobal.hbrush
        Else
            ' A second click on the same team clears the highlight and ends the selection without
            ' a swap.
            If st(1) = mTeamSel Then
                mTeamButton(mButtonSel).BorderBrush = Brushes.Transparent
                CType(mTeamButton(mButtonSel).Child, Button).Foreground = glGlobal.fBrush
                mTeamSel = 0
                mButtonSel = 0
                Return
            End If
            ' Otherwise the two slots trade teams: labels are exchanged, and each tag keeps its
            ' own slot number but takes the other slot's team. For example, selecting slot 3
            ' holding team 12 and then slot 6 holding team 5 leaves tags 3:5 and 6:12. Slots may
            ' belong to different games, which moves teams between games. Both the Border and
            ' inner Button tags are rewritten, and EditPlayoff_Click reads the Border's.
            Dim p, p2 As Integer
            p = Val(st(1))
            p2 = Val(st(0))
            mTeamButton(mButtonSel).BorderBrush = Brushes.Transparent
            Dim sz As String = CType(sender, Button).Content
            Dim bt As Button = mTeamButton(mButtonSel).Child
            bt.Foreground = glGlobal.fBrush
            Dim sz2 As String = bt.Content
            Dim sz3 As String = bt.Tag
            posn = posn
            sender.content = (sz2)
            bt.Content = (sz)
            mTeamButton(CInt(mButtonSel)).Tag = Format((mButtonSel), "") + ":" + Format(p, "")
            bt = mTeamButton(mButtonSel).Child
            bt.Tag = Format((mButtonSel), "") + ":" + Format(p, "")
            mTeamButton(p2).Tag = Format((p2), "") + ":" + Format(mTeamSel, "")
            bt = mTeamButton(p2).Child
            bt.Tag = Format((p2), "") + ":" + Format(mTeamSel, "")
            ' Clearing both fields makes the next click start a new selection.
            mTeamSel = 0
            mButtonSel = 0
        End If
    End Sub
    ''' <summary>
    ''' Closes the dialog and writes the bracket shown in it back to the schedule.
    ''' </summary>
    Public Sub EditPlayoff_Click()
        Msg.Close()
        Dim cnt As Integer = 0
        Dim l, teams As Integer
        Dim round As Integer = 0
        ' The round is looked up exactly as in EditPlayoff, so l and teams pick the same games the
        ' buttons were built for.
        For i As Integer = 1 To glScheduleDB.Count - 1
            With glScheduleDB(i)
                If .t(0) > 0 And .t(1) > 0 Then
                    If Not .Archived Then
                        round = i
                        Exit For
                    End If
                End If
            End With
        Next i
        Select Case glScheduleDB(round).Week
            Case 2
                l = 17
                teams = 7
            Case 3
                l = 25
                teams = 3
            Case 4
                l = 29
                teams = 1
            Case 5
                l = 31
                teams = 0
        End Select
        ' Slots are read in pairs, in the order they were created: slot cnt+1 becomes t(0) and the
        ' next slot becomes t(1). mTeamButton still holds the buttons from the last dialog.
        For r As Integer = l To l + teams
            With glScheduleDB(r)
                Dim tmp() As String = Split(CStr(mTeamButton(cnt + 1).Tag), ":")
                ' bs keeps the old pairing so that a changed game can be detected below.
                Dim bs(1) As Integer

                bs(0) = .t(0)
                bs(1) = .t(1)
                .t(0) = Val(tmp(1))

                cnt = cnt + 1
                tmp = Split(CStr(mTeamButton(cnt + 1).Tag), ":")
                .t(1) = Val(tmp(1))
                cnt = cnt + 1

                ' A negative Playoff_Stadium option sets each game's stadium to the number given
                ' by its absolute value and marks the game neutral. Otherwise the home team t(1)
                ' hosts, and a bye leaves the stadium unchanged.
                If glSeasonOpt.Playoff_Stadium < 0 Then
                    .Stadium = -glSeasonOpt.Playoff_Stadium
                    .Neutral = True
                Else
                    If .t(1) > 0 Then
                        .Stadium = glTeamDB(.t(1)).Stadium
                    End If
                End If
                If glSeasonOpt.Weather Then


                    ' Only games whose teams changed get Cloud set to -99 before
                    ' SetWeatherForecast(0) runs; unchanged games are left alone here.
                    If .t(0) <> bs(0) Or .t(1) <> bs(1) Then
                        .Weather.Cloud = -99

                    End If
                End If
            End With
        Next r
        SetWeatherForecast(0)
        ShowScheduleType(True, False)
    End Sub
End Module
