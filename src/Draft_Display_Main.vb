' Runs the draft screen. ShowMainDraft builds three areas: a top panel of pick controls and
' per-position counts, a left panel listing the pick order, and a data grid of undrafted players.
' It then hands control to whoever owns the current pick. ShowTopPanel creates the module-level
' controls once and every later refresh reuses them, so it must run before ClearDownPick,
' UpdatePick, ClearForAI or ClearForHuman touch them. mFilter, set by the position buttons, drives
' three things: which players GetDraftFilter puts into the sort, which columns ShowDraftPlayers
' shows, and how the rating and position formatters write each cell. Draft_Button_Click dispatches
' the buttons, calling ClearForAI while AI picks run and ClearForHuman when a person must act.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Input
Imports System.Windows.Data
Imports System.Data
Module Draft_Display_Main
    ''' <summary>
    ''' mButtons slots 0 to 13 are filled by ShowTopPanel. The slot number is also the number given
    ''' to AddButton and the Case value Draft_Button_Click acts on: 0 Auto-Round, 1 Auto-Finish, 2
    ''' Re-Order, 3 End Draft, 4 Restart, 5 to 10 the save-side buttons, 11 Make Pick, 12 Pick + AI,
    ''' 13 Skip Pick.
    ''' </summary>
    Dim mLogo As Image, mButtons(15) As Border
    ''' <summary>
    ''' mPosLabel(i, c) holds the position-strip cells for position i, from 0 to 20 in the order of
    ''' the label list in ShowTopPanel. Column 0 is the pool still available, 2 the number already
    ''' taken and 1 the team figure. mPosSel holds the 15 filter buttons, and mFilter is the index
    ''' of the highlighted one, which every listing and formatting routine here reads.
    ''' </summary>
    Dim mPosLabel(20, 2) As TextBlock, mPosSel(14) As Border, mFilter As Integer = 0
    ''' <summary>
    ''' mstkdelay holds the AI delay box and the Backup QB check box; only UpdatePick ever makes
    ''' mBackup visible.
    ''' </summary>
    Dim mstkdelay As StackPanel, mBackup As CheckBox
    ''' <summary>
    ''' mSelTB rows 0 to 3 show the team on the clock, the word Selects, the chosen player and a
    ''' spare line; mPPic shows the chosen player's picture.
    ''' </summary>
    Dim mSelTB(3) As TextBlock, mPPic As Image, mstk As New StackPanel, mlblRound As New TextBlock

    ''' <summary>
    ''' Entry point for the draft screen. ClearForHuman rebuilds the list and left panel again and
    ''' sets button visibility. If the team holding the pick is AI, its choice is computed and shown
    ''' at once, and UpdatePick(False) leaves Make Pick and Pick + AI visible to accept it.
    ''' </summary>
    Public Sub ShowMainDraft()
        Dim pStart As New Point, pEnd As New Point
        pStart.X = 0
        pStart.Y = 0
        pEnd.X = 1
        pEnd.Y = 0

        glSeasonW.lblDraftName.FontSize = GetFontSize(20, False)
        glSeasonW.lblDraftName.Content = glGlobal.Year & " Draft"
        SetHeader(glSeasonW.bdrDraft, True, glSeasonW.imgDraftLogo)
        glSeasonW.imgDraftLogo.Tag = "140401"
        glSeasonW.imgDraftLogo.Cursor = Cursors.Hand

        ' Reset before GetDraftFilter reads it; ShowTopPanel highlights button 0, which matches
        ' this value.
        mFilter = 0

        ShowLeftPanel(True)
        GetDraftFilter()
        ShowDraftPlayers()

        ShowTopPanel()

        HideShow(14)
        ClearForHuman()

        If Not glDraft.Over And glDraft.Teams(glDraft.Order(glDraft.Pick)).AI Then
            AIDraftPick()
            UpdatePick(False)
        End If
    End Sub

    ''' <summary>
    ''' Builds the whole top panel from scratch: draft and save buttons, the four-row position
    ''' strip, the row of filter buttons, and a framed pick area. The pick area holds the logo,
    ''' picture, pick text, pick buttons, auto buttons, AI delay box and Backup QB box. Every
    ''' module-level control is recreated here, replacing earlier references. It ends with
    ''' ClearDownPick(False) to fill the pick area for the team on the clock.
    ''' </summary>
    Public Sub ShowTopPanel()
        ' Shows the buttons at the top

        glDraft.Players(20) = glDraft.PVTgt
        Dim gridTop As Grid = glSeasonW.g_Draft_Top, stk As StackPanel
        ' 11 rows by 3 columns: column 0 takes the draft buttons, column 2 the save buttons, and
        ' column 1 the position strip, filter row and pick area.
        SetGrid(glSeasonW.g_Draft_Top, 11, 3, 0, "191")

        stk = New StackPanel
        Grid.SetRowSpan(stk, 11)
        stk.VerticalAlignment = Windows.VerticalAlignment.Top
        gridTop.Children.Add(stk)

        Dim l() As String
        l = Split("End Draft*Restart", "*")
        For i As Integer = 0 To 1
            ' The number passed (i + 3) equals the mButtons slot and the Case handled in
            ' Draft_Button_Click, so End Draft is 3 and Restart is 4.
            stk.Children.Add(AddButton(l(i), i + 3, 87, 0, 0, True, False, False, False, 1, 0, (glSeasonW.ActualWidth / 18), 1, False, True, False, False, 1, ""))
            mButtons(i + 3) = stk.Children(stk.Children.Count - 1)
        Next

        'Save Stuff
        stk = New StackPanel
        Grid.SetRowSpan(stk, 11)
        Grid.SetColumn(stk, 2)
        stk.VerticalAlignment = Windows.VerticalAlignment.Top
        gridTop.Children.Add(stk)

        l = Split("AI Profile*Review*CSV*Save*Save+Exit*Cancel Draft", "*")
        For i As Integer = 0 To 5
            ' Slots 5 to 10 follow the label order, so Review is 6, Save is 8, Save+Exit 9 and
            ' Cancel Draft 10, matching the Cases in Draft_Button_Click.
            stk.Children.Add(AddButton(l(i), i + 5, 87, 0, 0, True, False, False, False, 1, 0, (glSeasonW.ActualWidth / 18), 1, False, (i = 5), False, False, 1, ""))
            mButtons(i + 5) = stk.Children(stk.Children.Count - 1)
        Next

        ' 4 x 22 grid for positions
        Dim grid2 As New Grid
        gridTop.Children.Add(grid2)
        ' 4 rows by 22 columns: column 0 holds the row titles (Pool, Sel, Team) and columns 1 to
        ' 21 the 21 positions.
        SetGrid(grid2, 4, 22, 0, "1111111111111111111111")
        Grid.SetRowSpan(grid2, 4)
        Grid.SetColumn(grid2, 1)

        l = Split("QB*RB*BB*WR*TE*K*P*KR*PR*C*G*T*OL*DE*DT*DL*LB*CB*S*DB*PV", "*") '21
        AddGridTB(grid2, "Pool:", glGlobal.hbrush, 1, 0, "LB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(grid2, "Sel:", glGlobal.hbrush, 2, 0, "LB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(grid2, "Team:", glGlobal.hbrush, 3, 0, "LB", 16, 1, 1, "", "", 0, 0, 0)
        For i As Integer = 0 To UBound(l)
            ' The PV heading (index 20) appears only when a PV target is set. Its three value
            ' cells are still created below so every mPosLabel slot exists, and they are blanked
            ' instead.
            If Not (i = 20 And glDraft.PVTgt = 0) Then
                AddGridTB(grid2, l(i), glGlobal.hbrush, 0, i + 1, "CB", 16, 1, 1, "", "", 0, 0, 0)
            End If

            ' Pool
            AddGridTB(grid2, Format(glDraft.Players(i), ""), glGlobal.fBrush, 1, i + 1, "C", 16, 1, 1, "", "", 0, 0, 0)
            mPosLabel(i, 0) = grid2.Children(grid2.Children.Count - 1)

            ' Selected
            AddGridTB(grid2, Format(glDraft.PlayersStart(i) - glDraft.Players(i), ""), glGlobal.fBrush, 2, i + 1, "C", 16, 1, 1, "", "", 0, 0, 0)
            mPosLabel(i, 2) = grid2.Children(grid2.Children.Count - 1)

            'team
            AddGridTB(grid2, Format(glDraft.Teams(glDraft.Pick).Players(i, 0), ""), glGlobal.fBrush, 3, i + 1, "C", 16, 1, 1, "", "", 0, 0, 0)
            mPosLabel(i, 1) = grid2.Children(grid2.Children.Count - 1)

            If i = 20 And glDraft.PVTgt = 0 Then
                mPosLabel(i, 0).Text = ""
                mPosLabel(i, 1).Text = ""
                mPosLabel(i, 2).Text = ""
            End If
        Next

        ' Each filter button's index becomes the filter value. 0 to 7 are single positions from
        ' glPlayersDB, 8 to 11 groups drawn from glDefDB, and 12 to 14 the Top lists;
        ' GetDraftFilter, ShowDraftPlayers and both rating functions switch on these numbers.
        l = Split("QB*RB*WR*TE*K*P*KR*PR*OL*DL*LB*DB*Top Off*Top Def*Top All", "*")
        mstk = New StackPanel
        mstk.Orientation = Orientation.Horizontal
        mstk.HorizontalAlignment = Windows.HorizontalAlignment.Left
        gridTop.Children.Add(mstk)
        mstk.VerticalAlignment = VerticalAlignment.Top
        mstk.Margin = New Thickness(GetThickness(10), 0, 0, 0)
        Grid.SetRow(mstk, 10)
        Grid.SetRowSpan(mstk, 2)
        Grid.SetColumnSpan(mstk, 2)
        Dim iDiv As Integer
        For i As Integer = 0 To UBound(l)
            iDiv = 30
            ' The three Top buttons get a smaller divisor and so are wider: at a window 1500 wide
            ' they are 60 instead of 50.
            If i > 11 Then iDiv = 25
            mstk.Children.Add(AddButton(l(i), i, 88, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / iDiv, 1, False, False, False, False, 1, ""))
            mPosSel(i) = mstk.Children(mstk.Children.Count - 1)
            ' Only button 0 starts highlighted; Draft_Pos_Click moves the highlight when another
            ' filter is chosen.
            If i = 0 Then mPosSel(0).BorderBrush = glGlobal.hbrush
        Next

        Dim bord As New Border
        bord.HorizontalAlignment = Windows.HorizontalAlignment.Left
        bord.BorderThickness = New Thickness(GetThickness(2))
        Grid.SetRow(bord, 5)
        Grid.SetColumn(bord, 1)
        Grid.SetRowSpan(bord, 4)
        bord.BorderBrush = glGlobal.fBrush
        bord.Background = New SolidColorBrush(glSkin.Back_D)
        bord.Background.Opacity = 0.75
        gridTop.Children.Add(bord)

        grid2 = New Grid
        ' Six columns: logo, pick text, picture, pick buttons, auto buttons, then the AI delay and
        ' Backup QB stack.
        SetGrid(grid2, 4, 6, 0, "111111")
        grid2.ColumnDefinitions(0).Width = New GridLength(glSeasonW.ActualWidth / 15)
        grid2.ColumnDefinitions(1).Width = New GridLength(glSeasonW.ActualWidth / 8)
        grid2.ColumnDefinitions(2).Width = New GridLength(glSeasonW.ActualWidth / 15)
        grid2.ColumnDefinitions(3).Width = New GridLength(glSeasonW.ActualWidth / 15)
        grid2.ColumnDefinitions(4).Width = New GridLength(glSeasonW.ActualWidth / 15)
        grid2.ColumnDefinitions(5).Width = New GridLength(glSeasonW.ActualWidth / 14)
        bord.Child = grid2

        ' Logo
        mLogo = New Image
        grid2.Children.Add(mLogo)
        Grid.SetRowSpan(mLogo, 4)
        mLogo.Visibility = Windows.Visibility.Hidden

        ' Pic
        mPPic = New Image
        grid2.Children.Add(mPPic)
        Grid.SetRowSpan(mPPic, 4)
        Grid.SetColumn(mPPic, 2)
        mPPic.Visibility = Windows.Visibility.Hidden

        ' Pick
        For i As Integer = 0 To 3
            ' Last Pick
            mSelTB(i) = GetDraftTB()
            Grid.SetRow(mSelTB(i), i)
            ' Rows 0 and 2, the team name and the chosen player, use the highlight brush; rows 1
            ' and 3 keep the normal one.
            If i = 0 Or i = 2 Then mSelTB(i).Foreground = glGlobal.hbrush
            grid2.Children.Add(mSelTB(i))
        Next

        stk = New StackPanel
        stk.VerticalAlignment = Windows.VerticalAlignment.Center
        Grid.SetRowSpan(stk, 4)
        Grid.SetColumn(stk, 3)
        grid2.Children.Add(stk)

        ' Slots 11 to 13 are the pick buttons; they start hidden and UpdatePick or ClearDownPick
        ' decide when they show.
        stk.Children.Add(AddButton("Make Pick", 11, 87, 0, 0, True, False, False, False, 1, 0, (glSeasonW.ActualWidth / 18), 1, False, False, False, False, 1, ""))
        mButtons(11) = stk.Children(stk.Children.Count - 1)
        stk.Children.Add(AddButton("Pick + AI", 12, 87, 0, 0, True, False, False, False, 1, 0, (glSeasonW.ActualWidth / 18), 1, False, False, False, False, 1, ""))
        mButtons(12) = stk.Children(stk.Children.Count - 1)
        stk.Children.Add(AddButton("Skip Pick", 13, 87, 0, 0, True, False, False, False, 1, 0, (glSeasonW.ActualWidth / 18), 1, False, False, False, False, 1, ""))
        mButtons(13) = stk.Children(stk.Children.Count - 1)

        stk = New StackPanel
        stk.VerticalAlignment = Windows.VerticalAlignment.Center
        Grid.SetRowSpan(stk, 4)
        Grid.SetColumn(stk, 4)
        grid2.Children.Add(stk)
        l = Split("Auto-Round*Auto-Finish*Re-Order", "*")
        For i As Integer = 0 To 2
            ' Auto-Round, Auto-Finish and Re-Order take slots 0 to 2, the Case values 0, 1 and 2
            ' in Draft_Button_Click.
            stk.Children.Add(AddButton(l(i), i, 87, 0, 0, True, False, False, False, 1, 0, (glSeasonW.ActualWidth / 18), 1, False, (i > 2), False, False, 1, ""))
            mButtons(i) = stk.Children(stk.Children.Count - 1)
        Next

        mstkdelay = New StackPanel
        mstkdelay.HorizontalAlignment = Windows.HorizontalAlignment.Center
        mstkdelay.Orientation = Orientation.Vertical
        Grid.SetRowSpan(mstkdelay, 4)
        Grid.SetColumn(mstkdelay, 5)
        grid2.Children.Add(mstkdelay)
        AddStkTB(mstkdelay, "AI Delay", 0, "C-", "")
        Dim T2 As TextBox
        T2 = GetTextBox()
        T2.TextAlignment = TextAlignment.Center
        T2.HorizontalAlignment = Windows.HorizontalAlignment.Center
        T2.Width = glSeasonW.ActualWidth / 30
        ' The box starts from the stored delay, and Draft_AIDelay_Change writes each edit back to
        ' glDraft.DelayAI.
        T2.Text = glDraft.DelayAI
        AddHandler T2.TextChanged, AddressOf Draft_AIDelay_Change
        mstkdelay.Children.Add(T2)

        ' Backup QB
        mBackup = New CheckBox
        With mBackup
            .Visibility = Windows.Visibility.Hidden
            .Foreground = glGlobal.fBrush
            .VerticalAlignment = Windows.VerticalAlignment.Bottom
            .HorizontalAlignment = Windows.HorizontalAlignment.Center
            .Margin = New Thickness(fGetMargin(15), 0, 0, 0)
            mstkdelay.Children.Add(mBackup)

            Dim T1 As New TextBlock
            T1.TextWrapping = TextWrapping.Wrap
            T1.FontSize = GetFontSize(16, False)
            T1.TextWrapping = TextWrapping.Wrap
            T1.VerticalAlignment = VerticalAlignment.Center
            T1.TextAlignment = TextAlignment.Left
            T1.Text = "Backup QB"
            ' IsChecked is set before the handlers are attached, so this initial value raises no
            ' toggle of glDraft.BackupQB.
            .IsChecked = False
            .Content = T1
            AddHandler mBackup.Checked, AddressOf Draft_BackupQB_Click
            AddHandler mBackup.Unchecked, AddressOf Draft_BackupQB_Click

        End With

        ' Cancel Draft
        mButtons(10).Visibility = Windows.Visibility.Hidden
        ' Make pick
        mButtons(11).Visibility = Windows.Visibility.Hidden
        ' Make pick + ai
        mButtons(12).Visibility = Windows.Visibility.Hidden
        ' Skip 
        mButtons(13).Visibility = Windows.Visibility.Hidden

        gridTop = Nothing
        ' ClearDownPick uses the labels, buttons, logo and picture created above, so it has to run
        ' last.
        ClearDownPick(False)

    End Sub

    ''' <summary>
    ''' Both Checked and Unchecked call this, so each change of the box flips glDraft.BackupQB. The
    ''' flag stays in step with the box because UpdatePick clears both together.
    ''' </summary>
    Public Sub Draft_BackupQB_Click(sender As Object, e As RoutedEventArgs)
        e.Handled = True
        glDraft.BackupQB = Not glDraft.BackupQB
    End Sub

    ''' <summary>
    ''' Val reads only the leading number of the text, so an empty or non-numeric entry gives 0,
    ''' which the Pick + AI loop treats as no delay; '3s' gives 3.
    ''' </summary>
    Sub Draft_AIDelay_Change(sender As Object, e As TextChangedEventArgs)
        e.Handled = True
        glDraft.DelayAI = Val(sender.text)
    End Sub

    ''' <summary>
    ''' Resets the pick area before a pick is chosen. With bAI True or the draft over, it hides the
    ''' pick buttons, picture, logo and text, and when the draft is over it refreshes the pool and
    ''' taken counts and puts dashes in the team row. Otherwise it shows the team on the clock with
    ''' Selects and no player, and Skip only for a human team. It then fills the team row from that
    ''' team's counts.
    ''' </summary>
    Public Sub ClearDownPick(bAI As Boolean)
        ' update the draft display
        Dim iP As Integer = 20
        Dim sImage As String, biImage As BitmapImage

        mBackup.Visibility = Windows.Visibility.Hidden
        ' iP = 19 no PVTgt
        If glDraft.PVTgt = 0 Then iP = 19

        ' just AI in control
        If bAI Or glDraft.Over Then

            ' Make pick
            mButtons(11).Visibility = Windows.Visibility.Hidden
            ' Make pick + ai
            mButtons(12).Visibility = Windows.Visibility.Hidden
            ' Skip 
            mButtons(13).Visibility = Windows.Visibility.Hidden

            ' AI Pic
            mPPic.Visibility = Windows.Visibility.Hidden
            ' Name
            mSelTB(0).Text = ""
            ' POs
            mSelTB(1).Text = ""
            mSelTB(2).Text = ""

            mSelTB(3).Text = ""

            ' Logo hide
            mLogo.Visibility = Windows.Visibility.Hidden

            ' Counts are refreshed here only once the draft has ended; during an AI run they keep
            ' their last values until ClearForHuman calls back with bAI False.
            If glDraft.Over Then
                ' Names 
                For i As Integer = 0 To iP
                    mPosLabel(i, 0).Text = Format(glDraft.Players(i), "")
                    mPosLabel(i, 2).Text = Format(glDraft.PlayersStart(i) - glDraft.Players(i), "")
                    mPosLabel(i, 1).Text = "-"
                Next
            End If

            Exit Sub
        End If

        ' Make pick
        mButtons(11).Visibility = Windows.Visibility.Hidden
        ' Make pick + ai
        mButtons(12).Visibility = Windows.Visibility.Hidden

        ' AI Pic
        mPPic.Visibility = Windows.Visibility.Hidden

        ' Name
        mSelTB(0).Text = fGetYearTeam(glDraft.Order(glDraft.Pick), False, False)
        ' POs
        mSelTB(1).Text = "Selects"
        mSelTB(2).Text = ""

        mSelTB(3).Text = ""
        ' Skip
        If Not glDraft.Teams(glDraft.Order(glDraft.Pick)).AI Then mButtons(13).Visibility = Windows.Visibility.Visible Else mButtons(13).Visibility = Windows.Visibility.Hidden

        ' Logo
        sImage = fGetTeamLogo(glDraft.Order(glDraft.Pick), False)
        ' An empty logo path hides the image instead of leaving the previous team's logo on
        ' screen.
        If sImage = "" Then
            mLogo.Visibility = Windows.Visibility.Hidden
        Else
            AddLogo(glDraft.Order(glDraft.Pick), mLogo)
            mLogo.Visibility = Windows.Visibility.Visible
        End If

        ' Remaining
        For i As Integer = 0 To iP
            mPosLabel(i, 0).Text = Format(glDraft.Players(i), "")
            mPosLabel(i, 2).Text = Format(glDraft.PlayersStart(i) - glDraft.Players(i), "")
            ' The team row shows column 1 of the per-position counts of the team holding the pick,
            ' looked up through glDraft.Order.
            mPosLabel(i, 1).Text = Format(glDraft.Teams(glDraft.Order(glDraft.Pick)).Players(i, 1), "")
        Next

    End Sub

    ''' <summary>
    ''' Creates a centred, non-wrapping text block already placed in column 1 of the pick area; the
    ''' caller sets only its row and, for rows 0 and 2, the highlight colour.
    ''' </summary>
    Public Function GetDraftTB() As TextBlock
        Dim T As New TextBlock
        With T
            .Foreground = glGlobal.fBrush
            .Background = Brushes.Transparent
            .FontSize = GetFontSize(16, False)
            .TextWrapping = TextWrapping.NoWrap
            .TextTrimming = TextTrimming.None
            .VerticalAlignment = VerticalAlignment.Center

            Grid.SetColumn(T, 1)
            .TextAlignment = TextAlignment.Center
            .VerticalAlignment = VerticalAlignment.Center

        End With
        Return T

    End Function
    ''' <summary>
    ''' Rebuilds the pick-order list from scratch on each call. Row 0 holds the round and row 1 the
    ''' ALL AI and NO AI buttons, which are hidden while AI picks run or once the draft is over.
    ''' Pick slot i occupies row i + 1 for i from 1 to glTeamDB.Count - 1. The Tag on both clickable
    ''' cells is the team number from glDraft.Order, not the slot.
    ''' </summary>
    Public Sub ShowLeftPanel(bAI As Boolean)
        ' Round "Round xxx"
        ' then each row is a team " POS" or "   Name of Team"
        ' flip the order to start with the back to leave room for the top ones
        ' columns are Team Name, human AI, Button
        With glSeasonW
            .g_Draft_Left.Children.Clear()

            ' One row more than the team count: rows 0 and 1 are the title and button rows, and
            ' slots 1 to Count - 1 fill rows 2 to Count.
            SetGrid(.g_Draft_Left, glTeamDB.Count + 1, 3, glSeasonW.ActualHeight / 40, "282")
            .g_Draft_Left.Margin = New Thickness(5, 0, 0, 0)

            ' All AI/None
            Dim st As New StackPanel
            st.Orientation = Orientation.Horizontal
            Grid.SetRow(st, 1)
            Grid.SetColumnSpan(st, 99)
            st.HorizontalAlignment = Windows.HorizontalAlignment.Center
            ' The button tags are text; Draft_ALLAI_Click treats '0' as all AI and anything else,
            ' here '1', as all human.
            st.Children.Add(AddButton("ALL AI", "0", 86, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 30, 1, False, False, False, False, 1, ""))
            st.Children.Add(AddButton("NO AI", "1", 86, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 30, 1, False, False, False, False, 1, ""))

            If glDraft.Over Or bAI Then st.Visibility = Visibility.Hidden
            .g_Draft_Left.Children.Add(st)

            ' Round
            AddGridTB(.g_Draft_Left, "Round " & Format(glDraft.Round, ""), glGlobal.hbrush, 0, 1, "LB", 16, 1, 2, 14, "", 0, 0, 0)

            ' Rows
            For i As Integer = 1 To glTeamDB.Count - 1

                Dim sPick As String = ""
                ' Only the team on the clock gets the '>>' marker and the B suffix on its name
                ' style; with pick 3 its row shows '3 >>'.
                If glDraft.Pick = i Then
                    sPick = "B"
                    AddGridTB(.g_Draft_Left, Format(i, "") + " >>", glGlobal.hbrush, i + 1, 0, "R", 14, 1, 1, "", "", 0, 0, 0)
                End If

                AddGridTB(.g_Draft_Left, fGetYearTeam(glDraft.Order(i), False, False), glGlobal.fBrush, i + 1, 1, "L" & sPick, 14, 1, 1, "", "", 0, 0, 0)
                Dim tb As TextBlock = .g_Draft_Left.Children(.g_Draft_Left.Children.Count - 1)
                AddHandler tb.MouseDown, AddressOf DraftRosterView_Click
                tb.Tag = glDraft.Order(i)

                ' Human AI
                Dim thing As String = " H "
                ' The H/AI cell carries the B suffix for human teams and none for AI teams.
                sPick = "B"
                If glDraft.Teams(glDraft.Order(i)).AI Then
                    thing = "AI"
                    sPick = ""
                End If
                AddGridTB(.g_Draft_Left, thing, glGlobal.fBrush, i + 1, 2, "C" & sPick, 14, 1, 1, "", "", 0, 0, 0)
                tb = .g_Draft_Left.Children(.g_Draft_Left.Children.Count - 1)
                AddHandler tb.MouseDown, AddressOf DraftAI_Click
                tb.Tag = glDraft.Order(i)
            Next

            Refresh(.g_Draft_Left)

        End With

    End Sub

    ''' <summary>
    ''' Opens the roster of the team stored in the clicked cell's Tag, makes it the current team and
    ''' switches view; the draft state itself is not changed.
    ''' </summary>
    Public Sub DraftRosterView_Click(ByVal sender As Object, e As RoutedEventArgs)

        Dim iT As Integer = Val(DirectCast(sender, FrameworkElement).Tag)
        e.Handled = True
        AddTeamCombo(False)
        glGlobal.Team = iT
        DisplayTeam(4)

        HideShow(3)

    End Sub

    ''' <summary>
    ''' The Tag holds a team number, so the toggle applies to that team wherever it sits in the
    ''' order. Only when that team holds the current pick does the pick area change. Becoming human
    ''' clears any AI proposal by zeroing LastPicked, and becoming AI computes and shows one. The
    ''' left panel is rebuilt last so its H/AI label reflects the change.
    ''' </summary>
    Public Sub DraftAI_Click(ByVal sender As Object, e As RoutedEventArgs)
        ' Changes the AI/Human then refreshes the grid - and passes the AIDraftPick, UpdatePick
        Dim iTeam As Integer = Val(DirectCast(sender, FrameworkElement).Tag)
        glDraft.Teams(iTeam).AI = Not (glDraft.Teams(iTeam).AI)
        ' just changed from AI to human on the pick
        If glDraft.Order(glDraft.Pick) = iTeam Then
            If Not glDraft.Teams(iTeam).AI Then
                glDraft.LastPicked = 0
                ClearDownPick(False)
            Else
                AIDraftPick()
                UpdatePick(False)
            End If
        End If
        e.Handled = True
        ShowLeftPanel(False)

    End Sub

    ''' <summary>
    ''' Dispatches on the numeric Tag given when the button was created. Each branch that advances
    ''' the draft ends with the same hand-off as ShowMainDraft: ClearForHuman, then, if the team now
    ''' on the clock is AI, an AI proposal shown through UpdatePick(False).
    ''' </summary>
    Public Sub Draft_Button_Click(ByVal sender As Object, e As RoutedEventArgs)
        ' The 4 options - Make Pick, Make Pick and AI, Skip Pick
        ' The Top ones - Auto Draft, Auto Finish, Draft Options, Review Draft, AI Profile, Cancel and start over, Save, Save
        Dim sCase As String = DirectCast(sender, FrameworkElement).Tag
        Select Case Val(sCase)
            Case 0
                'auto round
                AIDraftPick()
                MakePick(True)
                ' Do Until is tested before the body, so no further pick is made once the pick
                ' above ended the round or the draft.
                Do Until glDraft.Pick = 1 Or glDraft.Over
                    ' ClearForAI hides the controls and the player grid for each pick of the run.
                    ClearForAI()
                    AIDraftPick()
                    MakePick(True)
                Loop

                ClearForHuman()
                If Not glDraft.Over And glDraft.Teams(glDraft.Order(glDraft.Pick)).AI Then
                    AIDraftPick()
                    UpdatePick(False)
                End If

            Case 1
                'auto finish
                RooMessage("Auto Finish Draft", "This will complete the draft with AI picks.", "Please confirm this is what you intend.", 1, True)
                ' A MessageReturn of 2 leaves without changing the draft.
                If glGlobal.MessageReturn = 2 Then Exit Sub

                ' Auto-Finish repeats the same pick cycle until glDraft.Over is set, with no stop
                ' at round boundaries and no test of whether a team is human.
                AIDraftPick()
                MakePick(True)
                Do Until glDraft.Over
                    ClearForAI()
                    AIDraftPick()
                    MakePick(True)
                Loop
                ClearForHuman()
            Case 2
                ShowDraftOptions()
            Case 3
                Dim i As Integer
                ' End Draft hides buttons 0 to 11 before EndDraft runs, so none of them can be
                ' pressed again on this screen.
                For i = 0 To 11
                    mButtons(i).Visibility = Visibility.Hidden
                Next
                EndDraft()

            Case 4

                RooMessage("Auto Finish Draft", "This will restart the draft.", "Please confirm this is what you intend.", 1, True)
                If glGlobal.MessageReturn = 2 Then Exit Sub

                ' Restart rebuilds the draft with its current supplemental and FYPV settings.
                ClearDraftForStart(glDraft.Supplemental, glDraft.FYPV)

            Case 6
                'Review
                DisplayDraftReview()
            Case 8
                ' Save the draft file

                Mouse.OverrideCursor = Cursors.Wait
                LoadSaveSeason(False, False)
                Dim bNo As Boolean = Not IO.File.Exists(glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\draft.s10")
                LSBinary(glDraft, glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\draft.s10", False)
                If bNo Then GetSeasons()
                If glUserOpt.College Then
                    If glUserOpt.DefaultSeasonC = glGlobal.Year Then glUserOpt.DefaultSeasonC = ""
                Else
                    If glUserOpt.DefaultSeasonP = glGlobal.Year Then glUserOpt.DefaultSeasonP = ""
                End If
                Mouse.OverrideCursor = Nothing

            Case 9
                ' Save the draft and exit
                Mouse.OverrideCursor = Cursors.Wait
                LoadSaveSeason(False, False)
                Dim bNo As Boolean = Not IO.File.Exists(glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\draft.s10")
                LSBinary(glDraft, glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\draft.s10", False)
                If bNo Then GetSeasons()
                If glUserOpt.College Then
                    If glUserOpt.DefaultSeasonC = glGlobal.Year Then glUserOpt.DefaultSeasonC = ""
                Else
                    If glUserOpt.DefaultSeasonP = glGlobal.Year Then glUserOpt.DefaultSeasonP = ""
                End If
                Mouse.OverrideCursor = Nothing
                ' After the same save as Case 8, clearing Year and Drafting leaves draft mode
                ' before the main screen is rebuilt.
                glGlobal.Year = ""
                glGlobal.Drafting = False
                SetUpMainScreen()
            Case 10
                ' Cancel draft
                RooMessage("Cancel Draft", "This will CANCEL the draft.", "Please confirm this is what you intend.", 1, True)
                ' Declining the prompt leaves the draft running; otherwise the season and draft
                ' file are written as in Case 8 and the draft flags are cleared before view 0 is
                ' shown.
                If glGlobal.MessageReturn = 2 Then Exit Sub
                LoadSaveSeason(False, False)
                Dim bNo As Boolean = Not IO.File.Exists(glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\draft.s10")
                LSBinary(glDraft, glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\draft.s10", False)
                If bNo Then GetSeasons()
                If glUserOpt.College Then
                    If glUserOpt.DefaultSeasonC = glGlobal.Year Then glUserOpt.DefaultSeasonC = ""
                Else
                    If glUserOpt.DefaultSeasonP = glGlobal.Year Then glUserOpt.DefaultSeasonP = ""
                End If
                glGlobal.Year = ""
                glGlobal.Drafting = False
                HideShow(0)

            Case 11
                '  MakePick
                MakePick(False)
                ClearForHuman()
                If Not glDraft.Over And glDraft.Teams(glDraft.Order(glDraft.Pick)).AI Then
                    AIDraftPick()
                    UpdatePick(False)
                End If
            Case 12
                'MakePick + AI
                MakePick(False)
                If glDraft.Teams(glDraft.Order(glDraft.Pick)).AI Then
                    ' Runs AI picks until a human team, the start of the next round, or the end of
                    ' the draft. The test comes first, so no AI pick follows a human pick that
                    ' ended the round or the draft.
                    Do Until glDraft.Pick = 1 Or Not glDraft.Teams(glDraft.Order(glDraft.Pick)).AI Or glDraft.Over
                        ClearForAI()

                        AIDraftPick()
                        ' UpdatePick(True) shows each AI choice with the pick buttons hidden, and
                        ' a positive DelayAI from the text box keeps it on screen before
                        ' MakePick(True) commits it.
                        UpdatePick(True)
                        If glDraft.DelayAI > 0 Then DelayNoGame(glDraft.DelayAI)
                        MakePick(True)
                    Loop

                    ClearForHuman()
                    ' The loop can stop at pick 1 with an AI team on the clock; that team's choice
                    ' is then proposed and shown rather than made.
                    If Not glDraft.Over And glDraft.Teams(glDraft.Order(glDraft.Pick)).AI Then
                        AIDraftPick()
                        UpdatePick(False)
                    End If
                Else
                    ' When the next team is human, only the screen is refreshed for that team.
                    ClearForHuman()
                End If

            Case 13
                '   Update Screen
                UpdatePick(False)
            Case Else
        End Select


    End Sub

    ''' <summary>
    ''' Puts the screen into the AI-run state. It hides the ALL/NO AI buttons in the left panel,
    ''' empties the pick area, and hides option buttons 0 to 11, the backup box, the filter buttons,
    ''' the delay box and the player grid. ClearForHuman shows them again.
    ''' </summary>
    Public Sub ClearForAI()
        ShowLeftPanel(True)
        ClearDownPick(True)

        ' Options and filter
        Dim i As Integer
        For i = 0 To 11
            mButtons(i).Visibility = Visibility.Hidden
        Next

        mBackup.Visibility = Visibility.Hidden

        mstkdelay.Visibility = Visibility.Hidden
        mstk.Visibility = Visibility.Hidden

        ' dg views
        glSeasonW.dg_Draft.Visibility = Visibility.Hidden
    End Sub


    ''' <summary>
    ''' Restores the screen for a person to act. While the draft runs it rebuilds the filtered list
    ''' first, so the grid drops players taken during any AI run. Buttons 0, 1, 8 and 9 show while
    ''' the draft runs, and Re-Order only at pick 1. End Draft shows once the draft is over or in a
    ''' supplemental draft, Restart and Review always show, and 5, 7 and 10 stay hidden.
    ''' ClearDownPick(False) then resets the pick area.
    ''' </summary>
    Public Sub ClearForHuman()
        If Not glDraft.Over Then
            GetDraftFilter()
            ShowDraftPlayers()
        End If

        ShowLeftPanel(False)
        If Not glDraft.Over Then
            mstkdelay.Visibility = Visibility.Visible
            mstk.Visibility = Visibility.Visible
            ' dg views
            glSeasonW.dg_Draft.Visibility = Visibility.Visible
        Else
            mstkdelay.Visibility = Visibility.Hidden
            mstk.Visibility = Visibility.Hidden
            ' dg views
            glSeasonW.dg_Draft.Visibility = Visibility.Hidden

        End If

        ' Options and filter
        Dim i As Integer
        For i = 0 To 11
            Select Case i
                Case 0, 1, 8, 9
                    If Not glDraft.Over Then mButtons(i).Visibility = Visibility.Visible Else mButtons(i).Visibility = Visibility.Hidden
                Case 2
                    If Not glDraft.Over And glDraft.Pick = 1 Then mButtons(i).Visibility = Visibility.Visible Else mButtons(i).Visibility = Visibility.Hidden
                Case 3
                    If Not glDraft.Over And Not glDraft.Supplemental Then mButtons(i).Visibility = Visibility.Hidden Else mButtons(i).Visibility = Visibility.Visible
                Case 4, 6
                    mButtons(i).Visibility = Visibility.Visible
                Case 5, 7, 10
                    mButtons(i).Visibility = Visibility.Hidden

            End Select
        Next
        ClearDownPick(False)
    End Sub

    ''' <summary>
    ''' The old filter index is needed to find the button to unhighlight, so the highlight moves
    ''' before mFilter changes; the list is then rebuilt and redrawn for the new filter.
    ''' </summary>
    Public Sub Draft_Pos_Click(ByVal sender As Object, e As RoutedEventArgs)
        ' Changes which positions/people to view
        Dim iP As Integer = Val(DirectCast(sender, FrameworkElement).Tag)

        mPosSel(mFilter).BorderBrush = glGlobal.fBrush
        mPosSel(iP).BorderBrush = glGlobal.hbrush
        mFilter = iP

        GetDraftFilter()
        ShowDraftPlayers()
    End Sub

    ''' <summary>
    ''' bCheck records whether the team on the clock was AI before every team is set, so the pick
    ''' area is redrawn only when that team's owner actually changed. Teams 1 to glTeamDB.Count - 1
    ''' are set, the same range the left panel lists.
    ''' </summary>
    Public Sub Draft_ALLAI_Click(ByVal sender As Object, e As RoutedEventArgs)

        Dim sCase As String = DirectCast(sender, FrameworkElement).Tag, bCheck As Boolean = glDraft.Teams(glDraft.Order(glDraft.Pick)).AI
        Dim i As Integer
        For i = 1 To glTeamDB.Count - 1
            glDraft.Teams(i).AI = (sCase = "0")
        Next
        ' just changed from AI to human on the pick
        If bCheck <> glDraft.Teams(glDraft.Order(glDraft.Pick)).AI Then
            If Not glDraft.Teams(glDraft.Order(glDraft.Pick)).AI Then
                glDraft.LastPicked = 0
                ClearDownPick(False)
            Else
                AIDraftPick()
                UpdatePick(False)
            End If
        End If

        ShowLeftPanel(False)
    End Sub

    ''' <summary>
    ''' Fills the shared sort list with every undrafted entry (Team = 0) that suits mFilter, then
    ''' sorts it, and ShowDraftPlayers reads the result from glSortNo. glPlayersDB entries go in
    ''' with their positive index and glDefDB entries with the index negated, each keyed by PV. One
    ''' sorted list can therefore mix both tables, and the sign later says which table to read.
    ''' </summary>
    Public Sub GetDraftFilter()

        Dim [iF] As Integer = mFilter
        ClearSort()
        Dim i As Integer, j As Integer = 0
        ' Off - players
        Select Case mFilter
            ' Filters 0 to 7 take single positions from glPlayersDB. Top Off (12) and Top All (14)
            ' take every undrafted player from it, and their glDefDB part is added in the second
            ' Select.
            Case 0 To 7, 12, 14
                For i = 1 To glPlayersDB.Count - 1
                    With glPlayersDB(i)
                        If .Team = 0 Then

                            Dim bPut As Boolean = False
                            Select Case mFilter
                                Case 0
                                    bPut = .QB.IsQB
                                Case 1
                                    bPut = (.RB.Pos > 0)
                                Case 2
                                    bPut = (.Rec.Pos = 6)
                                Case 3
                                    bPut = (.Rec.Pos = 5)
                                Case 4
                                    ' A kicker is anyone with a base field goal, kickoff or extra
                                    ' point attempt; fGetDraftPosO uses the same test for its K
                                    ' tag.
                                    bPut = (.K.BaseFG_Att + .K.BaseKO_Att + .K.BaseXP_Att > 0)
                                Case 5
                                    bPut = (.P.BaseP_Att > 0)
                                Case 6
                                    bPut = (.KR.BaseKR_Att > 0)
                                Case 7
                                    bPut = (.PR.BasePR_Att > 0)
                                Case 12, 14
                                    bPut = True
                            End Select
                            If bPut Then AddSort(i, .PV, False)
                        End If
                    End With
                Next
        End Select

        ' Def - players
        Select Case mFilter
            ' Filters 8 to 11 take glDefDB entries with an offensive position or with DefPos in
            ' one of three ranges: 15 to 17, 18 to 20, and above 20.
            Case 8 To 11
                For i = 1 To glDefDB.Count - 1
                    With glDefDB(i)
                        If .Team = 0 Then
                            Dim bPut As Boolean = False
                            Select Case mFilter
                                Case 8
                                    bPut = (.Def.OffPos > 0)
                                Case 9
                                    bPut = (.Def.DefPos > 14 And .Def.DefPos < 18)
                                Case 10
                                    bPut = (.Def.DefPos > 17 And .Def.DefPos < 21)
                                Case 11
                                    bPut = (.Def.DefPos > 20)
                                Case 13
                                    bPut = True

                            End Select
                            If bPut Then AddSort(-i, .PV, False)
                        End If
                    End With
                Next
            ' Top Off adds the glDefDB entries that have an offensive position to the players
            ' added above.
            Case 12
                For i = 1 To glDefDB.Count - 1
                    With glDefDB(i)
                        If .Team = 0 And .Def.OffPos > 0 Then AddSort(-i, .PV, False)
                    End With
                Next

            ' Top Def draws only from glDefDB, taking any undrafted entry with a defensive
            ' position.
            Case 13
                For i = 1 To glDefDB.Count - 1
                    With glDefDB(i)
                        If .Team = 0 And .Def.DefPos > 0 Then AddSort(-i, .PV, False)
                    End With
                Next

            ' Top All adds glDefDB entries whose CrossSkill is 0, so an entry with a cross skill
            ' is not added from this table.
            Case 14
                For i = 1 To glDefDB.Count - 1
                    With glDefDB(i)
                        If .Team = 0 And .CrossSkill = 0 Then AddSort(-i, .PV, False)
                    End With
                Next

        End Select
        ' Sorting runs once, after both tables are added, so a mixed Top list is ordered as a
        ' single list.
        Call SortIt()

    End Sub

    ''' <summary>
    ''' Builds a DataTable of undrafted entries in glSortNo order and binds it to dg_Draft. mFilter
    ''' picks the header list, and glDraft.FYPV adds five columns, +1 to +5. The header count fixes
    ''' the table's column count, the number of rating calls per row and which column is bold.
    ''' </summary>
    Public Sub ShowDraftPlayers()
        ' Split the stats
        ' QB "YEAR:PLAYER:ATTS:L:ML:M:MS:S:INT:HUR:SCR:SACK:RUNS:LG:RPG:RZP:INJ:PV:   Alt POS""

        Dim iL As Integer = 0
        Dim D As DataTable = New DataTable("Stats")

        Dim colWeight As DataColumn = New DataColumn

        Dim sHead() As String = Split("YEAR:PLAYER:ATTS:L:ML:M:MS:S:INT:HUR:SCR:SACK:RUNS:LG:RPG:RZP:INJ:PV:   Alt POS", ":")
        ' With FYPV the five extra headers sit just before Alt POS, and GetPlayerRating and
        ' GetDefRating fill them from the FYPV text.
        If glDraft.FYPV Then sHead = Split("YEAR:PLAYER:ATTS:L:ML:M:MS:S:INT:HUR:SCR:SACK:RUNS:LG:RPG:RZP:INJ:PV:+1:+2:+3:+4:+5:   Alt POS", ":")

        Select Case mFilter
            Case 1
                ' RB "YEAR:PLAYER:POS:RPG:RAT:TD:LGR:WH:FUM:0:CPG:PRR:PCR:PCR:YDS:LG:INJ:PV:   Alt POS""
                sHead = Split("YEAR:PLAYER:POS:RPG:RAT:TD:LGR:WH:FUM::CPG:PRR:PCR:PCR:YDS:LG:INJ:PV:   Alt POS", ":")
                If glDraft.FYPV Then sHead = Split("YEAR:PLAYER:POS:RPG:RAT:TD:LGR:WH:FUM::CPG:PRR:PCR:PCR:YDS:LG:INJ:PV:+1:+2:+3:+4:+5:   Alt POS", ":")

            Case 2, 3
                ' WR/TE "YEAR:PLAYER:POS:CPG:PRR:PCR:PCR:YDS:LG:RZ:EAR:INJ:PV:   Alt POS""
                sHead = Split("YEAR:PLAYER:POS:CPG:PRR:PCR:PCR:YDS:LG:RZ:EAR:INJ:PV:   Alt POS", ":")
                If glDraft.FYPV Then sHead = Split("YEAR:PLAYER:POS:CPG:PRR:PCR:PCR:YDS:LG:RZ:EAR:INJ:PV:+1:+2:+3:+4:+5:   Alt POS", ":")
            Case 4
                ' "YEAR:PLAYER:FGa:RAT:LNG::XPa:RAT::KOa:KOR:TB:INJ:PV"
                sHead = Split("YEAR:PLAYER:FGa:RAT:LNG::XPa:RAT::KOa:KOR:TB:INJ:PV:   Alt POS", ":")
                If glDraft.FYPV Then sHead = Split("YEAR:PLAYER:FGa:RAT:LNG::XPa:RAT::KOa:KOR:TB:INJ:PV:+1:+2:+3:+4:+5:   Alt POS", ":")
            Case 5
                ' P "YEAR:PLAYER:paNPc:RAT:LGaNLGc:TB:FKa:INJ:PV:   "
                sHead = Split("YEAR:PLAYER:ATT:RAT:LG:BLK:FK:INJ:PV:   Alt POS", ":")
                If glDraft.FYPV Then sHead = Split("YEAR:PLAYER:ATT:RAT:LG:BLK:FK:INJ:PV:+1:+2:+3:+4:+5:   Alt POS", ":")
            Case 6
                ' KR "YEAR:PLAYER:paNPc:RAT:LGaNLGc:INJ:PV:    "
                sHead = Split("YEAR:PLAYER:ATT:RAT:TD:LG:INJ:PV:   Alt POS", ":")
                If glDraft.FYPV Then sHead = Split("YEAR:PLAYER:ATT:RAT:TD:LG:INJ:PV:+1:+2:+3:+4:+5:   Alt POS", ":")
            Case 7
                ' PR "YEAR:PLAYER:paNPc:FaNFc:RAT:LGaNLGc:INJ:PV:    "
                sHead = Split("YEAR:PLAYER:ATT:FC:RAT:TD:LG:INJ:PV:   Alt POS", ":")
                If glDraft.FYPV Then sHead = Split("YEAR:PLAYER:ATT:FC:RAT:TD:LG:INJ:PV:+1:+2:+3:+4:+5:   Alt POS", ":")

            Case 8
                ' Offense "YEAR:PLAYER:POS:ST:*:rAnrNPc:paNPc 6:INJ:PV:   Alt POS"
                sHead = Split("YEAR:PLAYER:POS:ST:*:RUN:PASS:INJ:PV:   Alt POS", ":")
                If glDraft.FYPV Then sHead = Split("YEAR:PLAYER:POS:ST:*:RUN:PASS:INJ:PV:+1:+2:+3:+4:+5:   Alt POS", ":")
            Case 9
                ' DL "YEAR:PLAYER:POS:ST:*:rAnrNPc:SACK:INT:INJ:PV:   Alt POS" '12
                sHead = Split("YEAR:PLAYER:POS:ST:*:RUN:SCK:INT:INJ:PV:   Alt POS", ":")
                If glDraft.FYPV Then sHead = Split("YEAR:PLAYER:POS:ST:*:RUN:SCK:INT:INJ:PV:+1:+2:+3:+4:+5:   Alt POS", ":")
            Case 10
                ' LB "YEAR:PLAYER:POS:ST:*:rAnrNPc:PC:SACK:INT:INJ:PV:   Alt POS" '13
                sHead = Split("YEAR:PLAYER:POS:ST:*:RUN:PC:SCK:INT:INJ:PV:   Alt POS", ":")
                If glDraft.FYPV Then sHead = Split("YEAR:PLAYER:POS:ST:*:RUN:PC:SCK:INT:INJ:PV:+1:+2:+3:+4:+5:   Alt POS", ":")
            Case 11
                ' DB "YEAR:PLAYER:POS:ST:*:paNPc:LPC:SACK:INT:INJ:PV:   Alt POS" '13
                sHead = Split("YEAR:PLAYER:POS:ST:*:PC:LPC:SCK:INT:INJ:PV:   Alt POS", ":")
                If glDraft.FYPV Then sHead = Split("YEAR:PLAYER:POS:ST:*:PC:LPC:SCK:INT:INJ:PV:+1:+2:+3:+4:+5:   Alt POS", ":")

            Case 12 To 14
                ' Off/Def/All "YEAR:PLAYER:PV:+1:+2:+3:+4:+5:   POS"
                sHead = Split("YEAR:PLAYER:PV:   POS", ":")
                If glDraft.FYPV Then sHead = Split("YEAR:PLAYER:PV:+1:+2:+3:+4:+5:   Alt POS", ":")
        End Select

        ' One string column per header; added columns get default names, which the bindings below
        ' reuse through ColumnName.
        For i As Integer = 0 To UBound(sHead)
            colWeight = New DataColumn()
            colWeight.DataType = GetType(String)
            D.Columns.Add(colWeight)
        Next

        ' How many columes?
        iL = D.Columns.Count

        Dim s(iL) As String, sTemp As String = ""

        ' glSortNo is read from index 1; a positive entry indexes glPlayersDB and any other is
        ' negated to index glDefDB.
        For i As Integer = 1 To UBound(glSortNo)
            If glSortNo(i) > 0 Then
                ' Player
                With glPlayersDB(glSortNo(i))
                    Dim sName As String
                    ' year 
                    sTemp = Format(.DraftYear, "")
                    ' Name
                    sName = .sName & ", " & .cName
                    sTemp = sTemp & ":" & sName

                    ' do the rating then the last, which will be the position
                    Dim sOffense As String
                    ' The last k produces the position text and the rest produce ratings, giving
                    ' year, name, ratings and position: UBound(sHead) + 1 fields, one per column.
                    ' For the QB list without FYPV that is 19 headers, k from 1 to 17, ratings for
                    ' 1 to 16 and the position at 17.
                    For k As Integer = 1 To UBound(sHead) - 1
                        If k = UBound(sHead) - 1 Then sOffense = "    " & fGetDraftPos(glSortNo(i)) Else sOffense = GetPlayerRating(glSortNo(i), k)
                        sTemp = sTemp & ":" & sOffense
                    Next

                End With

            Else
                ' Team defense
                ' So total the offense and defense
                Dim sOffense As String
                With glDefDB(-glSortNo(i))

                    Dim sName As String
                    ' year 
                    sTemp = Format(.DraftYear, "")
                    ' Name
                    sName = .sName & ", " & .cName
                    sTemp = sTemp & ":" & sName

                    ' do the rating then the xxxx then the last, which will be the position
                    For k As Integer = 1 To UBound(sHead) - 1
                        ' fGetDraftPos gets the signed sort value, while GetDefRating gets the
                        ' positive glDefDB index.
                        If k = UBound(sHead) - 1 Then sOffense = "    " & fGetDraftPos(glSortNo(i)) Else sOffense = GetDefRating(-glSortNo(i), k)
                        sTemp = sTemp & ":" & sOffense
                    Next
                End With
            End If
            ' create the row
            Dim row As DataRow = D.NewRow()
            Dim line() As String
            ' Each colon-separated piece becomes one cell, so a colon inside a name or rating
            ' would produce an extra piece.
            line = Split(sTemp, ":")
            ' fill in the data row
            For k As Integer = 0 To UBound(line)
                row(k) = line(k)
            Next
            ' add the row to the table.
            D.Rows.Add(row)
        Next
        ' Have the row - 
        Dim dg As DataGrid = glSeasonW.dg_Draft
        With dg

            dg.Columns.Clear()
            dg.Background = glGlobal.fBrush
            dg.SnapsToDevicePixels = True
            For i As Integer = 0 To iL - 1
                ' stringformat
                Dim Tc As New DataGridTextColumn
                Dim b As New Binding(D.Columns(i).ColumnName)

                Tc.Header = sHead(i)
                Tc.Binding = b
                Tc.FontSize = GetFontSize(14, False)

                Select Case i
                    ' The name column and the last (position) column are left-aligned and a tenth
                    ' of the window wide; every other column is right-aligned at a thirty-fourth.
                    Case 1, iL - 1
                        Tc.HeaderStyle = dg.FindResource("ColumnHeaderLeft")
                        Tc.Width = glSeasonW.ActualWidth / 10
                        Tc.CellStyle = dg.FindResource("LeftCellStyle")
                    Case Else
                        Tc.CellStyle = dg.FindResource("RightCellStyle")
                        Tc.Width = glSeasonW.ActualWidth / 34
                End Select

                ' The bold column is PV. Without FYPV it sits just before Alt POS at iL - 2; with
                ' FYPV the five +1 to +5 columns push it to iL - 7, which is column 17 of a
                ' 24-column QB table.
                If glDraft.FYPV Then
                    If i = iL - 7 Then Tc.FontWeight = FontWeights.Bold

                Else

                    If i = iL - 2 Then Tc.FontWeight = FontWeights.Bold

                End If

                Tc.Binding.StringFormat = s(i)
                dg.Columns.Add(Tc)
                dg.CellStyle = dg.FindResource("RightCellStyle")
            Next
            dg.DataContext = D
            dg.RowStyle = .FindResource("UnRealRow")
            dg.Style = dg.FindResource("DefaultDataGrid")
            dg.HorizontalScrollBarVisibility = System.Windows.Controls.ScrollBarVisibility.Hidden
            dg.FontSize = GetFontSize(14, False)
            dg.HeadersVisibility = DataGridHeadersVisibility.Column
            dg.RowHeight = glSeasonW.ActualHeight / 40
            dg.Visibility = Visibility.Visible
        End With
    End Sub


    ''' <summary>
    ''' Shows the current pick in the pick area: the team on the clock, the player in
    ''' glDraft.LastPicked, the team logo and the player's picture. LastPicked is negative for
    ''' glDefDB, positive for glPlayersDB and 0 for a skip. bAI True hides all three pick buttons
    ''' for an AI run. False shows Make Pick and Pick + AI, plus Skip for a human team.
    ''' </summary>
    Public Sub UpdatePick(ByVal bAI As Boolean)
        ' Which team is up, any prior pick
        Dim sLogo As String, sName As String = "", csName As String = ""
        ' The box and the flag are cleared together. Setting IsChecked to False can raise
        ' Unchecked, which flips BackupQB, so the flag is set explicitly afterwards.
        mBackup.Visibility = Windows.Visibility.Hidden
        mBackup.IsChecked = False
        glDraft.BackupQB = False
        'last pick
        ' Name
        mSelTB(0).Text = fGetYearTeam(glDraft.Order(glDraft.Pick), False, False)
        ' POs
        mSelTB(1).Text = "Selects"
        If glDraft.LastPicked < 0 Then
            With glDefDB(-glDraft.LastPicked)
                mSelTB(2).Text = .DraftYear & " " & .cName & " " & .sName

                sName = .cName
                csName = .sName
            End With
        ElseIf glDraft.LastPicked > 0 Then
            With glPlayersDB(glDraft.LastPicked)
                mSelTB(2).Text = .DraftYear & " " & .cName & " " & .sName
                sName = .cName
                csName = .sName
            End With
            ' The Backup QB box appears only when a person picks a QB for a team whose slot-0 (QB)
            ' count in column 1 is already above zero.
            If Not bAI And Not glDraft.Teams(glDraft.Order(glDraft.Pick)).AI Then
                If glPlayersDB(glDraft.LastPicked).QB.IsQB Then
                    If glDraft.Teams(glDraft.Order(glDraft.Pick)).Players(0, 1) > 0 Then mBackup.Visibility = Windows.Visibility.Visible
                End If
            End If


        Else
            mSelTB(2).Text = "No Player (Skipped)"
        End If

        ' Logo
        sLogo = fGetTeamLogo(glDraft.Order(glDraft.Pick), False)
        If sLogo = "" Then
            mLogo.Visibility = Windows.Visibility.Hidden
        Else
            AddLogo(glDraft.Order(glDraft.Pick), mLogo)
            mLogo.Visibility = Windows.Visibility.Visible
        End If

        ' Pic
        If sName <> "" Then
            Dim sPic As String = fGetPPicbyName(sName, csName)
            If sPic = "" Then
                mPPic.Visibility = Windows.Visibility.Hidden
            Else
                Dim biImage As New BitmapImage()
                biImage.BeginInit()
                biImage.UriSource = New Uri(sPic)
                ' OnLoad reads the whole file during EndInit, so the image file is not kept open
                ' once the picture is shown.
                biImage.CacheOption = BitmapCacheOption.OnLoad
                biImage.EndInit()
                mPPic.Source = biImage
                mPPic.Visibility = Windows.Visibility.Visible
            End If
        End If

        ' Make pick
        If bAI Then
            mButtons(11).Visibility = Windows.Visibility.Hidden
            mButtons(12).Visibility = Windows.Visibility.Hidden
            mButtons(13).Visibility = Windows.Visibility.Hidden
        Else
            mButtons(11).Visibility = Windows.Visibility.Visible
            mButtons(12).Visibility = Windows.Visibility.Visible
            If Not glDraft.Teams(glDraft.Order(glDraft.Pick)).AI Then mButtons(13).Visibility = Windows.Visibility.Visible Else mButtons(13).Visibility = Windows.Visibility.Hidden
        End If

    End Sub

    ''' <summary>
    ''' Builds the Alt POS text from the signed sort value. A player gets its offensive positions
    ''' followed by any CrossDef positions, and a glDefDB entry its positions followed by any
    ''' CrossSkill positions. Both helpers skip the position the current filter already shows, so
    ''' the first part can be empty. The leading '/' this leaves is removed, turning '/X' into 'X'.
    ''' </summary>
    Friend Function fGetDraftPos(ByVal iP As Integer) As String

        If iP > 0 Then
            fGetDraftPos = fGetDraftPosO(iP)
            If glPlayersDB(iP).CrossDef > 0 Then fGetDraftPos = fGetDraftPos & "/" & fGetDraftPosD(glPlayersDB(iP).CrossDef)
        Else
            fGetDraftPos = fGetDraftPosD(-iP)
            If glDefDB(-iP).CrossSkill > 0 Then fGetDraftPos = fGetDraftPos & "/" & fGetDraftPosO(glDefDB(-iP).CrossSkill)
        End If
        If Left(fGetDraftPos, 1) = "/" Then fGetDraftPos = Right(fGetDraftPos, Len(fGetDraftPos) - 1)
    End Function

    ''' <summary>
    ''' Joins the offensive roles a player qualifies for, each followed by '/', leaving out the one
    ''' the current filter shows, then drops the final '/'. A QB with punt attempts shows 'P' under
    ''' the QB filter and 'QB/P' under the others.
    ''' </summary>
    Public Function fGetDraftPosO(ByVal ip As Integer, Optional ByVal bOverride As Boolean = False) As String
        fGetDraftPosO = ""
        With glPlayersDB(ip)
            If .QB.IsQB And mFilter <> 0 Then fGetDraftPosO = fGetDraftPosO & "QB/"
            If .RB.Pos > 0 And (mFilter <> 1) Then fGetDraftPosO = fGetDraftPosO & UCase(fGetPosShort(.RB.Pos, 0)) & "/"
            If .Rec.Pos > 0 And (mFilter <> 2 And mFilter <> 3) Then fGetDraftPosO = fGetDraftPosO & UCase(fGetPosShort(.Rec.Pos, 0)) & "/"
            If .K.BaseFG_Att + .K.BaseKO_Att + .K.BaseXP_Att > 0 And (mFilter <> 4) Then fGetDraftPosO = fGetDraftPosO & "K/"
            If .P.BaseP_Att > 0 And (mFilter <> 5) Then fGetDraftPosO = fGetDraftPosO & "P/"
            If .KR.BaseKR_Att And (mFilter <> 6) Then fGetDraftPosO = fGetDraftPosO & "KR/"
            If .PR.BasePR_Att And (mFilter <> 7) Then fGetDraftPosO = fGetDraftPosO & "PR/"
        End With
        If fGetDraftPosO <> "" Then fGetDraftPosO = Left(fGetDraftPosO, Len(fGetDraftPosO) - 1)


    End Function

    ''' <summary>
    ''' OffPos is shown unless filter 8 is on, and DefPos unless one of filters 9 to 11 is on; with
    ''' both present the result has the form 'A/B', in upper case.
    ''' </summary>
    Public Function fGetDraftPosD(ByVal ip As Integer) As String
        fGetDraftPosD = ""
        With glDefDB(ip)
            If .Def.OffPos > 0 And (mFilter <> 8) Then fGetDraftPosD = fGetDraftPosD & UCase(fGetPosShort(.Def.OffPos, 0)) & "/"
            If .Def.DefPos > 0 And (mFilter < 9 Or mFilter > 11) Then fGetDraftPosD = fGetDraftPosD & UCase(fGetPosShort(.Def.DefPos, 0)) & "/"
        End With
        If fGetDraftPosD <> "" Then fGetDraftPosD = Left(fGetDraftPosD, Len(fGetDraftPosD) - 1)

    End Function

    ''' <summary>
    ''' Returns the text for column iW of a glPlayersDB entry under the current filter, where 1 is
    ''' the first column after the name and the Cases line up with the header lists in
    ''' ShowDraftPlayers. An index with no Case, or a Case whose condition fails, reaches the final
    ''' Return and shows blank. Each FYPV column takes three characters of .FYPV: in the QB list iW
    ''' 17 reads characters 1 to 3 and iW 21 characters 13 to 15. A value of 0 or less shows '-'.
    ''' </summary>
    Public Function GetPlayerRating(ByVal iP As Integer, ByVal iW As Integer) As String

        Dim sTemp As String = ""
        With glPlayersDB(iP)
            Select Case mFilter
                Case 0
                    ' QB
                    ' 2 - completions 
                    ' 7 interceptions
                    Select Case iW
                        Case 1 : Return Format(.QB.BaseATT, "")

                        ' Columns 2 to 6 show PC(1) to PC(5).
                        Case 2 To 6 : Return Format(.QB.PC(iW - 1), "##0")
                        Case 7 : Return Format(.QB.Intercept, "##0")
                        Case 8 : Return Format(.QB.BaseHUR, "##0")
                        Case 9 : Return Format(.QB.SCR, "##0")
                        Case 10 : Return Format(.QB.Sack, "##0")
                        Case 11 : Return Format(.QBRB.Runs, "##0")
                        Case 12 : Return Format(.RB.LGR, "##0")
                        Case 13 : Return Format(.RB.RPG, "##0")
                        Case 14 : Return Format(.QB.RZP, "##0.0")
                        ' A zero injury rating is left blank rather than printed as 0.
                        Case 15 : If .InjRat = 0 Then Return "" Else Return Format(.InjRat, "##0")
                        Case 16 : Return Format(.PV, "##0")
                        Case 17 To 21
                            Dim tp As Integer = Val(Mid(.FYPV, 1 + (iW - 17) * 3, 3))
                            If tp > 0 Then Return Format(tp, "##0") Else Return "-"
                    End Select

                Case 1
                    '  RB "YEAR:PLAYER:POS:RPG:RAT:TD:LGR:WH:FUM::CPG:PRR:PCR:PCR:YDS:LG:INJ:PV"
                    Select Case iW
                        Case 1 : Return UCase(fGetPosShort(.RB.Pos, 0))
                        Case 2
                            If .RB.RPG > 0 Then
                                sTemp = Format(.RB.RPG, "")
                                ' With RPGAdd the value becomes a range ending at RPG, so RPG 5
                                ' gives '4-5', and RPGS then adds 's' to give '4-5s'.
                                If .RB.RPGAdd = 1 Then sTemp = Format(.RB.RPG - 1, "") & "-" & sTemp
                                If .RB.RPGS = 1 Then sTemp = sTemp & "s"
                                Return sTemp
                            End If
                        Case 3
                            If .RB.RPG > 0 Then
                                sTemp = Format(.RB.BaseRat, "##0")
                                If .RB.RatA = 1 Then sTemp = sTemp & "*"
                                Return sTemp
                            End If
                        Case 4
                            If .RB.RPG > 0 Then
                                ' RatTD 1 shows 'a+'; otherwise Chr(RatTD + 63) is lowercased, so
                                ' 2 gives 'a' and 3 gives 'b'.
                                If .RB.RatTD = 1 Then sTemp = "a+" Else sTemp = LCase(Chr(.RB.RatTD + Asc("?")))
                                Return sTemp
                            End If
                        Case 5
                            If .RB.RPG > 0 Then
                                sTemp = Format(.RB.LGR, "")
                                If .RB.LGRD = 1 Then sTemp = sTemp & "d"
                            End If
                            Return sTemp
                        ' Chr(value + 64) lowercased turns 1 into 'a' and 2 into 'b'; the same
                        ' mapping is used for PRR and for the punter's fake rating.
                        Case 6 : If .RB.RPG > 0 Then Return LCase(Chr(.RB.WH + Asc("@")))
                        Case 7
                            sTemp = Format(.RB.FumbRat, "")
                            If .RB.Fumble = -1 Then sTemp = "-"
                            Return sTemp
                        Case 9
                            If .Rec.CPG > 0 Then
                                sTemp = Format(.Rec.CPG, "")
                                If .Rec.CPGAdd = 1 Then sTemp = Format(.Rec.CPG - 1, "") & "-" & sTemp
                                If .Rec.CPGS = 1 Then sTemp = sTemp & "s"
                                Return sTemp
                            End If
                        Case 10 : If .Rec.CPG > 0 Then Return (LCase(Chr(.Rec.PRR + Asc("@"))))
                        Case 11 : If .Rec.CPG > 0 Then Return Format(.Rec.PCRS, "")
                        Case 12 : If .Rec.CPG > 0 Then Return Format(.Rec.PCRL, "")
                        Case 13
                            If .Rec.CPG > 0 Then
                                sTemp = Format(.Rec.Yds(1), "")
                                ' A range is shown only when the two yardage ends differ by more
                                ' than 1: 9 and 12 give '9-12', while 11 and 12 give '12'. Each is
                                ' followed by the suffix from fGetYdsPM.
                                If .Rec.Yds(1) - .Rec.Yds(0) > 1 Then sTemp = Format(.Rec.Yds(0), "") & "-" & sTemp
                                sTemp = sTemp & fGetYdsPM(.Rec.YDSPM)
                            End If
                            Return sTemp
                        Case 14 : If .Rec.CPG > 0 Then Return Format(.Rec.LGR, "##0")
                        Case 15 : If .InjRat > 0 Then Return Format(.InjRat, "")
                        Case 16 : Return .PV
                        Case 17 To 21
                            Dim tp As Integer = Val(Mid(.FYPV, 1 + (iW - 17) * 3, 3))
                            If tp > 0 Then Return Format(tp, "##0") Else Return "-"


                    End Select
                Case 2, 3
                    ' WR/TE  "YEAR:PLAYER:POS:CPG:PRR:PCR:PCR:YDS:LG:RZ:EAR:INJ:PV"
                    Select Case iW
                        Case 1 : Return UCase(fGetPosShort(.Rec.Pos, 0))
                        Case 2
                            If .Rec.CPG > 0 Then
                                sTemp = Format(.Rec.CPG, "")
                                If .Rec.CPGAdd = 1 Then sTemp = Format(.Rec.CPG - 1, "") & "-" & sTemp
                                If .Rec.CPGS = 1 Then sTemp = sTemp & "s"
                                Return sTemp
                            End If
                        Case 3 : If .Rec.CPG > 0 Then Return (LCase(Chr(.Rec.PRR + Asc("@"))))
                        Case 4 : If .Rec.CPG > 0 Then Return Format(.Rec.PCRS, "")
                        Case 5 : If .Rec.CPG > 0 Then Return Format(.Rec.PCRL, "")
                        Case 6
                            If .Rec.CPG > 0 Then
                                sTemp = Format(.Rec.Yds(1), "")
                                If .Rec.Yds(1) - .Rec.Yds(0) > 1 Then sTemp = Format(.Rec.Yds(0), "") & "-" & sTemp
                                sTemp = sTemp & fGetYdsPM(.Rec.YDSPM)
                            End If
                            Return sTemp
                        Case 7 : If .Rec.CPG > 0 Then Return Format(.Rec.LGR, "##0")
                        Case 8
                            If .Rec.RZRat > 0 Then
                                ' Any positive RZRat shows '4', with RZPlus 1 or 2 adding '+' or
                                ' '++'.
                                sTemp = "4"
                                If .Rec.RZPlus = 1 Then sTemp = sTemp & "+"
                                If .Rec.RZPlus = 2 Then sTemp = sTemp & "++"
                                Return sTemp
                            End If
                        Case 9
                            If .Rec.EARFreq > 0 And .Rec.EARRat > 0 Then
                                ' EARRat picks a letter from 'abcde', EARPlus adds '-' or '+', and
                                ' the frequency goes in front: frequency 2, rating 3 and plus 1
                                ' give '2c+'.
                                sTemp = Mid("abcde", .Rec.EARRat, 1)
                                If .Rec.EARPlus = -1 Then sTemp = sTemp & "-"
                                If .Rec.EARPlus = 1 Then sTemp = sTemp & "+"
                                sTemp = Format(.Rec.EARFreq, "") & sTemp
                                Return sTemp
                            End If
                        Case 10 : If .InjRat > 0 Then Return Format(.InjRat, "")
                        Case 11 : Return .PV
                        Case 12 To 16
                            Dim tp As Integer = Val(Mid(.FYPV, 1 + (iW - 12) * 3, 3))
                            If tp > 0 Then Return Format(tp, "##0") Else Return "-"
                    End Select
                Case 4
                    ' K "YEAR:PLAYER:FGa:RAT:LNG::XPa:RAT::KOa:KOR:TB:INJ:PV"
                    Select Case iW
                        Case 1 : If .K.BaseFG_Att <> 0 Then Return Format(.K.BaseFG_Att, "")
                        Case 2 : If .K.BaseFG_Att > 0 Then Return Format(.K.R30, "")
                        Case 3 : If .K.BaseFG_Att > 0 Then Return Format(.K.LNG, "")
                        Case 5 : If .K.BaseXP_Att <> 0 Then Return Format(.K.BaseXP_Att, "")
                        Case 6 : If .K.BaseXP_Att > 0 Then Return Format(.K.XP, "")
                        Case 8 : If .K.BaseKO_Att > 0 Then Return Format(.K.BaseKO_Att, "")
                        Case 9 : If .K.BaseKO_Att > 0 Then Return Format(.K.KOR, "")
                        Case 10 : If .K.BaseKO_Att > 0 Then Return Format(.K.TB, "")
                        Case 11 : If .InjRat > 0 Then Return Format(.InjRat, "")
                        Case 12 : Return .PV
                        Case 13 To 17
                            Dim tp As Integer = Val(Mid(.FYPV, 1 + (iW - 13) * 3, 3))
                            If tp > 0 Then Return Format(tp, "##0") Else Return "-"
                    End Select
                Case 5
                    '  P "YEAR:PLAYER:paNPc:RAT:LGaNLGc:TB:FKa:INJ:PV"
                    Select Case iW
                        Case 1 : Return Format(.P.P_Att, "")
                        Case 2 : Return Format(.P.Rating, "")
                        Case 3 : Return Format(.P.LG, "")
                        Case 4 : If .P.Blk > 0 Then Return Format(.P.Blk, "")
                        ' FakeRat 2 with FakeFreq 3 gives 'b-3'.
                        Case 5 : If .P.FakeFreq > 0 Then sTemp = LCase(Chr(.P.FakeRat + Asc("@"))) : sTemp = sTemp & "-" & Format(.P.FakeFreq, "") : Return sTemp
                        Case 6 : If .InjRat > 0 Then Return Format(.InjRat, "")
                        Case 7 : Return .PV
                        Case 8 To 12
                            Dim tp As Integer = Val(Mid(.FYPV, 1 + (iW - 8) * 3, 3))
                            If tp > 0 Then Return Format(tp, "##0") Else Return "-"

                    End Select
                Case 6
                    ' KR "YEAR:PLAYER:paNPc:RAT:LGaNLGc:INJ:PV:   "
                    Select Case iW
                        Case 1 : Return Format(.KR.KR_Att, "")
                        Case 2 : Return Format(.KR.Rat, "")
                        Case 3 : If .KR.TD > 0 Then Return Format(.KR.TD, "")
                        Case 4
                            sTemp = Format(.KR.LGR, "")
                            ' LGRD 1 adds 'db' to the long return.
                            If .KR.LGRD = 1 Then sTemp = sTemp & "db"
                            Return sTemp
                        Case 5 : If .InjRat > 0 Then Return Format(.InjRat, "")
                        Case 6 : Return .PV
                        Case 7 To 11
                            Dim tp As Integer = Val(Mid(.FYPV, 1 + (iW - 7) * 3, 3))
                            If tp > 0 Then Return Format(tp, "##0") Else Return "-"

                    End Select
                Case 7
                    ' PR "YEAR:PLAYER:paNPc:FaNFc:RAT:LGaNLGc:INJ:PV:   "
                    Select Case iW
                        Case 1 : Return Format(.PR.PR_Att, "")
                        Case 2 : If .PR.fc > 0 Then Return Format(.PR.fc, "")
                        Case 3 : Return Format(.PR.Rat, "")
                        Case 4 : If .PR.TD > 0 Then Return Format(.PR.TD, "")
                        Case 5
                            sTemp = Format(.PR.LGR, "")
                            If .PR.LGRD = 1 Then sTemp = sTemp & "db"
                            Return sTemp
                        Case 6 : If .InjRat > 0 Then Return Format(.InjRat, "")
                        Case 7 : Return .PV
                        Case 8 To 12
                            Dim tp As Integer = Val(Mid(.FYPV, 1 + (iW - 8) * 3, 3))
                            If tp > 0 Then Return Format(tp, "##0") Else Return "-"

                    End Select
                ' The Top lists show only PV and the five FYPV slices, here at iW 2 to 6.
                Case 12, 14
                    ' Off/Def/All "YEAR:PLAYER:PV:   POS""
                    Select Case iW
                        Case 1 : Return Format(.PV, "##0")
                        Case 2 To 6
                            Dim tp As Integer = Val(Mid(.FYPV, 1 + (iW - 2) * 3, 3))
                            If tp > 0 Then Return Format(tp, "##0") Else Return "-"
                    End Select

            End Select

        End With

        Return ""

    End Function

    ''' <summary>
    ''' Uses the same column scheme as GetPlayerRating, for glDefDB entries, with iP already
    ''' positive. Filter 8 reads the offensive side, index 0 of Starter and Star, while filters 9 to
    ''' 11 read index 1. Star 1 shows '*' and 2 shows '**'.
    ''' </summary>
    Public Function GetDefRating(ByVal iP As Integer, ByVal iW As Integer) As String
        Dim sTemp As String = ""
        With glDefDB(iP)
            Select Case mFilter
                Case 8
                    'offense  "YEAR:PLAYER:POS:ST:*:rAnrNPc:paNPc:INJ:PV:   " 
                    Select Case iW
                        Case 1 : Return UCase(fGetPosShort(.Def.OffPos, 0))
                        Case 2 : If .Def.Starter(0) = 1 Then Return "ST"
                        ' The If on the following line also belongs to Case 3, so a Star of 2
                        ' reaches it because the first If returns only on 1.
                        Case 3 : If .Def.Star(0) = 1 Then Return "*"
                            If .Def.Star(0) = 2 Then Return "**"
                        Case 4 : Return Format(.Def.RunOff, "##0")
                        Case 5 : Return Format(.Def.PROff, "##0")
                        Case 6 : If .InjRat = 0 Then Return "" Else Return Format(.InjRat, "##0")
                        Case 7 : Return Format(.PV, "##0")
                        Case 8 To 12
                            Dim tp As Integer = Val(Mid(.FYPV, 1 + (iW - 8) * 3, 3))
                            If tp > 0 Then Return Format(tp, "##0") Else Return "-"
                    End Select
                Case 9
                    ' DL "YEAR:PLAYER:POS:ST:*:rAnrNPc:SACK:INT:INJ:PV:   "
                    Select Case iW
                        Case 1 : Return UCase(fGetPosShort(.Def.DefPos, 0))
                        Case 2 : If .Def.Starter(1) = 1 Then Return "ST"
                        Case 3 : If .Def.Star(1) = 1 Then Return "*"
                            If .Def.Star(1) = 2 Then Return "**"
                        Case 4 : Return Format(.Def.RunDef, "##0")
                        Case 5 : If .Def.SackDef > 0 Then Return Format(.Def.SackDef, "##0")
                        Case 6
                            If .Def.IntDef > 0 Then
                                sTemp = Format(.Def.IntDef, "")
                                ' IntRat picks a two-character slice of the letter table and trims
                                ' it: 1 gives 'a', 3 gives 'c+', 4 gives 'c'. So IntDef 2 with
                                ' IntRat 3 shows '2c+'.
                                If .Def.IntRat > 0 Then sTemp = sTemp & Trim(Mid("a b c+c d+d e+e ", 1 + (.Def.IntRat - 1) * 2, 2))
                                Return sTemp
                            End If
                        Case 7 : If .InjRat = 0 Then Return "" Else Return Format(.InjRat, "##0")
                        Case 8 : Return Format(.PV, "##0")
                        Case 9 To 13
                            Dim tp As Integer = Val(Mid(.FYPV, 1 + (iW - 9) * 3, 3))
                            If tp > 0 Then Return Format(tp, "##0") Else Return "-"
                    End Select
                Case 10
                    ' LB "YEAR:PLAYER:POS:ST:*:rAnrNPc:NPc:SACK:INT:INJ:PV:   "
                    Select Case iW
                        Case 1 : Return UCase(fGetPosShort(.Def.DefPos, 0))
                        Case 2 : If .Def.Starter(1) = 1 Then Return "ST"
                        Case 3 : If .Def.Star(1) = 1 Then Return "*"
                            If .Def.Star(1) = 2 Then Return "**"
                        Case 4 : Return Format(.Def.RunDef, "##0")
                        Case 5 : Return Format(.Def.PCDef, "##0")
                        Case 6 : If .Def.SackDef > 0 Then Return Format(.Def.SackDef, "##0")
                        Case 7
                            If .Def.IntDef > 0 Then
                                sTemp = Format(.Def.IntDef, "")
                                If .Def.IntRat > 0 Then sTemp = sTemp & Trim(Mid("a b c+c d+d e+e ", 1 + (.Def.IntRat - 1) * 2, 2))
                                Return sTemp
                            End If
                        Case 8 : If .InjRat = 0 Then Return "" Else Return Format(.InjRat, "##0")
                        Case 9 : Return Format(.PV, "##0")
                        Case 10 To 14
                            Dim tp As Integer = Val(Mid(.FYPV, 1 + (iW - 10) * 3, 3))
                            If tp > 0 Then Return Format(tp, "##0") Else Return "-"
                    End Select
                Case 11
                    ' DB "YEAR:PLAYER:POS:ST:*:paNPc:LPC:SACK:INT:INJ:PV:   "
                    Select Case iW
                        Case 1 : Return UCase(fGetPosShort(.Def.DefPos, 0))
                        Case 2 : If .Def.Starter(1) = 1 Then Return "ST"
                        Case 3 : If .Def.Star(1) = 1 Then Return "*"
                            If .Def.Star(1) = 2 Then Return "**"
                        Case 4 : Return Format(.Def.PCDef, "##0")
                        Case 5 : Return Format(.Def.LPCDef, "##0")
                        Case 6 : If .Def.SackDef > 0 Then Return Format(.Def.SackDef, "##0")
                        Case 7
                            If .Def.IntDef > 0 Then
                                sTemp = Format(.Def.IntDef, "")
                                If .Def.IntRat > 0 Then sTemp = sTemp & Trim(Mid("a b c+c d+d e+e ", 1 + (.Def.IntRat - 1) * 2, 2))
                                Return sTemp
                            End If
                        Case 8 : If .InjRat = 0 Then Return "" Else Return Format(.InjRat, "##0")
                        Case 9 : Return Format(.PV, "##0")
                        Case 10 To 14
                            Dim tp As Integer = Val(Mid(.FYPV, 1 + (iW - 10) * 3, 3))
                            If tp > 0 Then Return Format(tp, "##0") Else Return "-"
                    End Select
                ' Top Off, Top Def and Top All all show PV, then the five FYPV slices, for glDefDB
                ' entries.
                Case 12, 13, 14
                    ' Off/Def/All "YEAR:PLAYER:Pv:   POS""
                    Select Case iW
                        Case 1 : Return Format(.PV, "##0")
                        Case 2 To 6
                            Dim tp As Integer = Val(Mid(.FYPV, 1 + (iW - 2) * 3, 3))
                            If tp > 0 Then Return Format(tp, "##0") Else Return "-"
                    End Select
            End Select

        End With

        ' Any column with no Case, or whose condition failed, falls through to this blank.
        Return ""

    End Function

End Module
