' Runs the season trading screen, where two sides are picked and players are moved between them
' before any change is committed. DisplayTrades starts the screen: it clears both sides, snapshots
' every player's current team with ResetNos and builds the team pickers in SetTeams. Picking a
' team in TradeTeamChange fills that side's panel through ShowTradeTeam. Clicking a player in
' Trade_Click changes only the pending assignments in mPNos and mDNos, which shows how the trade
' would look. ShowMakeTrade lists the result for confirmation, and ActuallyMakeTrade copies the
' pending assignments into glPlayersDB and glDefDB.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Display_Trades
#Region "Menu"
    ''' <summary>
    ''' The "Make Trades" button, kept so TradeTeamChange can show it once both sides have a team.
    ''' </summary>
    Dim mTradeB As Border
    Dim msg As w_message
    ''' <summary>
    ''' Pending team per offensive player, indexed like glPlayersDB. Entry 0 is a placeholder so
    ''' that index i matches glPlayersDB(i).
    ''' </summary>
    Dim mPNos As New Collection(Of Integer)
    ''' <summary>
    ''' Pending team per defensive player, indexed like glDefDB, with the same placeholder at 0.
    ''' </summary>
    Dim mDNos As New Collection(Of Integer)
    ''' <summary>
    ''' Team chosen for side 0 and side 1. -1 means no team picked yet, and 0 means free agents
    ''' (offered only on side 1).
    ''' </summary>
    Dim mTeams(1) As Integer
    ''' <summary>
    ''' One roster panel per side, rebuilt by ShowTradeTeam.
    ''' </summary>
    Dim gTrade(1) As Grid
    ''' <summary>
    ''' Integer row height, set once from the window height when the module is first used.
    ''' </summary>
    Dim mRowHeight As Integer = Globals.glSeasonW.ActualHeight / 45

    ''' <summary>
    ''' Resets the screen to an empty trade with no sides chosen and both panels hidden.
    ''' </summary>
    Public Sub DisplayTrades()

        Dim iPoint_Top_Left As System.Windows.Point = New System.Windows.Point
        iPoint_Top_Left.X = 0
        iPoint_Top_Left.Y = 0

        Dim iPoint_Top_Right As System.Windows.Point = New System.Windows.Point
        iPoint_Top_Right.X = 1
        iPoint_Top_Right.Y = 0

        Globals.glSeasonW.lblTradesName.Content = Globals.glGlobal.Year & " Trading Screen"
        Display_Schedule.SetHeader(Globals.glSeasonW.bdrTrades, True, Globals.glSeasonW.imgTradesLogo)
        Globals.glSeasonW.imgTradesLogo.Tag = "130402"
        Globals.glSeasonW.imgTradesLogo.Cursor = Cursors.Hand

        ' Both sides start unchosen, so Trade_Click ignores clicks and the Make Trades button
        ' stays hidden.
        mTeams(0) = -1
        mTeams(1) = -1
        ResetNos()
        SetTeams()

        Globals.glSeasonW.dp_trades1.Visibility = Windows.Visibility.Visible
        Globals.glSeasonW.stk_trades.Children.Clear()
        Globals.glSeasonW.stk_trades.VerticalAlignment = Windows.VerticalAlignment.Top
        Globals.glSeasonW.sv_trades.VerticalAlignment = Windows.VerticalAlignment.Top
        ' The panels stay hidden until ShowTradeTeam has filled them. Each takes 48% of the window
        ' width.
        For i As Integer = 0 To 1
            gTrade(i) = New Grid
            gTrade(i).Visibility = Windows.Visibility.Hidden
            SetGrid(gTrade(i), 1, 4, mRowHeight, "1111")
            gTrade(i).Width = Globals.glSeasonW.ActualWidth * 0.48
            gTrade(i).Margin = New Thickness(GetThickness(3))
            gTrade(i).VerticalAlignment = Windows.VerticalAlignment.Top
            Globals.glSeasonW.stk_trades.Children.Add(gTrade(i))
            gTrade(i).Background = New SolidColorBrush(Globals.glSkin.Back_D)
            gTrade(i).Background.Opacity = 0.75
        Next i
    End Sub

    ''' <summary>
    ''' Builds one picker per side, followed by the hidden Make Trades button. Each picker's Tag
    ''' maps list positions to team numbers for TradeTeamChange.
    ''' </summary>
    Public Sub SetTeams()

        Dim cmbTemp As ComboBox = GetNewComboBox()
        Dim cmbItem As New ComboBoxItem
        Globals.glSeasonW.stk_trades_Header.Children.Clear()
        Globals.glSeasonW.stk_trades_Header.Height = Globals.glSeasonW.ActualHeight / 30
        For i As Integer = 0 To 1
            cmbTemp = GetNewComboBox()
            cmbItem = New ComboBoxItem
            Dim Index As Integer = 0
            cmbTemp = GetNewComboBox()
            cmbTemp.Background = New SolidColorBrush(glSkin.Back_L)
            cmbTemp.Margin = New Thickness(GetThickness(5), 0, GetThickness(5), 0)
            cmbTemp.FontSize = GetFontSize(14, False)
            cmbTemp.Foreground = Brushes.Black
            cmbItem = New ComboBoxItem
            cmbItem.FontSize = GetFontSize(14, False)
            cmbItem.Margin = New Thickness(2, 2, 5, 2)
            cmbItem.Foreground = Brushes.Black
            cmbItem.Background = New SolidColorBrush(glSkin.Back_L)
            ' The placeholder prompt is item 0, and its zero height keeps it out of the drop-down
            ' list.
            cmbItem.Content = "Select Team " & Format(i + 1, "")
            cmbTemp.Width = Globals.glSeasonW.ActualWidth / 8
            cmbItem.Visibility = Windows.Visibility.Visible
            cmbItem.Height = 0
            cmbTemp.Items.Add(cmbItem)
            ' The Tag starts with the side number, so after splitting on "#" element 0 is the side
            ' and element k is the team for item k.
            cmbTemp.Tag = Format(i, "") & "#"
            ' Team index 0 is skipped because 0 is used for free agents. Teams are listed in the
            ' TeamSort order.
            For iTeam As Integer = 1 To glTeamDB.Count - 1
                cmbItem = New ComboBoxItem
                cmbItem.FontSize = GetFontSize(14, False)
                cmbItem.Margin = New Thickness(2, 2, 5, 2)
                cmbItem.Foreground = Brushes.Black
                cmbItem.Background = New SolidColorBrush(glSkin.Back_L)
                cmbItem.Content = fGetYearName(Globals.glGlobal.TeamSort(iTeam))
                cmbItem.FontSize = GetFontSize(14, False)
                cmbTemp.Tag &= Format(Globals.glGlobal.TeamSort(iTeam), "") & "#"
                cmbTemp.Items.Add(cmbItem)
            Next iTeam
            ' Only side 1 can be free agency, appended as team 0 after the real teams.
            If i = 1 Then
                cmbItem = New ComboBoxItem
                cmbItem.FontSize = GetFontSize(14, False)
                cmbItem.Margin = New Thickness(2, 2, 5, 2)
                cmbItem.Foreground = Brushes.Black
                cmbItem.Background = New SolidColorBrush(glSkin.Back_L)
                cmbItem.Content = "Free Agency"
                cmbItem.FontSize = GetFontSize(14, False)
                cmbTemp.Tag &= Format(0, "") & "#"
                cmbTemp.Items.Add(cmbItem)
            End If
            cmbTemp.SelectedIndex = 0
            AddHandler cmbTemp.SelectionChanged, AddressOf TradeTeamChange
            Globals.glSeasonW.stk_trades_Header.Children.Add(cmbTemp)
        Next i
        Dim TradeB As Border = AddButton("Make Trades", "2", 123, 0, 0, True, False, False, False, 1, 0, CInt(Globals.glSeasonW.ActualWidth / 10), 1, False, False, False, False, 1, "")
        Globals.glSeasonW.stk_trades_Header.Children.Add(TradeB)
        ' The button just added is the last child of the header panel. It stays hidden until both
        ' sides are chosen.
        mTradeB = Globals.glSeasonW.stk_trades_Header.Children(Globals.glSeasonW.stk_trades_Header.Children.Count - 1)
        mTradeB.Visibility = Windows.Visibility.Hidden

    End Sub

    ''' <summary>
    ''' Example: side 1's Tag "1#5#3#0#" with item 2 selected gives TempS(2) = "3", so mTeams(1) =
    ''' 3.
    ''' </summary>
    Public Sub TradeTeamChange(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)

        Dim TempS() As String
        Dim iT As Integer
        e.Handled = True
        ' Re-selecting the prompt item changes nothing.
        If sender.selectedindex < 1 Then Exit Sub
        TempS = Split(sender.Tag, "#")
        iT = Val(TempS(0))
        mTeams(iT) = Val(TempS(sender.selectedindex))
        ' Switching either team drops all pending moves, so a move can never point at a team that
        ' is no longer on screen.
        ResetNos()

        ShowTradeTeam(iT)
        ' The other side is redrawn so that it, too, shows the reset pending state.
        If mTeams(1 - iT) > -1 Then
            ShowTradeTeam(1 - iT)
            mTradeB.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Handles the confirm dialog from ShowMakeTrade. Tag 1 commits the trade and redraws both
    ''' panels from the new rosters. Tag 2 only closes the dialog and keeps the pending moves.
    ''' </summary>
    Sub ActualTrade_Clicked(sender As Object, e As System.Windows.RoutedEventArgs)

        Dim ind As Integer
        e.Handled = True
        msg.Close()
        ' Undoes the DimScreen done before the dialog opened.
        BrightScreen()
        ind = Val(CStr(sender.Tag))
        Select Case ind
            Case 1
                'Actually make the trade 
                ActuallyMakeTrade()
                ResetNos()
                ShowTradeTeam(0)
                ShowTradeTeam(1)
            Case 2
        End Select
    End Sub


    ''' <summary>
    ''' Commits every pending assignment whose team differs from the stored one and sets GOut to 0
    ''' for each moved player. Free agents (team 0) get no team update or roster check.
    ''' </summary>
    Sub ActuallyMakeTrade()

        Dim RostersChange As Boolean = False
        For i As Integer = 1 To glPlayersDB.Count - 1
            ' A player that was moved and then moved back ends up with his old team and is
            ' skipped.
            If glPlayersDB(i).Team = mPNos(i) Then Continue For
            'It has changed. 
            glPlayersDB(i).Team = mPNos(i)
            glPlayersDB(i).GOut = 0
            RostersChange = True
        Next i
        For i As Integer = 1 To glDefDB.Count - 1
            If (glDefDB(i).Team = mDNos(i)) Then Continue For
            glDefDB(i).Team = mDNos(i)
            glDefDB(i).GOut = 0
            RostersChange = True
        Next
        ' Team stats are recalculated only if at least one player actually moved. UpdateTeams
        ' works on glGlobal.Team, so it is set before each call and is left pointing at side 1's
        ' team afterwards.
        If RostersChange Then
            For t As Integer = 0 To 1
                glGlobal.Team = mTeams(t)
                If mTeams(t) > 0 Then UpdateTeams()
            Next
        End If
        ' The roster check runs even when nothing changed, and only shows a warning. The trade is
        ' not undone.
        For t As Integer = 0 To 1
            'Verify that the team still has enough players. 
            If mTeams(t) > 0 Then
                If fTradeRosterCheck(mTeams(t)) = False Then
                    RooMessage("Roster Issue", fGetYearTeam(mTeams(t), False, False), "Does not have enough players to start the next game.", 2, True)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Tags 0 and 1 open the roster view for that side's team in trading mode. Tag 2 opens the
    ''' confirmation dialog.
    ''' </summary>
    Public Sub TradeButton_Clicked(sender As Object, e As System.Windows.RoutedEventArgs)

        Dim ind As Integer
        ind = Val(CStr(sender.Tag))
        Select Case ind
            Case 0, 1
                glGlobal.Trading = True
                e.Handled = True
                AddTeamCombo(False)
                glGlobal.Team = mTeams(ind)
                DisplayTeam(4)
                HideShow(3)
            Case 2
                ShowMakeTrade()
        End Select
    End Sub

    ''' <summary>
    ''' Clears the current team's stored offense and defense figures before GetKeyTrade runs for
    ''' that team. The caller must set glGlobal.Team first.
    ''' </summary>
    Public Sub UpdateTeams()

        With glTeamDB(glGlobal.Team)
            .OffRun = 0
            .OffPR = 0
            .DefRun = 0
            .DefPC = 0
            .DefLPC = 0
            .DefSack = 0
            .DefInt = 0
        End With
        TF_SaveToSAT.GetKeyTrade()

    End Sub
    ''' <summary>
    ''' Builds a modal dialog that lists, for each side, the players it would receive. These are
    ''' players whose pending team is that side but whose stored team is not.
    ''' </summary>
    Public Sub ShowMakeTrade()


        Dim s(1) As String
        Dim t As Integer = 0
        ' Runs once for t = 0 and once for t = 1, collecting one text block per side.
        Do
            For iP As Integer = 1 To glPlayersDB.Count - 1
                If mPNos(iP) = mTeams(t) And glPlayersDB(iP).Team <> mTeams(t) Then
                    s(t) &= fGetYearPlayer(glPlayersDB(iP).UID, False, False) & " (" & fGetPlayerPos(iP) & ")" & vbCr
                End If
            Next iP
            For iD As Integer = 1 To glDefDB.Count - 1
                ' Defensive entries with a nonzero CrossSkill are left out of the list. The
                ' negative index tells fGetPlayerPos that the entry is defensive.
                If mDNos(iD) = mTeams(t) And glDefDB(iD).Team <> mTeams(t) And glDefDB(iD).CrossSkill = 0 Then
                    s(t) &= fGetYearPlayer(glDefDB(iD).UID, False, False) & " (" & fGetPlayerPos(-iD) & ")" & vbCr
                End If
            Next iD
            t += 1
        Loop Until t > 1
        msg = New w_message

        Dim g As New Grid
        With msg
            .SetMsgFormat()
            .bdr_message.Child = g
            .AllowsTransparency = True
            .Background = New SolidColorBrush(Colors.Transparent)
        End With
        ' Rows 2 and 4 get a fixed height, and the other rows keep the default size.
        For r As Integer = 0 To 4
            Dim rd As New RowDefinition
            Select Case r
                Case 2, 4
                    rd.Height = New GridLength((Globals.glSeasonW.ActualHeight / 30))
            End Select
            g.RowDefinitions.Add(rd)
        Next r

        g.Width = Globals.glSeasonW.ActualWidth / 3
        SetGrid(g, 7, 2, 0, "11")
        g.VerticalAlignment = System.Windows.VerticalAlignment.Top
        g.Margin = New Thickness(GetThickness(10))
        AddGridTB(g, "Trading", New SolidColorBrush(Globals.glSkin.High), 0, 0, "CB", 16, 1, 2, "", "", 0, 0, 0)

        For t = 0 To 1
            Dim sName As String = "Free Agents"
            ' Team 0 is shown as "Free Agents".
            If mTeams(t) > 0 Then sName = fGetYearName(mTeams(t))
            AddGridTB(g, sName, glGlobal.hBrush, 1, t, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(g, "get", glGlobal.fBrush, 2, t, "C", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(g, s(t), glGlobal.fBrush, 3, t, "C^", 16, 1, 1, "", "", 0, 0, 0)
        Next

        ' The two buttons sit side by side in row 5, spanning both columns.
        Dim sp As New StackPanel
        Grid.SetRow(sp, 5)
        Grid.SetColumnSpan(sp, 2)
        sp.Orientation = Orientation.Horizontal
        sp.HorizontalAlignment = Windows.HorizontalAlignment.Center
        g.Children.Add(sp)
        Dim b As Border
        ' Button tags "1" and "2" are the cases handled by ActualTrade_Clicked.
        b = AddButton("Make Trade", "1", 124, 0, 0, True, False, False, False, 1, 0, CInt(Globals.glSeasonW.ActualWidth / 10), 1, False, True, False, False, 1, "")
        sp.Children.Add(b)
        b = AddButton("Not Yet", "2", 124, 0, 0, True, False, False, False, 1, 0, CInt(Globals.glSeasonW.ActualWidth / 10), 1, False, False, False, False, 1, "")
        sp.Children.Add(b)
        msg.SizeToContent = Windows.SizeToContent.WidthAndHeight
        ' The screen is dimmed, and ShowDialog blocks until ActualTrade_Clicked closes msg and
        ' brightens it again.
        DimScreen()
        msg.Owner = Globals.glSeasonW
        msg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Makes the pending assignments equal to the stored teams, which discards every pending move.
    ''' </summary>
    Public Sub ResetNos()

        mPNos.Clear()
        mDNos.Clear()
        ' The leading 0 takes collection index 0, so the loops below line up mPNos(i) with
        ' glPlayersDB(i) and mDNos(i) with glDefDB(i).
        mPNos.Add(0)
        mDNos.Add(0)

        For iP As Integer = 1 To glPlayersDB.Count - 1
            mPNos.Add(glPlayersDB(iP).Team)
        Next iP
        For iD As Integer = 1 To glDefDB.Count - 1
            mDNos.Add(glDefDB(iD).Team)
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds one side's panel from the pending assignments. Every player whose pending team is
    ''' this side is listed under each position he holds, sorted by position and then by name,
    ''' across three columns.
    ''' </summary>
    Public Sub ShowTradeTeam(ByVal iT As Integer)

        gTrade(iT).Children.Clear()
        SetGrid(gTrade(iT), 2, 3, mRowHeight * 1.5, "111")
        Dim sName1 As String = "Free Agents"
        If mTeams(iT) > 0 Then sName1 = fGetYearName(mTeams(iT))
        AddGridTB(gTrade(iT), sName1, glGlobal.hBrush, 0, 0, "CB", 17, 1, 8, "", "", 0, 0, 0)
        ' Only real teams get a Roster button, and its tag is the side number.
        If mTeams(iT) > 0 Then gTrade(iT).Children.Add(AddButton("Roster", Format(iT, ""), 123, 0, 0, True, False, False, False, 1, 0, CInt(Globals.glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))

        ' Entry arrays are used from index 1 up to Ind1. sValue holds a glPlayersDB index when
        ' positive and a negated glDefDB index when negative. sName is a two-digit position code
        ' followed by the names, and Ind is the sort order.
        Dim sValue(100000) As Integer
        Dim sName(100000) As String
        Dim Ind(100000) As Integer
        Dim Ind1 As Integer = 0

        'Determine the list of everyone. 
        For iP As Integer = 1 To glPlayersDB.Count - 1
            With glPlayersDB(iP)
                ' A player with several roles gets one entry per role, so he appears under each
                ' matching heading.
                If mPNos(iP) = mTeams(iT) Then
                    If .QB.IsQB Then
                        Ind1 += 1
                        Ind(Ind1) = Ind1
                        sValue(Ind1) = iP
                        sName(Ind1) = "01" & .sName & .cName
                    End If
                    If .RB.Pos > 0 Then
                        Ind1 += 1
                        Ind(Ind1) = Ind1
                        sValue(Ind1) = iP
                        ' The code is RB.Pos + 1 with a leading zero. For example, RB.Pos = 3
                        ' gives "04", which indexes "Running Backs" in tempP below.
                        sName(Ind1) = "0" & Format(.RB.Pos + 1, "") & .sName & .cName
                    End If
                    If .Rec.Pos > 0 Then
                        Ind1 += 1
                        Ind(Ind1) = Ind1
                        sValue(Ind1) = iP
                        sName(Ind1) = "0" & Format(.Rec.Pos + 1, "") & .sName & .cName
                    End If
                    ' Anyone with any kicking attempts (field goal, kickoff or extra point) is
                    ' listed as a kicker, code 08.
                    If .K.BaseFG_Att + .K.BaseKO_Att + .K.BaseXP_Att > 0 Then
                        Ind1 += 1
                        sValue(Ind1) = iP
                        Ind(Ind1) = Ind1
                        sName(Ind1) = "08" & .sName & .cName
                    End If
                    If .P.BaseP_Att > 0 Then
                        Ind1 += 1
                        Ind(Ind1) = Ind1
                        sValue(Ind1) = iP
                        sName(Ind1) = "09" & .sName & .cName
                    End If
                    If .KR.BaseKR_Att > 0 Then
                        Ind1 += 1
                        Ind(Ind1) = Ind1
                        sValue(Ind1) = iP
                        sName(Ind1) = "10" & .sName & .cName
                    End If
                    If .PR.BasePR_Att > 0 Then
                        Ind1 += 1
                        Ind(Ind1) = Ind1
                        sValue(Ind1) = iP
                        sName(Ind1) = "11" & .sName & .cName
                    End If
                End If
            End With
        Next
        For iD As Integer = 1 To glDefDB.Count - 1
            Dim s As c_PlayersDefDB = glDefDB(iD)
            If mDNos(iD) = mTeams(iT) Then
                If s.Def.OffPos > 0 Then
                    Ind1 += 1
                    Ind(Ind1) = Ind1
                    ' Defensive entries are stored negated so they can share sValue with offensive
                    ' ones.
                    sValue(Ind1) = -iD
                    ' Maps OffPos to a code. For example, OffPos 8 gives "12", the "Centers"
                    ' heading. A position that matches no case leaves the key empty, which reads
                    ' as code 0 and is never shown.
                    Select Case s.Def.OffPos
                        Case 7
                            sName(Ind1) = "15" & s.sName & s.cName
                        Case 8
                            sName(Ind1) = "12" & s.sName & s.cName
                        Case 9 To 11 '.FB
                            sName(Ind1) = "13" & s.sName & s.cName
                        Case 12 To 14 '.TE 
                            sName(Ind1) = "14" & s.sName & s.cName
                    End Select

                End If
                If s.Def.DefPos > 0 Then
                    ' create Order values.
                    Ind1 += 1
                    Ind(Ind1) = Ind1
                    sValue(Ind1) = -iD
                    ' Maps DefPos the same way. For example, DefPos 15 gives "18", the "Defensive
                    ' Linemen" heading.
                    Select Case s.Def.DefPos
                        Case 15 '.DE
                            sName(Ind1) = "18" & s.sName & s.cName
                        Case 16
                            sName(Ind1) = "16" & s.sName & s.cName
                        Case 17
                            sName(Ind1) = "17" & s.sName & s.cName
                        Case 18 To 20  '.ILB
                            sName(Ind1) = "19" & s.sName & s.cName
                        Case 21 '.SS
                            sName(Ind1) = "22" & s.sName & s.cName
                        Case 22 To 24 '.OLB                      
                            sName(Ind1) = "20" & s.sName & s.cName
                        Case 25 To 27 '.CB
                            sName(Ind1) = "21" & s.sName & s.cName
                    End Select

                End If
            End If
        Next iD

        'Sort everyone based upon Pos and then Name.

        Dim Changed As Boolean = False
        ' Bubble sort on Ind. Here Changed means that a full pass made no swap, which ends the
        ' loop. Codes are zero-padded to two digits, so the string comparison orders "02…" before
        ' "10…".
        Do
            Changed = True
            For x As Integer = 1 To Ind1 - 1
                If sName(Ind(x)) > sName(Ind(x + 1)) Then
                    Dim temp As Integer = Ind(x)
                    Ind(x) = Ind(x + 1)
                    Ind(x + 1) = temp
                    Changed = False
                End If
            Next
        Loop Until Changed

        'Smash it onto the screen. 
        For L As Integer = 1 To 3
            ' tX holds the last position code given a heading in this column.
            Dim tX As Integer = 0
            Dim minP As Integer = 1
            Dim maxP As Integer = 7
            ' The leading "*" leaves element 0 empty, so a position code indexes its heading
            ' directly. For example, code 1 gives "Quarterbacks".
            Dim tempP() As String = Split("*Quarterbacks*Blocking Backs*Full Backs*Running Backs*Half Backs*Tight Ends*Wide Receivers*Kickers*Punters*Kick Returners*Punt Returners*Centers*Guards*Tackles*Offensive Linemen*Defensive Ends*Defensive Tackles*Defensive Linemen*Linebackers*Cornerbacks*Safeties*Defensive Backs", "*")
            ' Teams flagged Y50 use "Ends" and "Flankers" in place of "Tight Ends" and "Wide
            ' Receivers". With free agents on this side, team 0's flag is used.
            If glTeamDB(mTeams(iT)).Y50 = True Then tempP = Split("*Quarterbacks*Blocking Backs*Full Backs*Running Backs*Half Backs*Ends*Flankers*Kickers*Punters*Kick Returners*Punt Returners*Centers*Guards*Tackles*Offensive Linemen*Defensive Ends*Defensive Tackles*Defensive Linemen*Linebackers*Cornerbacks*Safeties*Defensive Backs", "*")
            Dim y As Integer = 0
            ' Column 0 shows codes 1–7, column 1 shows codes 8–14 and column 2 shows codes 15–22.
            If L = 2 Then
                minP = 8
                maxP = 14
            End If
            If L = 3 Then
                minP = 15
                maxP = 22
            End If
            Dim FirstTime = True
            For j As Integer = 1 To Ind1
                ' The position code is read back from the first two characters of the sort key.
                Dim pos As Integer = CInt(Val(Left(sName(Ind(j)), 2)))
                If (pos >= minP And pos <= maxP) Then
                    ' A new heading is added each time the code changes, with an empty row before
                    ' it except for the first heading. Row 0 holds the team name, so the first
                    ' heading lands on row 1.
                    If pos <> tX Then
                        ' Rows are added on demand, so the column grows to fit the longest list.
                        If Not FirstTime Then
                            y += 1
                            If y >= gTrade(iT).RowDefinitions.Count Then AddGridRow(gTrade(iT), mRowHeight)
                        End If
                        y += 1
                        If y >= gTrade(iT).RowDefinitions.Count Then AddGridRow(gTrade(iT), mRowHeight)
                        tX = pos
                        AddGridTB(gTrade(iT), "  " & tempP(pos), glGlobal.hBrush, y, L - 1, "L", 16, 1, 1, "", "", 0, 0, 0)
                        FirstTime = False
                    End If
                    y += 1
                    If y >= gTrade(iT).RowDefinitions.Count Then AddGridRow(gTrade(iT), mRowHeight)
                    Dim sD As String = ""
                    ' Each row shows the player and his PV.
                    If sValue(Ind(j)) > 0 Then
                        sD = fGetYearPlayer(glPlayersDB(sValue(Ind(j))).UID, False, False) & " (" & Format(glPlayersDB(sValue(Ind(j))).PV, "") & ")"
                    Else
                        sD = fGetYearPlayer(glDefDB(-sValue(Ind(j))).UID, False, False) & " (" & Format(glDefDB(-sValue(Ind(j))).PV, "") & ")"
                    End If
                    ' Tag format is side:entry:UID, and Trade_Click splits it on ":".
                    Dim sT As String = Format(iT, "") & ":" & Format(sValue(Ind(j)), "")
                    Dim sBrush As Brush = glGlobal.fBrush
                    If sValue(Ind(j)) > 0 Then
                        sT &= ":" & glPlayersDB(sValue(Ind(j))).UID
                        ' Orange marks a player whose pending team differs from his stored team,
                        ' meaning he is part of the trade being built.
                        If glPlayersDB(sValue(Ind(j))).Team <> mPNos(sValue(Ind(j))) Then
                            sBrush = New SolidColorBrush(glSkin.Orange)
                        End If
                    Else
                        sT &= ":" & glDefDB(-sValue(Ind(j))).UID
                        If glDefDB(-sValue(Ind(j))).Team <> mDNos(-sValue(Ind(j))) Then
                            sBrush = New SolidColorBrush(glSkin.Orange)
                        End If
                    End If
                    AddGridTB(gTrade(iT), "  " & sD, sBrush, y, L - 1, "L", 15, 1, 1, sT, "", 30, 0, 0)
                End If
            Next
        Next
        gTrade(iT).Visibility = Windows.Visibility.Visible

    End Sub

    ''' <summary>
    ''' Moving a player always sends him to the opposite side. Clicking him again in the other panel
    ''' sends him back.
    ''' </summary>
    Public Sub Trade_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)

        'This reselects from within the team which trade is selected. 
        'Mouse clicks are linked at this point for both 0 and 1.
        Dim TTemp() As String
        Dim ind As Integer
        Dim [iS] As Integer
        Dim iID As Integer
        e.Handled = True
        ' Moves are allowed only once both sides have a team.
        If mTeams(0) = -1 Or mTeams(1) = -1 Then Exit Sub
        TTemp = Split(sender.Tag, ":")
        ind = Val(TTemp(0))
        [iS] = Val(TTemp(1))
        iID = Val(TTemp(2))
        ' For example, Tag "0:-12:…" sets mDNos(12) to mTeams(1). Every entry for that player
        ' moves together because they share one pending value.
        If [iS] > 0 Then
            mPNos([iS]) = mTeams(1 - ind)
        Else
            mDNos(-[iS]) = mTeams(1 - ind)
        End If
        ShowTradeTeam(0)
        ShowTradeTeam(1)

    End Sub

#End Region

End Module
