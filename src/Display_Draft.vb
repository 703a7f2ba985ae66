' Builds and drives the draft setup screen inside glSeasonW.g_DraftStart: a scrolling column of
' draft options, a team-picks grid, a draft-order grid, and a column of action buttons and
' instructions. Option controls write straight into glDraft as the user edits them. Slots are
' assigned in two clicks: clicking a team name in the picks grid stores it in mSel, then clicking
' an order slot writes it there. Every click rebuilds both grids. ShowPickGrid recounts each
' team's slots through SetPickCount, and ShowOrderGrid refreshes the buttons through
' ShowDraftButtons, which only offers Start or Resume once every slot is filled.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Display_Draft

    ''' <summary>
    ''' These containers are replaced by new instances in ShowDraftStart. The ShowPickGrid,
    ''' ShowOrderGrid and ShowDraftButtons routines only clear and refill them, so ShowDraftStart
    ''' must run first for their content to appear on screen.
    ''' </summary>
    Private g_Picks As New Grid
    Private g_Order As New Grid
    Private stk_Buttons As New StackPanel

    Dim mDraftShowing As Integer
    ''' <summary>
    ''' Number of order slots held by each team, indexed by team number and rebuilt from
    ''' glDraft.Order on every SetPickCount call.
    ''' </summary>
    Dim mPicks() As Integer
    ''' <summary>
    ''' Team number currently selected in the picks grid, where 0 means no selection;
    ''' DraftOrder_Click consumes it and resets it.
    ''' </summary>
    Dim mSel As Integer
    Dim mPool() As String

    Public Sub ShowDraftOptions()
        Dim pt1, pt2 As Point : pt1.X = 0 : pt1.Y = 0 : pt2.X = 1 : pt2.Y = 0

        With glSeasonW
            .lblDraftStartName.FontSize = GetFontSize(20)
            ' A fresh c_SeasonCreation object is created on each entry to the draft screen.
            glSeasonCreation = New c_SeasonCreation
            .lblDraftStartName.Content = glGlobal.Year & " Draft"
            SetHeader(.bdrDraftStart, True, .imgDraftStartLogo)
            .imgDraftStartLogo.Tag = "160401"
            .imgDraftStartLogo.Cursor = Input.Cursors.Hand
            ShowDraftStart()
        End With

        HideShow(15)

    End Sub

    ''' <summary>
    ''' Counts slots per team by walking order slots 1 to Count-1. For example, Order = {_,3,1,3}
    ''' gives mPicks(3)=2 and mPicks(1)=1. Empty slots hold 0 and are tallied in mPicks(0).
    ''' </summary>
    Public Sub SetPickCount()
        Dim j As Integer
        ' ReDim without Preserve zeroes the array, so each call recounts from scratch rather than
        ' adding to earlier totals.
        ReDim mPicks(glTeamDB.Count - 1)
        For j = 1 To glTeamDB.Count - 1
            mPicks(glDraft.Order(j)) += 1
        Next

    End Sub


    Public Sub ShowDraftStart()

        Dim STK As StackPanel
        Dim gr As Grid
        Dim tb As TextBox
        Dim lbl As String
        Dim opt As RadioButton
        Dim SV As New ScrollViewer
        Dim j As Integer

        ' Any team selection left over from a previous visit is dropped, because the grids below
        ' are rebuilt from scratch.
        mSel = 0

        glSeasonW.g_DraftStart.Children.Clear()
        glSeasonW.g_DraftStart.Background = New SolidColorBrush(glSkin.Back_D)
        glSeasonW.g_DraftStart.Background.Opacity = 0.75

        SetGrid(glSeasonW.g_DraftStart, 2, 4, 0, "1111")

        SV.Height = (glSeasonW.ActualHeight) * 0.9
        Dim g_Options As New Grid
        SetGrid(g_Options, 1, 1, 0, "1")
        Grid.SetColumnSpan(g_Options, 2)
        glSeasonW.g_DraftStart.Children.Add(SV)
        SV.Content = g_Options


        SV.VerticalScrollBarVisibility = ScrollBarVisibility.Auto

        Dim g_OptionsList As New StackPanel
        g_OptionsList.Margin = New Thickness(8)
        g_Options.Children.Add(g_OptionsList)

        ' The draft-type choice is hidden in single-team drafts, since only one team ever picks.
        If glDraft.SingleTeam = False Then

            gr = AddGridStructureOption("Draft Options", g_OptionsList, glSeasonW)

            For j = 0 To 2
                AddGridRow(gr)

                lbl = ""
                Select Case j
                    Case 0 : lbl = "Straight Draft"
                    Case 1 : lbl = "Serpentine Draft"
                    Case 2 : lbl = "Random Serpentine"
                End Select

                opt = GetOptionsRadioButton(lbl)
                ' The Tag holds the option index as text. Draft_Type_Checked converts it back with
                ' Val, so the Case numbers here must match the glDraft.Type values.
                opt.Tag = Format(j)
                opt.GroupName = "DraftType"
                opt.IsChecked = glDraft.Type = j
                ' The handler is attached after IsChecked is set, so marking the current choice
                ' does not fire Draft_Type_Checked during the build.
                AddHandler opt.Checked, AddressOf Draft_Type_Checked
                Grid.SetRow(opt, gr.RowDefinitions.Count - 1)
                gr.Children.Add(opt)

                AddGridRow(gr)

                Select Case j
                    Case 0 : AddGridTB(gr, "Teams will draft in all rounds using the initial draft order.", glGlobal.fBrush, gr.RowDefinitions.Count - 1, 0, "IW-", 16)
                    Case 1 : AddGridTB(gr, "For odd-numbered rounds, teams will draft in initial draft order.  For even-numbered rounds, the order is reversed.", glGlobal.fBrush, gr.RowDefinitions.Count - 1, 0, "IW-", 16)
                    Case 2 : AddGridTB(gr, "Same as Serpentine Draft except that the draft order is randomly reset at the start of rounds 3, 5, 7 etc.", glGlobal.fBrush, gr.RowDefinitions.Count - 1, 0, "IW-", 16)
                End Select
            Next

        End If

        gr = AddGridStructureOption("Multi-Year Players", g_OptionsList, glSeasonW)

        For j = 0 To 1
            AddGridRow(gr)

            lbl = ""
            Select Case j
                Case 0 : lbl = "Allow Multiple Picks"
                Case 1 : lbl = "Pick Only Once"
            End Select

            opt = GetOptionsRadioButton(lbl)
            opt.Tag = Format(j)
            opt.GroupName = "MultiType"
            ' SinglePlayer is compared with the loop index, so 0 means multiple picks are allowed
            ' and 1 means a player can be picked only once.
            opt.IsChecked = glDraft.SinglePlayer = j
            AddHandler opt.Checked, AddressOf Draft_Multi_Checked
            Grid.SetRow(opt, gr.RowDefinitions.Count - 1)
            gr.Children.Add(opt)

            AddGridRow(gr)

            Select Case j
                Case 0 : AddGridTB(gr, "A player can be selected more than once if he appears in multiple years.", _
                        glGlobal.fBrush, gr.RowDefinitions.Count - 1, 0, "IW-", 16)
                Case 1 : AddGridTB(gr, "A player can only be selected once. All other records for him will then be removed.", _
                        glGlobal.fBrush, gr.RowDefinitions.Count - 1, 0, "IW-", 16)
            End Select
        Next

        gr = AddGridStructureOption("Draft Length", g_OptionsList, glSeasonW)

        STK = New StackPanel : STK.Orientation = Orientation.Horizontal
        AddGridRow(gr)
        Grid.SetRow(STK, 1)
        gr.Children.Add(STK)

        AddStkTB(STK, "Maximum Rounds", 0)

        tb = GetTextBox()
        tb.TextAlignment = TextAlignment.Right
        tb.HorizontalAlignment = HorizontalAlignment.Left
        tb.Width = glSeasonW.ActualWidth / 30
        ' The text box is filled before its TextChanged handler is attached, so showing the stored
        ' value does not write it back.
        tb.Text = glDraft.MaxRounds
        AddHandler tb.TextChanged, AddressOf Draft_MaxRounds_Change
        STK.Children.Add(tb)

        gr = AddGridStructureOption("PV Limit", g_OptionsList, glSeasonW)

        STK = New StackPanel : STK.Orientation = Orientation.Horizontal
        AddGridRow(gr)
        AddGridRow(gr)
        Grid.SetRow(STK, 1)
        gr.Children.Add(STK)

        AddStkTB(STK, "PV Limit", 0)

        tb = GetTextBox()
        tb.TextAlignment = TextAlignment.Right
        tb.HorizontalAlignment = HorizontalAlignment.Left
        tb.Width = glSeasonW.ActualWidth / 30
        tb.Text = glDraft.PVTgt
        AddHandler tb.TextChanged, AddressOf Draft_PVLimit_Change
        STK.Children.Add(tb)

        AddGridTB(gr, "This target is informational only.  The draft will not restrict selections above this target, and AI teams will not draft to this total", _
               glGlobal.fBrush, gr.RowDefinitions.Count - 1, 0, "IW-", 16)

        gr = AddGridStructureOption("Target Games", g_OptionsList, glSeasonW)

        STK = New StackPanel : STK.Orientation = Orientation.Horizontal
        AddGridRow(gr)
        AddGridRow(gr)
        Grid.SetRow(STK, 1)
        gr.Children.Add(STK)

        AddStkTB(STK, "Games", 0)

        tb = GetTextBox()
        tb.TextAlignment = TextAlignment.Right
        tb.HorizontalAlignment = HorizontalAlignment.Left
        tb.Width = glSeasonW.ActualWidth / 30
        ' A zero game count is replaced with 16 and written into glDraft itself, so the default is
        ' kept even if the user never edits the box.
        If glDraft.Games = 0 Then glDraft.Games = 16  'Set default value
        tb.Text = glDraft.Games
        AddHandler tb.TextChanged, AddressOf Draft_Games_Change
        STK.Children.Add(tb)

        AddGridTB(gr, "This target should be the number of games each team will play.  It will be used by the AI when filling rosters", _
               glGlobal.fBrush, gr.RowDefinitions.Count - 1, 0, "IW-", 16)

        'draft pick grid
        g_Picks = New Grid
        Grid.SetColumn(g_Picks, 1)
        glSeasonW.g_DraftStart.Children.Add(g_Picks)
        ShowPickGrid()

        g_Order = New Grid
        Grid.SetColumn(g_Order, 2)
        glSeasonW.g_DraftStart.Children.Add(g_Order)
        ShowOrderGrid()

        stk_Buttons = New StackPanel
        stk_Buttons.Orientation = Orientation.Vertical
        stk_Buttons.Margin = New Thickness(0, GetThickness(10), 0, 0)
        stk_Buttons.HorizontalAlignment = HorizontalAlignment.Center
        Grid.SetRow(stk_Buttons, 0) : Grid.SetColumn(stk_Buttons, 3)
        glSeasonW.g_DraftStart.Children.Add(stk_Buttons)
        ShowDraftButtons()

    End Sub

    Public Sub Draft_PVLimit_Change(ByVal sender As Object, ByVal e As Controls.TextChangedEventArgs)
        e.Handled = True
        ' Val reads only the leading number, so "12x" stores 12 and empty or non-numeric text
        ' stores 0. Every keystroke updates glDraft at once.
        glDraft.PVTgt = Val(sender.text)
    End Sub

    Public Sub Draft_Games_Change(ByVal sender As Object, ByVal e As Controls.TextChangedEventArgs)
        e.Handled = True
        glDraft.Games = Val(sender.text)
    End Sub

    Public Sub Draft_MaxRounds_Change(ByVal sender As Object, ByVal e As Controls.TextChangedEventArgs)
        e.Handled = True
        glDraft.MaxRounds = Val(sender.text)
    End Sub

    Public Sub ShowDraftButtons()
        Dim j As Integer
        Dim OK As Boolean
        Dim gr As Grid

        ' Rebuilt on every order change, so the Start/Resume choice always reflects the current
        ' slot state.
        stk_Buttons.Children.Clear()

        OK = True
        For j = 1 To glTeamDB.Count - 1
            ' In a single-team draft every slot is forced to team 1 before validation, so OK
            ' always stays True in that mode.
            If glDraft.SingleTeam Then glDraft.Order(j) = 1
            ' One empty slot (team 0) is enough to withhold the Start or Resume button.
            If glDraft.Order(j) = 0 Then OK = False
        Next

        gr = New Grid

        If glDraft.SingleTeam = False Then
            gr = AddGridStructureOption("Draft Order", stk_Buttons, glSeasonW)

            AddGridRow(gr)
            gr.Children.Add(AddButton("Random Order", "", 84, gr.RowDefinitions.Count - 1))

            AddGridRow(gr)
            AddGridTB(gr, "This will clear the current order and randomly place all teams in order with one pick each.", glGlobal.fBrush, gr.RowDefinitions.Count - 1, 0, "IW-", 16)

        End If

        gr = AddGridStructureOption("Start Draft", stk_Buttons, glSeasonW)

        AddGridRow(gr)

        ' A draft that has not started offers Start; a draft already under way offers Resume with
        ' the edited order instead.
        If glDraft.Started = False Then
            If OK = True Then
                AddGridTB(gr, "This will put all players into the draft pool and move to the 1st pick of the 1st round.", glGlobal.fBrush, gr.RowDefinitions.Count - 1, 0, "IW-", 16)
                AddGridRow(gr)
                gr.Children.Add(AddButton("Start Draft", "", 80, gr.RowDefinitions.Count - 1))
            Else
                AddGridTB(gr, "You need to fill all draft order slots before you can start the actual draft.", glGlobal.fBrush, gr.RowDefinitions.Count - 1, 0, "IW-", 16)
            End If
            AddGridRow(gr)
        Else
            If OK = True Then
                stk_Buttons.Children.Add(AddButton("Resume Draft", "", 80, gr.RowDefinitions.Count - 1))

                AddGridTB(gr, "This will resume the draft with the new order.", Brushes.Black, gr.RowDefinitions.Count - 1, 0, "I.", 11)
            Else
                AddGridTB(gr, "You need to fill all draft order slots before you can resume draft.", glGlobal.fBrush, gr.RowDefinitions.Count - 1, 0, "IW-", 16)
            End If
        End If

        If glDraft.SingleTeam = False Then

            gr = AddGridStructureOption("Team Selection Instructions", stk_Buttons, glSeasonW)

            AddGridRow(gr)
            AddGridTB(gr, " - To allocate a draft position to a team, click their name on the team list and then click the draft position.", _
                      glGlobal.fBrush, gr.RowDefinitions.Count - 1, 0, "IW-", 16)
            AddGridRow(gr)
            AddGridTB(gr, " - To remove a team from the draft order, click the name in the desired position.", _
                       glGlobal.fBrush, gr.RowDefinitions.Count - 1, 0, "IW-", 16)
            AddGridRow(gr)
            AddGridTB(gr, " - The team display will indicate how many draft picks each team has been allocated in the round.", _
                       glGlobal.fBrush, gr.RowDefinitions.Count - 1, 0, "IW-", 16)
            AddGridRow(gr)
            AddGridTB(gr, " - At the completion of each round, you have the opportunity to return to this screen to amend the draft order.", _
                      glGlobal.fBrush, gr.RowDefinitions.Count - 1, 0, "IW-", 16)

        End If

    End Sub

    Public Sub Draft_Cancel()

        ' A single-team draft has its whole year folder under the season directory deleted.
        ' Otherwise the season is reloaded and the draft record is written back with PastSetup
        ' cleared.
        If glDraft.SingleTeam Then
            If IO.Directory.Exists(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year) = True Then
                DeleteDirectory(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year)
            End If
        Else
            LoadSaveSeason(False, False)

            glDraft.PastSetup = False
            LSBinary(glDraft, glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\" & "draft.s10", False)

        End If

        ' The year is cleared only after the paths above have been built from it.
        glGlobal.Year = "" : glGlobal.Drafting = False

        HideShow(0)
    End Sub

    Public Sub ShowOrderGrid()
        Dim j As Integer
        Dim prior As Integer
        Dim lbl As String

        ' Row 0 holds the header and rows 1 to Count-1 hold one slot each.
        SetGrid(g_Order, glTeamDB.Count + 1, 2, 0, "19")

        g_Order.Children.Clear()
        g_Order.VerticalAlignment = VerticalAlignment.Top
        Grid.SetColumn(g_Order, 2)

        If glDraft.SingleTeam = False Then

            AddGridTB(g_Order, "Draft Order", glGlobal.hbrush, 0, 1, "L", 16, , 2)

            lbl = ""
            For j = 1 To glTeamDB.Count - 1

                lbl = ""
                ' A slot holding 0 is shown with a blank team name.
                If glDraft.Order(j) > 0 Then lbl = fGetYearTeam(glDraft.Order(j), False)

                AddGridTB(g_Order, Format(j) & "  ", glGlobal.fBrush, j, 0, "RI", 12)
                AddGridTB(g_Order, "   " & lbl, glGlobal.fBrush, j, 1, "L=", 16)

                ' The last child added is the slot's name cell, cast to Border. Its Tag stores the
                ' slot number that DraftOrder_Click reads.
                Dim b As Border = g_Order.Children(g_Order.Children.Count - 1)
                AddHandler b.MouseDown, AddressOf DraftOrder_Click
                b.Tag = j
            Next

        End If

        ' Refreshing the buttons here keeps the Start/Resume check in step with every change to
        ' the order.
        ShowDraftButtons()

    End Sub

    Public Sub DraftOrder_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim j As Integer

        j = Val(CType(sender, FrameworkElement).Tag)

        ' An empty slot takes the selected team, or stays 0 if none is selected. A filled slot is
        ' cleared whatever is selected. For example, selecting team 5 and clicking empty slot 3
        ' sets Order(3)=5.
        If glDraft.Order(j) = 0 Then
            glDraft.Order(j) = mSel
        Else
            glDraft.Order(j) = 0
        End If

        ' The selection is used only once, so each team-then-slot click pair assigns exactly one
        ' slot.
        mSel = 0
        ShowPickGrid()
        ShowOrderGrid()

    End Sub

    Public Sub DraftPick_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim j As Integer

        j = Val(CType(sender, FrameworkElement).Tag)

        ' Clicking the selected team again deselects it; clicking another team moves the selection
        ' to it.
        If mSel = j Then
            mSel = 0
        Else
            mSel = j
        End If

        ShowPickGrid()
        ShowOrderGrid()

    End Sub

    Public Sub ShowPickGrid()
        Dim j As Integer, k As Integer
        Dim n As Integer
        Dim prior As Integer
        Dim lbl As String
        Dim f As Integer
        Dim s As String
        Dim fb As Media.Brush

        ' Counts are refreshed first so the numbers beside each team match the current order.
        SetPickCount()

        g_Picks.Children.Clear()
        g_Picks.VerticalAlignment = VerticalAlignment.Top
        Grid.SetColumn(g_Picks, 1)

        If glDraft.SingleTeam = False Then
            SetGrid(g_Picks, glTeamDB.Count, 2, 0, "15")
            lbl = ""
            AddGridTB(g_Picks, "Team Picks", glGlobal.hbrush, 0, 1, "L", 16, , 2)

            For j = 1 To glTeamDB.Count - 1
                ' Rows follow the glGlobal.TeamSort order, so k is the team number while j is only
                ' the row position.
                k = glGlobal.TeamSort(j)

                lbl = "-"
                If mPicks(k) > 0 Then lbl = Format(mPicks(k))
                n = 16
                fb = glGlobal.fBrush
                s = ""

                If k = mSel Then s = "B"
                ' While a team is selected, its row is set in bold and every other team name is
                ' drawn with the disabled brush.
                If mSel > 0 And k <> mSel Then fb = New SolidColorBrush(glSkin.Disable)

                AddGridTB(g_Picks, lbl, glGlobal.fBrush, j, 0, "CI" & s, 14)
                AddGridTB(g_Picks, fGetYearTeam(k, False), fb, j, 1, "L" & s, n)

                ' Only the team-name cell gets the click handler. Its Tag holds the team number as
                ' text, which DraftPick_Click stores in mSel.
                Dim b As TextBlock = g_Picks.Children(g_Picks.Children.Count - 1)
                AddHandler b.MouseDown, AddressOf DraftPick_Click
                b.Tag = Format(k)
            Next
        End If

    End Sub


    Public Sub Draft_Type_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim tg As Object, v As Double
        ' The tag is read from e.Source, the radio button that was checked. Val turns its text
        ' index back into the numeric type.
        tg = CType(e.Source, FrameworkElement).Tag
        glDraft.Type = Val(tg)
    End Sub
    Public Sub Draft_Multi_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim tg As Object, v As Double
        tg = CType(e.Source, FrameworkElement).Tag
        glDraft.SinglePlayer = Val(tg)
    End Sub


    Public Sub Draft_Start_Click()
        Mouse.OverrideCursor = Cursors.Wait
        glDraft.PastSetup = True
        ' PastSetup is set in both cases. StartDraft runs only for a new draft, so resuming keeps
        ' the existing draft state and goes straight to the main draft view.
        If glDraft.Started = False Then
            StartDraft()
        End If
        ShowMainDraft()
        Mouse.OverrideCursor = Nothing
    End Sub

    Public Sub RandomDraft_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim ord() As Object, j As Integer, q As Integer
        Dim A As Integer, B As Integer, X As Integer

        e.Handled = True
        ' ord starts as the identity order 1 to Count-1, with index 0 unused.
        ReDim ord(glTeamDB.Count - 1)
        For j = 1 To glTeamDB.Count - 1
            ord(j) = j
        Next

        ' Count-1 random swaps shuffle ord, and each swap only exchanges two entries. With 4
        ' teams, swapping positions 1 and 3 turns {_,1,2,3,4} into {_,3,2,1,4}.
        For j = 1 To glTeamDB.Count - 1
            A = fRand(glTeamDB.Count - 1)
            B = fRand(glTeamDB.Count - 1)
            X = 0
            X = ord(A) : ord(A) = ord(B) : ord(B) = X
        Next

        ' Each team receives one slot, so each count is set to 1. ShowPickGrid then recounts them
        ' from the new order.
        For j = 1 To glTeamDB.Count - 1
            glDraft.Order(j) = ord(j)
            mPicks(j) = 1
        Next

        ShowPickGrid()
        ShowOrderGrid()

    End Sub

End Module
