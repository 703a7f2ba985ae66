' Builds and drives the season window's menu panel, both for the season screens (glGlobal.Menu 1)
' and for the game stadium (Menu 2). ShowMenuNew rebuilds stk_Menu from a fixed list of labels and
' hides entries by their position. In the stadium it can also add a second set of buttons, chosen
' by quarter, clock and yard line. Each entry is tagged with its 1-based position.
' SeasonMenu_Click reads that tag and passes it to SetSeasonMenu or SetStadiumMenu, whose Select
' Case numbers match those positions. Both setters store the choice in glGlobal.SubMenu, redraw
' the menu, then show the matching screen through HideShow.
Imports System.Windows
Imports System.Windows.Controls

Module Display_Menu_New


    ''' <summary>
    ''' Rebuilds stk_Menu from scratch for the current glGlobal.Menu, with entry iSel marked as
    ''' selected. SubMenu is stored first so that fShowAPoptions below sees the new choice.
    ''' APOverRide = True suppresses the extra game buttons.
    ''' </summary>
    Sub ShowMenuNew(ByVal iSel As Integer, Optional ByVal APOverRide As Boolean = False)
        glGlobal.SubMenu = iSel
        glGlobal.RosterMenu = 1
        With glSeasonW.stk_Menu
            .Children.Clear()
            ' The All Pro slot is kept even when hidden: with sAPM = "*" the split yields an empty
            ' label at index 9, so Output stays at index 10 with tag 11, which SetSeasonMenu
            ' expects.
            Dim sAPM As String = "*All Pro"
            If glUserOpt.College Then sAPM = "*All Am"
            If fSeasonOver() = False Then sAPM = "*"
            Dim sText() = Split("Schedule*Standings*Stats*Leaders*Highlights*Teams*Options*Trades*Draft Review" & sAPM & "*Output", "*")
            ' Playoff mode only renames index 1 to Bracket; SetSeasonMenu case 2 makes the same
            ' playoff check to choose DisplayBracket.
            If glSeasonOpt.Playoff Then sText = Split("Schedule*Bracket*Stats*Leaders*Highlights*Teams*Options*Trades*Draft Review" & sAPM & "*Output", "*")
            If glSeasonOpt.Draft Then
            End If

            Select Case glGlobal.Menu
                Case 2
                    ' The stadium labels replace the season list entirely. Simulcast is index 4,
                    ' which SetStadiumMenu handles as case 5.
                    sText = Split("Stadium*Boxscore*Options*Teams", "*")
                    If glRTS.InProgress Then
                        sText = Split("Stadium*Boxscore*Options*Teams*Simulcast", "*")
                    End If
            End Select

            ' Entries are filtered by index, not by label. The index 7 to 9 rules can only affect
            ' the season list, because the stadium list ends at index 4.
            For iRow As Integer = 0 To UBound(sText)
                Dim bAdd As Boolean = True
                If glSeasonOpt.Draft = False Then
                    If iRow = 8 Then bAdd = False
                End If
                If glSeasonOpt.Playoff Then
                    If iRow = 7 Then bAdd = False
                End If
                ' All Pro appears only after the season is over, and never in playoff or
                ' exhibition mode.
                If fSeasonOver() = False Or glSeasonOpt.Playoff Or glSeasonOpt.Exhibition Then
                    If iRow = 9 Then bAdd = False
                End If
                ' Exhibition hides Standings, Stats, Leaders and Highlights; a tourney hides only
                ' the Standings or Bracket entry.
                If glSeasonOpt.Exhibition And glGlobal.Menu = 1 Then
                    Select Case iRow
                        Case 1, 2, 3, 4
                            bAdd = False
                    End Select
                End If
                If glSeasonOpt.Tourney And glGlobal.Menu = 1 Then
                    Select Case iRow
                        Case 1
                            bAdd = False
                    End Select
                End If
                If bAdd Then
                    ' The tag is iRow + 1, so a hidden entry leaves a gap in the numbering instead
                    ' of shifting later entries. The selection flag is True for the row whose tag
                    ' equals iSel.
                    .Children.Add(MenuBorder(Format(iRow + 1), sText(iRow), iRow = iSel - 1, "SEASON", 0, 0, False))
                End If
            Next iRow

            ' The extra buttons are added only when fShowAPoptions allows them, the caller has not
            ' overridden them, the game is not AllOver and no internet connection is active.
            If fShowAPoptions() And Not APOverRide Then
                If glGame(glGlobal.RTSGame).AllOver = False And glInternet.Connected = False Then
                    ' Each button is one fortieth of the window width wide; for example, 1200
                    ' gives 30.
                    Dim iWidth As Integer = glSeasonW.ActualWidth / 40

                    With glGA(glGlobal.RTSGame)
                        ' The second argument of each button is its tag, 1 to 10. Which buttons
                        ' appear depends on quarter and Seconds. For example, in quarter 4 with
                        ' Seconds = 300, 8/4 is skipped (it needs above 480), but 2/4 (above 120),
                        ' E4 and End are added.
                        glSeasonW.stk_Menu.Children.Add(AddButton("POS", "9", 16, 0, 0, True, False, False, False, 1, 0, iWidth, 1, False, True, False, False, 1, ""))
                        ' R/Z is offered only while YardLine is below 80.
                        If glGame(glGlobal.RTSGame).YardLine < 80 Then glSeasonW.stk_Menu.Children.Add(AddButton("R/Z", "10", 16, 0, 0, True, False, False, False, 1, 0, iWidth, 1, False, True, False, False, 1, ""))
                        If .Quarter = 1 Then glSeasonW.stk_Menu.Children.Add(AddButton("E1", "1", 16, 0, 0, True, False, False, False, 1, 0, iWidth, 1, False, True, False, False, 1, ""))
                        If .Quarter = 1 Or (.Quarter = 2 And glGame(glGlobal.RTSGame).Seconds > 120) Then glSeasonW.stk_Menu.Children.Add(AddButton("2/2", "2", 16, 0, 0, True, False, False, False, 1, 0, iWidth, 1, False, True, False, False, 1, ""))
                        If .Quarter < 3 Then glSeasonW.stk_Menu.Children.Add(AddButton("E2", "3", 16, 0, 0, True, False, False, False, 1, 0, iWidth, 1, False, True, False, False, 1, ""))
                        If .Quarter < 4 Then glSeasonW.stk_Menu.Children.Add(AddButton("E3", "4", 16, 0, 0, True, False, False, False, 1, 0, iWidth, 1, False, True, False, False, 1, ""))
                        If .Quarter < 4 Or (.Quarter = 4 And glGame(glGlobal.RTSGame).Seconds > 480) Then glSeasonW.stk_Menu.Children.Add(AddButton("8/4", "5", 16, 0, 0, True, False, False, False, 1, 0, iWidth, 1, False, True, False, False, 1, ""))
                        If .Quarter < 4 Or (.Quarter = 4 And glGame(glGlobal.RTSGame).Seconds > 120) Then glSeasonW.stk_Menu.Children.Add(AddButton("2/4", "6", 16, 0, 0, True, False, False, False, 1, 0, iWidth, 1, False, True, False, False, 1, ""))
                        If .Quarter < 5 Then glSeasonW.stk_Menu.Children.Add(AddButton("E4", "7", 16, 0, 0, True, False, False, False, 1, 0, iWidth, 1, False, True, False, False, 1, ""))
                        glSeasonW.stk_Menu.Children.Add(AddButton("End", "8", 16, 0, 0, True, False, False, False, 1, 0, iWidth, 1, False, True, False, False, 1, ""))
                    End With

                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' True only on the stadium view of the game screen (Menu 2, SubMenu 1), once no toss is
    ''' pending and before the game is finished.
    ''' </summary>
    Function fShowAPoptions() As Boolean
        If glGlobal.Menu <> 2 Then Return False
        If glGlobal.SubMenu <> 1 Then Return False
        If glGame(glGlobal.RTSGame).NeedToss Then Return False
        If glGame(glGlobal.RTSGame).Finished Then Return False
        Return True
    End Function

    Sub SeasonMenu_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Marking the event handled stops the click from bubbling to parent elements. Clicks are
        ' ignored while the window is dimmed, which fBlocked detects as opacity below 1.
        e.Handled = True
        If fBlocked() Then Exit Sub

        ' Val turns the tag string into the menu number. A missing or non-numeric tag gives 0,
        ' which matches no case in either setter.
        Dim iSel As Integer = Val(CType(sender, FrameworkElement).Tag)
        Select Case glGlobal.Menu
            Case 1
                SetSeasonMenu(iSel)
            Case 2
                ' Stadium menu changes are refused while a play is running or being viewed.
                If glGame(glGlobal.RTSGame).Viewing Or glGame(glGlobal.RTSGame).PlayInProgress Then Exit Sub
                SetStadiumMenu(iSel)
        End Select
    End Sub


    Function fBlocked() As Boolean
        Return glSeasonW.Opacity < 1
    End Function

    ''' <summary>
    ''' Switches the season screen to entry isel. Work tied to the screen being left runs before
    ''' SubMenu changes, because those checks read the old SubMenu.
    ''' </summary>
    Sub SetSeasonMenu(ByVal isel As Integer)
        ' When leaving the Teams screen while a year is set, LSBinary and LSxml are run on that
        ' year's options, global and rules files.
        If glGlobal.Menu = 1 And glGlobal.SubMenu = 6 And glGlobal.Year <> "" Then
            LSBinary(glSeasonOpt, glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\options.s10", False)
            LSxml(glGlobalOpt, glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\global.xml", False)
            LSxml(glSeasonRules, glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\rules.xml", False)
        End If

        If glGlobal.SubMenu = 6 And glGlobal.TeamMenu = 4 And glGlobal.RosterMenu = 2 Then       'going from rosters to somewhere else
            ' A True result cancels the switch, so SubMenu and the menu stay as they were.
            If fCheckRosterImbalance() Then Exit Sub
        End If

        If glGlobal.ToOptions Then
            ' FinishOptions runs once per visit; clearing the flag keeps the next switch from
            ' repeating it.
            FinishOptions()
            glGlobal.ToOptions = False
        End If

        glGlobal.SubMenu = isel
        ShowMenuNew(isel, False)

        Select Case glGlobal.SubMenu
            Case 1
                HideShow(1)
                ShowScheduleType(True, False)
            Case 2
                HideShow(2)
                If glSeasonOpt.Playoff Then
                    DisplayBracket()
                Else
                    DisplayStandings(0)
                End If
            Case 3
                HideShow(8)
                DisplayStats()
            Case 4
                HideShow(9)
                DisplayLeaders()
            Case 5
                HideShow(10)
                glGlobal.BoxFrom = 10
                ShowHighlights()
            Case 6
                ' The team screen opens on the first team in the sorted order.
                glGlobal.Team = glGlobal.TeamSort(1)
                AddTeamCombo(False)
                DisplayTeam(1)
                HideShow(3)
            Case 7
                ' Records the current BB as OldBB before the options screen can change it.
                glSeasonOpt.OldBB = glSeasonOpt.BB
                If glGlobal.Menu = 2 Then
                    DisplayOptionsScreen(4)
                Else
                    DisplayOptionsScreen(3)
                End If
                HideShow(4)
            Case 8
                DisplayTrades()
                HideShow(17)
                ' Cases 8 to 11 also make dp_menu visible, unlike the earlier screens.
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 9
                DisplayDraftReview()
                HideShow(16)
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 10
                DisplayAllPro(True)
                HideShow(18)
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 11
                DisplayOutput()
                HideShow(21)
                glSeasonW.dp_menu.Visibility = Visibility.Visible
        End Select
    End Sub

    ''' <summary>
    ''' Switches the stadium screen to isel, the tag of a stadium menu entry.
    ''' </summary>
    Sub SetStadiumMenu(ByVal isel As Integer)
        glGlobal.TeamFromGame = False
        ' When the current screen is Teams (4), the scoreboard, commentary and play-call
        ' backgrounds get the user's stadium opacity back. The game loop is then started or
        ' stopped according to SATGame_Loop.
        If glGlobal.SubMenu = 4 Then
            DirectCast(glSeasonW.g_scoreboard.Children(0), Border).Background.Opacity = glUserOpt.Stadium_Opacity
            glSeasonW.bdr_comm.Background.Opacity = glUserOpt.Stadium_Opacity
            glSeasonW.bdr_playcall.Background.Opacity = glUserOpt.Stadium_Opacity
            If glUserOpt.SATGame_Loop Then
                StartGameLoop()
            Else
                StopGameLoop()
            End If
        End If
        glGlobal.SubMenu = isel
        ShowMenuNew(isel, False)
        Select Case glGlobal.SubMenu
            Case 1
                HideShow(5)
                ' The stadium is redrawn unless the game is still waiting for its toss in quarter
                ' 1.
                If glGame(glGlobal.RTSGame).NeedToss = False Or glGA(glGlobal.RTSGame).Quarter <> 1 Then UpdateStadium()
            Case 2
                DisplayBoxscore(1)
                HideShow(6)
            Case 3
                DisplayOptionsScreen(4)
                HideShow(4)
            Case 4
                ' ForceTID is set only around AddTeamCombo and DisplayTeam, so they open on the
                ' game's first team. It is then reset to 0 so later team screens are unaffected.
                ' TeamFromGame stays True until the next stadium switch clears it.
                glGlobal.ForceTID = glGA(glGlobal.RTSGame).TeamID(0)
                glGlobal.Team = glGlobal.ForceTID
                glGlobal.TeamFromGame = True
                AddTeamCombo(True)
                DisplayTeam(4)
                glGlobal.ForceTID = 0
                HideShow(3)
            Case 5
                DisplayReplayNetwork()
        End Select
    End Sub


End Module
