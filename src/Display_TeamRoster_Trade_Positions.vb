' Trades a drafted player between draft teams and cycles a defensive player's listed positions.
' Draft_Trade_Click stores the clicked player's offensive and linked defensive record IDs in
' mOffID and mDefID, then shows a modal dialog whose team combo box keeps mTeam current through
' TradeTeamChange. DraftTrade_Click treats a Tag of 2 as cancel; otherwise it moves each record's
' per-category tallies in glDraft.Teams from its current team to mTeam, reassigns Team, and
' redraws the active roster view. ChangeDefPos and ChangeOffPos rotate a position code, recompute
' key defenders and redraw the defensive roster.
Imports System.Windows, System.Windows.Controls, System.Windows.Media, System.Windows.Media.Effects

Partial Module Display_TeamRoster

    ''' <summary>
    ''' The clicked element's Tag holds the ID: a positive value indexes glPlayersDB, and zero or a
    ''' negative value indexes glDefDB by its absolute value. Both mOffID and mDefID are set on
    ''' every call, so DraftTrade_Click never works from IDs left over from an earlier dialog.
    ''' </summary>
    Sub Draft_Trade_Click(sender As Object, e As Input.MouseButtonEventArgs)
        e.Handled = True
        Dim id As Integer = Val(CType(sender, FrameworkElement).Tag)
        Dim msgTitle As String = ""
        Dim mTeamFrom As Integer = 0
        If id > 0 Then
            mOffID = id
            msgTitle = glPlayersDB(id).DraftYear & " " & glPlayersDB(id).cName & " " & glPlayersDB(id).sName
            mTeamFrom = glPlayersDB(id).Team
            mDefID = glPlayersDB(id).CrossDef 'needed to trade the system key players
        Else
            ' For example, a Tag of "-42" gives mDefID 42, and mOffID comes from that record's
            ' CrossSkill link. A link of zero leaves that side out of the trade, because
            ' DraftTrade_Click only acts on IDs above zero.
            mDefID = -id
            msgTitle = glDefDB(-id).DraftYear & " " & glDefDB(-id).cName & " " & glDefDB(-id).sName
            mTeamFrom = glDefDB(-id).Team
            mOffID = glDefDB(-id).CrossSkill
        End If
        msg = New w_message : With msg
            .bdr_message.Child = Nothing 'required for some reason
            SetMsgFormat(msg)
            ' The width is a quarter of the season window. The height is eight row units, matching
            ' the eight grid rows built below.
            .Width = glSeasonW.ActualWidth / 4
            .SizeToContent = SizeToContent.Height : .Height = (glSeasonW.ActualHeight / 30 * 8)
            Dim gMsg As New Grid : .bdr_message.Child = gMsg
            Dim row As RowDefinition
            ' Each row is 1/30 of the window height, so a 900-pixel window gives 30-pixel rows and
            ' 240 pixels in all.
            For i As Integer = 1 To 8
                row = New RowDefinition
                row.Height = New GridLength(glSeasonW.ActualHeight / 30)
                gMsg.RowDefinitions.Add(row)
            Next
            Dim stk As New StackPanel : gMsg.Children.Add(stk) : Grid.SetRowSpan(stk, 10)
            With stk : .Children.Clear()
                .Orientation = Orientation.Vertical
                AddStkTB(stk, "Draft Trade", 0, "CY", "")
                Dim FS As Integer = 16
                Dim msg_title As String = "Trading" : AddStkTB(stk, msg_title, 0, "C", "")
                msg_title = msgTitle : AddStkTB(stk, msg_title, 0, "CY", "")
                msg_title = "From" : AddStkTB(stk, msg_title, 0, "C", "")
                msg_title = fGetYearName(mTeamFrom) : AddStkTB(stk, msg_title, 0, "CY", "")
                msg_title = "To" : AddStkTB(stk, msg_title, 0, "C", "")
                Dim cb_Teams As ComboBox = GetNewComboBox() : stk.Children.Add(cb_Teams)
                Dim cbItem As New ComboBoxItem
                With cb_Teams : .Background = New SolidColorBrush(glSkin.Back_L) : .Margin = New Thickness(2) : .FontSize = GetFontSize(14, False) : .Foreground = Brushes.Black
                    ' The handler is attached before SelectedIndex is set at the end. That first
                    ' selection runs TradeTeamChange, so mTeam already holds the first listed team
                    ' if the user never changes the choice.
                    AddHandler cb_Teams.SelectionChanged, AddressOf TradeTeamChange
                    ' Teams are listed in glGlobal.TeamSort order and the source team is skipped.
                    ' Items and the three-character chunks of Tag are appended together, so item i
                    ' always matches chunk i.
                    For t As Integer = 1 To glTeamDB.Count - 1
                        If glGlobal.TeamSort(t) = mTeamFrom Then Continue For
                        cbItem = New ComboBoxItem : cbItem.Content = fGetYearName(glGlobal.TeamSort(t)) : cbItem.FontSize = GetFontSize(14, False)
                        cb_Teams.Items.Add(cbItem)
                        ' Each team number is padded to three digits, so 7 becomes "007" and 12
                        ' becomes "012". Right keeps only the last three characters, so
                        ' TradeTeamChange's slicing relies on team numbers of at most three
                        ' digits.
                        cb_Teams.Tag &= Right("000" & Format(glGlobal.TeamSort(t), ""), 3)
                    Next
                    cb_Teams.SelectedIndex = 0
                End With
            End With
            Dim stkButtons As New StackPanel : stkButtons.Orientation = Orientation.Horizontal
            stkButtons.HorizontalAlignment = HorizontalAlignment.Center
            Dim Tooltip_Msg As String = ""
            stkButtons.Children.Add(AddButton("Trade", "1", 111, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 20, 1, False, False, False, False, 1, ""))
            stkButtons.Children.Add(AddButton("Cancel", "2", 111, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 20, 1, False, False, False, False, 1, ""))
            stk.Children.Add(stkButtons)
        End With : msg.Owner = glSeasonW : msg.ShowDialog()
    End Sub
    ''' <summary>
    ''' Handles the Trade and Cancel choice. For a trade, every tally the player adds to the
    ''' receiving team mTeam is subtracted from the current team, so league totals stay unchanged.
    ''' </summary>
    Sub DraftTrade_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        Dim id As Integer = Val(CType(sender, FrameworkElement).Tag)
        ' The dialog is closed before the Tag is checked, so it closes on cancel as well as on
        ' trade.
        msg.Close()
        If id = 2 Then Exit Sub
        ' Players(category, column) holds the tallies. Categories are 0 QB, 1 RB with Pos above 1,
        ' 2 RB with Pos 1, 3 Rec Pos 6, 4 Rec Pos 5, 5 K, 6 P, 7 KR and 8 PR. Column 1 is a head
        ' count, column 3 a starter count, and columns 2 and 0 hold attempts or games. One player
        ' can fall into several categories; an RB who also returns kicks updates both 1 and 7.
        If mOffID > 0 Then
            With glPlayersDB(mOffID)
                If .QB.IsQB Then
                    glDraft.Teams(mTeam).Players(0, 1) += 1
                    glDraft.Teams(mTeam).Players(0, 2) += .QB.ATTS
                    ' A QB counts as a starter only when his attempts exceed QBMin times
                    ' StarterPct and his ADV beats Starter(1). With QBMin 400 and StarterPct 0.5,
                    ' 201 attempts passes and 200 does not.
                    If .QB.ATTS > glDraftOpt.QBMin * glDraftOpt.StarterPct Then
                        If .QB.DVP.ADV > glDraft.Starter(1) Then glDraft.Teams(mTeam).Players(0, 3) += 1
                    End If
                End If
                If .RB.Pos > 1 Then
                    glDraft.Teams(mTeam).Players(1, 1) += 1
                    ' Games here are fGetPVGames(False) less the player's InjRat, so injury-prone
                    ' players add fewer games.
                    glDraft.Teams(mTeam).Players(1, 2) += fGetPVGames(False) - .InjRat
                    If .RB.RPGS = 0 Then glDraft.Teams(mTeam).Players(1, 0) += .RB.RPG
                    If .RB.DVP.DV > glDraft.Starter(2) Then
                        glDraft.Teams(mTeam).Players(1, 3) += 1
                    End If
                End If
                If .RB.Pos = 1 Then
                    glDraft.Teams(mTeam).Players(2, 1) += 1
                    glDraft.Teams(mTeam).Players(2, 2) += fGetPVGames(False) - .InjRat
                    glDraft.Teams(mTeam).Players(2, 3) += 1
                End If
                If .Rec.Pos = 6 Then
                    glDraft.Teams(mTeam).Players(3, 1) += 1
                    glDraft.Teams(mTeam).Players(3, 2) += fGetPVGames(False) - .InjRat
                    ' Receivers also count as starters when SelectedStarter names their category,
                    ' even if their DV does not beat the threshold.
                    If .Rec.DVP.DV > glDraft.Starter(3) Or glDraft.SelectedStarter = 3 Then
                        glDraft.Teams(mTeam).Players(3, 3) += 1
                    End If
                End If
                If .Rec.Pos = 5 Then
                    glDraft.Teams(mTeam).Players(4, 1) += 1
                    glDraft.Teams(mTeam).Players(4, 2) += fGetPVGames(False) - .InjRat
                    If .Rec.DVP.DV > glDraft.Starter(4) Or glDraft.SelectedStarter = 4 Then
                        glDraft.Teams(mTeam).Players(4, 3) += 1
                    End If
                End If
                ' Any kicking attempts (FG, KO or XP) make the player a kicker, but only FG
                ' attempts go into column 2 and the starter test.
                If .K.BaseFG_Att + .K.BaseKO_Att + .K.BaseXP_Att > 0 Then
                    glDraft.Teams(mTeam).Players(5, 1) += 1
                    glDraft.Teams(mTeam).Players(5, 2) += .K.BaseFG_Att
                    glDraft.Teams(mTeam).Players(5, 0) += fGetPVGames(False) - .InjRat
                    If .K.BaseFG_Att > glDraftOpt.KMin * glDraftOpt.StarterPct Then
                        If .K.DVP.ADV > glDraft.Starter(5) Then glDraft.Teams(mTeam).Players(5, 3) += 1
                    End If
                End If
                If .P.BaseP_Att > 0 Then
                    glDraft.Teams(mTeam).Players(6, 1) += 1
                    glDraft.Teams(mTeam).Players(6, 2) += .P.BaseP_Att
                    glDraft.Teams(mTeam).Players(6, 0) += fGetPVGames(False) - .InjRat
                    If .P.BaseP_Att > glDraftOpt.PMin * glDraftOpt.StarterPct Then
                        If .P.DVP.ADV > glDraft.Starter(6) Then glDraft.Teams(mTeam).Players(6, 3) += 1
                    End If
                End If
                If .KR.BaseKR_Att > 0 Then
                    glDraft.Teams(mTeam).Players(7, 1) += 1
                    glDraft.Teams(mTeam).Players(7, 2) += .KR.BaseKR_Att
                    glDraft.Teams(mTeam).Players(7, 0) += fGetPVGames(False) - .InjRat
                    If .KR.BaseKR_Att > glDraftOpt.KRMin * glDraftOpt.StarterPct Then
                        If .KR.DVP.ADV > glDraft.Starter(7) Then glDraft.Teams(mTeam).Players(7, 3) += 1
                    End If
                End If
                If .PR.BasePR_Att > 0 Then
                    glDraft.Teams(mTeam).Players(8, 1) += 1
                    glDraft.Teams(mTeam).Players(8, 2) += .PR.BasePR_Att
                    glDraft.Teams(mTeam).Players(8, 0) += fGetPVGames(False) - .InjRat
                    If .PR.BasePR_Att > glDraftOpt.PRMin * glDraftOpt.StarterPct Then
                        If .PR.DVP.ADV > glDraft.Starter(8) Then glDraft.Teams(mTeam).Players(8, 3) += 1
                    End If
                End If
                ' These subtractions mirror the additions above with identical conditions. They
                ' use .Team, which still holds the old team because Team is reassigned only
                ' afterwards. Reassigning earlier would subtract from the receiving team and
                ' cancel the trade's effect on the tallies.
                If .QB.IsQB Then
                    glDraft.Teams(.Team).Players(0, 1) -= 1
                    glDraft.Teams(.Team).Players(0, 2) -= .QB.ATTS
                    If .QB.ATTS > glDraftOpt.QBMin * glDraftOpt.StarterPct Then
                        If .QB.DVP.ADV > glDraft.Starter(1) Then glDraft.Teams(.Team).Players(0, 3) -= 1
                    End If
                End If
                If .RB.Pos > 1 Then
                    glDraft.Teams(.Team).Players(1, 1) -= 1
                    glDraft.Teams(.Team).Players(1, 2) -= fGetPVGames(False) - .InjRat
                    If .RB.RPGS = 0 Then glDraft.Teams(.Team).Players(1, 0) -= .RB.RPG
                    If .RB.DVP.DV > glDraft.Starter(2) Then
                        glDraft.Teams(.Team).Players(1, 3) -= 1
                    End If
                End If
                If .RB.Pos = 1 Then
                    glDraft.Teams(.Team).Players(2, 1) -= 1
                    glDraft.Teams(.Team).Players(2, 2) -= fGetPVGames(False) - .InjRat
                    glDraft.Teams(.Team).Players(2, 3) -= 1
                End If
                If .Rec.Pos = 6 Then
                    glDraft.Teams(.Team).Players(3, 1) -= 1
                    glDraft.Teams(.Team).Players(3, 2) -= fGetPVGames(False) - .InjRat
                    If .Rec.DVP.DV > glDraft.Starter(3) Or glDraft.SelectedStarter = 3 Then
                        glDraft.Teams(.Team).Players(3, 3) -= 1
                    End If
                End If
                If .Rec.Pos = 5 Then
                    glDraft.Teams(.Team).Players(4, 1) -= 1
                    glDraft.Teams(.Team).Players(4, 2) -= fGetPVGames(False) - .InjRat
                    If .Rec.DVP.DV > glDraft.Starter(4) Or glDraft.SelectedStarter = 4 Then
                        glDraft.Teams(.Team).Players(4, 3) -= 1
                    End If
                End If
                If .K.BaseFG_Att + .K.BaseKO_Att + .K.BaseXP_Att > 0 Then
                    glDraft.Teams(.Team).Players(5, 1) -= 1
                    glDraft.Teams(.Team).Players(5, 2) -= .K.BaseFG_Att
                    glDraft.Teams(.Team).Players(5, 0) -= fGetPVGames(False) - .InjRat
                    If .K.BaseFG_Att > glDraftOpt.KMin * glDraftOpt.StarterPct Then
                        If .K.DVP.ADV > glDraft.Starter(5) Then glDraft.Teams(.Team).Players(5, 3) -= 1
                    End If
                End If
                If .P.BaseP_Att > 0 Then
                    glDraft.Teams(.Team).Players(6, 1) -= 1
                    glDraft.Teams(.Team).Players(6, 2) -= .P.BaseP_Att
                    glDraft.Teams(.Team).Players(6, 0) -= fGetPVGames(False) - .InjRat
                    If .P.BaseP_Att > glDraftOpt.PMin * glDraftOpt.StarterPct Then
                        If .P.DVP.ADV > glDraft.Starter(6) Then glDraft.Teams(.Team).Players(6, 3) -= 1
                    End If
                End If
                If .KR.BaseKR_Att > 0 Then
                    glDraft.Teams(.Team).Players(7, 1) -= 1
                    glDraft.Teams(.Team).Players(7, 2) -= .KR.BaseKR_Att
                    glDraft.Teams(.Team).Players(7, 0) -= fGetPVGames(False) - .InjRat
                    If .KR.BaseKR_Att > glDraftOpt.KRMin * glDraftOpt.StarterPct Then
                        If .KR.DVP.ADV > glDraft.Starter(7) Then glDraft.Teams(.Team).Players(7, 3) -= 1
                    End If
                End If
                If .PR.BasePR_Att > 0 Then
                    glDraft.Teams(.Team).Players(8, 1) -= 1
                    glDraft.Teams(.Team).Players(8, 2) -= .PR.BasePR_Att
                    glDraft.Teams(.Team).Players(8, 0) -= fGetPVGames(False) - .InjRat
                    If .PR.BasePR_Att > glDraftOpt.PRMin * glDraftOpt.StarterPct Then
                        If .PR.DVP.ADV > glDraft.Starter(8) Then glDraft.Teams(.Team).Players(8, 3) -= 1
                    End If
                End If
            End With
            glPlayersDB(mOffID).Team = mTeam
        End If
        ' The defensive record can add to two categories: one from its offensive position OffPos
        ' and one from its defensive position DefPos.
        If mDefID > 0 Then
            Dim pos As Integer = 0
            With glDefDB(mDefID)
                ' OffPos maps to categories 9 to 12, and any other value leaves pos at 0 so that
                ' no offensive tally changes. For example, OffPos 10 falls in 9 To 11 and updates
                ' category 10.
                Select Case .Def.OffPos
                    Case 7
                        pos = 12
                    Case 8
                        pos = 9
                    Case 9 To 11
                        pos = 10
                    Case 12 To 14
                        pos = 11
                End Select
                If pos > 0 Then
                    glDraft.Teams(mTeam).Players(pos, 1) += 1
                    glDraft.Teams(mTeam).Players(pos, 2) += fGetPVGames(False) - .InjRat
                    ' The offensive-role starter test uses DVPO, while the defensive-role test
                    ' below uses DVPD.
                    If .Def.DVPO.DV > glDraft.Starter(pos) Or glDraft.SelectedStarter = pos Then
                        glDraft.Teams(mTeam).Players(pos, 3) += 1
                    End If
                    glDraft.Teams(.Team).Players(pos, 1) -= 1
                    glDraft.Teams(.Team).Players(pos, 2) -= fGetPVGames(False) - .InjRat
                    If .Def.DVPO.DV > glDraft.Starter(pos) Or glDraft.SelectedStarter = pos Then
                        glDraft.Teams(.Team).Players(pos, 3) -= 1
                    End If
                End If
                ' pos is reset so that an unmatched DefPos does not reuse the offensive category
                ' from above.
                pos = 0
                ' DefPos maps to categories 13 to 19. For example, 23 falls in 22 To 24 and
                ' updates category 17, while 21 alone maps to 19.
                Select Case .Def.DefPos
                    Case 15
                        pos = 15
                    Case 16
                        pos = 13
                    Case 17
                        pos = 14
                    Case 18 To 20
                        pos = 16
                    Case 21
                        pos = 19
                    Case 22 To 24
                        pos = 17
                    Case 25 To 27
                        pos = 18
                End Select
                If pos > 0 Then
                    glDraft.Teams(mTeam).Players(pos, 1) += 1
                    glDraft.Teams(mTeam).Players(pos, 2) += fGetPVGames(False) - .InjRat
                    If .Def.DVPD.DV > glDraft.Starter(pos) Or glDraft.SelectedStarter = pos Then
                        glDraft.Teams(mTeam).Players(pos, 3) += 1
                    End If
                    glDraft.Teams(.Team).Players(pos, 1) -= 1
                    glDraft.Teams(.Team).Players(pos, 2) -= fGetPVGames(False) - .InjRat
                    If .Def.DVPD.DV > glDraft.Starter(pos) Or glDraft.SelectedStarter = pos Then
                        glDraft.Teams(.Team).Players(pos, 3) -= 1
                    End If
                End If
            End With
            ' As with the offensive record, Team changes only after both position blocks have
            ' subtracted from the old team.
            glDefDB(mDefID).Team = mTeam
        End If
        ' Redraws whichever roster view RosterMenu selects. Any value other than 1, 2 or 3 leaves
        ' the display as it was.
        Select Case glGlobal.RosterMenu
            Case 1
                ShowActualRoster()
            Case 2
                ShowDefensiveRoster()
            Case 3
                ShowRealStatsRoster()
        End Select
    End Sub
    ''' <summary>
    ''' Turns the selected combo index into a team number by slicing Tag in three-character chunks.
    ''' With Tag "003007012" and index 1, Mid takes characters 4 to 6, "007", so mTeam becomes 7.
    ''' </summary>
    Sub TradeTeamChange(sender As Object, e As SelectionChangedEventArgs)
        e.Handled = True
        ' An index of -1 means nothing is selected, and there is no chunk to read, so mTeam keeps
        ' its previous value.
        If sender.selectedindex < 0 Then Exit Sub
        Dim tag As String = CType(sender, FrameworkElement).Tag
        mTeam = Val(Mid(tag, 1 + (sender.selectedindex * 3), 3))
    End Sub

    ''' <summary>
    ''' Rotates DefPos within two cycles, 15 to 16 to 17 and back to 15, and 21 to 22 to 25 and back
    ''' to 21. Any other code is left unchanged. Key defenders are then recomputed, because the
    ''' change can alter who fills each slot.
    ''' </summary>
    Sub ChangeDefPos(ID As Integer)
        With glDefDB(ID).Def
            Select Case .DefPos
                Case 16
                    .DefPos = 17
                Case 17
                    .DefPos = 15
                Case 15
                    .DefPos = 16
                Case 22
                    .DefPos = 25
                Case 25
                    .DefPos = 21
                Case 21
                    .DefPos = 22
            End Select
        End With
        ' Draft teams take their key defenders from GetKeyDefDraft for glGlobal.Team, and other
        ' teams go through Database_KeyDef.GetKeyDef. ShowDefensiveRoster runs after either path.
        If glTeamDB(glGlobal.Team).Draft Then
            GetKeyDefDraft(False, False, glGlobal.Team, True)
        Else
            Database_KeyDef.GetKeyDef(False, 0)
        End If : ShowDefensiveRoster()
    End Sub
    ''' <summary>
    ''' Rotates OffPos through the cycle 8 to 9 to 12 to 7 and back to 8. Codes outside that cycle,
    ''' such as 10 or 13, stay as they are. Key defenders are then recomputed and redrawn, as in
    ''' ChangeDefPos.
    ''' </summary>
    Sub ChangeOffPos(ID As Integer)
        With glDefDB(ID).Def
            Select Case .OffPos
                Case 8
                    .OffPos = 9
                Case 9
                    .OffPos = 12
                Case 12
                    .OffPos = 7
                Case 7
                    .OffPos = 8
            End Select
        End With
        If glTeamDB(glGlobal.Team).Draft Then
            GetKeyDefDraft(False, False, glGlobal.Team, True)
        Else
            Database_KeyDef.GetKeyDef(False, 0)
        End If : ShowDefensiveRoster()
    End Sub

End Module
