' Builds the Enc highlights page in glSeasonW: a menu of team and individual game-highlight
' categories, three filter combos, and a scrolling list of bordered cards, one per qualifying
' game. ShowEncHighlights prepares the panel, fills the For, Against and game-type combos from the
' glGlobal filter values, and builds the menu, whose items carry their category ID in Tag. A click
' passes that ID to ShowEncHighlight, which first filters and sorts matching records into
' glEncHighSortNo and then draws one card per sorted entry. glGlobal.EncHighShowing picks the
' source lists throughout (0 regular season, 1 playoffs, 2 championship game), so the sort and the
' drawing must run with the same value. IDs 1 to 10 are team highlights; 11 to 58 are individual
' ones and are reduced by 10 before sorting and drawing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Display_Enc_Highlights
    ''' <summary>
    ''' Resets the page to its opening state: the game-type filter goes back to regular season
    ''' before the combos read it, and the detail list stays empty until a menu item is clicked.
    ''' </summary>
    Public Sub ShowEncHighlights()
        glSeasonW.dp_EncHigh.MaxWidth = 1024
        glSeasonW.dp_EncHigh.Margin = New Thickness(5)
        ' The panel is as tall as the desktop work area less one caption bar, so its height is
        ' bounded.
        glSeasonW.dp_EncHigh.Height = SystemParameters.WorkArea.Height - SystemParameters.WindowCaptionHeight
        glSeasonW.stk_Enchighlights_Detail.Children.Clear()
        glSeasonW.stk_Enchighlights.Margin = New Thickness(0, 0, 0, fGetMargin(20))
        ' This must come before AddEncCombo, which selects the filter combo's item from this
        ' value.
        glGlobal.EncHighShowing = 0
        AddEncCombo()
        SetEncLeadersHeader()

        ShowEncHighlightMenu()
    End Sub
    ''' <summary>
    ''' Fills the three filter combos and selects the item that matches the current glGlobal filter,
    ''' so the controls show the filters the sorts will apply. In the franchise combos, item 0 means
    ''' all franchises (filter value 0) and item k holds the franchise at glEncFranchiseSort(k), so
    ''' the selected index is a display position, not a franchise number.
    ''' </summary>
    Public Sub AddEncCombo()
        Dim cb As New ComboBoxItem
        Dim cnt As Integer = -1
        Dim sel As Integer = 0

        With glSeasonW
            .cmbEncHighFor.Items.Clear()
            .FontSize = GetFontSize(14)
            cnt = 0

            cnt += 1
            cb = New ComboBoxItem
            cb.Content = "For All Franchises"
            ' sel is cnt - 1 because cnt counts the items added so far and item indexes start at
            ' 0.
            If glGlobal.EncHighFor = 0 Then
                sel = cnt - 1
            End If
            .FontSize = GetFontSize(14)
            .cmbEncHighFor.Items.Add(cb)

            ' Franchises are listed from index 1; glEncFranchiseSort maps a display position to a
            ' franchise index. Example: if glEncFranchiseSort(3) = 7 and EncHighFor = 7, cnt
            ' reaches 4 and the item at index 3 is selected.
            For c = 1 To glEncFranchises.Count - 1
                cnt += 1
                cb = New ComboBoxItem
                cb.Content = "For " & glEncFranchises(glEncFranchiseSort(c)).AKA
                If glGlobal.EncHighFor = glEncFranchiseSort(c) Then
                    sel = cnt - 1
                End If
                .FontSize = GetFontSize(14)
                .cmbEncHighFor.Items.Add(cb)
            Next

            .cmbEncHighFor.Margin = New Thickness(GetFontSize(5), 0, GetFontSize(5), 0)
            .cmbEncHighFor.IsEnabled = True
            .cmbEncHighFor.SelectedIndex = sel
        End With

        ' Built the same way as the For combo, but matched on EncHighAgainst, which the sorts
        ' apply to the opposing side.
        With glSeasonW
            .cmbEncHighAgainst.Items.Clear()
            .FontSize = GetFontSize(14)
            cnt = 0
            cnt += 1
            cb = New ComboBoxItem
            cb.Content = "Against All Franchises"
            If glGlobal.EncHighAgainst = 0 Then
                sel = cnt - 1
            End If
            .FontSize = GetFontSize(14)
            .cmbEncHighAgainst.Items.Add(cb)

            For c = 1 To glEncFranchises.Count - 1
                cnt += 1
                cb = New ComboBoxItem
                cb.Content = "Against " & glEncFranchises(glEncFranchiseSort(c)).AKA
                If glGlobal.EncHighAgainst = glEncFranchiseSort(c) Then
                    sel = cnt - 1
                End If
                .FontSize = GetFontSize(14)
                .cmbEncHighAgainst.Items.Add(cb)
            Next

            .cmbEncHighAgainst.Margin = New Thickness(GetFontSize(5), 0, GetFontSize(5), 0)
            .cmbEncHighAgainst.IsEnabled = True
            .cmbEncHighAgainst.SelectedIndex = sel
        End With

        ' Items are Regular Season, Playoffs and Championship Game, in that order. Their positions
        ' match EncHighShowing values 0, 1 and 2 only when both optional items are present.
        With glSeasonW
            .cmbEncHighFilter.Items.Clear()
            .FontSize = GetFontSize(14)

            cb = New ComboBoxItem
            cb.Content = "Regular Season"
            .FontSize = GetFontSize(14)
            .cmbEncHighFilter.Items.Add(cb)

            ' Playoffs is offered only when a playoff team or individual list has more than one
            ' entry; otherwise the game type is set back to regular season.
            If glEncTeamHighPO.Count - 1 > 0 Or glEncIndHighPO.Count - 1 > 0 Then
                cb = New ComboBoxItem
                cb.Content = "Playoffs"
                .FontSize = GetFontSize(14)
                .cmbEncHighFilter.Items.Add(cb)
            Else
                glGlobal.EncHighShowing = 0
            End If
            If glEncTeamHighChamp.Count - 1 > 0 Or glEncIndHighChamp.Count - 1 > 0 Then
                cb = New ComboBoxItem
                cb.Content = "Championship Game"
                .FontSize = GetFontSize(14)
                .cmbEncHighFilter.Items.Add(cb)
            Else
                glGlobal.EncHighShowing = 0
            End If
            .cmbEncHighFilter.Margin = New Thickness(GetFontSize(5), 0, GetFontSize(5), 0)
            .cmbEncHighFilter.IsEnabled = True
            ' Selects by the game-type value directly. Value 2 reaches Championship Game only
            ' because a nonzero value is kept only when both optional items were added.
            .cmbEncHighFilter.SelectedIndex = glGlobal.EncHighShowing
        End With
    End Sub
    ''' <summary>
    ''' Sets the page title from glGlobal.Enc and styles the header border and logo through
    ''' SetHeader. The logo also gets a hand cursor and a fixed Tag.
    ''' </summary>
    Public Sub SetEncLeadersHeader()

        glSeasonW.lblEncHighlightName.Content = glGlobal.Enc & " Highlights"
        glSeasonW.lblEncHighlightName.FontSize = GetFontSize(20)
        SetHeader(glSeasonW.bdrEncHighlights, True, glSeasonW.imgEncHighlightLogo)
        glSeasonW.imgEncHighlightLogo.Tag = "290702"
        glSeasonW.imgEncHighlightLogo.Cursor = Input.Cursors.Hand
    End Sub
    ''' <summary>
    ''' Handles a menu click. The sender's Tag holds the category ID as text, set when the menu was
    ''' built.
    ''' </summary>
    Public Sub EncHighlightmenu_click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Mouse.OverrideCursor = Cursors.Wait
        ' The wait cursor stays on for the whole sort and rebuild and is cleared once
        ' ShowEncHighlight returns.
        ShowEncHighlight(Val(CType(sender, FrameworkElement).Tag))
        Mouse.OverrideCursor = Nothing
    End Sub
    ''' <summary>
    ''' Shows one category. It stores the ID in glGlobal.EncHighShowingID, sets the title, then
    ''' sorts and draws. For an ID outside 1 to 58, the title is left unchanged and the panel stays
    ''' empty.
    ''' </summary>
    Public Sub ShowEncHighlight(ByVal ID As Integer)
        Dim strTitle As String = ""

        glGlobal.EncHighShowingID = ID
        glSeasonW.stk_Enchighlights_Detail.Children.Clear()
        ' The detail panel is hidden while its cards are rebuilt and is made visible again at the
        ' end.
        glSeasonW.stk_Enchighlights_Detail.Visibility = Visibility.Collapsed
        glSeasonW.stk_Enchighlights_Detail.Margin = New Thickness(5)
        Select Case ID
            Case 1 To 9
                strTitle = "Team Scoring"
                glSeasonW.lblEncHighlightName.Content = Trim(glGlobal.Enc) & " " & strTitle & " " & glEncTeamTitleMain(ID)
            Case 10
                strTitle = "Team Comebacks"
                glSeasonW.lblEncHighlightName.Content = Trim(glGlobal.Enc) & " " & strTitle & " " & glEncTeamTitleMain(ID)
            ' Individual titles are indexed from 1, so menu ID 11 reads glEncIndTitleMain(1).
            Case 11 To 58
                glSeasonW.lblEncHighlightName.Content = Trim(glGlobal.Enc) & " " & glEncIndTitleMain(ID - 10) & " - Individual"
            Case Else
                'No titles Set
        End Select
        glSeasonW.sv_Enchighlights.ScrollToTop()

        ' Sorting has to finish first, because both Show routines read the glEncHighSortNo that
        ' the sort fills.
        Select Case ID
            Case 1 To 10
                SortEncTeamHighlight(ID)
                ShowEncTeamHighlight(ID)
            Case 11 To 58
                SortEncIndHighlight(ID - 10)
                ShowEncIndHighlight(ID - 10)
        End Select
        glSeasonW.stk_Enchighlights_Detail.Visibility = Visibility.Visible
    End Sub
    ''' <summary>
    ''' Draws one card per sorted individual record: up to 30, plus any ties. ID is already reduced
    ''' by 10 (1 to 48) and sets the grid's column count. Entries of glEncHighSortNo from index 1
    ''' onward are row indices into the list chosen by EncHighShowing.
    ''' </summary>
    Public Sub ShowEncIndHighlight(ByVal ID As Integer)
        Dim end1 = UBound(glEncHighSortNo)
        Dim rec As New c_EncGameRec
        Dim newRec As New c_EncGameRec

        ' Caps the list at 30. rec is the entry in slot 30, or in the last slot when there are
        ' fewer, and is the reference for the tie check.
        If end1 > 30 Then
            end1 = 30
        End If
        Select Case glGlobal.EncHighShowing
            Case 0
                rec = glEncIndHigh(glEncHighSortNo(end1))
            Case 1
                rec = glEncIndHighPO(glEncHighSortNo(end1))
            Case 2
                rec = glEncIndHighChamp(glEncHighSortNo(end1))
        End Select

        ' Extends the list for ties: each later entry whose sort value equals that of the slot-30
        ' entry adds one more card. Example: with 34 sorted entries, where entries 31 and 32 equal
        ' entry 30, end1 becomes 32. With 30 or fewer entries this loop does not run.
        For i As Integer = end1 + 1 To UBound(glEncHighSortNo)
            newRec = New c_EncGameRec
            Select Case glGlobal.EncHighShowing
                Case 0
                    newRec = glEncIndHigh(glEncHighSortNo(i))
                Case 1
                    newRec = glEncIndHighPO(glEncHighSortNo(i))
                Case 2
                    newRec = glEncIndHighChamp(glEncHighSortNo(i))
            End Select
            ' Each record is compared on its own sort column, Stats(SortNo), which is the value
            ' the sort used.
            If newRec.Stats(newRec.SortNo) = rec.Stats(rec.SortNo) Then
                end1 += 1
            End If
        Next
        ' Each pass adds a bordered card to the detail panel, then fills the card's grid.
        For b = 1 To end1
            Dim bd As New Border
            Dim gd As Grid
            Dim colW As Single
            Dim cw As Single

            glSeasonW.stk_Enchighlights_Detail.Children.Add(bd)
            bd.BorderThickness = New Thickness(GetThickness(4))
            bd.CornerRadius = New CornerRadius(GetThickness(2))
            bd.Margin = New Thickness(GetThickness(5))
            bd.HorizontalAlignment = Windows.HorizontalAlignment.Center
            bd.Background = GetSkinBrushTB()
            bd.BorderBrush = New Media.SolidColorBrush(glSkin.Back_VD)
            bd.Background.Opacity = 0.5

            gd = New Grid
            ' The data columns share 8/30 of the window width. Column 0 gets 1/15 of the width for
            ' the player photo.
            colW = glSeasonW.ActualWidth / 30 * 8
            Select Case ID
                Case 1 To 10
                    SetGrid(gd, 6, 10)
                Case 11 To 18, 27 To 43
                    SetGrid(gd, 6, 6)
                Case 19 To 26
                    SetGrid(gd, 6, 7)
                    colW = glSeasonW.ActualWidth / 30 * 8
                Case 44 To 46 'Sacks, Ints, TD
                    SetGrid(gd, 6, 4)
                Case 47 To 48 'Scoring
                    SetGrid(gd, 6, 9)
            End Select
            bd.Child = gd
            ' The division happens before the subtraction, so each data column gets its share
            ' minus one. Example: a 1200-wide window gives colW 320; with 10 columns, each data
            ' column is 31 wide and column 0 is 80.
            cw = colW / gd.ColumnDefinitions.Count - 1
            For i As Integer = 0 To gd.ColumnDefinitions.Count - 1
                If i = 0 Then
                    gd.ColumnDefinitions(i).Width = New GridLength(glSeasonW.ActualWidth / 15)
                Else
                    gd.ColumnDefinitions(i).Width = New GridLength(cw)
                End If
            Next
            newRec = New c_EncGameRec
            Select Case glGlobal.EncHighShowing
                Case 0
                    newRec = glEncIndHigh(glEncHighSortNo(b))
                Case 1
                    newRec = glEncIndHighPO(glEncHighSortNo(b))
                Case 2
                    newRec = glEncIndHighChamp(glEncHighSortNo(b))
            End Select
            ' Passes the sort index rather than the record, so the card reads the record again
            ' from the same list. The year is needed to find the game.
            AddEncIndGameHighlight(gd, glEncHighSortNo(b), newRec.Year)
        Next
    End Sub
    ''' <summary>
    ''' Draws team cards, up to 30, without the tie extension used for individuals. Each grid has 7
    ''' rows and 9 columns: logos in columns 0 and 8, team names in column 1, quarter scores in
    ''' columns 2 to 6 and the final score in column 7. The grid is built before
    ''' AddEncTeamGameHighlight because the logos span only the rows that exist when they are added.
    ''' </summary>
    Public Sub ShowEncTeamHighlight(ByVal ID As Integer)
        Dim end1 As Integer

        Select Case ID
            Case 1 To 10
                end1 = UBound(glEncHighSortNo)
                If end1 > 30 Then
                    end1 = 30
                End If
                For b = 1 To end1
                    Dim bd As New Border
                    Dim gd As Grid

                    glSeasonW.stk_Enchighlights_Detail.Children.Add(bd)
                    bd.BorderThickness = New Thickness(GetThickness(4))
                    bd.CornerRadius = New CornerRadius(GetThickness(2))
                    bd.Margin = New Thickness(GetThickness(5))
                    bd.HorizontalAlignment = Windows.HorizontalAlignment.Center
                    bd.Background = GetSkinBrushTB()
                    bd.BorderBrush = New Media.SolidColorBrush(glSkin.Back_VD)
                    bd.Background.Opacity = 0.5

                    gd = New Grid
                    bd.Child = gd
                    For i As Integer = 0 To 6
                        gd.RowDefinitions.Add(New RowDefinition)
                    Next
                    For i As Integer = 0 To 8
                        Dim cd As New ColumnDefinition
                        Select Case i
                            Case 0, 8
                                cd.Width = New GridLength(glSeasonW.ActualWidth / 20)
                            Case 1
                                cd.Width = New GridLength(glSeasonW.ActualWidth / 10)
                            Case Else
                                cd.Width = New GridLength(glSeasonW.ActualWidth / 40)
                        End Select
                        gd.ColumnDefinitions.Add(cd)
                    Next
                    ' The record is read again only to get its year for the game lookup.
                    Dim newRec As New c_EncGameRec
                    Select Case glGlobal.EncHighShowing
                        Case 0
                            newRec = glEncTeamHigh(glEncHighSortNo(b))
                        Case 1
                            newRec = glEncTeamHighPO(glEncHighSortNo(b))
                        Case 2
                            newRec = glEncTeamHighChamp(glEncHighSortNo(b))
                    End Select
                    AddEncTeamGameHighlight(gd, glEncHighSortNo(b), newRec.Year)
                Next
        End Select
    End Sub
    ''' <summary>
    ''' Fills one team card. It finds the game for the record, then draws both logos, a headline,
    ''' the line score with highlighted cells, the date and a box score link. Teams(0) goes on row 1
    ''' with the left logo; Teams(1) goes on row 2 with the right logo.
    ''' </summary>
    Public Sub AddEncTeamGameHighlight(ByRef g As Grid, ByVal gID As Integer, ByVal iYear As Integer)
        Dim numCol As Integer = 0

        '...First Row Add Game Highlight Stat
        '...Add Game Stats vs Other Team

        Dim tRec As New c_EncGameRec
        Dim gID2 As Integer
        Dim gRec As New c_EncGames

        ' Regular-season records find their game in glEncGames. Playoff and championship records
        ' both use glEncGamesP, looked up by the record's Game number and year.
        Select Case glGlobal.EncHighShowing
            Case 0
                gID2 = FindEncGame(glEncTeamHigh(gID).Game, iYear)
                gRec = glEncGames(gID2)
                tRec = glEncTeamHigh(gID)
            Case 1
                gID2 = FindEncGamePO(glEncTeamHighPO(gID).Game, iYear)
                gRec = glEncGamesP(gID2)
                tRec = glEncTeamHighPO(gID)
            Case 2
                gID2 = FindEncGamePO(glEncTeamHighChamp(gID).Game, iYear)
                gRec = glEncGamesP(gID2)
                tRec = glEncTeamHighChamp(gID)
        End Select

        Dim rec As c_EncGameRec = tRec
        AddEncLogoHighLight(glEncTeams(gRec.Teams(0)).Franchise, g, True)
        AddEncLogoHighLight(glEncTeams(gRec.Teams(1)).Franchise, g, False)

        ' ID 10 is the comeback category: Stats(0) is the deficit, Stats(1) is passed to fGetTime
        ' and Stats(2) is the quarter. Other IDs lead with Stats(0) points.
        If rec.id = 10 Then 'point Deficit Comebacks
            Dim tg As String = "Down by " & Format(rec.Stats(0), "") & " at "
            tg &= Library_SAT.fGetTime(rec.Stats(1)) & ", " & fGetTH(rec.Stats(2)) & " Qtr"
            AddGridTB(g, tg, New SolidColorBrush(glSkin.High), 0, 0, "CB", 17, 1, 99)
        Else
            AddGridTB(g, Format(rec.Stats(0), "") & " Points", New SolidColorBrush(glSkin.High), 0, 0, "CB", 20, 1, 99)
        End If
        Dim hcol As Windows.Media.SolidColorBrush = New SolidColorBrush
        Dim boldcnt As Integer = 0
        Dim Bold As String = ""
        hcol = New SolidColorBrush(glSkin.Fore)
        ' The team credited with the record (rec.Team) gets the highlight colour, bold, and a font
        ' 3 points larger than the base 16.
        If rec.Team = gRec.Teams(0) Then
            hcol = New SolidColorBrush(glSkin.High)
            boldcnt = 3
            Bold = "B"
        End If
        AddGridTB(g, Trim(Display_Enc_Standings.fGetEncTeam(0, gRec.Teams(0), True)), hcol, 1, 1, "L" & Bold, 16 + boldcnt, 1, 3)

        boldcnt = 0
        Bold = ""
        hcol = New SolidColorBrush(glSkin.Fore)
        If rec.Team = gRec.Teams(1) Then
            hcol = New SolidColorBrush(glSkin.High)
            boldcnt = 3
            Bold = "B"
        End If
        AddGridTB(g, Trim(Display_Enc_Standings.fGetEncTeam(0, gRec.Teams(1), True)), hcol, 2, 1, "L" & Bold, 16 + boldcnt, 1, 3)

        ' The outer loop is the team row and the inner loop the quarter column. An overtime game
        ' adds a fifth period column.
        For t = 0 To 1 'Teams
            Dim max8 As Integer = 5
            If Not gRec.OT Then
                max8 = 4
            End If
            For q = 1 To max8 'Quarters
                boldcnt = 0
                Bold = ""
                hcol = New SolidColorBrush(glSkin.Fore)
                ' Quarter highlighting by ID: 6 and 8 mark only the credited team's cells, while 7
                ' and 9 mark both teams. IDs 6 and 7 take a half from Stats(1) (1 = quarters 1 and
                ' 2, 2 = quarters 3 and 4); 8 and 9 take the quarter number itself. Example: ID 8
                ' with Stats(1) = 3 bolds the credited team's third-quarter cell.
                Select Case rec.id
                    Case 6
                        If rec.Stats(1) = 1 And q < 3 And rec.Team = gRec.Teams(t) Then
                            hcol = New SolidColorBrush(glSkin.High)
                            boldcnt = 3
                            Bold = "B"
                        End If
                        If rec.Stats(1) = 2 And q > 2 And q < 5 And rec.Team = gRec.Teams(t) Then
                            hcol = New SolidColorBrush(glSkin.High)
                            boldcnt = 3
                            Bold = "B"
                        End If
                    Case 7
                        If rec.Stats(1) = 1 And q < 3 Then
                            hcol = New SolidColorBrush(glSkin.High)
                            boldcnt = 3
                            Bold = "B"
                        End If
                        If rec.Stats(1) = 2 And q > 2 And q < 5 Then
                            hcol = New SolidColorBrush(glSkin.High)
                            boldcnt = 3
                            Bold = "B"
                        End If
                    Case 8
                        If rec.Stats(1) = q And rec.Team = gRec.Teams(t) Then
                            hcol = New SolidColorBrush(glSkin.High)
                            boldcnt = 3
                            Bold = "B"
                        End If
                    Case 9
                        If rec.Stats(1) = q Then
                            hcol = New SolidColorBrush(glSkin.High)
                            boldcnt = 3
                            Bold = "B"
                        End If
                End Select
                AddGridTB(g, Format(gRec.SBQ(q, t), ""), hcol, 1 + t, 1 + q, "C" & Bold, 16 + boldcnt)
            Next
            boldcnt = 0
            Bold = ""
            hcol = New SolidColorBrush(glSkin.Fore)
            ' Final-score highlighting: IDs 1, 4 and 5 mark the credited team's total, 2 and 3
            ' mark both totals, and other IDs mark neither.
            Select Case rec.id
                Case 1, 4, 5
                    If rec.Team = gRec.Teams(t) Then
                        hcol = New SolidColorBrush(glSkin.High)
                        boldcnt = 3
                        Bold = "B"
                    End If
                Case 2, 3
                    hcol = New SolidColorBrush(glSkin.High)
                    boldcnt = 3
                    Bold = "B"
            End Select
            AddGridTB(g, Format(gRec.Score(t), ""), hcol, 1 + t, 7, "C" & Bold, 16 + boldcnt)
        Next
        ' iDate holds the day, month and year at indexes 0, 1 and 2.
        AddGridTB(g, Library_AllProjects.fGetMonthName(gRec.iDate(1)) & " " & fGetTH(gRec.iDate(0)) & ", " & Format(gRec.iDate(2), ""), glGlobal.fBrush, 3, 0, "CI", 14, 1, 99)
        'Hyperlink - Boxscore
        Dim tbRec As New TextBlock
        tbRec.FontSize = GetFontSize(15)
        tbRec.Cursor = Input.Cursors.Hand
        tbRec.Text = "Boxscore"
        If glGlobal.EncHighShowing = 1 Then
            tbRec.Tag = "P:" & Format(gID, "")
        Else
            tbRec.Tag = "R:" & Format(gID, "")
        End If

        ' This Select sets the Tag that the click handler finally sees: R: plus the regular-season
        ' game index, or P: plus the glEncGamesP index for both playoffs and championship.
        Select Case glGlobal.EncHighShowing
            Case 0
                tbRec.Tag = "R:" & Format(gID2, "")
            Case 1
                tbRec.Tag = "P:" & Format(gID2, "")
            Case 2
                tbRec.Tag = "P:" & Format(gID2, "")
        End Select
        tbRec.TextDecorations = TextDecorations.Underline
        tbRec.FontStyle = FontStyles.Italic
        tbRec.HorizontalAlignment = Windows.HorizontalAlignment.Center
        tbRec.TextAlignment = Windows.TextAlignment.Center
        ' EncBoxScore_Click receives this TextBlock as its sender, and with it the Tag.
        AddHandler tbRec.MouseDown, AddressOf Display_Enc_Team.EncBoxScore_Click
        tbRec.TextWrapping = TextWrapping.Wrap
        tbRec.Margin = New Thickness(8, 2, 0, 2)
        tbRec.Foreground = New SolidColorBrush(glSkin.High)
        ' The link spans every column of row 4, below the date.
        Grid.SetColumn(tbRec, 0)
        Grid.SetColumnSpan(tbRec, 99)
        Grid.SetRow(tbRec, 4)
        g.Children.Add(tbRec)
    End Sub
    ''' <summary>
    ''' Fills one individual card: player photo, franchise logo, name, franchise, a header row and a
    ''' value row of stats, a game summary and a box score link. The column set follows rec.id (1 to
    ''' 48); IDs 1 to 10 keep the passing columns set as the default.
    ''' </summary>
    Public Sub AddEncIndGameHighlight(ByRef g As Grid, ByVal gID As Integer, ByVal iYear As Integer)
        Dim numCol As Integer = 0

        Dim rec As New c_EncGameRec
        Dim rec2 As New c_EncGames
        Dim gID2 As Integer = 0

        Select Case glGlobal.EncHighShowing
            Case 0
                gID2 = FindEncGame(glEncIndHigh(gID).Game, iYear)
                rec2 = glEncGames(gID2)
                rec = glEncIndHigh(gID)
            Case 1
                gID2 = FindEncGamePO(glEncIndHighPO(gID).Game, iYear)
                rec2 = glEncGamesP(gID2)
                rec = glEncIndHighPO(gID)
            Case 2
                gID2 = FindEncGamePO(glEncIndHighChamp(gID).Game, iYear)
                rec2 = glEncGamesP(gID2)
                rec = glEncIndHighChamp(gID)
        End Select

        Dim zRec As c_EncGameRec = rec
        ' colTc is a format code for each column: 0 is a whole number, 1 is one decimal, and 2
        ' scales the value by 100 before formatting.
        Dim colName() As String = Split("CMP*ATT*PC%*YDS*YPA*RAT*TD*INT*SACK", "*")
        Dim colTc() As String = Split("0*0*1*0*1*1*0*0*0", "*")
        Select Case rec.id
            Case 11 To 14 'Rushing
                colName = Split("ATT*YDS*AVG*TD*LNG", "*")
                colTc = Split("0*0*1*0*0", "*")
            Case 15 To 18 'Receiving
                colName = Split("REC*YDS*AVG*TD*LNG", "*")
                colTc = Split("0*0*1*0*0", "*")
            Case 19 To 26 'Kicking
                colName = Split("FGM*FGA*LNG*50+*XPM*XPA", "*")
                colTc = Split("0*0*0*0*0*0", "*")
            Case 27 To 31 'Punting
                colName = Split("ATT*YDS*GAvg*NAvg*In20", "*")
                colTc = Split("0*0*1*1*0", "*")
            Case 32 To 43 'Returning
                colName = Split("RET*YDS*AVG*TD*LNG", "*")
                colTc = Split("0*0*1*0*0", "*")
            Case 44 To 46 'Sacks, Ints, TD
                colName = Split("SACK*INT*TD", "*")
                colTc = Split("0*0*0", "*")
            Case 47 To 48 'Scores
                colName = Split("TDR*TDP*TDO*TOT*PAT*FG*SAF*PTS", "*")
                colTc = Split("0*0*0*0*0*0*0*0", "*")
        End Select
        Dim imgT As String
        imgT = Enc_Graphics.fGetFranchiseLogo(glEncTeams(rec.ForT).Franchise)

        ' The logo is added only when fGetFranchiseLogo returns a path.
        If Not imgT = "" Then
            AddGridImage(g, imgT, 4, 0, 2, 1, glSeasonW.ActualHeight / 20, 0)
        End If
        ' The photo lookup uses the season's year taken from glEncYear and the player's team.
        imgT = fGetEncPlayerPhoto(zRec.Player, glEncYear(zRec.Year).Year, zRec.ForT)
        If imgT <> "" Then
            AddGridImage(g, imgT, 0, 0, 4, 1, glSeasonW.ActualHeight / 10, 0)
        End If

        'Player
        AddGridTB(g, glEncPlayers(zRec.Player).cName & " " & glEncPlayers(zRec.Player).sName, glGlobal.hbrush, 0, 1, "CB", 18, 1, 99, zRec.Player, "", 105)
        'Franchise
        AddGridTB(g, glEncFranchises(glEncTeams(zRec.ForT).Franchise).AKA, glGlobal.fBrush, 1, 1, "C", 16, 1, 99)

        'Stats
        Dim sTemp As String = ""
        ' Column c (counted from 1) shows colName(c - 1) in row 2 and Stats(c) in row 3, so Stats
        ' is read from index 1 to match the column numbers.
        For c = 1 To UBound(colName) + 1
            AddGridTB(g, colName(c - 1), glGlobal.fBrush, 2, c, "C", 16)
            Dim sColor As New SolidColorBrush
            Dim boldcnt As Integer = 0
            Dim Bold As String = ""
            sColor = New SolidColorBrush(glSkin.Fore)
            ' The highlighted column is the record's SortNo, except that ID 24 forces column 6
            ' (XPA) and ID 25 forces column 5 (XPM).
            Dim bHigh As Boolean = zRec.SortNo = c
            If rec.id = 24 Then
                bHigh = False
                If c = 6 Then bHigh = True
            End If
            If rec.id = 25 Then
                bHigh = False
                If c = 5 Then bHigh = True
            End If
            If bHigh Then
                sColor = New SolidColorBrush(glSkin.High)
                boldcnt = 3
                Bold = "B"
            End If
            ' colTc holds strings, and Select Case compares them against numeric cases, so "1"
            ' matches Case 1.
            sTemp = Format(zRec.Stats(c), "")
            Select Case colTc(c - 1)
                Case 1
                    sTemp = Format(zRec.Stats(c), "#,##0.0")
                Case 2
                    sTemp = Format(zRec.Stats(c) * 100, "#,##0.0")
            End Select
            AddGridTB(g, sTemp, sColor, 3, c, "C" & Bold, 16 + boldcnt)
        Next

        ' Teams(1) is treated as the home side: a player on it gets "vs" the other team, and any
        ' other player gets "@" Teams(1).
        sTemp = "@ " & Trim(glEncTeams(rec2.Teams(1)).AKA)
        If zRec.ForT = rec2.Teams(1) Then
            sTemp = "vs " & Trim(glEncTeams(rec2.Teams(0)).AKA)
        End If
        sTemp &= ", " & fGetMonthName(rec2.iDate(1)) & " " & fGetTH(rec2.iDate(0)) & ", " & Format(rec2.iDate(2), "") & ". "
        ' The result is worded for the player's team. The winning score comes first on a win or a
        ' loss, and the team's own score comes first on a tie. Example: for a player on Teams(1),
        ' Score(1) = 24 and Score(0) = 17 gives "Won, 24 - 17", and the reverse gives "Lost, 24 -
        ' 17".
        If zRec.ForT = rec2.Teams(0) Then
            Select Case rec2.Score(0) - rec2.Score(1)
                Case Is < 0
                    sTemp &= "Lost, " & Format(rec2.Score(1), "") & " - " & Format(rec2.Score(0), "")
                Case 0
                    sTemp &= "Tied, " & Format(rec2.Score(0), "") & " - " & Format(rec2.Score(1), "")
                Case Else
                    sTemp &= "Won, " & Format(rec2.Score(0), "") & " - " & Format(rec2.Score(1), "")
            End Select
        End If
        If zRec.ForT = rec2.Teams(1) Then
            Select Case rec2.Score(1) - rec2.Score(0)
                Case Is < 0
                    sTemp &= "Lost, " & Format(rec2.Score(0), "") & " - " & Format(rec2.Score(1), "")
                Case 0
                    sTemp &= "Tied, " & Format(rec2.Score(1), "") & " - " & Format(rec2.Score(0), "")
                Case Else
                    sTemp &= "Won, " & Format(rec2.Score(1), "") & " - " & Format(rec2.Score(0), "")
            End Select
        End If
        AddGridTB(g, sTemp, glGlobal.fBrush, 4, 1, "CI", 16, 1, 99)


        'Hyperlink - Boxscore
        Dim tbRec As New TextBlock
        tbRec.FontSize = GetFontSize(15)
        tbRec.Cursor = Input.Cursors.Hand
        tbRec.Text = "Boxscore"
        If glGlobal.EncHighShowing = 1 Then
            tbRec.Tag = "P:" & Format(gID, "")
        Else
            tbRec.Tag = "R:" & Format(gID, "")
        End If

        ' As on team cards, the final Tag is R: or P: plus the game index found above.
        Select Case glGlobal.EncHighShowing
            Case 0
                tbRec.Tag = "R:" & Format(gID2, "")
            Case 1
                tbRec.Tag = "P:" & Format(gID2, "")
            Case 2
                tbRec.Tag = "P:" & Format(gID2, "")
        End Select
        tbRec.TextDecorations = TextDecorations.Underline
        tbRec.FontStyle = FontStyles.Italic
        tbRec.HorizontalAlignment = Windows.HorizontalAlignment.Center
        tbRec.TextAlignment = Windows.TextAlignment.Center
        AddHandler tbRec.MouseDown, AddressOf Display_Enc_Team.EncBoxScore_Click
        tbRec.TextWrapping = TextWrapping.Wrap
        tbRec.Margin = New Thickness(2, 2, 0, 2)
        tbRec.Foreground = New SolidColorBrush(glSkin.High)
        ' The link sits in row 5 and starts at column 1, beside the photo column.
        Grid.SetColumn(tbRec, 1)
        Grid.SetColumnSpan(tbRec, 99)
        Grid.SetRow(tbRec, 5)
        g.Children.Add(tbRec)
    End Sub
    ''' <summary>
    ''' Adds a franchise logo spanning every row the grid has at call time, in column 0 when bLeft
    ''' is set and in the last column otherwise. Nothing is added when fGetFranchiseLogo returns an
    ''' empty string.
    ''' </summary>
    Public Sub AddEncLogoHighLight(ByVal Franchise As Integer, ByRef g As Grid, Optional ByVal bLeft As Boolean = False)
        Dim imgT As String = Enc_Graphics.fGetFranchiseLogo(Franchise)

        If imgT <> "" Then
            Dim imgU As New Imaging.BitmapImage()
            imgU.BeginInit()
            imgU.UriSource = New Uri(imgT)
            ' OnLoad reads the whole image during EndInit, so the bitmap does not keep the file
            ' open.
            imgU.CacheOption = Imaging.BitmapCacheOption.OnLoad
            imgU.EndInit()
            Dim imgItem As New Image
            imgItem.Source = imgU
            imgItem.Margin = New Thickness(GetThickness(4))
            imgItem.VerticalAlignment = Windows.VerticalAlignment.Center
            Grid.SetColumn(imgItem, g.ColumnDefinitions.Count - 1)
            If bLeft Then Grid.SetColumn(imgItem, 0)
            Grid.SetRowSpan(imgItem, g.RowDefinitions.Count)
            g.Children.Add(imgItem)
        End If
    End Sub

#Region "...Highlight Sorts"
    ''' <summary>
    ''' Rebuilds glEncHighSortNo for one team category from the list chosen by EncHighShowing, then
    ''' sorts it. A record is kept when its id matches, it passes the For and Against franchise
    ''' filters, and its Stats(0) clears glEncTeamMin(sStat, glEnc.IncreaseM). Each kept record is
    ''' added with its row index and its sort value Stats(SortNo).
    ''' </summary>
    Public Sub SortEncTeamHighlight(ByVal sStat As Integer)
        Dim inc As Boolean

        ClearEncHighSort()
        Dim zz As Integer = glEncTeamHigh.Count - 1
        If glGlobal.EncHighShowing = 1 Then
            zz = glEncTeamHighPO.Count - 1
        End If
        If glGlobal.EncHighShowing = 2 Then
            zz = glEncTeamHighChamp.Count - 1
        End If
        For r As Long = 0 To zz
            Dim rec As New c_EncGameRec
            Select Case glGlobal.EncHighShowing
                Case 0
                    rec = glEncTeamHigh(r)
                Case 1
                    rec = glEncTeamHighPO(r)
                Case 2
                    rec = glEncTeamHighChamp(r)
            End Select
            With rec
                ' Records of other categories share the same list and are skipped here.
                If .id = sStat Then 'SortStat
                    inc = False

                    Dim ctc1 As Long
                    Dim cta As Integer
                    ' The opponent is whichever of ForT and AgainstT is not the credited team.
                    ctc1 = .Team

                    cta = .ForT
                    If cta = ctc1 Then 'For
                        cta = .AgainstT
                    End If

                    ' IDs 1, 4, 5, 6 and 8 are credited to one team, so For matches that team and
                    ' Against matches its opponent.
                    Select Case sStat
                        Case 1, 4, 5, 6, 8
                            inc = False
                            If glGlobal.EncHighFor = 0 Then 'All
                                inc = True
                            End If
                            If glEncTeams(ctc1).Franchise = glGlobal.EncHighFor Then
                                inc = True
                            End If
                            ' The Against filter can only remove a record that the For test kept.
                            If glGlobal.EncHighAgainst > 0 Then
                                If Not glEncTeams(cta).Franchise = glGlobal.EncHighAgainst Then
                                    inc = False
                                End If
                            End If
                            ' ID 5 keeps records at or below its threshold; the others in this
                            ' group keep only records above theirs. Example: with a threshold of
                            ' 40, a Stats(0) of 41 is kept and 40 is dropped, while ID 5 keeps 40
                            ' and drops 41.
                            If sStat = 5 Then
                                If .Stats(0) > glEncTeamMin(sStat, glEnc.IncreaseM) Then inc = False
                            Else
                                If .Stats(0) <= glEncTeamMin(sStat, glEnc.IncreaseM) Then inc = False
                            End If
                            If inc Then
                                AddEncHighSort(r, .Stats(.SortNo))
                            End If

                        ' The remaining IDs describe the game as a whole, so For and Against each
                        ' match either side of it.
                        Case Else
                            inc = False
                            If glGlobal.EncHighFor = 0 Then 'All
                                inc = True
                            End If
                            If glEncTeams(.ForT).Franchise = glGlobal.EncHighFor Or glEncTeams(.AgainstT).Franchise = glGlobal.EncHighFor Then
                                inc = True
                            End If
                            If glGlobal.EncHighAgainst > 0 Then
                                If Not glEncTeams(.AgainstT).Franchise = glGlobal.EncHighAgainst And Not glEncTeams(.ForT).Franchise = glGlobal.EncHighAgainst Then
                                    inc = False
                                End If
                            End If
                            ' ID 3 keeps values at or below its threshold, ID 10 has no threshold,
                            ' and the rest need Stats(0) above theirs.
                            If sStat = 3 Then
                                If .Stats(0) > glEncTeamMin(sStat, glEnc.IncreaseM) Then inc = False
                            Else
                                If sStat <> 10 And .Stats(0) <= glEncTeamMin(sStat, glEnc.IncreaseM) Then inc = False
                            End If
                            If inc Then
                                AddEncHighSort(r, .Stats(.SortNo))
                            End If
                    End Select
                End If
            End With
        Next
        ' Nothing matched, so the sort is skipped and the Show routines draw no cards.
        If UBound(glEncHighSortNo) = 0 Then Exit Sub
        SortItEncHigh()
    End Sub
    ''' <summary>
    ''' Applies the same filtering to individual categories, with no thresholds. For matches the
    ''' player's team, ForT, and Against matches the opposing team, AgainstT. sStat is the menu ID
    ''' less 10.
    ''' </summary>
    Public Sub SortEncIndHighlight(ByVal sStat As Integer)
        Dim inc As Boolean

        ClearEncHighSort()
        Dim zz As Integer = glEncIndHigh.Count - 1
        If glGlobal.EncHighShowing = 1 Then
            zz = glEncIndHighPO.Count - 1
        End If
        If glGlobal.EncHighShowing = 2 Then
            zz = glEncIndHighChamp.Count - 1
        End If
        For r As Long = 0 To zz
            Dim rec As New c_EncGameRec
            Select Case glGlobal.EncHighShowing
                Case 0
                    rec = glEncIndHigh(r)
                Case 1
                    rec = glEncIndHighPO(r)
                Case 2
                    rec = glEncIndHighChamp(r)
            End Select
            With rec
                If .id = sStat Then 'SortStat
                    inc = False
                    If glGlobal.EncHighFor = 0 Then 'All
                        inc = True
                    End If
                    If glEncTeams(.ForT).Franchise = glGlobal.EncHighFor Then
                        inc = True
                    End If
                    If glGlobal.EncHighAgainst > 0 Then
                        If Not glEncTeams(.AgainstT).Franchise = glGlobal.EncHighAgainst Then
                            inc = False
                        End If
                    End If
                    If inc Then
                        AddEncHighSort(r, .Stats(.SortNo))
                    End If
                End If
            End With
        Next
        ' Nothing matched, so there is nothing to sort.
        If UBound(glEncHighSortNo) = 0 Then Exit Sub
        SortItEncHigh()
    End Sub
#End Region

    ''' <summary>
    ''' Builds the category menu. It has one group for team scoring (IDs 1 to 9), one for comebacks
    ''' (10), and ten individual groups, each started when the loop reaches that group's first ID.
    ''' Each item's Tag holds its ID for EncHighlightmenu_click.
    ''' </summary>
    Public Sub ShowEncHighlightMenu()
        With glSeasonW.stk_Enchighlights_menu
            .Children.Clear()
            Dim gd As Grid
            gd = AddGridStructure("Team Scoring", glSeasonW.stk_Enchighlights_menu, glSeasonW, 0, True)
            For cnt As Integer = 1 To 9
                Dim tb As New TextBlock
                tb.Text = glEncTeamTitleMenu(cnt)
                tb.FontSize = GetFontSize(16)
                tb.Foreground = New SolidColorBrush(glSkin.Fore)
                tb.Tag = Format(cnt, "")
                ' An item with empty title text gets no row and no click handler, so that ID
                ' cannot be chosen.
                If Not tb.Text = "" Then
                    gd.RowDefinitions.Add(New RowDefinition)
                    Grid.SetRow(tb, gd.RowDefinitions.Count - 1)
                    tb.Cursor = Input.Cursors.Hand
                    gd.Children.Add(tb)
                    AddHandler tb.MouseDown, AddressOf EncHighlightmenu_click
                End If
            Next
            gd = AddGridStructure("Team Comebacks", glSeasonW.stk_Enchighlights_menu, glSeasonW, 0, True)
            For cnt As Integer = 10 To 10
                Dim tb As New TextBlock
                tb.Text = glEncTeamTitleMenu(cnt)
                tb.FontSize = GetFontSize(16)
                tb.Foreground = New SolidColorBrush(glSkin.Fore)
                tb.Tag = Format(cnt, "")
                If Not tb.Text = "" Then
                    gd.RowDefinitions.Add(New RowDefinition)
                    Grid.SetRow(tb, gd.RowDefinitions.Count - 1)
                    tb.Cursor = Input.Cursors.Hand
                    gd.Children.Add(tb)
                    AddHandler tb.MouseDown, AddressOf EncHighlightmenu_click
                End If
            Next
            ' The group starts at menu IDs 11, 21, 25, 29, 37, 42, 46, 50, 54 and 57 fall on
            ' individual IDs 1, 11, 15, 19, 27, 32, 36, 40, 44 and 47. These line up with the
            ' column ranges in AddEncIndGameHighlight.
            For cnt As Integer = 11 To 58
                Select Case cnt
                    Case 11
                        gd = AddGridStructure("Individual Passing", glSeasonW.stk_Enchighlights_menu, glSeasonW, 0, True)
                    Case 21
                        gd = AddGridStructure("Individual Rushing", glSeasonW.stk_Enchighlights_menu, glSeasonW, 0, True)
                    Case 25
                        gd = AddGridStructure("Individual Receiving", glSeasonW.stk_Enchighlights_menu, glSeasonW, 0, True)
                    Case 29
                        gd = AddGridStructure("Individual Kicking", glSeasonW.stk_Enchighlights_menu, glSeasonW, 0, True)
                    Case 37
                        gd = AddGridStructure("Individual Punting", glSeasonW.stk_Enchighlights_menu, glSeasonW, 0, True)
                    Case 42
                        gd = AddGridStructure("Individual Kickoff Returns", glSeasonW.stk_Enchighlights_menu, glSeasonW, 0, True)
                    Case 46
                        gd = AddGridStructure("Individual Punt Returns", glSeasonW.stk_Enchighlights_menu, glSeasonW, 0, True)
                    Case 50
                        gd = AddGridStructure("Individual Combined Returns", glSeasonW.stk_Enchighlights_menu, glSeasonW, 0, True)
                    Case 54
                        gd = AddGridStructure("Individual Sacks", glSeasonW.stk_Enchighlights_menu, glSeasonW, 0, True)
                    Case 57
                        gd = AddGridStructure("Individual Points Scored", glSeasonW.stk_Enchighlights_menu, glSeasonW, 0, True)
                End Select
                ' Items are added to whichever group grid was created last, and their titles are
                ' read with the ID less 10, as in ShowEncHighlight.
                Dim tb As New TextBlock
                tb.Text = glEncIndTitleMenu(cnt - 10)
                tb.FontSize = GetFontSize(16)
                tb.Foreground = New SolidColorBrush(glSkin.Fore)
                tb.Tag = Format(cnt, "")
                If Not tb.Text = "" Then
                    gd.RowDefinitions.Add(New RowDefinition)
                    Grid.SetRow(tb, gd.RowDefinitions.Count - 1)
                    tb.Cursor = Input.Cursors.Hand
                    gd.Children.Add(tb)
                    AddHandler tb.MouseDown, AddressOf EncHighlightmenu_click
                End If
            Next
        End With
    End Sub

End Module
