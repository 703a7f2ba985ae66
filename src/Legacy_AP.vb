' Builds two parts of the season window: a modal dialog that applies or removes the all-star
' rating adjustment, and the autoplay and schedule-editing button bars, whose buttons appear only
' when the schedule's state allows them. The dialog is kept at module level so its click handler
' can close it, rebuild every team's defensive ratings and flip glSeasonOpt.DraftRP. The schedule
' helpers scan glScheduleDB from index 1, leaving slot 0 unused; they decide whether the season
' has started or ended, whether the current week is empty or finished, and whether a team plays
' this week. Week insertion and deletion shift game dates by seven days, then renumber and redraw
' the schedule.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Display_AllStar
    ''' <summary>
    ''' Module-level so that AllStar_Click can close the same window that DisplayAllStar opened. It
    ''' is replaced with a new instance on each call.
    ''' </summary>
    Dim msg As New w_message
    Public Sub DisplayAllStar()
        msg = New w_message
        With msg
            Dim grd_AS As New Grid
            SetMsgFormat(msg)
            .bdr_message.Child = grd_AS
            .AllowsTransparency = True
            .Background = New SolidColorBrush(Colors.Transparent)

            ' Five rows: title in row 0, explanation in row 1, buttons in row 3. Rows 2 and 4 are
            ' spacers fixed at 1/30 of the season window's height; the others keep the default row
            ' height.
            For ii As Integer = 0 To 4 Step 1
                Dim rd As New RowDefinition
                Select Case ii
                    Case 2, 4
                        rd.Height = New GridLength(glSeasonW.ActualHeight / 30)
                End Select
                grd_AS.RowDefinitions.Add(rd)
            Next

            With grd_AS
                .Margin = New Thickness(GetThickness(10))
                .ColumnDefinitions.Add(New ColumnDefinition)
                .ColumnDefinitions(0).Width = New GridLength(glSeasonW.ActualWidth / 3)
                AddGridTB(grd_AS, "All Star Season", New SolidColorBrush(glSkin.High), 0, 0, "CB", 16)
                AddGridTB(grd_AS, "This option should ONLY be used if your season is a draft season containing a dis-proportionate number of all-star players.  The adjustment will ensure that the offense and defense strengths of the season are balanced, while maintaining the relative strengths and weaknesses of players and teams.", New SolidColorBrush(glSkin.Fore), 1, 0, "LIW", 15)

                Dim stk As New StackPanel
                stk.SetValue(Grid.RowProperty, 3)
                stk.Orientation = Orientation.Horizontal
                stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
                .Children.Add(stk)

                ' The first button's caption follows the current state. It reads "Remove
                ' Adjustments" when DraftRP is already on. In both cases it carries tag "1", which
                ' AllStar_Click treats as the toggle, while Cancel carries "2".
                If glSeasonOpt.DraftRP Then stk.Children.Add(AddButton("Remove Adjustments", "1", 921, 0, 0, True, , , , , , glSeasonW.ActualWidth / 10, , , True)) Else stk.Children.Add(AddButton("Make Adjustments", "1", 921, 0, 0, True, , , , , , glSeasonW.ActualWidth / 10, , , True))
                stk.Children.Add(AddButton("Cancel", "2", 921, 0, 0, True, , , , , , glSeasonW.ActualWidth / 15))
            End With

            .SizeToContent = SizeToContent.WidthAndHeight

        End With

        ' DimScreen is called before the modal ShowDialog. AllStar_Click calls BrightScreen on
        ' both its exits to undo it.
        DimScreen()
        msg.Owner = glSeasonW
        msg.ShowDialog()
    End Sub
    ''' <summary>
    ''' Both the adjust and the Cancel button land here. Cancel only closes the dialog; tag 1 rebuilds
    ''' the team ratings from the Def* values, clears the AllS_ fields and changes the mode.
    ''' </summary>
    Public Sub AllStar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
        msg.Close()
        If Val(CType(sender, FrameworkElement).Tag) <> 1 Then BrightScreen() : Exit Sub
        ' Index 0 is skipped. For every team, the offense-facing ratings are rebuilt from the Def*
        ' base values. For example, DefRun 45 gives (60-45)/5 = 3.0, DefLPC 21 gives (30-21)/3 =
        ' 3.0, DefSack 32 gives 2.0 and DefInt 55 gives 1.5.
        For iT As Integer = 1 To glTeamDB.Count - 1
            glTeamDB(iT).RunDef = CSng(Math.Round((60 - glTeamDB(iT).DefRun) / 5, 1))
            glTeamDB(iT).PC = CSng(Math.Round((60 - glTeamDB(iT).DefPC) / 3, 1))
            glTeamDB(iT).LPD = CSng(Math.Round((30 - glTeamDB(iT).DefLPC) / 3, 1))

            ' MLPD and Yds are derived from LPD, so they must come after LPD is recomputed on the
            ' line above.
            glTeamDB(iT).MLPD = fGetMLPD(glTeamDB(iT).LPD)
            glTeamDB(iT).Yds = fGetYDS(glTeamDB(iT).LPD)

            glTeamDB(iT).Sack = CSng(Math.Round(glTeamDB(iT).DefSack - 30, 1))
            glTeamDB(iT).Intercept = CSng(Math.Round((glTeamDB(iT).DefInt - 40) / 10, 1))

            ' Zeroing the AllS_ fields leaves every team unadjusted. If the toggle then turns
            ' DraftRP on, AllStarLeague applies the adjustment starting from these rebuilt values.
            glTeamDB(iT).AllS_DefInt = 0
            glTeamDB(iT).AllS_DefLPC = 0
            glTeamDB(iT).AllS_DefMPC = 0
            glTeamDB(iT).AllS_DefPC = 0
            glTeamDB(iT).AllS_DefRun = 0
            glTeamDB(iT).AllS_DefSack = 0

            glTeamDB(iT).AllS_OffPR = 0
            glTeamDB(iT).AllS_OffRun = 0
        Next
        Dim ii As Double = Val(CType(sender, FrameworkElement).Tag)
        If ii = 1 Then
            ' The flag is flipped only after the reset. "Remove Adjustments" therefore ends with
            ' base ratings, and "Make Adjustments" ends with base ratings plus a fresh
            ' AllStarLeague pass.
            glSeasonOpt.DraftRP = Not glSeasonOpt.DraftRP
            If glSeasonOpt.DraftRP Then AllStarLeague()
        End If
        BrightScreen()
    End Sub
End Module
Module Display_AP
    Sub AddAPButtons()
        glSeasonW.stk_autoplay.Margin = New Thickness(10, 0, 0, 0)
        With glSeasonW.stk_autoplay.Children
            .Clear()
            ' Exhibition seasons get no Summary/Schedule menu. iSel -1 marks the view that matches
            ' glGlobal.Weekly: Summary when weekly, Schedule otherwise.
            If Not glSeasonOpt.Exhibition Then
                Dim s() As String = Split("Summary:Schedule", ":")
                For ii As Integer = 0 To UBound(s)
                    Dim iSel As Integer = 0
                    If glGlobal.Weekly And ii = 0 Then iSel = -1
                    If Not glGlobal.Weekly And ii = 1 Then iSel = -1

                    .Add(MenuBorder(Format(ii), s(ii), iSel, "SCHEDULE", CInt(glSeasonW.ActualWidth / 15), , False))
                Next
            End If
            If Not fSeasonOver() And Not RegisterRestrict() Then
                ' While a simulcast is running, the only autoplay button is Resume. The AP buttons
                ' need no game in progress and a non-exhibition season.
                If glRTS.InProgress Then
                    .Add(AddButton("Resume Game Simulcast", "RTS_Resume", 500))
                Else
                    If Not fInProgress() And Not glSeasonOpt.Exhibition Then
                        .Add(AddButton("AP Day", "AP_Day", 500))
                        .Add(AddButton("AP Week", "AP_Week", 500))
                        .Add(AddButton("AP Season", "AP_Season", 500))
                        .Add(AddButton("QP Season", "AP_Quick", 500))
                        .Add(AddButton("Game Simulcast", "RTS", 500))
                    End If
                End If
            End If
        End With

        With glSeasonW.stk_nav
            .Children.Clear()
            .HorizontalAlignment = Windows.HorizontalAlignment.Right
            ' Create Playoff needs a finished regular season that is not itself a playoff or
            ' exhibition. College seasons qualify only when Playoff_Stadium is negative.
            If fSeasonOver() And (Not glUserOpt.College Or (glUserOpt.College And glSeasonOpt.Playoff_Stadium < 0)) And Not glSeasonOpt.Playoff And Not glSeasonOpt.Exhibition Then .Children.Add(AddButton(" Create Playoff ", "", 915))
            If (Not fSeasonOver() Or glSeasonOpt.Exhibition) And (glUserOpt.College Or glSeasonOpt.Exhibition) And Not glSeasonOpt.Playoff Then .Children.Add(AddButton(" Add Team ", "AT", 923, , , , , , , , , , , , True))
            If (Not fSeasonOver() Or glSeasonOpt.Exhibition) And Not glSeasonOpt.Playoff And (Not fWeekFinished() Or glSeasonOpt.Exhibition) And Not glRTS.InProgress Then .Children.Add(AddButton(" Add Game ", "1", 916))
            ' Week structure can be edited only before any game has been played or started. Delete
            ' Week is offered only when the current week holds no games, which Delete_Week relies
            ' on, since it shifts later games back.
            If Not fSeasonOver() And Not glSeasonOpt.Playoff And Not fSeasonStarted() Then
                If glScheduleDB.Count > 1 Then
                    If fBlankWeek() Then .Children.Add(AddButton(" Delete Week ", "NW", 925))
                    ' Because index 0 is unused, Count - 1 is the number of weeks, so weeks can be
                    ' added until there are 20.
                    If glWeekDB.Count - 1 < 20 Then
                        .Children.Add(AddButton(" Add Week At End ", "NW", 916))
                        .Children.Add(AddButton(" Add Week Before ", "1", 119))
                    End If
                End If
                If fImportSchedule() Then .Children.Add(AddButton(" Import Schedule ", "IS", 919))
            End If
            If fSeasonOver() And Not glSeasonOpt.Playoff Then If glWeekDB.Count - 1 < 20 Then .Children.Add(AddButton(" Add Week At End ", "NW", 916))

            If glSeasonOpt.Playoff And Not fSeasonOver() And Not glSeasonOpt.Tourney Then
                If fCanEditPO() Then
                    .Children.Add(AddButton(" Edit Bracket ", "", 917, , , , , , , , , , , , True))
                End If
            End If

            ' Reset is added in every state, so the nav bar is never empty.
            .Children.Add(AddButton(" Reset ", "", 911, , , , , , , , , , , , True))
        End With
    End Sub
    ''' <summary>
    ''' Returns True when no scheduled game falls in the current week, including when the schedule
    ''' holds no games at all.
    ''' </summary>
    Function fBlankWeek() As Boolean
        For iG As Integer = 1 To glScheduleDB.Count - 1
            If glScheduleDB(iG).Week = glSeasonOpt.CurrentWeek Then Return False
        Next
        Return True
    End Function
    Public Sub Insert_Week(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim ii As Object = CType(sender, FrameworkElement).Tag

        ' A new week is appended to glWeekDB, but the shift below moves every game at or after the
        ' current week one week later. The current week is left empty, which makes this "Add Week
        ' Before".
        glWeekDB.Add(New c_Week)
        For iC As Integer = 1 To glScheduleDB.Count - 1
            With glScheduleDB(iC)
                If .Week >= glSeasonOpt.CurrentWeek Then
                    .Week += 1
                    ' A month is treated as 30, 28 or 31 days, with February always 28. The check
                    ' only runs past day 28. For example, 27 May becomes 34, minus 31 gives 3
                    ' June, and 29 December becomes 36, which rolls over to 5 January of the next
                    ' year.
                    .Day += 7
                    If .Day > 28 Then
                        Select Case .Month
                            Case 4, 6, 9, 11
                                If .Day > 30 Then
                                    .Day -= 30
                                    .Month += 1
                                    If .Month > 12 Then .Month = 1 : .Year += 1
                                End If
                            Case 2
                                If .Day > 28 Then
                                    .Day -= 28
                                    .Month += 1
                                    If .Month > 12 Then .Month = 1 : .Year += 1
                                End If
                            Case Else
                                If .Day > 31 Then
                                    .Day -= 31
                                    .Month += 1
                                    If .Month > 12 Then .Month = 1 : .Year += 1
                                End If
                        End Select
                    End If
                End If
            End With
        Next
        ' Renumbering comes before the redraw so that ShowSchedule sees games in their new week
        ' order.
        SetScheduleNumbers()
        ShowSchedule(True, False)
    End Sub
    Public Sub Delete_Week(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim ii As Object = CType(sender, FrameworkElement).Tag
        ' The last week entry is removed, and only games after the current week move back one
        ' week. The current week is expected to be empty, as the Delete Week button requires.
        glWeekDB.RemoveAt(glWeekDB.Count - 1)
        For iC As Integer = 1 To glScheduleDB.Count - 1
            With glScheduleDB(iC)
                If .Week > glSeasonOpt.CurrentWeek Then
                    .Week -= 1
                    ' Borrowing from the previous month uses the same 30/28/31 table. For example,
                    ' 3 March minus 7 gives -4; the month becomes 2 and the day 28 + (-4) = 24
                    ' February.
                    .Day -= 7
                    If .Day < 1 Then
                        .Month -= 1
                        If .Month < 1 Then .Month = 12 : .Year -= 1
                        Select Case .Month
                            Case 4, 6, 9, 11
                                .Day = 30 + .Day
                            Case 2
                                .Day = 28 + .Day
                            Case Else
                                .Day = 31 + .Day
                        End Select
                    End If
                End If
            End With
        Next
        ' CurrentWeek is clamped so it cannot point past the last remaining week.
        If glSeasonOpt.CurrentWeek > glWeekDB.Count - 1 Then glSeasonOpt.CurrentWeek = glWeekDB.Count - 1
        SetScheduleNumbers()
        ShowSchedule(True, False)
    End Sub
    Function fTeamInWeek(ByVal iT As Integer) As Boolean
        Dim fYes As Boolean = False
        ' Exhibition seasons exit early, and the function returns False.
        If glSeasonOpt.Exhibition Then Exit Function
        For iC As Integer = 1 To glScheduleDB.Count - 1
            ' Games are visited in glScheduleNos order. The exit once a game's week passes the
            ' current week assumes that order is sorted by week.
            Dim iG As Integer = glScheduleNos(iC)
            If glScheduleDB(iG).Week = glSeasonOpt.CurrentWeek Then
                If glScheduleDB(iG).t(0) = iT Or glScheduleDB(iG).t(1) = iT Then
                    fYes = True
                    Exit For
                End If
            End If
            If glScheduleDB(iG).Week > glSeasonOpt.CurrentWeek Then Exit For
        Next
        Return fYes
    End Function
    ''' <summary>
    ''' A week counts as finished only if it has at least one game and every game in it with a team
    ''' set is archived. A week with no games returns False.
    ''' </summary>
    Function fWeekFinished() As Boolean
        Dim fYes As Boolean = True
        Dim fFound As Boolean = False
        For iC As Integer = 1 To glScheduleDB.Count - 1
            Dim iG As Integer = glScheduleNos(iC)
            If glScheduleDB(iG).Week = glSeasonOpt.CurrentWeek Then
                fFound = True
                ' Slots where both team numbers are 0 are skipped and do not block the week from
                ' finishing.
                If glScheduleDB(iG).t(0) > 0 Or glScheduleDB(iG).t(1) > 0 Then
                    If Not glScheduleDB(iG).Archived Then
                        fYes = False
                        Exit For
                    End If
                End If
            End If
            If glScheduleDB(iG).Week > glSeasonOpt.CurrentWeek Then Exit For
        Next
        If Not fFound Then fYes = False
        Return fYes
    End Function
    Sub ClearAPButtons()
        With glSeasonW.stk_autoplay.Children
            .Clear()
            ' During autoplay, the autoplay bar shows only the stop hint and the nav bar is
            ' emptied. Each panel is refreshed so the change shows.
            AddStkTB(glSeasonW.stk_autoplay, " Press S to stop Autoplay ", 0, "K-", "")
            glSeasonW.stk_autoplay.Refresh()
        End With
        With glSeasonW.stk_nav.Children
            .Clear()
            glSeasonW.stk_nav.Refresh()
        End With
    End Sub
    ''' <summary>
    ''' An import file must begin with the season year, and the next four characters are read as the
    ''' game id. For example, with year 2020, the file 20200042 gives Mid(name, 5, 4) = "0042",
    ''' which is 42. CreateDir runs first, so the folder is in place before it is scanned.
    ''' </summary>
    Function fCanImport(ByVal iG As Integer) As Boolean
        Dim sPath As String = glUserPath & "Seasons\" & glGlobal.Year & "\import"
        If glUserOpt.College Then sPath = glUserPath & "Seasons_C\" & glGlobal.Year & "\import"
        CreateDir(sPath)
        Dim DInfo As New IO.DirectoryInfo(sPath)
        If DInfo.Exists Then
            Dim cFiles As Integer = DInfo.GetFiles("*.*").Length
            If cFiles > 0 Then
                For Each File As IO.FileInfo In DInfo.GetFiles(glGlobal.Year & "*.*")
                    Dim igL As Integer = CInt(Val(Mid(File.Name, 1 + Len(glGlobal.Year), 4)))
                    If igL = iG Then Return True
                Next
            End If
        End If
        Return False
    End Function
    Sub ImportGame(ByVal iG As Integer)
        Dim sPath As String = glUserPath & "Seasons\" & glGlobal.Year & "\import"
        If glUserOpt.College Then sPath = glUserPath & "Seasons_C\" & glGlobal.Year & "\import"
        CreateDir(sPath)
        Dim DInfo As New IO.DirectoryInfo(sPath)
        If DInfo.Exists Then
            Dim cFiles As Integer = DInfo.GetFiles("*.*").Length
            If cFiles > 0 Then
                For Each File As IO.FileInfo In DInfo.GetFiles(glGlobal.Year & "*.*")
                    Dim igL As Integer = CInt(Val(Mid(File.Name, 1 + Len(glGlobal.Year), 4)))
                    If igL = iG Then
                        ' The stored game is loaded into the cleared slot glGA(0) and given the id
                        ' parsed from the name. It is finished through FinishMatch and its file
                        ' deleted. Only the first matching file is processed.
                        glGA.Clear()
                        ClearGA()
                        DeSerializeBinary(glGA(0), File.FullName)
                        glGA(0).id = igL

                        FinishMatch(True)
                        KillFile(File.FullName)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub
    Function RegisterRestrict() As Boolean
        Dim ii As Integer = 0
        RegisterRestrict = False
        For iC As Integer = 1 To glScheduleDB.Count - 1
            If glScheduleDB(iC).Archived Then ii += 1
        Next
    End Function
    Function fInProgress() As Boolean
        Dim fBus As Boolean = False
        For iG As Integer = 1 To glScheduleDB.Count - 1
            If glScheduleDB(iG).InProgress Then
                fBus = True
                Exit For
            End If
        Next
        Return fBus
    End Function
    ''' <summary>
    ''' True once any game with both teams set is archived or in progress. Add Game, week editing
    ''' and import stay available until then.
    ''' </summary>
    Function fSeasonStarted() As Boolean
        Dim fRet As Boolean = False
        For iG As Integer = 1 To glScheduleDB.Count - 1
            With glScheduleDB(iG)
                If .t(0) > 0 And .t(1) > 0 Then
                    If .Archived Or .InProgress Then
                        fRet = True
                        Exit For
                    End If
                End If
            End With
        Next
        Return fRet
    End Function
    Function fSeasonOver() As Boolean
        Dim fOver = True
        ' Count = 1 means only the unused slot 0 exists, so an empty schedule is not over.
        ' Otherwise the season is over when every game with both teams set is archived.
        If glScheduleDB.Count = 1 Then Return False
        For iG As Integer = 1 To glScheduleDB.Count - 1
            With glScheduleDB(iG)
                If .t(0) > 0 And .t(1) > 0 Then
                    If Not .Archived Then
                        fOver = False
                        Exit For
                    End If
                End If
            End With
        Next
        Return fOver
    End Function
End Module
