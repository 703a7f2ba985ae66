' Builds a summary screen in the season window: a header, a numbered menu of eight views with a
' data-set drop-down, and, for view 1, a four-column page of career leaders, season leaders, title
' counts and top games. glGlobal.EncMenu picks the view and glGlobal.EncSummaryShowing picks the
' data set. Menu clicks and drop-down changes store their value and call ShowEncSummaryMenu, which
' rebuilds the menu and then the chosen view. The Find functions scan the stats collections and
' return colon-joined indices of the leaders. The Show functions split those indices and lay out
' four grid rows per leader.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Display_Enc_Summary
    ''' <summary>
    ''' Entry point for the screen: the header is drawn first, then the menu and the current view.
    ''' </summary>
    Public Sub ShowEncSummary() ' SHOW1 'IG 'IP 'IC 'IPF

        Call DisplayEncSummaryHeader()
        Call ShowEncSummaryMenu()

    End Sub

    Public Sub DisplayEncSummaryHeader() ' SHOW2 'IG 'IP 'IC 'IPF

        ' The label reads the value of glGlobal.Enc followed by " Summary".
        glSeasonW.lblEncsummaryName.Content = glGlobal.Enc & " Summary"
        glSeasonW.lblEncsummaryName.FontSize = GetFontSize(20)
        Call SetHeader(glSeasonW.bdrEncSummary, True, glSeasonW.imgEncsummaryLogo)

        ' The logo gets a fixed tag and a hand cursor so it looks clickable; what the tag triggers
        ' is handled elsewhere.
        glSeasonW.imgEncsummaryLogo.Tag = "210702"
        glSeasonW.imgEncsummaryLogo.Cursor = Cursors.Hand
    End Sub

    ''' <summary>
    ''' Redraw routine called after every menu or filter change, so any view switch rebuilds the
    ''' whole menu and page.
    ''' </summary>
    Public Sub ShowEncSummaryMenu() ' SHOWEC4 'IG 'IP 'IC 'IPF

        ' The wait cursor stays on while the controls are rebuilt and is cleared at the end.
        Mouse.OverrideCursor = Cursors.Wait

        Call DisplayEncSummaryMenu()

        ' Views 2 and 5 share one routine and differ only by the flag, as do views 6 and 7. Any
        ' value outside 1 to 8 redraws just the menu.
        Select Case glGlobal.EncMenu
            Case 1
                Call ShowEncSummaryPage()
            Case 2
                Call ShowEncSummaryRecordsLeaders(True)
            Case 3
                Call ShowEncSummaryRecordsSeasonOff()
            Case 4
                Call ShowEncSummaryRecordsSeasonDef()
            Case 5
                Call ShowEncSummaryRecordsLeaders(False)
            Case 6
                Call ShowEncSummaryRecordsGame(True)
            Case 7
                Call ShowEncSummaryRecordsGame(False)
            Case 8
                Call ShowEncSummaryRecordsGameInd()
        End Select

        Mouse.OverrideCursor = Nothing

    End Sub

    ''' <summary>
    ''' Rebuilds the menu strip from scratch, then appends a drop-down for choosing which data set
    ''' the views read.
    ''' </summary>
    Public Sub DisplayEncSummaryMenu() ' SHOWEC2 'IG 'IP 'IC 'IPF

        Dim sCMD() As String
        ' The eight labels are numbered by position: label x is shown as menu x + 1, so their
        ' order must match the Select Case in ShowEncSummaryMenu.
        sCMD = Split( _
                "Summary*Career Leaders*Season Offense*Season Defense" & _
                 "*Season Leaders*Game Offense*Game Defense*Game Leaders", "*")

        ' The strip is cleared first, so repeated redraws do not stack duplicate buttons.
        glSeasonW.stk_EncSummaryMenu.Children.Clear()

        For x = 0 To UBound(sCMD)
            ' Only the button whose position equals EncMenu - 1 is passed True, e.g. EncMenu 3
            ' highlights "Season Defense" at position 2. Width is one fifteenth of the window,
            ' e.g. 1500 px gives 100.
            glSeasonW.stk_EncSummaryMenu.Children.Add( _
                    MenuBorder(Format(x + 1), sCMD(x), (x = glGlobal.EncMenu - 1), "ENCSUMMARY", CInt(glSeasonW.ActualWidth / 15), 0, False))
        Next

        ' IF Regular Season has been played and the Championship has been played
        ' show dropdown to show Summary outputs for not just Regular Season but
        ' also Playoffs and Championship game

        Dim cbComboBox As New ComboBox
        cbComboBox = GetNewComboBox()
        cbComboBox.Background = New SolidColorBrush(glSkin.Back_L)
        cbComboBox.Margin = New Thickness(2)
        cbComboBox.FontSize = GetFontSize(14)
        cbComboBox.Foreground = Brushes.Black

        Dim cbItem As New ComboBoxItem
        cbComboBox.MinWidth = glSeasonW.ActualWidth / 10
        ' The box built just above is replaced here, so only this second box and its settings
        ' reach the menu.
        cbComboBox = GetNewComboBox()
        cbComboBox.Background = New SolidColorBrush(glSkin.Back_L)
        cbComboBox.Margin = New Thickness(2)
        cbComboBox.FontSize = GetFontSize(14)
        cbComboBox.Foreground = Brushes.Black

        cbItem = New ComboBoxItem
        cbComboBox.MinWidth = glSeasonW.ActualWidth / 10
        ' The list may open to three quarters of the window height.
        cbComboBox.MaxDropDownHeight = glSeasonW.ActualHeight * 0.75

        Dim Items As String() = Split("Regular Season", "*")

        ' A positive first playoff top-game entry counts as playoff data existing. In that case
        ' "Playoffs" is offered, and the game views 6 to 8 also offer "Championship Game".
        If glEncFranchises(0).TopGamesPO(0, 0) > 0 Then
            Items = Split("Regular Season*Playoffs", "*")
            Select Case glGlobal.EncMenu
                Case 6 To 8
                    Items = Split("Regular Season*Playoffs*Championship Game", "*")
            End Select
        Else
            ' Without playoff data only "Regular Season" exists, so the choice is forced back to
            ' index 0 to stay in range.
            glGlobal.EncSummaryShowing = 0
        End If

        ' Index 2 exists only in the game views. Elsewhere a stored 2 is lowered to 1, so
        ' SelectedIndex below never points past the two-item list.
        Select Case glGlobal.EncMenu
            Case 6, 7, 8
            Case Else
                If glGlobal.EncSummaryShowing = 2 Then
                    glGlobal.EncSummaryShowing = 1
                End If
        End Select

        For x = 0 To UBound(Items)
            cbItem = New ComboBoxItem
            cbItem.FontSize = GetFontSize(14)
            cbItem.Margin = New Thickness(2, 2, 5, 2)
            cbItem.Background = New SolidColorBrush(glSkin.Back_VD)

            cbItem.Content = Items(x)
            cbComboBox.Tag = "0001"
            cbComboBox.Items.Add(cbItem)
        Next

        ' The selection is set before the handler is attached, so building the box does not fire
        ' EncSummaryPOFilter and start a redraw loop.
        cbComboBox.SelectedIndex = glGlobal.EncSummaryShowing
        AddHandler cbComboBox.SelectionChanged, AddressOf EncSummaryPOFilter

        glSeasonW.stk_EncSummaryMenu.Children.Add(cbComboBox)

    End Sub

    ''' <summary>
    ''' Handles a drop-down change. The new index becomes EncSummaryShowing: 0 regular season, 1
    ''' playoffs, 2 championship game. Then the whole menu and view are rebuilt.
    ''' </summary>
    Public Sub EncSummaryPOFilter(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) 'IG

        Dim sTag As String = CType(sender, FrameworkElement).Tag
        e.Handled = True
        ' A negative index means nothing is selected, and that is ignored rather than stored.
        If sender.selectedindex < 0 Then
            Exit Sub
        End If
        glGlobal.EncSummaryShowing = sender.selectedindex
        Call ShowEncSummaryMenu()

    End Sub

    ''' <summary>
    ''' Handles a menu button click. The clicked element's Tag is read as the menu number and the
    ''' screen is redrawn.
    ''' </summary>
    Public Sub EncSummaryMenu_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) 'IG 'IMP

        e.Handled = True
        ' Val turns a non-numeric Tag into 0, which matches no view and leaves only the menu
        ' drawn.
        glGlobal.EncMenu = Val(CType(sender, FrameworkElement).Tag)
        Call ShowEncSummaryMenu()

    End Sub

    ''' <summary>
    ''' Draws view 1 into the content panel as four equal columns. Column 0 holds career leaders,
    ''' column 1 season leaders, column 2 titles and column 3 top games.
    ''' </summary>
    Public Sub ShowEncSummaryPage() ' SHOWEC5 'IG 'IP 'IC 'IPF


        With glSeasonW.dp_EncSummaryStuff
            .Children.Clear()

            Dim grdMain As Grid
            Dim stkMain As StackPanel

            Dim grdMainW As Integer

            'MAIN GRID
            grdMain = New Grid
            ' The grid takes 3/3.2 of the window, e.g. 1600 px gives 1500.
            grdMain.Width = glSeasonW.ActualWidth / 3.2 * 3

            ' The integer width is capped at MaxWidth when one is set, and each column panel is
            ' sized from that capped value.
            grdMainW = CInt(grdMain.Width)
            If grdMain.Width > grdMain.MaxWidth Then
                grdMainW = CInt(grdMain.MaxWidth)
            End If

            grdMain.Margin = New Thickness(5)

            grdMain.ColumnDefinitions.Add(New ColumnDefinition)
            grdMain.ColumnDefinitions.Add(New ColumnDefinition)
            grdMain.ColumnDefinitions.Add(New ColumnDefinition)
            grdMain.ColumnDefinitions.Add(New ColumnDefinition)

            grdMain.ColumnDefinitions(0).Width = New GridLength(24, GridUnitType.Star)
            grdMain.ColumnDefinitions(1).Width = New GridLength(24, GridUnitType.Star)
            grdMain.ColumnDefinitions(2).Width = New GridLength(24, GridUnitType.Star)
            grdMain.ColumnDefinitions(3).Width = New GridLength(24, GridUnitType.Star)
            grdMain.HorizontalAlignment = Windows.HorizontalAlignment.Center

            stkMain = New StackPanel
            ' Each panel gets 24% of the grid width, e.g. 1500 gives 360, slightly under a quarter
            ' to leave room for margins.
            stkMain.Width = grdMainW * 0.24
            stkMain.Margin = New Thickness(5)
            DockPanel.SetDock(stkMain, Dock.Top)
            stkMain.HorizontalAlignment = Windows.HorizontalAlignment.Center
            stkMain.Children.Add(TitleBorder("CAREER LEADERS", False))
            stkMain.Children.Add(ShowEncCoachCareerWins(False))
            ' Only stats 1, 2, 3, 7, 8 and 9 are shown. Numbers 4 to 6 are passed over, though
            ' ShowEncPlayerSummaryStats has titles for them.
            For x = 1 To 9
                Select Case x
                    Case 1, 2, 3, 7, 8, 9 'PASSING YDS - RUSHING YDS - RECEIVING YDS - TOTAL POINTS - SACKS - INTERCEPTIONS
                        stkMain.Children.Add(ShowEncPlayerSummaryStats(x, False))
                End Select
            Next
            grdMain.Children.Add(stkMain)

            stkMain = New StackPanel
            stkMain.Margin = New Thickness(5)
            DockPanel.SetDock(stkMain, Dock.Top)
            stkMain.HorizontalAlignment = Windows.HorizontalAlignment.Center
            stkMain.Width = grdMainW * 0.24
            Grid.SetColumn(stkMain, 2)

            stkMain.Children.Add(ShowEncSummaryAwards)
            grdMain.Children.Add(stkMain)

            stkMain = New StackPanel
            stkMain.Margin = New Thickness(5)
            stkMain.HorizontalAlignment = Windows.HorizontalAlignment.Center
            DockPanel.SetDock(stkMain, Dock.Top)
            stkMain.Width = grdMainW * 0.24
            Grid.SetColumn(stkMain, 1)
            stkMain.Children.Add(TitleBorder("SEASON LEADERS", False))
            stkMain.Children.Add(ShowEncCoachCareerWins(True))

            For x = 1 To 9
                Select Case x
                    Case 1, 2, 3, 7, 8, 9 'PASSING YDS - RUSHING YDS - RECEIVING YDS - TOTAL POINTS - SACKS - INTERCEPTIONS
                        stkMain.Children.Add(ShowEncPlayerSummaryStats(x, True))
                End Select
            Next
            grdMain.Children.Add(stkMain)

            stkMain = New StackPanel
            stkMain.Margin = New Thickness(5)
            stkMain.HorizontalAlignment = Windows.HorizontalAlignment.Center
            DockPanel.SetDock(stkMain, Dock.Top)
            stkMain.Width = grdMainW * 0.24
            Grid.SetColumn(stkMain, 3)
            ' Index 0 is most points scored and 1 is largest winning margin. A title and game are
            ' added only when that entry is positive.
            For x = 0 To 1
                ' Only a value of 1 reads the playoff game table. Both 0 and 2 read the
                ' regular-season table and use ShowEncGame.
                If glGlobal.EncSummaryShowing = 1 Then
                    If glEncFranchises(0).TopGamesPO(x, 0) > 0 Then
                        Dim sCMD = Split("MOST POINTS SCORED*LARGEST WINNING MARGIN", "*")
                        stkMain.Children.Add(TitleBorder(sCMD(x), False))
                        stkMain.Children.Add(ShowEncGameP(glEncFranchises(0).TopGamesPO(x, 0)))
                    End If
                Else
                    If glEncFranchises(0).TopGames(x, 0) > 0 Then
                        Dim sCMD = Split("MOST POINTS SCORED*LARGEST WINNING MARGIN", "*")
                        stkMain.Children.Add(TitleBorder(sCMD(x), False))
                        stkMain.Children.Add(ShowEncGame(glEncFranchises(0).TopGames(x, 0)))
                    End If
                End If
            Next
            grdMain.Children.Add(stkMain)

            .Children.Add(grdMain)

        End With

    End Sub

    ''' <summary>
    ''' Counts titles per franchise from the standings and lists franchises by count. A "N WINS"
    ''' heading appears whenever the count changes, and each franchise gets a name row and a row of
    ''' its title years.
    ''' </summary>
    Public Function ShowEncSummaryAwards() As Border
        Dim bdr As New Border
        bdr.Visibility = Visibility.Visible
        bdr.Background = GetSkinBrushTBD()
        bdr.VerticalAlignment = VerticalAlignment.Top
        bdr.Background.Opacity = 0.6
        Dim grdMain As New Grid
        bdr.Child = grdMain
        bdr.Margin = New Thickness(GetThickness(3))
        bdr.Padding = New Thickness(GetThickness(5))

        ' The three parallel arrays are reset on each call and used from index 1; slot 0 stays
        ' empty.
        TitleF = New Integer(0) {}
        TitleY = New String(0) {}
        TitleN = New Integer(0) {}


        Dim iTotalConf As Integer = 0
        For x = 0 To glEncStandings.Count - 1
            With glEncStandings.Item(x)
                ' A row counts as one title when it has a year, Opp is 0 and its fourth
                ' playoff-position entry is 1.
                If .Year > 0 And .Opp = 0 And .PlayoffPos(3) = 1 Then
                    Dim bFound As Boolean = False
                    ' Linear search for the franchise already listed. On a match the count goes up
                    ' and the year is appended, e.g. "1998, 2003".
                    For z = 1 To iTotalConf
                        If TitleF(z) = .FID Then
                            TitleN(z) += 1
                            TitleY(z) &= ", " & Format(glEncYear(.Year).Year)
                            bFound = True
                            Exit For
                        End If
                    Next
                    ' A new franchise grows all three arrays by one with ReDim Preserve so earlier
                    ' entries are kept.
                    If bFound = False Then
                        iTotalConf += 1
                        ReDim Preserve TitleF(iTotalConf)
                        ReDim Preserve TitleY(iTotalConf)
                        ReDim Preserve TitleN(iTotalConf)
                        TitleF(iTotalConf) = .FID
                        TitleN(iTotalConf) += 1
                        TitleY(iTotalConf) = Format(glEncYear(.Year).Year)
                    End If
                End If
            End With

        Next

        Dim bOrder As Boolean = False
        Dim sT As String
        Dim iT As Integer
        ' Bubble sort that repeats until a full pass makes no swap. Higher counts go first, e.g.
        ' counts 2,3 swap to 3,2. Equal counts are ordered by AKA, smaller string first. All three
        ' arrays swap together to stay aligned.
        Do
            bOrder = True
            For x = 1 To iTotalConf - 1
                Dim bSwap As Boolean = False
                If TitleN(x) < TitleN(x + 1) Then
                    bSwap = True
                End If
                If TitleN(x) = TitleN(x + 1) Then
                    If glEncFranchises(TitleF(x)).AKA > glEncFranchises(TitleF(x + 1)).AKA Then
                        bSwap = True
                    End If
                End If
                If bSwap = True Then
                    sT = TitleY(x)
                    TitleY(x) = TitleY(x + 1)
                    TitleY(x + 1) = sT
                    iT = TitleF(x)
                    TitleF(x) = TitleF(x + 1)
                    TitleF(x + 1) = iT
                    iT = TitleN(x)
                    TitleN(x) = TitleN(x + 1)
                    TitleN(x + 1) = iT
                    bOrder = False
                End If
            Next
        Loop Until bOrder = True


        ' Starts with a single row and column; each line below adds a row and writes to the last
        ' one via RowDefinitions.Count - 1.
        SetGrid(grdMain, 1, 1, 0, "1")

        Dim cWins As Integer = 0

        AddGridTB(grdMain, "TITLES", glGlobal.hbrush, 0, 1, "CB", , 1, 1)
        For x = 1 To iTotalConf
            ' cWins starts at 0, so the first franchise always opens a heading, and a heading is
            ' added only when the count changes in the sorted list.
            If TitleN(x) <> cWins Then
                cWins = TitleN(x)
                AddGridRow(grdMain)
                AddGridTB(grdMain, Format(cWins) & " WINS", glGlobal.hbrush, grdMain.RowDefinitions.Count - 1, 0, "CB", , 1, 1)
            End If
            Dim sT0 As String = glEncFranchises(TitleF(x)).AKA
            AddGridRow(grdMain)
            AddGridTB(grdMain, sT0, glGlobal.fBrush, grdMain.RowDefinitions.Count - 1, 0, "CB", , 1, 1, TitleF(x), , 107)
            AddGridRow(grdMain)
            AddGridTB(grdMain, TitleY(x), glGlobal.fBrush, grdMain.RowDefinitions.Count - 1, 0, "CIW", , 1, 1)
        Next

        Return bdr

    End Function

    ''' <summary>
    ''' Returns the leader indices, joined by ":", for the stat chosen by iW (1 to 9) in either
    ''' season rows (bYear True) or career rows. It returns "" when no row has a value above zero.
    ''' </summary>
    Public Function FindEncPlayerSummaryStats(ByVal iW As Integer, ByVal bYear As Boolean) As String ' SHOWG5P

        Dim [sTop] As String = ""

        Dim iTop As Long = 0

        Dim epTemp As New c_EncPlayerStats
        Dim iC As Integer = glEncPlayerStats.Count - 1
        ' Only EncSummaryShowing 1 switches to the playoff list. Both 0 and 2 read the
        ' regular-season list, and index 0 of either list is never scanned.
        If glGlobal.EncSummaryShowing = 1 Then
            iC = glEncPlayerStatsPO.Count - 1
        End If
        For ePJ = 1 To iC
            If glGlobal.EncSummaryShowing = 1 Then
                epTemp = glEncPlayerStatsPO(ePJ)
            Else
                epTemp = glEncPlayerStats(ePJ)
            End If
            With epTemp
                ' Season rows need both a year and a franchise, and career rows need neither, so
                ' mixed rows are left out of both searches.
                If (.Year > 0 And bYear = True And .Franchise > 0) Or (.Year = 0 And bYear = False And .Franchise = 0) Then
                    ' iW selects a three-character slice of the string: it starts at 1 + (iW - 1)
                    ' * 3, e.g. iW 7 reads characters 19 to 21. The slice becomes the Data index.
                    Dim iIndex As Integer = Val(Mid("004011079006013081112024020", 1 + ((iW - 1) * 3), 3))
                    If .Data(iIndex) > iTop Then
                        [sTop] = Format(ePJ)
                        iTop = .Data(iIndex)
                    ' Ties are appended only once iTop is positive. For example, values 5, 8, 8 at
                    ' indices 3, 4, 6 give "4:6", while rows that are all zero leave the result
                    ' empty.
                    ElseIf .Data(iIndex) = iTop And iTop > 0 Then
                        [sTop] &= ":" & Format(ePJ)

                    End If

                End If
            End With
        Next


        Return [sTop]

    End Function

    ''' <summary>
    ''' Builds one leader box for stat iW. It has a title row, then four rows per tied leader: name,
    ''' value, team and year. A photo spans the first three of those rows in column 0.
    ''' </summary>
    Public Function ShowEncPlayerSummaryStats(ByVal iW As Integer, bYear As Boolean) As Border
        Dim bdr As New Border
        bdr.Visibility = Visibility.Visible
        bdr.Background = GetSkinBrushTBD()
        bdr.VerticalAlignment = VerticalAlignment.Top
        bdr.Background.Opacity = 0.6
        Dim grdMain As New Grid
        bdr.Child = grdMain
        bdr.Margin = New Thickness(GetThickness(3))
        bdr.Padding = New Thickness(GetThickness(5))

        Dim sX() As String
        sX = Split(FindEncPlayerSummaryStats(iW, bYear), ":")
        ' Split of an empty string still returns one empty element, so it is swapped for an empty
        ' array. Then UBound is -1, the grid gets one row and the loop does not run.
        If sX(0) = "" Then sX = New String() {}
        SetGrid(grdMain, 1 + (4 * (UBound(sX) + 1)), 2, 0, "12")

        Dim sW() As String
        sW = Split("PASSING YDS*RUSHING YDS*RECEIVING YDS*PASSING TD*RUSHING TD*RECEIVING TD*TOTAL POINTS*SACKS*INTERCEPTIONS", "*")
        Dim iIndex As Integer = Val(Mid("004011079006013081112024020", 1 + ((iW - 1) * 3), 3))
        AddGridTB(grdMain, sW(iW - 1), glGlobal.hbrush, 0, 1, "CB", , 1, 1)
        For x = 0 To UBound(sX)
            ' Leader x starts at row 4x + 1, e.g. the second leader uses rows 5 to 8.
            Dim iX As Integer = 4 * x
            Dim iZ As Integer = Val(sX(x))

            Dim epTemp As New c_EncPlayerStats
            If glGlobal.EncSummaryShowing = 1 Then
                epTemp = glEncPlayerStatsPO(iZ)
            Else
                epTemp = glEncPlayerStats(iZ)
            End If
            With epTemp
                AddGridTB(grdMain, fGetEncNameP(.ID), glGlobal.fBrush, 1 + iX, 1, "CB", , 1, 1, .ID, , 105)
                ' The team text is looked up by the stat row index together with the current
                ' data-set choice.
                AddGridTB(grdMain, fGetEncPlayerTeam(iZ, glGlobal.EncSummaryShowing), glGlobal.fBrush, 3 + iX, 1, "CW", , 1, 1)
                If bYear Then
                    AddGridTB(grdMain, glEncYear(.Year).Year, glGlobal.fBrush, 4 + iX, 1, "CI", 14, 1, 1)
                Else
                    AddGridTB(grdMain, "   ", glGlobal.fBrush, 4 + iX, 1, "CI", , 1, 1)
                End If

                ' The value shows thousands separators, e.g. 12345 as "12,345", and 0 still shows
                ' "0".
                AddGridTB(grdMain, Format(.Data(iIndex), "#,###,##0"), glGlobal.fBrush, 2 + iX, 1, "CB", 20, 1, 1)
                Dim sPhoto As String = fGetEncPlayerPhoto(.ID, glEncYear(.Year).Year, .Team)
                If sPhoto <> "" Then
                    AddGridImage(grdMain, sPhoto, 1 + iX, 0, 3, 1, CInt(glSeasonW.ActualHeight / 10))
                End If
            End With
        Next

        Return bdr

    End Function

    ''' <summary>
    ''' Builds the coach wins box for season (bYear True) or career leaders. Each tied coach fills
    ''' four rows: name, record, team and year. A photo spans all four.
    ''' </summary>
    Public Function ShowEncCoachCareerWins(ByVal bYear As Boolean) As Border

        Dim bdr As New Border
        bdr.Visibility = Visibility.Visible
        bdr.Background = GetSkinBrushTBD()
        bdr.VerticalAlignment = VerticalAlignment.Top
        bdr.Background.Opacity = 0.6
        Dim grdMain As New Grid
        bdr.Child = grdMain
        bdr.Margin = New Thickness(GetThickness(3))
        bdr.Padding = New Thickness(GetThickness(5))

        Dim sX() As String
        sX = Split(FindCoachSummaryWins(bYear), ":")
        If sX(0) = "" Then sX = New String() {}

        AddGridTB(grdMain, "WINS", glGlobal.hbrush, 0, 1, "CB", , 1, 1)
        ' The row count is 5 + 4 * UBound, which is one title row plus four per coach, e.g. two
        ' coaches give 9 and none gives 1.
        SetGrid(grdMain, 5 + (UBound(sX) * 4), 2, 0, "12")
        For x = 0 To UBound(sX)
            Dim iX As Integer = x * 4
            Dim iZ As Integer = Val(sX(x))
            Dim ecTemp As c_EncCoachStats = glEncCoachStats(iZ)
            With ecTemp
                AddGridTB(grdMain, "WINS", glGlobal.hbrush, 0, 1, "CB", , 1, 1)
                AddGridTB(grdMain, fGetEncCoachName(.CID), glGlobal.fBrush, 1 + iX, 1, "CB", , 1, 1, .CID, , 106)
                Dim sTeam As String = fGetEncCoachTeam(iZ)
                ' The record is wins-losses, with ties added only when above zero, e.g. 120-80-3.
                ' In the playoff view it is replaced by the playoff wins-losses.
                Dim sRec As String = CStr(.Data(0)) & "-" & CStr(.Data(1))
                If .Data(2) > 0 Then
                    sRec &= "-" & CStr(.Data(2))
                End If
                If glGlobal.EncSummaryShowing = 1 Then
                    sRec = CStr(.PORecord(0)) & "-" & CStr(.PORecord(1))
                End If
                AddGridTB(grdMain, sRec, glGlobal.fBrush, 2 + iX, 1, "CB", 20, 1, 1)
                AddGridTB(grdMain, sTeam, glGlobal.fBrush, 3 + iX, 1, "C", , 1, 1)
                If bYear Then
                    AddGridTB(grdMain, glEncYear(.Year).Year, glGlobal.fBrush, 4 + iX, 1, "CI", 14, 1, 1)
                Else
                    AddGridTB(grdMain, "  ", glGlobal.fBrush, 4 + iX, 1, "CI", 14, 1, 1)
                End If

                Dim sPhoto As String = fGetEncCoachPhoto(.CID)
                If sPhoto <> "" Then AddGridImage(grdMain, sPhoto, 1 + iX, 0, 4, 1, CInt(glSeasonW.ActualHeight / 10))

            End With
        Next

        Return bdr

    End Function

    ''' <summary>
    ''' Returns the colon-joined indices of the coaches with the most wins. Only aggregate rows with
    ''' FID, TID and Opp all 0 are searched: season rows (Year &gt; 0) when bYear is True, career
    ''' rows (Year = 0) otherwise.
    ''' </summary>
    Public Function FindCoachSummaryWins(ByVal bYear As Boolean) As String

        Dim iTop As Integer
        Dim [sTop] As String = ""
        For ecPJ = 1 To glEncCoachStats.Count - 1
            With glEncCoachStats.Item(ecPJ)
                If (.Year > 0 And .FID = 0 And .TID = 0 And .Opp = 0 And bYear = True) Or (.FID = 0 And .Year = 0 And .Opp = 0 And .TID = 0 And bYear = False) Then
                    ' A value of 0 ranks by Data(0). Any other value ranks by PORecord(0).
                    If glGlobal.EncSummaryShowing = 0 Then
                        If .Data(0) > iTop Then
                            iTop = .Data(0)
                            [sTop] = Format(ecPJ)
                        ' Unlike the player search, zero ties are kept. If the first matching row
                        ' has 0 wins, it is appended to the empty string as ":5".
                        ElseIf .Data(0) = iTop Then
                            [sTop] &= ":" & Format(ecPJ)
                        End If
                    Else
                        If .PORecord(0) > iTop Then
                            iTop = .PORecord(0)
                            [sTop] = Format(ecPJ)
                        ElseIf .PORecord(0) = iTop Then
                            [sTop] &= ":" & Format(ecPJ)
                        End If
                    End If
                End If
            End With
        Next

        ' Removes the leading ":" that a zero-win first match leaves, so ":5" becomes "5" before
        ' the caller splits it.
        If Left([sTop], 1) = ":" Then
            [sTop] = Right([sTop], Len([sTop]) - 1)
        End If


        Return [sTop]

    End Function

    ''' <summary>
    ''' Parallel arrays filled by ShowEncSummaryAwards, used from index 1: franchise ID, title
    ''' count, and the comma-joined title years for the same franchise.
    ''' </summary>
    Dim TitleF() As Integer
    Dim TitleN() As Integer
    Dim TitleY() As String

End Module
