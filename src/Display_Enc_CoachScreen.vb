' Builds the coach screen in the season window. It draws a header tinted with the colours of the
' franchise where the coach scored highest, then a three-item menu, then a content area chosen by
' glGlobal.CoachMenu. Menu clicks and DisplayEncCoachScreen both store the choice in
' glGlobal.CoachMenu and then call ShowEncCoachScreenMenu, which rebuilds the menu and sends the
' Summary choice to ShowEncCoachScreenSummary. Most panels filter glEncCoachStats rows by which of
' Year, FID, TID and Opp are zero, and treat all-zero fields as career or franchise totals. The
' module-level title arrays are filled by ShowEncCoachAwards and read by the championship-game
' panels, so the awards panel must be built first.
Imports System.Windows.Controls

Module Display_Enc_CoachScreen
    ''' <summary>
    ''' Title names, one per distinct division, conference or championship title. Index 0 is never
    ''' used, so entries run from 1 to UBound.
    ''' </summary>
    Private TitleN() As String
    ''' <summary>
    ''' Years won for the matching TitleN entry, as text joined with ", ", for example "2001, 2004".
    ''' </summary>
    Private TitleY() As String
    ''' <summary>
    ''' Title kind for the matching TitleN entry: 1 = division, 2 = conference, 3 = championship
    ''' game. The kind is the PlayoffPos index it came from.
    ''' </summary>
    Private TitleT() As Integer

    Public Sub DisplayEncCoachScreen(ID As Integer)

        ' The menu choice is stored before any drawing, because ShowEncCoachScreenMenu reads it
        ' both to highlight the menu item and to choose the content panel.
        glGlobal.CoachMenu = ID

        DisplayEncCoachScreenHeader()
        ShowEncCoachScreenMenu()

    End Sub
    ''' <summary>
    ''' Looks only at this coach's own stats rows, through StatsID, and keeps the per-franchise
    ''' total rows (Year 0, Opp 0, FID above 0). It returns the FID with the largest Data(15).
    ''' Example: FID 3 has 40 and FID 7 has 55, so the result is 7. If no row exceeds 0, the result
    ''' is 0.
    ''' </summary>
    Public Function GetBestFranchise(iCID As Integer) As Integer
        Dim Top_FID As Integer
        Dim Top_Value As Integer

        For i = 0 To glEncCoaches(iCID).StatsID.Count - 1
            With glEncCoachStats(glEncCoaches(iCID).StatsID(i))
                If .Year = 0 And .Opp = 0 And .FID > 0 Then
                    ' The strict comparison means a tie keeps the franchise met first in StatsID
                    ' order.
                    If .Data(15) > Top_Value Then
                        Top_Value = .Data(15)
                        Top_FID = .FID
                    End If
                End If
            End With
        Next

        Return Top_FID


    End Function
    Public Sub DisplayEncCoachScreenHeader()

        With glSeasonW
            ' The header takes one fifteenth of the window height, and each of the two header grid
            ' rows below gets half of that.
            .bdrEncCoachScreen.Height = glSeasonW.ActualHeight / 15

            Dim BestFranchise As Integer = GetBestFranchise(glGlobal.Coach)


            Dim bID = glEncFranchises(BestFranchise).BColour
            ' The franchise BColour index is split into red, green and blue by the fRGB helpers to
            ' build the gradient start colour.
            Dim CBrush As System.Windows.Media.Color = Windows.Media.Color.FromRgb(fRGB_R(bID), fRGB_G(bID), fRGB_B(bID))

            Dim sImagefname As String = fGetFranchiseLogo(BestFranchise)

            Dim ptST As New Windows.Point : ptST.X = 0 : ptST.Y = 0
            ' In the brush's default relative coordinates the end point (2,-1) lies outside the
            ' border. The top-right corner (1,0) projects to 2/5 of the way along, and the
            ' bottom-left corner projects before the start, so it keeps the full colour. The fade
            ' toward transparent is therefore only partial.
            Dim ptEN As New Windows.Point : ptEN.X = 2 : ptEN.Y = -1

            .bdrEncCoachScreen.BorderThickness = New Windows.Thickness(GetThickness(2))
            .bdrEncCoachScreen.BorderBrush = GetFranchiseBrushH(BestFranchise)
            .bdrEncCoachScreen.Background = New Windows.Media.LinearGradientBrush(CBrush, System.Windows.Media.Colors.Transparent, ptST, ptEN)


            SetGrid(.g_EncCoachScreen_Header, 2, 10, glSeasonW.ActualHeight / 15 / 2, "1333333333")

            'background shaddow
            Dim myDropShadowEffect As New System.Windows.Media.Effects.DropShadowEffect
            myDropShadowEffect.Opacity = 1
            myDropShadowEffect.ShadowDepth = 0
            myDropShadowEffect.BlurRadius = 9
            myDropShadowEffect.RenderingBias = System.Windows.Media.Effects.RenderingBias.Quality
            myDropShadowEffect.Color = System.Windows.Media.Colors.Black

            AddGridTB(.g_EncCoachScreen_Header, glEncCoaches(glGlobal.Coach).cName & " " & glEncCoaches(glGlobal.Coach).sName, GetFranchiseBrushF(BestFranchise), 0, 1, "CBI", 22, 1, 99)

            ' The logo is added only when fGetFranchiseLogo returned a path.
            If sImagefname <> "" Then
                AddGridImage(.g_EncCoachScreen_Header, sImagefname, 0, 9, 2, 2)
                ' Takes the last child, which is the image that AddGridImage just appended, and
                ' removes its margin.
                CType(.g_EncCoachScreen_Header.Children(.g_EncCoachScreen_Header.Children.Count - 1), FrameworkElement).Margin = New Windows.Thickness(0)
            End If



            .stk_EncCoachScreenMenu.Margin = New Windows.Thickness(0, fGetMargin(0), 0, 0)

        End With

    End Sub
    Public Sub ShowEncCoachScreenMenu()
        ' A wait cursor is shown while the menu and content are rebuilt, and it is cleared at the
        ' end by setting it back to Nothing.
        System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait
        DisplayEncCoachScreenMenu()

        ' The cases match the menu tags "1" to "3". Any other value rebuilds only the menu and
        ' leaves the content area as it was.
        Select Case glGlobal.CoachMenu
            Case 1
                ShowEncCoachScreenSummary()
            Case 2
                Display_Enc_Coach_ByOpp.ShowEncCoachScreenByOpp(True)
            Case 3
                Display_enc_Coach_PO.ShowEncCoachScreenPO()
        End Select


        glSeasonW.cmbTEncCoachScreen.Visibility = Windows.Visibility.Visible

        System.Windows.Input.Mouse.OverrideCursor = Nothing
    End Sub
    Public Sub DisplayEncCoachScreenMenu()


        ' The item order must match the Select Case in ShowEncCoachScreenMenu, because the item at
        ' position i gets tag i + 1.
        Dim Menu = Split("Summary*By Opponent*Playoff Games", "*")
        glSeasonW.stk_EncCoachScreenMenu.Children.Clear()

        For i = 0 To UBound(Menu)
            ' An item is highlighted when its zero-based position equals CoachMenu - 1. Its tag
            ' text, for example "2" for By Opponent, is what EncCoachScreenMenu_Click reads back.
            glSeasonW.stk_EncCoachScreenMenu.Children.Add(MenuBorder(Format(i + 1), Menu(i), i = glGlobal.CoachMenu - 1, "ENCCOACHSCREEN", glSeasonW.ActualWidth / 15))
        Next


    End Sub

    Public Sub EncCoachScreenMenu_Click(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Marking the event handled keeps the click from reaching parent elements.
        e.Handled = True
        ' Val turns the clicked item's tag text into the menu number. Because nothing is checked,
        ' a tag outside 1 to 3 gives a menu that shows no panel.
        glGlobal.CoachMenu = Val(CType(sender, System.Windows.FrameworkElement).Tag)
        ShowEncCoachScreenMenu()

    End Sub
    Public Sub AddEncCoachScreenCombo(Optional ByVal bInGame As Boolean = False)

        Dim iCount As Integer = 0
        Dim iTID As Integer


        With glSeasonW

            .cmbTEncCoachScreen.Items.Clear()
            .cmbTEncCoachScreen.Tag = ""
            .FontSize = GetFontSize(14)


            ' Coaches are listed in glEncCoachSort order starting at index 1. iCount - 1 is
            ' therefore the zero-based combo position of each item.
            For i = 1 To glEncCoaches.Count - 1
                iCount += 1

                Dim b1Item As New ComboBoxItem

                b1Item.Content = fGetEncCoachName(glEncCoachSort(i))
                ' Records where the current coach lands in the list. If the coach is not found,
                ' iTID stays 0 and the first item is selected.
                If glGlobal.Coach = glEncCoachSort(i) Then iTID = iCount - 1
                ' The tag holds the coach ID as text, not the list position.
                b1Item.Tag = Format(glEncCoachSort(i))
                .FontSize = GetFontSize(14)
                .cmbTEncCoachScreen.Items.Add(b1Item)
            Next

            .cmbTEncCoachScreen.Margin = New Windows.Thickness(GetFontSize(5), 0, GetFontSize(5), 0)


            .cmbTEncCoachScreen.IsEnabled = True
            .cmbTEncCoachScreen.SelectedIndex = iTID

        End With


    End Sub
    Public Sub ShowEncCoachScreenSummary()

        With glSeasonW.dp_EncCoachScreenStuff
            .Children.Clear()

            Dim Maingrid As New Grid
            ' Example: a 1600-pixel window gives a 1500-pixel grid. Each of the three stacks then
            ' gets 24% of that width, 360 pixels.
            Maingrid.Width = glSeasonW.ActualWidth / 3.2 * 3
            Dim ActualW As Integer = Maingrid.Width
            ' With no MaxWidth set, a grid's MaxWidth is infinite, so this cap only takes effect
            ' when a limit has been assigned.
            If Maingrid.Width > Maingrid.MaxWidth Then ActualW = Maingrid.MaxWidth

            Maingrid.Margin = New System.Windows.Thickness(5)
            Maingrid.ColumnDefinitions.Add(New ColumnDefinition)
            Maingrid.ColumnDefinitions.Add(New ColumnDefinition)
            Maingrid.ColumnDefinitions.Add(New ColumnDefinition)
            Maingrid.ColumnDefinitions.Add(New ColumnDefinition)

            ' Each expression evaluates to 24 stars, so the four columns share the width equally.
            Maingrid.ColumnDefinitions(0).Width = New System.Windows.GridLength(25 / 25 * 24, System.Windows.GridUnitType.Star)
            Maingrid.ColumnDefinitions(1).Width = New System.Windows.GridLength(25 / 25 * 24, System.Windows.GridUnitType.Star)
            Maingrid.ColumnDefinitions(2).Width = New System.Windows.GridLength(25 / 25 * 24, System.Windows.GridUnitType.Star)
            Maingrid.ColumnDefinitions(3).Width = New System.Windows.GridLength(25 / 25 * 24, System.Windows.GridUnitType.Star)

            Maingrid.HorizontalAlignment = Windows.HorizontalAlignment.Center

            Dim TmpStack As New StackPanel

            ' This first stack sets no column, so it sits in column 0. The next stacks go to
            ' columns 2 and 3, leaving column 1 empty as a gap.
            TmpStack.Width = ActualW * 0.24
            TmpStack.Margin = New System.Windows.Thickness(5)
            DockPanel.SetDock(TmpStack, Dock.Top)
            TmpStack.HorizontalAlignment = Windows.HorizontalAlignment.Center
            TmpStack.Children.Add(TitleBorder("CAREER RECORD"))
            TmpStack.Children.Add(ShowEncCoachScreenCareerWins(False))
            TmpStack.Children.Add(ShowEncCoachScreenCareerDetails())   ' Add the year stuff stuff

            Maingrid.Children.Add(TmpStack)

            TmpStack = New StackPanel
            TmpStack.Margin = New System.Windows.Thickness(5)
            DockPanel.SetDock(TmpStack, Dock.Top)
            TmpStack.HorizontalAlignment = Windows.HorizontalAlignment.Center
            TmpStack.Width = ActualW * 0.24
            Grid.SetColumn(TmpStack, 2)


            ' ShowEncCoachAwards must run before ShowEncCoachChampGames, because it resets and
            ' refills the TitleN, TitleY and TitleT arrays that the championship panel reads.
            TmpStack.Children.Add(ShowEncCoachAwards)
            TmpStack.Children.Add(ShowEncCoachRecord())


            TmpStack.Children.Add(ShowEncCoachChampGames)


            Maingrid.Children.Add(TmpStack)

            TmpStack = New StackPanel
            TmpStack.Margin = New System.Windows.Thickness(5)
            TmpStack.HorizontalAlignment = Windows.HorizontalAlignment.Center
            DockPanel.SetDock(TmpStack, Dock.Top)
            TmpStack.Width = ActualW * 0.24
            Grid.SetColumn(TmpStack, 3)

            For i = 0 To 3
                ' A TopGames(i, 0) above 0 marks that a game exists for slot i. Slot i picks the
                ' matching heading from TopTitles, so the two orders must stay aligned.
                If glEncCoaches(glGlobal.Coach).TopGames(i, 0) > 0 Then
                    Dim TopTitles = Split("MOST POINTS SCORED*LARGEST WINNING MARGIN*MOST POINTS ALLOWED*LARGEST LOSING MARGIN", "*")
                    TmpStack.Children.Add(TitleBorder(TopTitles(i)))
                    TmpStack.Children.Add(Display_Enc_Team.ShowEncGame(glEncCoaches(glGlobal.Coach).TopGames(i, 0)))
                End If
            Next

            Maingrid.Children.Add(TmpStack)

            .Children.Add(Maingrid)
        End With

    End Sub
    Public Function ShowEncCoachRecord() As Border

        Dim TmpBor As New Border
        ' Visibility 0 is the Visible enum value.
        TmpBor.Visibility = 0
        TmpBor.Background = GetSkinBrushTBD()
        TmpBor.VerticalAlignment = Windows.VerticalAlignment.Top

        ' Sets opacity on the brush object returned by GetSkinBrushTBD.
        TmpBor.Background.Opacity = 0.6

        Dim MainGrid As New Grid
        TmpBor.Child = MainGrid

        TmpBor.Margin = New Windows.Thickness(GetThickness(3))
        TmpBor.Padding = New Windows.Thickness(GetThickness(5))

        SetGrid(MainGrid, 7, 1, 0, "1")

        AddGridTB(MainGrid, "ALL-TIME RECORD", glGlobal.hbrush, 0, 0, "CB", 16)
        AddGridTB(MainGrid, "Regular Season", glGlobal.fBrush, 1, 0, "CB", 16)

        For iFC = 0 To glEncCoachStats.Count - 1
            With glEncCoachStats(iFC)
                ' Looks for the coach's all-time row, where Year, FID, TID and Opp are all zero.
                ' Exit For stops at the first match. If no row matches, only the two headings are
                ' shown.
                If .Year = 0 And .CID = glGlobal.Coach And .FID = 0 And .TID = 0 And .Opp = 0 Then

                    Dim sT = .Data(0) & "-" & .Data(1)
                    ' Ties are shown only when there are some, so 10-5 stays "10-5" but 10-5 with
                    ' 1 tie becomes "10-5-1".
                    If .Data(2) > 0 Then sT &= "-" & .Data(2)
                    AddGridTB(MainGrid, sT, glGlobal.fBrush, 2, 0, "CB", 20)

                    sT = .PORecord(0) & "-" & .PORecord(1)
                    ' Appearances are the sum of PlayoffPos(0) and PlayoffPos(1). The playoff
                    ' block, with rows 3 to 6, appears only when that sum is above 0.
                    Dim iApp As Integer = .PlayoffPos(0) + .PlayoffPos(1)

                    If iApp > 0 Then
                        AddGridTB(MainGrid, "  ", glGlobal.fBrush, 3, 0, "CB", 16)
                        AddGridTB(MainGrid, "Playoffs", glGlobal.fBrush, 4, 0, "CB", 16)
                        AddGridTB(MainGrid, sT, glGlobal.fBrush, 5, 0, "CB", 20)

                        sT = "(" & Format(iApp) & " Appearances)"
                        ' The singular wording is used for exactly one appearance.
                        If iApp = 1 Then sT = "(" & Format(iApp) & " Appearance)"

                        AddGridTB(MainGrid, sT, glGlobal.fBrush, 6, 0, "CI", 16)
                    End If

                    Exit For
                End If
            End With
        Next

        Return TmpBor
    End Function
    Public Function ShowEncCoachChampGames() As Border

        Dim TmpBor As New Border
        TmpBor.Visibility = 0
        TmpBor.Background = GetSkinBrushTBD()
        TmpBor.VerticalAlignment = Windows.VerticalAlignment.Top

        TmpBor.Background.Opacity = 0.6

        Dim MainGrid As New Grid
        TmpBor.Child = MainGrid

        TmpBor.Margin = New Windows.Thickness(GetThickness(3))
        TmpBor.Padding = New Windows.Thickness(GetThickness(5))
        SetGrid(MainGrid, 1, 1, 0, "1")


        ' Only championship titles (kind 3) are used. For each one, the coach's season rows are
        ' matched against the years in that title's TitleY list.
        For i = 1 To UBound(TitleN)
            If TitleT(i) = 3 Then
                For iGS = 1 To glEncCoachStats.Count - 1
                    With glEncCoachStats(iGS)
                        ' TitleY is split on ", " and compared exactly with the row's year text.
                        ' Example: "1998, 2003" becomes {"1998", "2003"}, so a 2003 row matches.
                        ' Each match adds one grid row with the game from glEncGamesP(.ChampID).
                        If .CID = glGlobal.Coach And .FID = 0 And .TID = 0 And Array.IndexOf(Split(TitleY(i), ", "), Format(glEncYear(.Year).Year)) >= 0 And .Opp = 0 Then
                            AddGridRow(MainGrid, 0)
                            MainGrid.Children.Add(Display_Enc_Team.AddEncGame(glEncGamesP(.ChampID), MainGrid.RowDefinitions.Count - 1, .ChampionshipGame, .ChampID, True))
                        End If
                    End With
                Next
            End If
        Next


        Return TmpBor

    End Function
    Public Function ShowEncCoachAwards() As Border


        Dim TmpBor As New Border
        TmpBor.Visibility = 0
        TmpBor.Background = GetSkinBrushTBD()
        TmpBor.VerticalAlignment = Windows.VerticalAlignment.Top

        TmpBor.Background.Opacity = 0.6

        Dim MainGrid As New Grid
        TmpBor.Child = MainGrid

        TmpBor.Margin = New Windows.Thickness(GetThickness(3))
        TmpBor.Padding = New Windows.Thickness(GetThickness(5))


        ' Resizing to a single slot clears titles left from a previous coach. Slot 0 stays unused.
        ReDim TitleN(0)
        ReDim TitleY(0)
        ReDim TitleT(0)


        Dim ci As Integer = 0

        For iGS = 0 To glEncCoachStats.Count - 1
            With glEncCoachStats(iGS)
                ' Only the coach's single-season rows are used (Year above 0, with FID, TID and
                ' Opp zero). PlayoffPos(1) to PlayoffPos(3) flag a division title, a conference
                ' title and a championship-game title.
                If .Year > 0 And .CID = glGlobal.Coach And .FID = 0 And .TID = 0 And .Opp = 0 Then
                    For ix = 1 To 3
                        If .PlayoffPos(ix) > 0 Then
                            Dim bFound As Boolean = False
                            Dim sTitle As String = ""
                            Select Case ix
                                Case 1
                                    sTitle = .DivString
                                Case 2
                                    sTitle = .ConfString
                                Case 3
                                    sTitle = .ChampionshipGame
                            End Select
                            ' Titles are combined by name text. Example: the same DivString won in
                            ' 2001 and 2004 becomes one entry with TitleY "2001, 2004".
                            For xx = 1 To ci
                                If TitleN(xx) = sTitle Then
                                    TitleY(xx) &= ", " & Format(glEncYear(.Year).Year)
                                    bFound = True
                                    Exit For
                                End If
                            Next
                            If Not bFound Then


                                ' A new name takes the next slot, and its kind is stored so the
                                ' sort and the labels can tell titles apart.
                                ci += 1
                                ReDim Preserve TitleN(ci)
                                ReDim Preserve TitleY(ci)
                                ReDim Preserve TitleT(ci)
                                TitleN(ci) = sTitle
                                TitleY(ci) = Format(glEncYear(.Year).Year)
                                TitleT(ci) = ix
                            End If

                        End If
                    Next
                End If
            End With
        Next

        Dim bDone As Boolean = False

        ' Bubble sort that repeats until a pass makes no swap. It puts higher kinds first, so
        ' championships come before conference titles and those before division titles. Within the
        ' same kind, championships are ordered by their year text and the others by name. All
        ' three arrays are swapped together so their entries stay aligned.
        Do Until bDone
            bDone = True
            For i = 1 To ci - 1
                Dim bSwitch As Boolean = False
                If TitleT(i) < TitleT(i + 1) Then bSwitch = True
                If TitleT(i) = TitleT(i + 1) Then
                    If TitleT(i) = 3 Then
                        If TitleY(i) > TitleY(i + 1) Then bSwitch = True
                    Else
                        If TitleN(i) > TitleN(i + 1) Then bSwitch = True
                    End If
                End If
                If bSwitch Then
                    Dim sSWITCH = TitleN(i) : TitleN(i) = TitleN(i + 1) : TitleN(i + 1) = sSWITCH
                    sSWITCH = TitleY(i) : TitleY(i) = TitleY(i + 1) : TitleY(i + 1) = sSWITCH
                    Dim iSWITCH = TitleT(i) : TitleT(i) = TitleT(i + 1) : TitleT(i + 1) = iSWITCH
                    bDone = False
                End If
            Next
        Loop
        ' The grid has one header row plus two rows per title: a name row and a years row beneath
        ' it.
        SetGrid(MainGrid, 1 + ci * 2, 1, 0, "1")


        AddGridTB(MainGrid, "TITLES", glGlobal.hbrush, 0, 1, "CB", 16)

        For i = 1 To ci

            Dim sTeam = TitleN(i)
            Dim iFont = 18

            Select Case TitleT(i)
                ' Division titles and championship games get "Winner" and conference titles get
                ' "Champion". Championships also get a larger font.
                Case 1, 3
                    sTeam &= " Winner"
                Case 2
                    sTeam &= " Champion"
            End Select

            If TitleT(i) = 3 Then iFont = 22

            AddGridTB(MainGrid, sTeam, glGlobal.fBrush, 1 + (i - 1) * 2, 1, "CB", iFont)
            AddGridTB(MainGrid, TitleY(i), glGlobal.fBrush, 2 + (i - 1) * 2, 1, "CIW", 16)
        Next


        Return TmpBor
    End Function
    ''' <summary>
    ''' Returns the glEncCoachStats index of the coach's total row (FID, Year and Opp zero) with the
    ''' most wins, Data(0). Tied rows are joined with ":". Example: rows 5 and 9 both with 10 wins
    ''' give "5:9". TID is not checked, so rows that differ only in TID can all match.
    ''' </summary>
    Public Function FindCoachScreenSummaryWins() As String

        Dim iMostW As Integer
        Dim sReturn As String = ""

        For i = 1 To glEncCoachStats.Count - 1
            With glEncCoachStats(i)
                If .FID = 0 And .Year = 0 And .Opp = 0 And .CID = glGlobal.Coach Then
                    If .Data(0) > iMostW Then
                        iMostW = .Data(0)
                        sReturn = Format(i)
                    ' Because iMostW starts at 0, a zero-win row that comes before any win appends
                    ' to an empty string. That is how the leading ":" removed below can arise.
                    ElseIf .Data(0) = iMostW Then
                        sReturn &= ":" & Format(i)
                    End If
                End If
            End With
        Next

        If Left(sReturn, 1) = ":" Then
            sReturn = Right(sReturn, Len(sReturn) - 1)
        End If

        Return sReturn


    End Function
    Public Function ShowEncCoachScreenCareerDetails() As Border

        Dim TmpBor As New Border
        TmpBor.Visibility = 0
        TmpBor.Background = GetSkinBrushTBD()
        TmpBor.VerticalAlignment = Windows.VerticalAlignment.Top
        TmpBor.Background.Opacity = 0.6


        Dim MainGrid As New Grid
        TmpBor.Child = MainGrid

        TmpBor.Margin = New Windows.Thickness(GetThickness(3))
        TmpBor.Padding = New Windows.Thickness(GetThickness(5))


        ' Collects the coach's per-franchise season rows with the negated year as the sort key, so
        ' a later season gets a smaller key.
        ClearCoachSort()
        For i = 0 To glEncCoaches(glGlobal.Coach).StatsID.Count - 1
            With glEncCoachStats(glEncCoaches(glGlobal.Coach).StatsID(i))
                If .FID > 0 And .Year > 0 And .TID = 0 And .Opp = 0 Then AddCoachSort(glEncCoaches(glGlobal.Coach).StatsID(i), 0 - .Year)
            End With
        Next

        SetGrid(MainGrid, 1, 6, 0, "821212")

        SortItCoach()

        Dim iFID As Integer
        Dim iHeader As Integer

        ' Walks the sorted list from index 1. Each time the franchise changes, it first prints
        ' that franchise's name and total record. A franchise met again after a different one gets
        ' its heading again.
        For i = 1 To UBound(glCoachSortNo)
            With glEncCoachStats(glCoachSortNo(i))
                If .FID <> iFID Then
                    iFID = .FID


                    For x = 0 To glEncCoaches(glGlobal.Coach).StatsID.Count - 1
                        With glEncCoachStats(glEncCoaches(glGlobal.Coach).StatsID(x))
                            ' The franchise total is the coach's row for that FID with Year, TID
                            ' and Opp zero.
                            If .FID = iFID And .Year = 0 And .TID = 0 And .Opp = 0 Then

                                AddGridRow(MainGrid, 0)
                                AddGridTB(MainGrid, Trim(glEncFranchises(.FID).Name & " " & glEncFranchises(.FID).Nickname), glGlobal.hbrush, MainGrid.RowDefinitions.Count - 1, 0, "CB", 16, 1, 10)

                                Dim tmpST = Format(.Data(0) & "-" & .Data(1))
                                If .Data(2) <> 0 Then tmpST &= "-" & Format(.Data(2))
                                AddGridRow(MainGrid, 0)
                                AddGridTB(MainGrid, tmpST, glGlobal.fBrush, MainGrid.RowDefinitions.Count - 1, 0, "CB", 16, 1, 10)


                            End If
                        End With
                    Next
                End If
                AddGridRow(MainGrid, 0)
                ' Each season row places the year in column 0, wins in column 1, losses in column
                ' 3 and ties in column 5. Columns 2 and 4 hold dashes, matching the "821212"
                ' column pattern.
                AddGridTB(MainGrid, glEncYear(.Year).Year, glGlobal.fBrush, MainGrid.RowDefinitions.Count - 1, 0, "L", 16)
                AddGridTB(MainGrid, Format(.Data(0)), glGlobal.fBrush, MainGrid.RowDefinitions.Count - 1, 1, "C", 16)
                AddGridTB(MainGrid, Format(.Data(1)), glGlobal.fBrush, MainGrid.RowDefinitions.Count - 1, 3, "C", 16)
                AddGridTB(MainGrid, Format(.Data(2)), glGlobal.fBrush, MainGrid.RowDefinitions.Count - 1, 5, "C", 16)

                AddGridTB(MainGrid, "-", glGlobal.fBrush, MainGrid.RowDefinitions.Count - 1, 2, "C", 16)
                AddGridTB(MainGrid, "-", glGlobal.fBrush, MainGrid.RowDefinitions.Count - 1, 4, "C", 16)

            End With
        Next

        Return TmpBor
    End Function
    Public Function ShowEncCoachScreenCareerWins(ByVal bYear As Boolean) As Border

        Dim TmpBor As New Border
        TmpBor.Visibility = 0
        TmpBor.Background = GetSkinBrushTBD()
        TmpBor.VerticalAlignment = Windows.VerticalAlignment.Top
        TmpBor.Background.Opacity = 0.6

        Dim MainGrid As New Grid
        TmpBor.Child = MainGrid

        TmpBor.Margin = New Windows.Thickness(GetThickness(3))
        TmpBor.Padding = New Windows.Thickness(GetThickness(5))



        ' Val reads only the leading number, so for "5:9" only row 5 is shown. An empty result
        ' gives 0, and row 0 of glEncCoachStats is shown.
        Dim ST As String = FindCoachScreenSummaryWins()
        AddGridTB(MainGrid, "WINS", glGlobal.hbrush, 0, 1, "CB", 16)

        SetGrid(MainGrid, 9, 2, 0, "12")


        ' The loop runs exactly once with ix = 0, so every row offset below is unshifted.
        For i = 0 To 0
            Dim ix = i * 4


            Dim IsF As Integer = Val(ST)
            Dim ES = glEncCoachStats(IsF)

            AddGridTB(MainGrid, "WINS", glGlobal.hbrush, 0, 1, "CB", 16)

            Dim tmpST2 = fGetEncCoachTeam(IsF)
            Dim tmpST = ES.Data(0) & "-" & ES.Data(1)
            If ES.Data(2) > 0 Then tmpST &= "-" & ES.Data(2)
            AddGridTB(MainGrid, tmpST, glGlobal.fBrush, 2 + ix, 1, "CB", 20)
            AddGridTB(MainGrid, tmpST2, glGlobal.fBrush, 3 + ix, 1, "C", 16)

            ' The summary passes False, so row 4 gets a blank spacer instead of the season year.
            If bYear Then
                AddGridTB(MainGrid, glEncYear(ES.Year).Year, glGlobal.fBrush, 4 + ix, 1, "CI", 14)
            Else
                AddGridTB(MainGrid, "  ", glGlobal.fBrush, 4 + ix, 1, "CI", 14)
            End If


            Dim sP As String = fGetEncCoachPhoto(ES.CID)
            ' The photo spans rows 1 to 4 of column 0, next to the record and team text, and is
            ' added only when a photo path exists.
            If sP <> "" Then AddGridImage(MainGrid, sP, 1 + ix, 0, 4, 1, glSeasonW.ActualHeight / 10)

        Next

        Return TmpBor
    End Function
    ''' <summary>
    ''' Works like ShowEncCoachChampGames but searches glEncStandings for glGlobal.Team. It reads
    ''' the same title arrays, so ShowEncCoachAwards must already have filled them.
    ''' </summary>
    Public Function ShowCoachScreenChampGames() As Border

        Dim TmpBor As New Border
        TmpBor.Visibility = 0
        TmpBor.Background = GetSkinBrushTBD()
        TmpBor.VerticalAlignment = Windows.VerticalAlignment.Top

        TmpBor.Background.Opacity = 0.6

        Dim MainGrid As New Grid
        TmpBor.Child = MainGrid

        TmpBor.Margin = New Windows.Thickness(GetThickness(3))
        TmpBor.Padding = New Windows.Thickness(GetThickness(5))
        SetGrid(MainGrid, 1, 1, 0, "1")




        For i = 1 To UBound(TitleN)
            If TitleT(i) = 3 Then
                For iGS = 1 To glEncStandings.Count - 1
                    With glEncStandings(iGS)
                        ' A standings row matches when it belongs to the current team, has Opp
                        ' zero, and its year text appears in the title's ", "-joined year list.
                        If .FID = glGlobal.Team And Array.IndexOf(Split(TitleY(i), ", "), Format(glEncYear(.Year).Year)) >= 0 And .Opp = 0 Then


                            AddGridRow(MainGrid, 0)
                            MainGrid.Children.Add(Display_Enc_Team.AddEncGame(glEncGamesP(.ChampID), MainGrid.RowDefinitions.Count - 1, .ChampionshipGame, .ChampID, True))
                        End If
                    End With
                Next
            End If
        Next

        Return TmpBor
    End Function

End Module
