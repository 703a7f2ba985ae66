''' <summary>
''' Builds the encyclopedia page for one franchise in the season window: a coloured header, a
''' numbered menu with a regular-season/playoff selector, and the page picked from that menu.
''' DisplayEncTeam stores the menu choice in glGlobal.TeamMenu and draws the header, then
''' ShowEncTeamMenu rebuilds the menu and dispatches on that choice; menu clicks and the selector
''' write glGlobal.TeamMenu or glGlobal.EncTeamShowing and call ShowEncTeamMenu again. Most figures
''' are found by scanning the glEnc… collections for rows of glGlobal.Team. The summary page's title
''' list fills module arrays that the championship-game panel reads later, so the awards panel must
''' be built first. Boxscore links load the stored season files and open the boxscore.
''' </summary>
Module Display_Enc_Team
    ''' <summary>
    ''' Parallel arrays of one team's titles, filled by ShowEncTeamAwards and read by
    ''' ShowEncChampGames: name, comma-separated years, and kind (1 from DivString, 2 from
    ''' ConfString, 3 from ChampionshipGame). Index 0 is never used; entries run from 1 to UBound.
    ''' </summary>
    Private TitleN() As String
    Private TitleY() As String
    Private TitleT() As Integer


    ''' <summary>
    ''' TeamMenu is set before anything is drawn because ShowEncTeamMenu and DisplayEncTeamMenu both
    ''' read it to pick the page and the highlighted menu entry.
    ''' </summary>
    Public Sub DisplayEncTeam(ByVal ID As Integer)
        ''==============================================================================================================
        ''PURPOSE:  Display the Encyclopedia Page for the team selected
        ''CODE:     G4.01 - Determine if the team Menu page should be displayed
        ''==============================================================================================================

        'Set the TeamMenu selected Item
        glGlobal.TeamMenu = ID
        'First Show the Team Header
        DisplayEncTeamHeader()
        'Then Show the usual menu
        ShowEncTeamMenu()


    End Sub
    Public Sub DisplayEncTeamHeader()
        ''==============================================================================================================
        ''PURPOSE:  This displays the Team Header
        ''CODE:     G4.02 - Sets up the Team Header Image and textblock
        ''==============================================================================================================
        Dim d As Long

        With glSeasonW

            ' The border takes a fifteenth of the window height; the header grid below uses half
            ' of that same height as its row-height argument.
            .bdrEncteam.Height = glSeasonW.ActualHeight / 15
            ' The franchise's stored colour is one number, split into red, green and blue by the
            ' fRGB helpers.
            d = glEncFranchises(glGlobal.Team).BColour
            Dim c As System.Windows.Media.Color = Color.FromRgb(fRGB_R(d), _
                    fRGB_G(d), fRGB_B(d))


            Dim Img As String = fGetFranchiseLogo(glGlobal.Team)

            Dim p1 As Point = New Point(0, 0)
            Dim p2 As Point = New Point(2, -1)


            .bdrEncteam.BorderThickness = New Thickness(GetThickness(2))
            .bdrEncteam.BorderBrush = GetFranchiseBrushH(glGlobal.Team)
            ' With the default relative mapping the gradient runs from the top-left corner toward
            ' (2, -1), beyond the box, so inside it the colour fades only part way: the far corner
            ' at (1, 0) sits 2/5 = 0.4 along the gradient and (0, 1) sits before its start.
            .bdrEncteam.Background = New System.Windows.Media.LinearGradientBrush(c, Colors.Transparent, p1, p2)

            ' The header grid has 2 rows and 10 columns; the team name goes in column 1 and the
            ' logo in column 9, spanning both rows.
            SetGrid(.g_EncTeam_Header, 2, 10, CSng(glSeasonW.ActualHeight / 15 / 2), "1333333333")


            Dim shadow As New System.Windows.Media.Effects.DropShadowEffect
            shadow.Opacity = 1
            shadow.ShadowDepth = 0
            shadow.BlurRadius = 9
            shadow.RenderingBias = Media.Effects.RenderingBias.Quality
            shadow.Color = Colors.Black

            AddGridTB(.g_EncTeam_Header, glEncFranchises(glGlobal.Team).Name & " " & glEncFranchises(glGlobal.Team).Nickname, GetFranchiseBrushF(glGlobal.Team), 0, 1, "CBI", 22, 1, 99, "", "", 0, 0, 0)
            ' An empty logo path means the franchise has no logo, and the header then shows only
            ' the name.
            If Img <> "" Then
                AddGridImage(.g_EncTeam_Header, Img, 0, 9, 2, 2, 0, 0)
                ' The image just added is the grid's last child, so its margin is reset through
                ' that index; this needs AddGridImage to append an Image as its final step.
                CType(.g_EncTeam_Header.Children(.g_EncTeam_Header.Children.Count - 1), Image).Margin = New Thickness(0)
            End If
            ' The menu stack is pushed down by fGetMargin(0) so it sits below the header.
            .stk_EncteamMenu.Margin = New Thickness(0, fGetMargin(0), 0, 0)
        End With
    End Sub
    Public Sub ShowEncTeamMenu()
        ''==============================================================================================================
        ''PURPOSE:  This Sets up the Enc Teams Menu , each page shown has their own code in the LowerWindow / Team
        ''CODE:     G4.03 - Sets up each of the teams page
        ''==============================================================================================================

        System.Windows.Input.Mouse.OverrideCursor = Cursors.Wait
        ' The menu is rebuilt first because it also normalises glGlobal.EncTeamShowing, forcing it
        ' to 0 without playoffs and turning 2 into 1 outside menus 6 to 8, before the page below
        ' reads it.
        DisplayEncTeamMenu()

        ' Cases 1 to 9 match the menu entries built in DisplayEncTeamMenu, whose numbers are
        ' 1-based; any other value draws no page but still refreshes the menu.
        Select Case glGlobal.TeamMenu
            Case 1

                'show enc Team Summary
                ShowEncTeamSummary()
            Case 2
                'By Opponent
                If glGlobal.EncTeamShowing = 1 Then
                    ShowEncTeamPO()

                Else

                    ShowEncTeamByOpp(True)
                End If

            Case 3
                'Career Leaders
                ShowEncTeamRecordsLeaders(True)
            Case 4
                'Season Offense
                ShowEncTeamRecordsSeasonOff()
            Case 5
                'Season Defense
                ShowEncTeamRecordsSeasonDef()
            Case 6
                'Season Leaders
                ShowEncTeamRecordsLeaders(False)

            Case 7
                'Game Offense
                ShowEncTeamRecordsGame(True)

            Case 8
                'Game Defense
                ShowEncTeamRecordsGame(False)
            Case 9
                'Game Leaders
                ShowEncTeamRecordsGameInd()

        End Select
        ' The team selector is made visible again on every refresh, whichever page was chosen.
        glSeasonW.cmbEncTTeam.Visibility = Visibility.Visible

        ' Clearing the override gives back the normal cursor that the wait cursor replaced while
        ' the page was built.
        System.Windows.Input.Mouse.OverrideCursor = Nothing

    End Sub
    Public Sub DisplayEncTeamMenu()
        ''==============================================================================================================
        ''PURPOSE:  This Displays the Enc Team Menu
        ''CODE:     G4.04 - Displays the Enc Team Menu
        ''==============================================================================================================

        'First get the menu items for the teams

        Dim Titles As String() = Split("Summary" & "*" & "By Opponent" & "*" & "Career Leaders" & "*" & _
                                 "Season Offense" & "*" & "Season Defense" & "*" & _
                                 "Season Leaders" & "*" & "Game Offense" & "*" & "Game Defense" & "*" & _
                                 "Game Leaders", "*")

        ' Playoff is the sum of the first two PlayoffPos values on the team's all-time row (Year
        ' 0, Opp 0); any nonzero total enables the playoff wording and the playoff selector
        ' entries.
        Dim Playoff As Integer = 0
        With glEncStandings
            For X As Integer = 0 To .Count - 1
                With .Item(X)
                    If .Year = 0 And .FID = glGlobal.Team And .Opp = 0 Then
                        Playoff = .PlayoffPos(0) + .PlayoffPos(1)
                        Exit For
                    End If
                End With
            Next

        End With

        ' EncTeamShowing 1 or 2 with playoff history renames entry 2 from "By Opponent" to
        ' "Playoff Games"; the other eight entries are unchanged.
        If glGlobal.EncTeamShowing > 0 And Playoff > 0 Then
            Titles = Split("Summary" & "*" & "Playoff Games" & "*" & "Career Leaders" & "*" & _
                                     "Season Offense" & "*" & "Season Defense" & "*" & _
                                     "Season Leaders" & "*" & "Game Offense" & "*" & "Game Defense" & "*" & _
                                     "Game Leaders", "*")

        End If

        ' Clearing first keeps repeated refreshes from stacking duplicate menus and selectors.
        glSeasonW.stk_EncteamMenu.Children.Clear()
        For X = 0 To UBound(Titles)
            ' Each entry gets its 1-based number as text, and X = TeamMenu - 1 marks the current
            ' page; with TeamMenu 3 the third entry, "Career Leaders", is highlighted.
            glSeasonW.stk_EncteamMenu.Children.Add(MenuBorder(Format(X + 1, ""), Titles(X), X = glGlobal.TeamMenu - 1, "ENCTEAM", CInt((glSeasonW.ActualWidth / 15)), 0, False))
        Next

        Dim cmbbox As New ComboBox

        cmbbox = GetNewComboBox()
        With cmbbox
            .Background = New SolidColorBrush(glSkin.Back_L)
            .Margin = New Thickness(2)
            .FontSize = GetFontSize(14, False)
            .Foreground = Brushes.Black
            Dim item As New ComboBoxItem
            .MinWidth = glSeasonW.ActualWidth / 10


        End With

        ' The selector that is actually placed in the menu stack is built here; its item positions
        ' double as EncTeamShowing values: 0 regular season, 1 playoffs, 2 championship game.
        cmbbox = GetNewComboBox()
        With cmbbox
            .Background = New SolidColorBrush(glSkin.Back_L)
            .Margin = New Thickness(2)
            .FontSize = GetFontSize(14, False)
            .Foreground = Brushes.Black
            Dim item As New ComboBoxItem
            .MinWidth = glSeasonW.ActualWidth / 10
            .MaxDropDownHeight = glSeasonW.ActualHeight * 0.75

            Dim Titles2 As String() = Split("Regular Season", "*")
            ' The championship-game choice is offered only on menus 6, 7 and 8, and only when the
            ' team has playoff history.
            If Playoff > 0 Then
                Titles2 = Split("Regular Season" & "*" & "Playoffs", "*")
                Select Case glGlobal.TeamMenu
                    Case 6, 7, 8
                        Titles2 = Split("Regular Season" & "*" & "Playoffs" & "*" & "Championship Game", "*")
                    Case Else
                End Select
            Else
                glGlobal.EncTeamShowing = 0
            End If

            ' Outside menus 6 to 8 there is no third item, so a stored 2 drops to 1 to keep
            ' SelectedIndex in range.
            Select Case glGlobal.TeamMenu
                Case 6, 7, 8

                Case Else
                    If glGlobal.EncTeamShowing = 2 Then glGlobal.EncTeamShowing = 1
            End Select
            ' Without playoff history only index 0 exists, so the mode is forced back to regular
            ' season.
            If Playoff = 0 Then glGlobal.EncTeamShowing = 0
            For X As Integer = 0 To UBound(Titles2)

                item = New ComboBoxItem
                item.FontSize = GetFontSize(14, False)
                item.Margin = New Thickness(2, 2, 5, 2)
                item.Background = New SolidColorBrush(glSkin.Back_VD)

                item.Content = Titles2(X)
                cmbbox.Tag = "0001"
                cmbbox.Items.Add(item)
            Next

            ' The selection is set before the handler is attached, so restoring the current mode
            ' does not fire EncTeamPOFilter and start another refresh.
            cmbbox.SelectedIndex = glGlobal.EncTeamShowing
            AddHandler cmbbox.SelectionChanged, AddressOf EncTeamPOFilter

        End With

        glSeasonW.stk_EncteamMenu.Children.Add(cmbbox)

    End Sub
    Public Sub EncTeamPOFilter(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim y As String = CStr(CType(sender, FrameworkElement).Tag)
        e.Handled = True

        ' A selector with nothing selected reports -1, which is not a valid mode, so the page is
        ' left as it is.
        If sender.selectedindex < 0 Then Exit Sub

        ' The selected position becomes the mode directly, because the items were added in mode
        ' order.
        glGlobal.EncTeamShowing = sender.selectedindex
        ShowEncTeamMenu()

    End Sub
    Public Sub EncTeamMenu_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ''==============================================================================================================
        ''PURPOSE: This Sends the request to show the Enc Team Page to the
        ''==============================================================================================================
        e.Handled = True
        ' Val turns the clicked element's Tag text into the menu number that ShowEncTeamMenu
        ' dispatches on; text that is not numeric gives 0, which matches no page.
        glGlobal.TeamMenu = Val(CType(sender, FrameworkElement).Tag)
        ShowEncTeamMenu()

    End Sub
    Public Sub AddEncTeamCombo(Optional ByVal bInGame As Boolean = False)
        ''==============================================================================================================
        ''PURPOSE:  Fills the Enc team combo
        ''CODE:     G1.01 - Sets up the Controls
        ''==============================================================================================================
        With glSeasonW
            Dim Index As Integer = 0
            .cmbEncTTeam.Items.Clear()
            .cmbEncTTeam.Tag = ""
            .FontSize = GetFontSize(14, False)

            Dim X, Z As Integer
            ' Franchises are listed in glEncFranchiseSort order starting at position 1, so entry 0
            ' of the franchise list never appears and the combo index of sorted position Z is Z -
            ' 1.
            For Z = 1 To glEncFranchises.Count - 1

                X += 1


                Dim item As New ComboBoxItem
                item.Content = glEncFranchises(glEncFranchiseSort(Z)).AKA
                ' The current team's position becomes the selection; if no sorted entry matches,
                ' the first item stays selected.
                If glGlobal.Team = glEncFranchiseSort(Z) Then Index = X - 1
                ' The Tag keeps the franchise index as text, since the combo's display order
                ' differs from the franchise list order.
                item.Tag = Format(glEncFranchiseSort(Z), "")
                .FontSize = GetFontSize(14, False)
                .cmbEncTTeam.Items.Add(item)
            Next

            .cmbEncTTeam.Margin = New Thickness(GetFontSize(5, False), 0, GetFontSize(5, False), 0)
            .cmbEncTTeam.IsEnabled = True
            .cmbEncTTeam.SelectedIndex = Index
        End With

    End Sub
    Public Sub ShowEncTeamSummary()
        ''==============================================================================================================
        ''PURPOSE:  Show a Team Summary Page
        ''CODE:     G5.01-  Load up the stuff
        ''==============================================================================================================

        With glSeasonW.dp_EncTeamStuff
            .Children.Clear()

            Dim g As Grid
            g = New Grid()
            ' The grid takes 3/3.2 of the window width, and iWidth is capped by MaxWidth so each
            ' of the four 24-star columns gets about 24% of the usable width.
            g.Width = glSeasonW.ActualWidth / 3.2 * 3
            Dim iWidth = CInt(g.Width)
            If g.Width > g.MaxWidth Then iWidth = CInt(g.MaxWidth)

            g.Margin = New Thickness(5)
            g.ColumnDefinitions.Add(New ColumnDefinition())
            g.ColumnDefinitions.Add(New ColumnDefinition())
            g.ColumnDefinitions.Add(New ColumnDefinition())
            g.ColumnDefinitions.Add(New ColumnDefinition())

            g.ColumnDefinitions(0).Width = New GridLength(24, GridUnitType.Star)
            g.ColumnDefinitions(1).Width = New GridLength(24, GridUnitType.Star)
            g.ColumnDefinitions(2).Width = New GridLength(24, GridUnitType.Star)
            g.ColumnDefinitions(3).Width = New GridLength(24, GridUnitType.Star)
            g.HorizontalAlignment = Windows.HorizontalAlignment.Center


            Dim sp As StackPanel
            sp = New StackPanel
            sp.Width = iWidth * 0.24
            sp.Margin = New Thickness(5)
            DockPanel.SetDock(sp, Dock.Top)
            sp.HorizontalAlignment = Windows.HorizontalAlignment.Center
            sp.Children.Add(TitleBorder("CAREER LEADERS"))
            sp.Children.Add(ShowEncCoachWins(False))

            ' Only stat numbers 1 to 3 and 7 to 9 are shown, which map through ShowEncPlayerStats'
            ' titles to the yardage totals, total points, sacks and interceptions; numbers 4 to 6
            ' are skipped.
            For X As Integer = 1 To 9
                Select Case X
                    Case 1 To 3, 7 To 9
                        sp.Children.Add(ShowEncPlayerStats(X, False))

                    Case Else
                End Select
            Next

            g.Children.Add(sp)


            sp = New StackPanel
            sp.Margin = New Thickness(5)
            DockPanel.SetDock(sp, Dock.Top)
            sp.HorizontalAlignment = Windows.HorizontalAlignment.Center
            sp.Width = iWidth * 0.24
            ' Columns are set by Grid.SetColumn rather than by the order of adding: career leaders
            ' stay in column 0, this titles panel goes to column 2, season leaders to 1 and top
            ' games to 3.
            Grid.SetColumn(sp, 2)
            sp.Children.Add(ShowEncTeamAwards())
            sp.Children.Add(ShowEncTeamRecord())
            ' The championship-game panel reads the title arrays filled by ShowEncTeamAwards two
            ' lines up, so these two calls must keep this order.
            sp.Children.Add(ShowEncChampGames())
            g.Children.Add(sp)


            sp = New StackPanel
            sp.Margin = New Thickness(5)
            sp.HorizontalAlignment = Windows.HorizontalAlignment.Center

            DockPanel.SetDock(sp, Dock.Top)
            sp.Width = iWidth * 0.24

            Grid.SetColumn(sp, 1)
            sp.Children.Add(TitleBorder("SEASON LEADERS"))
            sp.Children.Add(ShowEncCoachWins(True))

            For X As Integer = 1 To 9
                Select Case X
                    Case 1 To 3, 7 To 9
                        sp.Children.Add(ShowEncPlayerStats(X, True))
                    Case Else
                End Select
            Next

            g.Children.Add(sp)

            sp = New StackPanel
            sp.Margin = New Thickness(5)
            sp.HorizontalAlignment = Windows.HorizontalAlignment.Center
            DockPanel.SetDock(sp, Dock.Top)
            sp.Width = iWidth * 0.24
            Grid.SetColumn(sp, 3)
            ' Four categories, one per column of the TopGames tables; playoff mode reads
            ' TopGamesPO and builds the panel from the playoff games list.
            For X As Integer = 0 To 3
                If glGlobal.EncTeamShowing = 1 Then
                    ' The value at (X, 0) is a game index, and 0 means the team has no game in
                    ' that category, so its heading is left out too.
                    If glEncFranchises(glGlobal.Team).TopGamesPO(X, 0) > 0 Then
                        Dim y As String() = Split("MOST POINTS SCORED" & "*" & "LARGEST WINNING MARGIN" & "*" & "MOST POINTS ALLOWED" & "*" & "LARGEST LOSING MARGIN", "*")
                        sp.Children.Add(TitleBorder(y(X)))
                        sp.Children.Add(ShowEncGameP(glEncFranchises(glGlobal.Team).TopGamesPO(X, 0)))
                    End If
                Else
                    If glEncFranchises(glGlobal.Team).TopGames(X, 0) > 0 Then
                        Dim y As String() = Split("MOST POINTS SCORED" & "*" & "LARGEST WINNING MARGIN" & "*" & "MOST POINTS ALLOWED" & "*" & "LARGEST LOSING MARGIN", "*")
                        sp.Children.Add(TitleBorder(y(X)))
                        sp.Children.Add(ShowEncGame(glEncFranchises(glGlobal.Team).TopGames(X, 0)))
                    End If
                End If
            Next

            g.Children.Add(sp)

            .Children.Add(g)

        End With
    End Sub
    ''' <summary>
    ''' Returns the indexes of the coach records with the most wins for the current team, joined by
    ''' ":" when tied; bYear picks single-season rows (Year &gt; 0) over career rows (Year 0), and
    ''' only rows with Opp 0 and TID 0 count.
    ''' </summary>
    Public Function FindCoachTeamWins(ByVal bYear As Boolean) As String
        Dim I As Integer = -1
        Dim sList As String = ""

        For X As Integer = 1 To glEncCoachStats.Count - 1
            With glEncCoachStats.Item(X)
                Dim bstuff As Boolean = False

                If .FID = glGlobal.Team And _
                     ((.Year > 0 And bYear = True And .Opp = 0 And .TID = 0) Or (.Year = 0 And .Opp = 0 And .TID = 0 And bYear = False)) Then
                    ' Regular-season mode ranks by Data(0); any other mode ranks by PORecord(0)
                    ' and skips coaches with no playoff wins or losses.
                    If glGlobal.EncTeamShowing = 0 Then

                        If .Data(0) > I Then
                            I = CInt(.Data(0))
                            sList = Format(X, "")
                        ElseIf .Data(0) = I Then
                            sList = sList & ":" & Format(X, "")
                        End If
                    Else
                        If .PORecord(0) + .PORecord(1) > 0 Then
                            If .PORecord(0) > I Then
                                I = .PORecord(0)
                                sList = Format(X, "")
                            ElseIf .PORecord(0) = I Then
                                sList = sList & ":" & Format(X, "")
                            End If
                        End If
                    End If
                End If
            End With
        Next

        ' A leading ":" is removed so that Split in ShowEncCoachWins gives no empty first entry.
        If Left(sList, 1) = ":" Then
            sList = Right(sList, Len(sList) - 1)
        End If

        Return sList
    End Function
    Public Function TitleBorder(ByVal Title As String, Optional ByVal bLong As Boolean = False) As Border
        Dim titleBrd As Border = New Border()
        titleBrd.Visibility = Visibility.Visible
        titleBrd.Background = GetSkinBrushTBD()
        titleBrd.VerticalAlignment = VerticalAlignment.Top
        titleBrd.Background.Opacity = 0.6
        ' The long form spans 5/5.5 of the window width; otherwise the border sizes to its
        ' content.
        If bLong Then titleBrd.Width = glSeasonW.ActualWidth / 5.5 * 5

        'Titles
        Dim gTitle As New Grid
        titleBrd.Child = gTitle

        titleBrd.Margin = New Thickness(GetThickness(3))
        titleBrd.Padding = New Thickness(GetThickness(5))

        SetGrid(gTitle, 1, 1, 0, "1")

        AddGridTB(gTitle, Title, glGlobal.hBrush, 0, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)
        Return titleBrd
    End Function
    Public Function ShowEncTeamRecord() As Border
        Dim titleBrd As Border = New Border()
        titleBrd.Visibility = Visibility.Visible
        titleBrd.Background = GetSkinBrushTBD()
        titleBrd.VerticalAlignment = VerticalAlignment.Top
        titleBrd.Background.Opacity = 0.6


        'Titles
        Dim gTitle As New Grid
        titleBrd.Child = gTitle

        titleBrd.Margin = New Thickness(GetThickness(3))
        titleBrd.Padding = New Thickness(GetThickness(5))
        ' Seven rows: heading, "Regular Season" and its record, then a spacer, "Playoffs", playoff
        ' record and appearance count, the last four filled only for teams with playoff history.
        SetGrid(gTitle, 7, 1, 0, "1")

        AddGridTB(gTitle, "ALL-TIME RECORD", glGlobal.hBrush, 0, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(gTitle, "Regular Season", glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
        For X As Integer = 0 To glEncStandings.Count - 1

            With glEncStandings.Item(X)

                ' Only the all-time row (Year 0, Opp 0) of the current team is used, and the loop
                ' stops at the first such row.
                If .Year = 0 And .FID = glGlobal.Team And .Opp = 0 Then
                    Dim Data As String
                    Data = CStr(.Data(0)) & "-" & CStr(.Data(1))
                    ' The third figure is added only when nonzero, so a record reads 100-80 or
                    ' 100-79-1.
                    If .Data(2) > 0 Then Data = Data & "-" & CStr(.Data(2))

                    AddGridTB(gTitle, Data, glGlobal.fBrush, 2, 0, "CB", 20, 1, 1, "", "", 0, 0, 0)


                    Data = CStr(.PORecord(0)) & "-" & CStr(.PORecord(1))


                    ' Playoff appearances use the same PlayoffPos(0) + PlayoffPos(1) sum as the
                    ' menu, so the playoff rows appear exactly when the playoff menu options do.
                    Dim Playoff As Integer = .PlayoffPos(0) + .PlayoffPos(1)
                    If Playoff > 0 Then
                        AddGridTB(gTitle, "  ", glGlobal.fBrush, 3, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
                        AddGridTB(gTitle, "Playoffs", glGlobal.fBrush, 4, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
                        AddGridTB(gTitle, Data, glGlobal.fBrush, 5, 0, "CB", 20, 1, 1, "", "", 0, 0, 0)
                        Data = "(" & Format(Playoff, "") & " Appearances)"
                        ' The singular form is used only for exactly one appearance; 3 gives "(3
                        ' Appearances)".
                        If Playoff = 1 Then Data = "(" & Format(Playoff, "") & " Appearance)"
                        AddGridTB(gTitle, Data, glGlobal.fBrush, 6, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)

                    End If


                    Exit For
                End If

            End With
        Next

        Return titleBrd
    End Function
    Public Function ShowEncGame(ByVal iG As Integer) As Border
        Dim titleBrd As Border = New Border()
        titleBrd.Visibility = Visibility.Visible
        titleBrd.Background = GetSkinBrushTBD()
        titleBrd.VerticalAlignment = VerticalAlignment.Top
        titleBrd.Background.Opacity = 0.6


        'Titles
        Dim gTitle As New Grid
        titleBrd.Child = gTitle

        titleBrd.Margin = New Thickness(GetThickness(3))
        titleBrd.Padding = New Thickness(GetThickness(5))
        SetGrid(gTitle, 1, 1, 0, "1")


        ' iG indexes the regular-season games list and is passed on so the boxscore link can find
        ' the game again.
        gTitle.Children.Add(AddEncGame(glEncGames(iG), 0, "", iG, False))

        Return titleBrd
    End Function
    Public Function ShowEncGameP(ByVal iG As Integer) As Border
        Dim titleBrd As Border = New Border()
        titleBrd.Visibility = Visibility.Visible
        titleBrd.Background = GetSkinBrushTBD()
        titleBrd.VerticalAlignment = VerticalAlignment.Top
        titleBrd.Background.Opacity = 0.6


        'Titles
        Dim gTitle As New Grid
        titleBrd.Child = gTitle
        titleBrd.Margin = New Thickness(GetThickness(3))
        titleBrd.Padding = New Thickness(GetThickness(5))
        SetGrid(gTitle, 1, 1, 0, "1")

        ' Same panel as ShowEncGame, but iG indexes the playoff games list and the link is marked
        ' as a playoff game.
        gTitle.Children.Add(AddEncGame(glEncGamesP(iG), 0, "", iG, True))


        Return titleBrd
    End Function
    Public Function ShowEncChampGames() As Border
        Dim titleBrd As Border = New Border()
        titleBrd.Visibility = Visibility.Visible
        titleBrd.Background = GetSkinBrushTBD()
        titleBrd.VerticalAlignment = VerticalAlignment.Top
        titleBrd.Background.Opacity = 0.6

        Dim gTitle As New Grid
        titleBrd.Child = gTitle
        titleBrd.Margin = New Thickness(GetThickness(3))
        titleBrd.Padding = New Thickness(GetThickness(5))
        SetGrid(gTitle, 1, 1, 0, "1")
        ' Only kind-3 titles are listed; UBound(TitleN) is the title count D that
        ' ShowEncTeamAwards left for the current team.
        For X As Integer = 1 To UBound(TitleN)
            If TitleT(X) = 3 Then


                ' Standings rows start at 1 here, so row 0 is never checked.
                For Y As Integer = 1 To glEncStandings.Count - 1
                    With glEncStandings(Y)
                        ' TitleY lists every season of the title, e.g. "2001, 2005", and each
                        ' listed year is matched here.
                        If .FID = glGlobal.Team And _
                            Array.IndexOf(Split(TitleY(X), ", "), Format(glEncYear(.Year).Year, "")) >= 0 And _
                            .Opp = 0 Then


                            AddGridRow(gTitle, 0)
                            ' Each match gets a new grid row, and its game card goes into the last
                            ' row, labelled with the row's ChampionshipGame text and built from
                            ' the playoff game at ChampID.
                            gTitle.Children.Add(AddEncGame(glEncGamesP(.ChampID), gTitle.RowDefinitions.Count - 1, .ChampionshipGame, .ChampID, True))

                        End If
                    End With
                Next
            End If
        Next
        Return titleBrd
    End Function
    Public Function AddEncGame(ByVal EncG As c_EncGames, ByVal iRow As Integer, ByVal Name As String, ByVal gID As Integer, ByVal Playoff As Boolean)


        Dim titleBrd As Border = New Border()
        titleBrd.Visibility = Visibility.Visible
        titleBrd.BorderBrush = System.Windows.Media.Brushes.White
        titleBrd.BorderThickness = New Thickness(GetThickness(1))
        titleBrd.CornerRadius = New CornerRadius(GetThickness(3))
        titleBrd.Background = GetSkinBrushTBD()
        titleBrd.VerticalAlignment = VerticalAlignment.Top
        titleBrd.Background.Opacity = 0.6
        Grid.SetRow(titleBrd, iRow)


        Dim gTitle As New Grid
        titleBrd.Child = gTitle

        titleBrd.Margin = New Thickness(GetThickness(3))
        titleBrd.Padding = New Thickness(GetThickness(5))

        ' Five rows by three columns: row 0 holds the label and the date, rows 1 and 2 the two
        ' teams with logo, name and score, row 3 the stadium and row 4 the boxscore link.
        SetGrid(gTitle, 5, 3, 0, "161")

        With EncG
            AddGridTB(gTitle, Name, glGlobal.hBrush, 0, 0, "LB", 16, 1, 2, "", "", 0, 0, 0)
            ' Teams(0) is drawn on row 1 and Teams(1) on row 2, and Score(0) and Score(1) follow
            ' that same order.
            AddGridTB(gTitle, glEncTeams(.Teams(0)).AKA, glGlobal.fBrush, 1, 1, "LB", 16, 1, 1, "", "", 0, 0, 0)
            Dim Img As String = fGetFranchiseTeamLogo(.Teams(0))
            If Img <> "" Then AddGridImage(gTitle, Img, 1, 0, 1, 1, CInt(glSeasonW.ActualHeight / 20), 0)

            Img = fGetFranchiseTeamLogo(.Teams(1))
            If Img <> "" Then AddGridImage(gTitle, Img, 2, 0, 1, 1, CInt(glSeasonW.ActualHeight / 20), 0)

            AddGridTB(gTitle, glEncTeams(.Teams(1)).AKA, glGlobal.fBrush, 2, 1, "LB", 16, 1, 1, "", "", 0, 0, 0)

            AddGridTB(gTitle, CStr(.Score(0)), glGlobal.hBrush, 1, 2, "RB", 20, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gTitle, CStr(.Score(1)), glGlobal.hBrush, 2, 2, "RB", 20, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gTitle, glStadiumsPDB(.Stadium).Name, glGlobal.fBrush, 3, 0, "CI", 14, 1, 3, "", "", 0, 0, 0)


            Dim dt As Date = fGetEncScheduleDate(EncG)
            Dim x As String = fGetDayNameShort(dt.DayOfWeek) & ", " & fGetMonthNameShort(dt.Month) & " " & Format(dt.Day, "") & _
                ", " & Format(dt.Year, "")

            ' The date shares row 0 with the label but is right-aligned across all three columns,
            ' so both fit on one line.
            AddGridTB(gTitle, x, glGlobal.fBrush, 0, 0, "RB", 14, 1, 3, "", "", 0, 0, 0)


            Dim TBG As New TextBlock
            TBG.FontSize = GetFontSize(15, False)

            TBG.Cursor = Cursors.Hand
            TBG.Text = "Boxscore"

            ' The Tag "P:n" or "R:n" tells EncBoxScore_Click which games list index n belongs to.
            If Playoff Then
                TBG.Tag = "P" & ":" & Format(gID, "")
            Else
                TBG.Tag = "R" & ":" & Format(gID, "")
            End If

            TBG.TextDecorations = TextDecorations.Underline
            TBG.FontStyle = FontStyles.Italic

            TBG.HorizontalAlignment = Windows.HorizontalAlignment.Center
            TBG.TextAlignment = TextAlignment.Center
            AddHandler TBG.MouseDown, AddressOf EncBoxScore_Click

            TBG.TextWrapping = TextWrapping.Wrap
            TBG.Margin = New Thickness(8, 2, 0, 2)
            TBG.Foreground = New System.Windows.Media.SolidColorBrush(glSkin.High)

            Grid.SetRow(TBG, 4)
            Grid.SetColumnSpan(TBG, 4)

            gTitle.Children.Add(TBG)
        End With
        Return titleBrd
    End Function
    Public Function fCanLoadEncSeason() As Boolean
        'This section is just to set up the proper fields

        'Need to get the game in question for the Archive date

        Dim FPath As String = Library_AllProjects.glUserPath & fGetSeasonDir() & "\" & glGlobal.Year
        ' Any exception in the loads below makes the function return False; bError is only set to
        ' a message.
        Dim bError As String = ""
        Try

            'Load up relevant files only



            bError = "Unable to load season files"
            ' The season folder is the user path, the season directory and glGlobal.Year, so
            ' EncBoxScore_Click must set glGlobal.Year before this call.
            LSBinary(glUIDDB, FPath & "\uid.s10", True)
            LSBinary(glTeamDB, FPath & "\team.s10", True)
            LSBinary(glScheduleDB, FPath & "\schedule.s10", True)
            LSBinary(glDivDB, FPath & "\div.s10", True)
            LSBinary(glConfDB, FPath & "\conf.s10", True)


            LSBinary(glPlayersDB, FPath & "\player.s10", True)
            LSBinary(glSeasonOpt, FPath & "\options.s10", True)
            LSBinary(glDefDB, FPath & "\def.s10", True)


            ' The rules file is read after the binary files and SetSingleYear runs last, once
            ' everything it may need is loaded.
            DeSerializexml(glSeasonRules, FPath & "\rules.xml")
            SetSingleYear()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    Public Sub EncBoxScore_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True
        ' The Tag has the form "P:n" or "R:n" as built in AddEncGame; A(1) is the games list index
        ' and A(0) picks the list.
        Dim A() As String = Split(CStr(CType(sender, FrameworkElement).Tag), ":")
        Dim GID As Integer = Val(A(1))
        ' Playoff games are stored under a season folder whose name is the year's Name followed by
        ' " Playoffs", so the year is set to that folder name.
        If A(0) = "P" Then
            glGlobal.Year = glEncYear(glEncGamesP(GID).Year).Name & " Playoffs"
            ' The encyclopedia index is replaced by the game's own GameID, which is what fLoad_GA
            ' receives.
            GID = glEncGamesP(GID).GameID
        Else
            glGlobal.Year = glEncYear(glEncGames(GID).Year).Name
            GID = glEncGames(GID).GameID

        End If


        ' If the season files cannot be loaded the click does nothing.
        If fCanLoadEncSeason() = False Then Exit Sub

        ' RTSGame is reset before loading, and the boxscore is shown only when fLoad_GA reports
        ' success.
        glGlobal.RTSGame = 0
        If fLoad_GA(GID, True, 0) Then
            DisplayBoxscore(1)
            HideShow(6)
        End If

    End Sub


    Public Function fGetEncScheduleDate(ByVal EncG As c_EncGames) As Date
        ' iDate(0), (1) and (2) are joined as day/month/year text; parts 7, 3 and a year parse as
        ' the 7th of March.
        Dim x As String = Format(EncG.iDate(0), "") & "/" & Format(EncG.iDate(1), "") & "/" & _
            Format(EncG.iDate(2), "")
        Dim dt As Date = Nothing
        Try

            ' The British culture fixes the order as day, then month, then year, whatever the
            ' machine's own settings.
            Dim Provider As New System.Globalization.CultureInfo("en-GB", True)
            dt = Date.Parse(x, Provider)
        Catch ex As Exception
            MsgBox("You've entered an invalid date")
        End Try
        ' On a parse failure dt is still Nothing, so the caller gets the Date default, the first
        ' day of year 1.
        Return dt
    End Function
    Public Function ShowEncTeamAwards() As Border
        Dim titleBrd As Border = New Border()
        titleBrd.Visibility = Visibility.Visible
        titleBrd.Background = GetSkinBrushTBD()
        titleBrd.VerticalAlignment = VerticalAlignment.Top
        titleBrd.Background.Opacity = 0.6


        'Titles

        Dim gTitle As New Grid
        titleBrd.Child = gTitle
        titleBrd.Margin = New Thickness(GetThickness(3))
        titleBrd.Padding = New Thickness(GetThickness(5))

        ' The arrays are reset on each call so titles of a previously shown team do not remain.
        ReDim TitleN(0)
        ReDim TitleY(0)
        ReDim TitleT(0)
        Dim D As Integer = 0
        For X As Integer = 0 To glEncStandings.Count - 1
            With glEncStandings.Item(X)


                ' Only single-season rows of the current team (Year > 0, Opp 0) count;
                ' PlayoffPos(1) to (3) each mark one kind of title won that season.
                If .Year > 0 And .FID = glGlobal.Team And .Opp = 0 Then
                    For Y As Integer = 1 To 3
                        If .PlayoffPos(Y) > 0 Then
                            Dim bStuff As Boolean = False

                            Dim TitleS As String = ""
                            Select Case Y
                                Case 1

                                    TitleS = .DivString
                                Case 2
                                    TitleS = .ConfString

                                Case 3
                                    TitleS = .ChampionshipGame
                            End Select

                            ' A title already in the list only gets the season's year appended, so
                            ' winning the same title twice gives one entry with two years, e.g.
                            ' "2001, 2005".
                            For Z As Integer = 1 To D
                                If TitleN(Z) = TitleS Then
                                    TitleY(Z) &= ", " & Format(glEncYear(.Year).Year, "")

                                    bStuff = True
                                    Exit For
                                End If
                            Next

                            ' A new title grows all three arrays together so that D stays the
                            ' shared last index.
                            If bStuff = False Then

                                D += 1

                                ReDim Preserve TitleN(D)
                                ReDim Preserve TitleY(D)
                                ReDim Preserve TitleT(D)

                                TitleN(D) = TitleS
                                TitleY(D) = Format(glEncYear(.Year).Year, "")
                                TitleT(D) = Y

                            End If

                        End If
                    Next

                End If
            End With
        Next

        ' Bubble sort: kind 3 first, then 2, then 1; within kind 3 by the year text ascending,
        ' within other kinds by title name ascending. It repeats passes until a pass makes no
        ' swap.
        Dim sorted As Boolean = False
        While Not sorted
            sorted = True
            For Z As Integer = 1 To D - 1
                Dim bStuff As Boolean = False
                ' A swap is wanted when the lower kind comes first, so kinds 1, 3 become 3, 1.
                If TitleT(Z) < TitleT(Z + 1) Then bStuff = True
                If TitleT(Z) = TitleT(Z + 1) Then
                    If TitleT(Z) = 3 Then

                        If TitleY(Z) > TitleY(Z + 1) Then bStuff = True
                    Else
                        If TitleN(Z) > TitleN(Z + 1) Then bStuff = True
                    End If
                End If

                If bStuff Then


                    Dim X As String = TitleN(Z)
                    TitleN(Z) = TitleN(Z + 1)
                    TitleN(Z + 1) = X
                    X = TitleY(Z)
                    TitleY(Z) = TitleY(Z + 1)
                    TitleY(Z + 1) = X

                    Dim Y As Integer = TitleT(Z)
                    TitleT(Z) = TitleT(Z + 1)
                    TitleT(Z + 1) = Y

                    sorted = False
                End If
            Next

        End While
        ' One heading row plus two rows per title; two titles give 1 + 2 * 2 = 5 rows.
        SetGrid(gTitle, 1 + D * 2, 1, 0, "1")

        AddGridTB(gTitle, "TITLES", glGlobal.hBrush, 0, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)
        For X As Integer = 1 To D
            Dim t As String = TitleN(X)
            Dim y As Integer = 18
            ' Kinds 1 and 3 get " Winner" and kind 2 gets " Champion"; kind 3 also uses the larger
            ' 22-point font.
            Select Case TitleT(X)
                Case 1, 3

                    t &= " Winner"
                Case 2
                    t &= " Champion"
            End Select
            If TitleT(X) = 3 Then
                y = 22
            End If
            AddGridTB(gTitle, t, glGlobal.fBrush, 1 + (X - 1) * 2, 1, "CB", y, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gTitle, TitleY(X), glGlobal.fBrush, 2 + (X - 1) * 2, 1, "CIW", 16, 1, 1, "", "", 0, 0, 0)


        Next


        Return titleBrd
    End Function


    ''' <summary>
    ''' Returns the indexes of this team's player stat rows with the highest value of stat iW,
    ''' joined by ":" on ties; bYear picks season rows (Year &gt; 0) over career rows (Year 0). Rows
    ''' start at 1, so index 0 is never listed.
    ''' </summary>
    Public Function FindEncPlayerStats(ByVal iW As Integer, ByVal bYear As Boolean) As String

        Dim sList As String = ""
        Dim Poss As Long = 0

        For X As Integer = 1 To glEncPlayerStats.Count - 1
            With glEncPlayerStats.Item(X)
                If .Franchise = glGlobal.Team Then
                    'Determine WHich parameter is higher than the other 

                    If (.Year > 0 And bYear = True) Or (.Year = 0 And bYear = False) Then
                        ' The digit string is read in three-character slices; stat iW takes
                        ' characters 3 * (iW - 1) + 1 to 3 * iW, so iW = 2 takes characters 4 to
                        ' 6, and that number is the Data index to compare.
                        Dim Z As Integer = Val(Mid("004011079006013081112024020", 1 + (iW - 1) * 3, 3))

                        ' Poss starts at 0, so a stat that is zero for everyone gives an empty
                        ' list rather than a list of every player.
                        If .Data(Z) > Poss Then

                            sList = Format(X, "")
                            Poss = CLng(.Data(Z))


                        ' Equal values are appended only once a positive leader exists; values
                        ' 1200, 1200 and 900 at rows 4, 9 and 12 give "4:9".
                        ElseIf .Data(Z) = Poss And Poss > 0 Then
                            sList &= ":" & Format(X, "")
                        End If
                    End If
                End If
            End With
        Next
        Return sList
    End Function
    ''' <summary>
    ''' Same search as FindEncPlayerStats, run over the playoff stat rows in glEncPlayerStatsPO.
    ''' </summary>
    Public Function FindEncPlayerStatsPO(ByVal iW As Integer, ByVal bYear As Boolean) As String

        Dim sList As String = ""
        Dim Poss As Long = 0

        For X As Integer = 1 To glEncPlayerStatsPO.Count - 1
            With glEncPlayerStatsPO.Item(X)
                If .Franchise = glGlobal.Team Then
                    'Determine WHich parameter is higher than the other 

                    If (.Year > 0 And bYear = True) Or (.Year = 0 And bYear = False) Then
                        Dim Z As Integer = Val(Mid("004011079006013081112024020", 1 + (iW - 1) * 3, 3))

                        If .Data(Z) > Poss Then

                            sList = Format(X, "")
                            Poss = CLng(.Data(Z))


                        ElseIf .Data(Z) = Poss And Poss > 0 Then
                            sList &= ":" & Format(X, "")
                        End If
                    End If
                End If
            End With
        Next
        Return sList
    End Function

    Public Function ShowEncPlayerStats(ByVal iW As Integer, ByVal bYear As Boolean) As Border

        Dim titleBrd As Border = New Border()
        titleBrd.Visibility = Visibility.Visible
        titleBrd.Background = GetSkinBrushTBD()
        titleBrd.VerticalAlignment = VerticalAlignment.Top
        titleBrd.Background.Opacity = 0.6


        'Titles

        Dim gTitle As New Grid
        titleBrd.Child = gTitle

        titleBrd.Margin = New Thickness(GetThickness(3))
        titleBrd.Padding = New Thickness(GetThickness(5))

        Dim y As String() 'choose the proper playoff game
        ' Playoff mode takes leaders from the playoff rows and regular season from the regular
        ' rows; the indexes in y then point into that same collection.
        If glGlobal.EncTeamShowing = 1 Then
            y = Split(FindEncPlayerStatsPO(iW, bYear), ":")
        Else
            y = Split(FindEncPlayerStats(iW, bYear), ":")

        End If
        ' An empty list splits into one empty entry; it means no leader, not index 0.
        If y(0) = "" Then y = New String() {}


        ' Each leader gets three rows below the heading, so two tied leaders give 1 + 3 * 2 = 7
        ' rows.
        SetGrid(gTitle, 1 + 3 * (UBound(y) + 1), 2, 0, "12")
        Dim sTitles As String() = Split("PASSING YDS" & "*" & "RUSHING YDS" & "*" & "RECEIVING YDS" & "*" & _
                                  "PASSING TD" & "*" & "RUSHING TD" & "*" & "RECEIVING TD" & "*" & "TOTAL POINTS" & "*" & _
                                  "SACKS" & "*" & "INTERCEPTIONS", "*")
        ' The same three-digit slice as in FindEncPlayerStats, so the value shown is the value
        ' that was ranked.
        Dim lData As Integer = Val(Mid("004011079006013081112024020", 1 + (iW - 1) * 3, 3))
        AddGridTB(gTitle, sTitles(iW - 1), glGlobal.hBrush, 0, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)

        For X As Integer = 0 To UBound(y)
            ' Leader X uses rows 3X + 1 to 3X + 3 for name, value and year, and its photo spans
            ' those three rows in column 0.
            Dim row As Integer = 3 * X

            Dim A As Integer = Val(y(X))
            Dim EPS As New c_EncPlayerStats


            If glGlobal.EncTeamShowing = 1 Then
                EPS = glEncPlayerStatsPO(A)
            Else
                EPS = glEncPlayerStats(A)
            End If


            With EPS

                ' The player's name goes in column 1 of the first row of this leader's block.
                AddGridTB(gTitle, fGetEncNameP(.ID), glGlobal.fBrush, 1 + row, 1, "CB", 16, 1, 1, CStr(.ID), "", 105, 0, 0)


                If bYear Then
                    AddGridTB(gTitle, CStr(glEncYear(.Year).Year), glGlobal.fBrush, 3 + row, 1, "CI", 14, 1, 1, "", "", 0, 0, 0)

                Else
                    AddGridTB(gTitle, "   ", glGlobal.fBrush, 3 + row, 1, "CI", 16, 1, 1, "", "", 0, 0, 0)

                End If
                ' The pattern adds thousands separators, so 12345 shows as "12,345", and zero
                ' still shows as "0".
                AddGridTB(gTitle, Format(.Data(lData), "#,###,##0"), glGlobal.fBrush, 2 + row, 1, "CB", 20, 1, 1, "", "", 0, 0, 0)
                Dim Img As String = fGetEncPlayerPhoto(.ID, glEncYear(.Year).Year, .Team)

                If Img <> "" Then AddGridImage(gTitle, Img, 1 + row, 0, 3, 1, CInt(glSeasonW.ActualHeight / 10), 0)
            End With

        Next
        Return titleBrd

    End Function
    ''' <summary>
    ''' Builds the coach panel for the WINS heading, one block per tied leader from
    ''' FindCoachTeamWins; bYear chooses best single season over career.
    ''' </summary>
    Public Function ShowEncCoachWins(ByVal bYear As Boolean) As Border

        Dim titleBrd As Border = New Border()
        titleBrd.Visibility = Visibility.Visible
        titleBrd.Background = GetSkinBrushTBD()
        titleBrd.VerticalAlignment = VerticalAlignment.Top
        titleBrd.Background.Opacity = 0.6


        'Titles

        Dim gTitle As New Grid
        titleBrd.Child = gTitle

        titleBrd.Margin = New Thickness(GetThickness(3))
        titleBrd.Padding = New Thickness(GetThickness(5))

        Dim y As String() = Split(FindCoachTeamWins(bYear), ":")
        ' An empty result would split into one empty entry, so it is replaced by no entries and
        ' only the heading is drawn.
        If y(0) = "" Then y = New String() {}


        AddGridTB(gTitle, "WINS", glGlobal.hBrush, 0, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)
        ' Rows are 4 + 3 * UBound: one coach gives 4, two tied coaches give 7, and no coach gives
        ' 1, the heading row alone.
        SetGrid(gTitle, 4 + UBound(y) * 3, 2, 0, "12")
        For X As Integer = 0 To UBound(y)


            Dim row As Integer = X * 3
            Dim A As Integer = Val(y(X))
            ' The index comes from FindCoachTeamWins, which counted rows of this same collection.
            Dim ECS As c_EncCoachStats = glEncCoachStats(A)


            With ECS

                AddGridTB(gTitle, "WINS", glGlobal.hBrush, 0, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)

                AddGridTB(gTitle, fGetEncCoachName(.CID), glGlobal.fBrush, 1 + row, 1, "CB", 16, 1, 1, CStr(.CID), "", 106, 0, 0)
                ' The third figure is shown only when nonzero, as in the all-time team record.
                Dim sRecord As String = CStr(.Data(0)) & "-" & CStr(.Data(1))
                If .Data(2) > 0 Then sRecord &= "-" & CStr(.Data(2))
                ' Playoff mode replaces the record with playoff wins and losses, the figures used
                ' for ranking in that mode.
                If glGlobal.EncTeamShowing = 1 Then
                    sRecord = CStr(.PORecord(0)) & "-" & CStr(.PORecord(1))
                End If

                AddGridTB(gTitle, sRecord, glGlobal.fBrush, 2 + row, 1, "CB", 20, 1, 1, "", "", 0, 0, 0)
                If bYear Then
                    AddGridTB(gTitle, CStr(glEncYear(.Year).Year), glGlobal.fBrush, 3 + row, 1, "CI", 14, 1, 1, "", "", 0, 0, 0)
                Else
                    AddGridTB(gTitle, "  ", glGlobal.fBrush, 3 + row, 1, "CI", 14, 1, 1, "", "", 0, 0, 0)
                End If

                Dim Img As String = fGetEncCoachPhoto(.CID)

                If Img <> "" Then AddGridImage(gTitle, Img, 1 + row, 0, 3, 1, CInt(glSeasonW.ActualHeight / 10), 0)

            End With

        Next
        Return titleBrd

    End Function


End Module
