' Builds the season "Highlights" screen: a menu of numbered highlight categories and, for a chosen
' category, a stack of summary cards. ShowHighlights sizes the panel and calls SetLeadersHeader
' and ShowHighlightMenu. ShowHighlightMenu adds one clickable text per highlight ID, and each
' click passes that ID to ShowHighlight. ShowHighlight maps IDs 1 to 23 to glBestGames cards
' (AddHighlight, AddHighlightInd, AddHighlightGame) and IDs 24 to 30 to glBestPlays cards
' (ShowBestPlays, AddBestPlay). The ID ranges in ShowHighlightMenu, ShowHighlight and AddHighlight
' must stay in step, because each one splits the same IDs into the same categories.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Input

Module Display_Highlights


#Region "Highlights"
    Public Sub ShowHighlights()
        glSeasonW.dp_High.MaxWidth = 1024
        glSeasonW.dp_High.Margin = New Thickness(5, 5, 5, 5)
        ' Fits the panel to the usable desktop height, minus one window caption height.
        glSeasonW.dp_High.Height = SystemParameters.WorkArea.Height - SystemParameters.WindowCaptionHeight
        ' Clears cards left from an earlier selection so the screen always opens with an empty
        ' detail area.
        glSeasonW.stk_highlights_Detail.Children.Clear()

        glSeasonW.stk_highlights.Margin = New Thickness(0, 0, 0, fGetMargin(20))

        SetLeadersHeader()
        ShowHighlightMenu()
    End Sub

    Public Sub SetLeadersHeader()
        glSeasonW.lblHighlightName.Content = glGlobal.Year & " Highlights"
        glSeasonW.lblHighlightName.FontSize = GetFontSize(20, False)
        SetHeader(glSeasonW.bdrHighlights, True, glSeasonW.imgHighlightLogo)
        'Tag is used for hstory button to identify the screen...
        glSeasonW.imgHighlightLogo.Tag = "100207"
        glSeasonW.imgHighlightLogo.Cursor = Input.Cursors.Hand
    End Sub
    Public Sub ShowHighlightMenu()
        ' Every category grid is appended to this panel, so it is cleared first to keep a second
        ' call from adding a duplicate menu.
        Dim stk1 As StackPanel = glSeasonW.stk_highlights_menu
        stk1.Children.Clear()
        ' Each category is a titled grid from AddGridStructure, and its IDs become rows through
        ' AddHighMenuTB. The ranges here (1-5, 6-8, 9-11, 12-14, 15-16, 17-18, 19, 20-21, 22-23,
        ' 24-30) must match the Select Case in ShowHighlight.
        Dim g1 As Grid = DirectCast(AddGridStructure("Scoring", glSeasonW.stk_highlights_menu, glSeasonW, 0, True), Grid)
        For x = 1 To 5
            AddHighMenuTB(g1, x)
        Next
        'Passings
        g1 = DirectCast(AddGridStructure("Passing", glSeasonW.stk_highlights_menu, glSeasonW, 0, True), Grid)
        For x = 6 To 8
            AddHighMenuTB(g1, x)
        Next
        'Rushing
        g1 = DirectCast(AddGridStructure("Rushing", glSeasonW.stk_highlights_menu, glSeasonW, 0, True), Grid)
        For x = 9 To 11
            AddHighMenuTB(g1, x)
        Next
        'Recieving
        g1 = DirectCast(AddGridStructure("Receiving", glSeasonW.stk_highlights_menu, glSeasonW, 0, True), Grid)
        For x = 12 To 14
            AddHighMenuTB(g1, x)
        Next
        'Defense
        g1 = DirectCast(AddGridStructure("Defense", glSeasonW.stk_highlights_menu, glSeasonW, 0, True), Grid)
        For x = 15 To 16
            AddHighMenuTB(g1, x)
        Next
        'kicking
        g1 = DirectCast(AddGridStructure("Kicking", glSeasonW.stk_highlights_menu, glSeasonW, 0, True), Grid)
        For x = 17 To 18
            AddHighMenuTB(g1, x)
        Next
        'Punting
        g1 = DirectCast(AddGridStructure("Punting", glSeasonW.stk_highlights_menu, glSeasonW, 0, True), Grid)
        For x = 19 To 19
            AddHighMenuTB(g1, x)
        Next
        'KickoffReturns
        g1 = DirectCast(AddGridStructure("Kickoff Returns", glSeasonW.stk_highlights_menu, glSeasonW, 0, True), Grid)
        For x = 20 To 21
            AddHighMenuTB(g1, x)
        Next
        'Punt Returns
        g1 = DirectCast(AddGridStructure("Punt Returns", glSeasonW.stk_highlights_menu, glSeasonW, 0, True), Grid)
        For x = 22 To 23
            AddHighMenuTB(g1, x)
        Next
        'BestPlayss
        g1 = DirectCast(AddGridStructure("Best Plays", glSeasonW.stk_highlights_menu, glSeasonW, 0, True), Grid)
        For x = 24 To 30
            AddHighMenuTB(g1, x)
        Next
        stk1 = Nothing
    End Sub
    ''' <summary>
    ''' Wraps a new Grid in a rounded, half-transparent skin border and appends it to stk. It
    ''' returns the Grid as Object, so callers cast it back with DirectCast. Row 0 is reserved for
    ''' the title, and any rows added later sit below it.
    ''' </summary>
    Public Function AddGridStructure(ByVal text As String, ByVal stk As StackPanel, ByVal w As Object,
                                     Optional ByVal C As Integer = 0, Optional ByVal High As Boolean = False) As Object
        Dim b1 As Border = New System.Windows.Controls.Border
        With b1
            .BorderBrush = New SolidColorBrush(glSkin.Back_D)
            .BorderThickness = New System.Windows.Thickness(2, 2, 2, 2)
            .CornerRadius = New System.Windows.CornerRadius(2)
            .Background = GetSkinBrushTB()
            ' Opacity is set on the Background brush itself, so the border stays opaque and only
            ' its fill fades.
            .Background.Opacity = 0.5
            .Margin = New System.Windows.Thickness(GetThickness(4), GetThickness(4), GetThickness(4), GetThickness(4))
            .Padding = New System.Windows.Thickness(GetThickness(4), GetThickness(4), GetThickness(4), GetThickness(4))
        End With

        'Grid
        Dim g As New Grid
        With g
            .SnapsToDevicePixels = False
            .VerticalAlignment = Windows.VerticalAlignment.Top
            ' Leaves 8 units under the panel width, which matches the border's 2-unit thickness on
            ' each side plus slack.
            .Width = stk.Width - 8
            .Margin = New System.Windows.Thickness(GetThickness(0), GetThickness(2), 0, GetThickness(2))
            .Background = Brushes.Transparent
            .RowDefinitions.Add(New RowDefinition)
            .RowDefinitions(0).Height = New GridLength(GetFontSize(25, False))
            ' Columns are only created when C is positive. When C is 0 the grid has a single
            ' implicit column, and the title is not given a span.
            If C > 0 Then
                For y As Integer = 1 To C
                    .ColumnDefinitions.Add(New ColumnDefinition)
                Next
            End If
        End With

        Dim tb As New TextBlock
        With tb
            .FontSize = GetFontSize(18, False)
            .Margin = New Thickness(4, 0, 0, 0)
            .Padding = New Thickness(0)
            .TextAlignment = TextAlignment.Left
            .FontWeight = FontWeights.Bold
            .Foreground = New SolidColorBrush(glSkin.High)
            .Background = New SolidColorBrush(Colors.Transparent)
            .HorizontalAlignment = HorizontalAlignment.Left
            If C > 0 Then tb.SetValue(Grid.ColumnSpanProperty, C)
            .Width = g.Width
            .Text = text
        End With
        ' An empty title still leaves row 0 in place, at title height, with nothing in it.
        If text <> "" Then g.Children.Add(tb)

        b1.Child = g

        stk.Children.Add(b1)
        Return g
    End Function
    ''' <summary>
    ''' Appends one menu row for highlight ID, labelled by GetHighlightxml(ID). The ID is stored as
    ''' text in Tag, and Highlightmenu_click reads it back with Val.
    ''' </summary>
    Public Sub AddHighMenuTB(ByVal g As Grid, ByVal ID As Integer)
        Dim tb As New TextBlock
        tb.Text = GetHighlightxml(ID)
        tb.FontSize = GetFontSize(16, False)
        tb.Foreground = New SolidColorBrush(glSkin.Fore)
        tb.Tag = Format(ID)
        ' When no label text is returned, the ID is skipped entirely: no row, no handler. This
        ' leaves gaps in a category without breaking the row count.
        If tb.Text <> "" Then
            g.RowDefinitions.Add(New RowDefinition)
            ' The new row is always the last one, so items stack below the title row in loop
            ' order.
            tb.SetValue(Grid.RowProperty, g.RowDefinitions.Count - 1)
            tb.Cursor = Input.Cursors.Hand
            g.Children.Add(tb)
            tb.AddHandler(TextBlock.MouseDownEvent, New Input.MouseButtonEventHandler(AddressOf Highlightmenu_click))
        End If

    End Sub
    Public Sub Highlightmenu_click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Shows a wait cursor for the whole build. Setting OverrideCursor back to Nothing returns
        ' control of the cursor to each element.
        Mouse.OverrideCursor = Cursors.Wait
        ' The Tag holds the ID string written by AddHighMenuTB, for example "7", and Val turns it
        ' back into 7.
        ShowHighlight(Val(CType(sender, FrameworkElement).Tag))
        Mouse.OverrideCursor = Nothing
    End Sub
    Public Sub ShowHighlight(ByVal ID As Integer)
        glSeasonW.stk_highlights_Detail.Children.Clear()
        ' The detail panel stays collapsed while cards are added, and every exit path below makes
        ' it visible again.
        glSeasonW.stk_highlights_Detail.Visibility = Visibility.Collapsed
        glSeasonW.stk_highlights_Detail.Margin = New Thickness(5, 5, 5, 5)

        Dim sMenu As String = ""
        ' The category name only feeds the label text. An ID outside 1 to 30 leaves sMenu empty.
        Select Case ID
            Case 1 To 5
                sMenu = "Scoring"
            Case 6 To 8
                sMenu = "Passing"
            Case 9 To 11
                sMenu = "Rushing"
            Case 12 To 14
                sMenu = "Receiving"
            Case 15 To 16
                sMenu = "Defense"
            Case 17 To 18
                sMenu = "Kicking"
            Case 19 To 19
                sMenu = "Punting"
            Case 20 To 21
                sMenu = "Kickoff Returns"
            Case 22 To 23
                sMenu = "Punt Returns"
            Case 24 To 30
                sMenu = "Best Plays"
        End Select
        glSeasonW.lblHighlightName.Content = Trim(glGlobal.Year) & " " & sMenu & " " & GetHighlightxml(ID)
        glSeasonW.sv_highlights.ScrollToTop()
        ' IDs 24 to 30 are best plays and leave the method early. IDs 1 to 23 continue to the
        ' best-games loop.
        If ID > 23 Then

            ShowBestPlays(ID)

            glSeasonW.stk_highlights_Detail.Visibility = Visibility.Visible
            Return
        End If

        ' Goes through up to 10 ranked slots for this ID. A slot whose Game is 0 gets no card.
        For i As Integer = 1 To 10
            With glBestGames(i, ID)
                ' fLoad_GA runs for each game just before AddHighlight, and AddHighlightInd then
                ' reads its stats from glGA(0). A game only gets a card when that call returns
                ' True.
                If .Game > 0 And fLoad_GA(.Game, True, 0) Then
                    AddHighlight(ID, i, glSeasonW.stk_highlights_Detail, False)
                End If
            End With
        Next i

        glSeasonW.stk_highlights_Detail.Visibility = Visibility.Visible

    End Sub

    ''' <summary>
    ''' Best-play tables are indexed from 1, so menu IDs 24 to 30 become columns 1 to 7 (for example
    ''' 24 becomes 1). Up to 20 ranked plays are shown.
    ''' </summary>
    Public Sub ShowBestPlays(ByVal ID As Integer)
        For i As Integer = 1 To 20
            With glBestPlays(i, ID - 23)
                If .Game > 0 Then
                    AddBestPlay(ID - 23, i, glSeasonW.stk_highlights_Detail)
                End If
            End With
        Next i
    End Sub

    ''' <summary>
    ''' Builds one best-play card. ID here is already the offset value from 1 to 7. Rows are laid
    ''' out as: row 0 yards (with TD), row 1 player, row 2 team, row 3 pass detail (ID 1 only), row
    ''' 4 week and result, row 5 the Boxscore link.
    ''' </summary>
    Public Sub AddBestPlay(ByVal ID As Integer, ByVal iHigh As Integer, ByRef stk As StackPanel)
        Dim b As New Border
        Dim bG As Boolean = True
        With b
            .BorderThickness = New System.Windows.Thickness(4, 4, 4, 4)
            .CornerRadius = New System.Windows.CornerRadius(2)
            .Margin = New System.Windows.Thickness(5, 5, 5, 5)
            .HorizontalAlignment = HorizontalAlignment.Center
        End With

        Dim sg As c_BestPlays = glBestPlays(iHigh, ID)

        b.Background = GetSkinBrushTB()
        b.BorderBrush = New SolidColorBrush(glSkin.Back_VD)
        b.Background.Opacity = 0.5


        'grid 
        Dim g As New Grid
        b.Child = g
        ' Rows and columns must exist before the pictures are added, because AddPictureHighLight
        ' and AddLogoHighLight read the column and row counts.
        SetHighGrid(g, 8)

        Dim iTeam As Integer = 0
        Dim sText As String = ""
        Dim pID As Integer = sg.QB
        ' For ID 1 the featured player is the QB and the receiver appears in row 3. Every other ID
        ' features sg.Player.
        If ID > 1 Then pID = sg.Player
        Dim g1 As Integer = sg.Game
        Dim t1 As Integer = 0
        If sg.Yds = 72 Then t1 = 0
        If sg.Team = glScheduleDB(g1).t(1) Then t1 = 1
        t1 = sg.Team
        ' t1 ends up as sg.Team capped at 1, and it is then used as the side index (0 or 1) into
        ' t() and SBQ.
        If t1 > 1 Then t1 = 1


        'Pictures
        AddPictureHighLight(pID, glScheduleDB(g1).t(t1), g, True)
        AddLogoHighLight(glScheduleDB(g1).t(t1), g, False)
        sText = Format(sg.Yds) & " yards"
        If sg.TD Then sText = sText & " (TD)"
        AddGridTB(g, sText, New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 99, "", "", 0, 0, 0)
        sText = fGetNameP(pID)

        AddGridTB(g, sText, New SolidColorBrush(glSkin.High), 1, 0, "CB", 16, 1, 99, "", "", 0, 0, 0)

        ' PassLength 10, 9, 8 and 7 get named depths, and any other value is shown as "Short". For
        ' example, 9 gives "Medium Long to " plus the receiver's name.
        If ID = 1 Then
            Select Case sg.PassLength
                Case 10
                    sText = "Long"
                Case 9
                    sText = "Medium Long"
                Case 8
                    sText = "Medium"
                Case 7
                    sText = "Medium Short"
                Case Else
                    sText = "Short"
            End Select
            sText = sText & " to " & fGetNameP(sg.Player)
            AddGridTB(g, sText, New SolidColorBrush(glSkin.Fore), 3, 0, "C", 16, 1, 99, "", "", 0, 0, 0)
        End If


        'team and Week/Game
        AddGridTB(g, fGetYearName(glScheduleDB(g1).t(t1)), New SolidColorBrush(glSkin.Fore), 2, 0, "CB", 16, 1, 99, "", "", 0, 0, 0)
        sText = "Week " & Format(glScheduleDB(g1).Week)
        ' Side 1 is written as "vs" the other team, and side 0 as "@" the other team. The other
        ' side is always 1 - t1.
        If t1 = 1 Then sText = sText & " vs " Else sText = sText & " @ "
        sText = sText & fGetYearName(glScheduleDB(g1).t(1 - t1))

        ' score
        Dim s1 As String = Format(glScheduleDB(g1).SBQ(0, t1))
        Dim s2 As String = Format(glScheduleDB(g1).SBQ(0, 1 - t1))

        If glScheduleDB(g1).SBQ(0, t1) = glScheduleDB(g1).SBQ(0, 1 - t1) Then
            sText = sText & " Tied "
        ElseIf glScheduleDB(g1).SBQ(0, t1) > glScheduleDB(g1).SBQ(0, 1 - t1) Then
            sText = sText & " Won "
        Else : sText = sText & " Lost "
        End If
        sText = sText & s1 & "-" & s2

        AddGridTB(g, sText, New SolidColorBrush(glSkin.Fore), 4, 0, "CI", 14, 1, 99, "", "", 0, 0, 0)

        'Boxscore
        AddGridTB(g, "Boxscore", New SolidColorBrush(glSkin.High), 5, 0, "CIU", 14, 1, 99, "0:" & Format(g1), "", 2, 0, 0)


        ' Unlike AddHighlight, this card gets no click handler, so Tag is its only link to the
        ' game.
        b.Tag = g1
        sg = Nothing
        stk.Children.Add(b)
    End Sub

    ''' <summary>
    ''' Builds one best-game card for highlight ID and rank iHigh. IDs 1 to 3 get a line-score
    ''' layout, and 4 to 23 get a single player's stat row through AddHighlightInd. Any other ID
    ''' gives an empty grid.
    ''' </summary>
    Public Sub AddHighlight(ByVal ID As Integer, ByVal iHigh As Integer, ByRef stk As StackPanel, Optional ByVal PlayerScreen As Boolean = False)
        Dim b As New Border
        Dim bG As Boolean = True
        With b
            .BorderThickness = New System.Windows.Thickness(GetThickness(4), GetThickness(4), GetThickness(4), GetThickness(4))
            .CornerRadius = New System.Windows.CornerRadius(GetThickness(2))
            .Margin = New System.Windows.Thickness(GetThickness(5), GetThickness(5), GetThickness(5), GetThickness(5))
            .HorizontalAlignment = HorizontalAlignment.Center
        End With

        Dim sg As c_BestGames = glBestGames(iHigh, ID)

        b.Background = GetSkinBrushTB()
        b.BorderBrush = New SolidColorBrush(glSkin.Back_VD)
        b.Background.Opacity = 0.5


        'grid 
        Dim g As New Grid
        b.Child = g
        ' IDs 1 to 3 need a custom 9-column grid. Every other case lets AddHighlightInd size its
        ' own grid.
        Select Case ID
            Case 1 To 3 ' Scoring Games/Quaters/Half
                'Grid
                For i As Integer = 0 To 6
                    g.RowDefinitions.Add(New RowDefinition)
                Next
                For i As Integer = 0 To 8
                    Dim col1 As New System.Windows.Controls.ColumnDefinition
                    Select Case i
                        Case 0, 8
                            ' The edge columns 0 and 8 hold the logos, and column 1 holds the team
                            ' names, which is why it is twice the standard width. For example,
                            ' with ActualWidth 1200 this gives 60, 120 and 30 for the score
                            ' columns.
                            col1.Width = New GridLength(glSeasonW.ActualWidth / 20)
                        Case 1
                            col1.Width = New GridLength(glSeasonW.ActualWidth / 10)
                        Case Else
                            col1.Width = New GridLength(glSeasonW.ActualWidth / 40)
                    End Select
                    g.ColumnDefinitions.Add(col1)
                Next
                AddHighlightGame(g, sg.Game, sg.Total)
            Case 4
                ' Title and Stats run in parallel: each title word takes the next 3-character
                ' chunk of Stats. "-01" and "-02" are negative codes that choose a computed value
                ' in AddHighlightInd.
                AddHighlightInd("PAT*FG*PTS", "-01-02-03", g, sg.Game, sg.id, 2)
            Case 5
                AddHighlightInd("RUSH*PASS*OTHER*SAF*PTS", "013081-04026-03", g, sg.Game, sg.id, 4)
            Case 6 To 8
                'Passing
                AddHighlightInd("CMP*ATT*YDS*TD*INT", "003002004006007", g, sg.Game, sg.id, ID - 4)
            Case 9 To 11
                'Rushing
                AddHighlightInd("ATT*YDS*AVG*LONG*TD", "010011-05012013", g, sg.Game, sg.id, Val(Mid("104", ID - 8, 1)))
            Case 12 To 14
                'Receiving
                AddHighlightInd("REC*YDS*AVG*LONG*TD", "078079-06080081", g, sg.Game, sg.id, Val(Mid("104", ID - 11, 1)))
            Case 15
                'Defense
                AddHighlightInd("NO*YDS*AVG*LONG*TD", "020021-07023022", g, sg.Game, sg.id, 0)
            Case 16
                'Defense
                AddHighlightInd("NO*YDS*AVG*SAF", "024025-08026", g, sg.Game, sg.id, 0)
            Case 17
                'Fg
                AddHighlightInd("FGM*FGA*PCT", "037036-09", g, sg.Game, sg.id, 0)
            Case 18
                AddHighlightInd("XPM*XPA*PCT", "049048-10", g, sg.Game, sg.id, 0)
            Case 19
                'Punts
                AddHighlightInd("ATT*YDS*NET", "068069-11", g, sg.Game, sg.id, 0)
            Case 20 To 21
                'kickoff returns/
                AddHighlightInd("NO*YDS*AVG*LONG*TD", "059060-12062061", g, sg.Game, sg.id, ID - 20)
            Case 22 To 23
                'Punt Return
                AddHighlightInd("NO*YDS*AVG*LONG*TD", "063064-13066065", g, sg.Game, sg.id, ID - 22)
        End Select
        ' bG is set to True and never changed, so each of these cards is tagged with its game and
        ' made clickable.
        If bG Then
            b.Tag = sg.Game
            b.AddHandler(Border.MouseDownEvent, New Input.MouseButtonEventHandler(AddressOf HighBoxClick))
        ElseIf Not PlayerScreen Then
        End If
        sg = Nothing
        stk.Children.Add(b)


    End Sub

    ''' <summary>
    ''' Lays out one player's line for game gID. Title holds "*"-separated headings, and Stats holds
    ''' a 3-character code per heading. A code of 0 or more is read straight from the player's stats
    ''' array, and a negative code picks a computed total, ratio or percentage. Highlight is the
    ''' zero-based heading index drawn in the highlight brush.
    ''' </summary>
    Public Sub AddHighlightInd(ByVal Title As String, ByVal Stats As String, ByVal g As Grid, ByVal gID As Integer, ByVal pUID As Integer, ByVal Highlight As Integer)
        Dim w() As String = Split(Title, "*")
        Dim bG As Boolean = False
        Dim h1 As Integer = 0 'heading column start
        Dim h2 As Integer = 0   'Heading col end
        ' Centres the headings by their count. With 5 headings UBound is 4, which gives h1 = 2 and
        ' h2 = 8: headings sit in columns 2 to 6, and the grid gets columns 0 to 8 with logos at
        ' the edges. A count outside 3 to 7 leaves both at 0.
        Select Case UBound(w)
            Case 2
                h1 = 3
                h2 = 8
            Case 3
                h1 = 2
                h2 = 7
            Case 4
                h1 = 2
                h2 = 8
            Case 5
                h1 = 1
                h2 = 7
            Case 6
                h1 = 1
                h2 = 8
        End Select
        SetHighGrid(g, h2)

        Dim t As Integer = 0 'team
        Dim tx As c_GA = glGA(0)
        Dim i1 As Integer = 0 'index
        Dim sText As String
        Dim yn As String, yc As String
        'find player first update each line sg.GAStats
        For x As Integer = 2 To tx.GAStats.Count - 1 'player in  game data
            If tx.GAStats(x).Data(0) = pUID Then
                i1 = x
                Exit For
            End If
        Next
        'Name
        sText = fGetNameP(pUID)
        'Team
        t = tx.GAStats(i1).Data(1)

        'Pictures
        AddPictureHighLight(pUID, glScheduleDB(gID).t(t), g, True)
        AddLogoHighLight(glScheduleDB(gID).t(t), g, False)


        'Name/team/yearfF
        AddGridTB(g, sText, New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 99, "", "", 0, 0, 0)
        AddGridTB(g, fGetYearName(tx.TeamID(t)), New SolidColorBrush(glSkin.Fore), 1, 0, "CB", 16, 1, 99, "", "", 0, 0, 0)


        sText = "Week " & Format(glScheduleDB(gID).Week)
        If t = 1 Then sText = sText & " vs " Else sText = sText & " @ "
        sText = sText & fGetYearName(tx.TeamID(1 - t))

        'And game score
        yn = Format(glScheduleDB(gID).SBQ(0, t))
        yc = Format(glScheduleDB(gID).SBQ(0, 1 - t))
        ' The result is worded from the player's side. For example, SBQ(0, t) = 10 and SBQ(0, 1 -
        ' t) = 10 gives " Tied 10-10".
        If glScheduleDB(gID).SBQ(0, t) = glScheduleDB(gID).SBQ(0, 1 - t) Then
            sText = sText & " Tied "
        ElseIf glScheduleDB(gID).SBQ(0, t) > glScheduleDB(gID).SBQ(0, 1 - t) Then
            sText = sText & " Won "
        Else : sText = sText & " Lost "
        End If
        sText = sText & yn & "-" & yc

        AddGridTB(g, sText, New SolidColorBrush(glSkin.Fore), 2, 0, "CI", 14, 1, 99, "", "", 0, 0, 0)


        'Heading
        For x As Integer = 0 To UBound(w)
            'bold to show highlight on player boxes...and rows
            Dim sBold As String = "CB", brush1 As Brush = glGlobal.fBrush
            ' Only the heading and value in column Highlight switch to hbrush. Bold is the same
            ' either way.
            If x = Highlight Then
                sBold = "CB"
                brush1 = glGlobal.hbrush
            End If
            AddGridTB(g, w(x), brush1, 3, h1 + x, sBold, 16, 1, 1, "", "", 0, 0, 0)
            ' Chunk x starts at character 1 + 3x. For example, "003002004006007" with x = 2 reads
            ' "004", so the YDS column shows Data(4). "-05" parses to -5 and picks a computed
            ' case.
            Dim i As Integer = Val(Mid(Stats, 1 + x * 3, 3))
            Select Case i
                Case -1
                    sText = Format(tx.GAStats(i1).Data(49)) & "/" & Format(tx.GAStats(i1).Data(48))
                Case -2
                    sText = Format(tx.GAStats(i1).Data(37)) & "/" & Format(tx.GAStats(i1).Data(36))
                ' Sums seven entries and multiplies by 6, then adds Data(37) times 3, Data(49)
                ' times 1 and Data(26) times 2. For example, two summed entries, one Data(37) and
                ' three Data(49) give 12 + 3 + 3 = 18.
                Case -3
                    'PTS total
                    Dim a As Integer = tx.GAStats(i1).Data(13)
                    a = a + tx.GAStats(i1).Data(19)
                    a = a + tx.GAStats(i1).Data(22)
                    a = a + tx.GAStats(i1).Data(27)
                    a = a + tx.GAStats(i1).Data(61)
                    a = a + tx.GAStats(i1).Data(65)
                    a = a + tx.GAStats(i1).Data(81)
                    a = a * 6
                    a = a + (tx.GAStats(i1).Data(37) * 3)
                    a = a + tx.GAStats(i1).Data(49)
                    a = a + (tx.GAStats(i1).Data(26) * 2)
                    sText = Format(a)
                Case -4
                    'Other TD
                    Dim a As Integer = 0
                    a = a + tx.GAStats(i1).Data(19)
                    a = a + tx.GAStats(i1).Data(22)
                    a = a + tx.GAStats(i1).Data(27)
                    a = a + tx.GAStats(i1).Data(61)
                    a = a + tx.GAStats(i1).Data(65)
                    sText = Format(a)
                Case -5
                    ' Every ratio case checks its divisor first and shows an empty cell when it is
                    ' 0, rather than dividing. Results are formatted to one decimal place.
                    If tx.GAStats(i1).Data(10) = 0 Then sText = "" Else sText = Format(tx.GAStats(i1).Data(11) / tx.GAStats(i1).Data(10), "##0.0")
                Case -6
                    If tx.GAStats(i1).Data(78) = 0 Then sText = "" Else sText = Format(tx.GAStats(i1).Data(79) / tx.GAStats(i1).Data(78), "##0.0")
                Case -7
                    If tx.GAStats(i1).Data(20) = 0 Then sText = "" Else sText = Format(tx.GAStats(i1).Data(21) / tx.GAStats(i1).Data(20), "##0.0")
                Case -8
                    If tx.GAStats(i1).Data(24) = 0 Then sText = "" Else sText = Format(tx.GAStats(i1).Data(25) / tx.GAStats(i1).Data(24), "##0.0")
                Case -9
                    '?column36 'fg
                    If tx.GAStats(i1).Data(36) = 0 Then sText = "" Else sText = Format(tx.GAStats(i1).Data(37) / tx.GAStats(i1).Data(36) * 100, "##0.0")
                Case -10
                    '?column48 'pat
                    If tx.GAStats(i1).Data(48) = 0 Then sText = "" Else sText = Format(tx.GAStats(i1).Data(49) / tx.GAStats(i1).Data(48) * 100, "##0.0")
                Case -11
                    '?column68 'ave punt
                    If tx.GAStats(i1).Data(68) = 0 Then sText = "" Else sText = Format(tx.GAStats(i1).Data(69) / tx.GAStats(i1).Data(68), "##0.0")
                Case -12
                    '?column59 'ave kickoff
                    If tx.GAStats(i1).Data(59) = 0 Then sText = "" Else sText = Format(tx.GAStats(i1).Data(60) / tx.GAStats(i1).Data(59), "##0.0")
                Case -13
                    If tx.GAStats(i1).Data(63) = 0 Then sText = "" Else sText = Format(tx.GAStats(i1).Data(64) / tx.GAStats(i1).Data(63), "##0.0")
                Case Else
                    sText = Format(tx.GAStats(i1).Data(i))
            End Select
            AddGridTB(g, sText, brush1, 4, h1 + x, sBold, 16, 1, 1, "", "", 0, 0, 0)
        Next
        AddGridTB(g, "Boxscore", New SolidColorBrush(glSkin.High), 5, 0, "CIU", 14, 1, 99, "0:" & Format(gID), "", 2, 0, 0)
        tx = Nothing
    End Sub
    ''' <summary>
    ''' Adds 7 rows and iStop + 1 columns. Columns 0 and iStop are window width / 20 for the logo
    ''' and picture, and the rest are / 30. For example, ActualWidth 1200 gives 60 and 40. Call it
    ''' once per grid, because a second call appends more rows and columns.
    ''' </summary>
    Sub SetHighGrid(ByRef g As Grid, ByVal iStop As Integer)
        For i As Integer = 0 To 6
            g.RowDefinitions.Add(New RowDefinition)
        Next
        For i As Integer = 0 To iStop
            Dim col1 As New ColumnDefinition
            Select Case i
                Case 0, iStop
                    col1.Width = New GridLength(glSeasonW.ActualWidth / 20)
                Case Else
                    col1.Width = New GridLength(glSeasonW.ActualWidth / 30)
            End Select
            g.ColumnDefinitions.Add(col1)
        Next
    End Sub
    ''' <summary>
    ''' Reads the card's Tag, which is either a plain game id or one prefixed with "P", and strips
    ''' that prefix. It then resets glGA and glGame to one new element each and sets
    ''' glGlobal.RTSGame to 0.
    ''' </summary>
    Public Sub HighBoxClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim o As Object = CType(sender, FrameworkElement).Tag
        Dim igID As Integer = Val(o)
        If Left(o, 1) = "P" Then igID = Val(Right(o, Len(o) - 1))
        glGA.Clear()
        glGame.Clear()
        glGA.Add(New c_GA)
        glGame.Add(New c_Game)
        glGlobal.RTSGame = 0 'Starting a new search...
    End Sub
    ''' <summary>
    ''' Shared base text style for the line-score layout. Callers override the size, colour and
    ''' alignment per cell.
    ''' </summary>
    Function HighlightTB() As TextBlock
        Dim tb As New TextBlock
        With tb
            .VerticalAlignment = VerticalAlignment.Center
            .TextAlignment = TextAlignment.Center
            .Foreground = New SolidColorBrush(glSkin.Fore)
            .FontSize = GetFontSize(12, False)
        End With
        Return tb
    End Function
    ''' <summary>
    ''' Fills the 9-column grid built in AddHighlight. Row 0 shows the point total and rows 1 and 2
    ''' show the two sides. Each side has its name in columns 1 to 3, its period scores from column
    ''' 2 on and its total in column 7. Row 3 shows the week.
    ''' </summary>
    Sub AddHighlightGame(ByRef g As Grid, ByVal gID As Integer, ByVal iHigh As Integer)
        Dim t As Integer = 0
        'Teams logos
        AddLogoHighLight(glScheduleDB(gID).t(0), g, True)
        AddLogoHighLight(glScheduleDB(gID).t(1), g, False)

        'height
        Dim tb As TextBlock = HighlightTB()

        tb.Foreground = New SolidColorBrush(glSkin.High)
        tb.FontSize = GetFontSize(15, False)
        tb.FontWeight = FontWeights.Bold
        tb.Text = Format(iHigh) & " Points"
        tb.TextAlignment = TextAlignment.Center
        Grid.SetColumn(tb, 0)
        Grid.SetColumnSpan(tb, 10)
        Grid.SetRow(tb, 0)
        g.Children.Add(tb)

        'Teams
        tb = HighlightTB()
        tb.FontSize = GetFontSize(18, False)
        tb.Text = Trim(fGetYearTeam(glScheduleDB(gID).t(0), False, False))
        tb.HorizontalAlignment = Windows.HorizontalAlignment.Left
        Grid.SetColumn(tb, 1)
        Grid.SetRow(tb, 1)
        Grid.SetColumnSpan(tb, 3)
        g.Children.Add(tb)

        tb = HighlightTB()
        tb.FontSize = GetFontSize(15, False)
        tb.Text = Trim(fGetYearTeam(glScheduleDB(gID).t(1), False, False))
        tb.HorizontalAlignment = Windows.HorizontalAlignment.Left
        Grid.SetColumn(tb, 1)
        Grid.SetRow(tb, 2)
        Grid.SetColumnSpan(tb, 3)
        g.Children.Add(tb)

        ' scores
        For z As Integer = 0 To 1
            Dim ot As Integer = 5
            ' Five period columns when the game went to overtime, otherwise four. Period i goes in
            ' column 1 + i, so periods 1 to 4 land in columns 2 to 5 and overtime in 6.
            If Not glScheduleDB(gID).OT Then ot = 4
            For i As Integer = 1 To ot
                tb = HighlightTB()
                tb.HorizontalAlignment = Windows.HorizontalAlignment.Center
                tb.FontSize = GetFontSize(15, False)
                tb.Text = Format(glScheduleDB(gID).SBQ(i, z))
                Grid.SetColumn(tb, 1 + i)
                Grid.SetRow(tb, 1 + z)
                g.Children.Add(tb)
            Next i
            tb = HighlightTB()
            tb.HorizontalAlignment = Windows.HorizontalAlignment.Center
            tb.FontSize = GetFontSize(15, False)
            ' SBQ(0, z) is the final total and always goes in column 7, whatever the period count.
            tb.Text = Format(glScheduleDB(gID).SBQ(0, z))
            Grid.SetColumn(tb, 7)
            Grid.SetRow(tb, 1 + z)
            g.Children.Add(tb)
        Next
        'height
        Dim tb1 As TextBlock = HighlightTB()

        tb1.HorizontalAlignment = Windows.HorizontalAlignment.Left
        tb1.FontSize = GetFontSize(14, False)
        tb1.FontStyle = Windows.FontStyles.Italic
        tb1.TextAlignment = TextAlignment.Left
        tb1.Foreground = New SolidColorBrush(glSkin.High)
        tb1.Text = fGetMonthName(glScheduleDB(gID).Month) & " " & fGetTH(glScheduleDB(gID).Day)
        tb1.Text = "Week " & Format(glScheduleDB(gID).Week)
        Grid.SetColumn(tb1, 1)
        Grid.SetRow(tb1, 3)
        g.Children.Add(tb1)

        'Boxscore
        AddGridTB(g, "Boxscore", New SolidColorBrush(glSkin.High), 5, 0, "CIU", 14, 1, 99, "0:" & Format(gID), "", 2, 0, 0)

    End Sub
    ''' <summary>
    ''' Adds a team logo spanning every current row, in column 0 when bLeft is set and in the last
    ''' current column otherwise. It has to be called after the grid's rows and columns exist.
    ''' Nothing is added when fGetTeamLogo returns an empty key.
    ''' </summary>
    Sub AddLogoHighLight(ByVal Team As Integer, ByRef g As Grid, Optional ByVal bLeft As Boolean = False)

        Dim sKey As String = Library_Graphics.fGetTeamLogo(Team, False)
        If sKey <> "" Then 'check if back exist
            Dim i2 As New System.Windows.Controls.Image
            AddLogo(Team, i2)
            i2.Margin = New System.Windows.Thickness(GetThickness(4))
            i2.VerticalAlignment = VerticalAlignment.Center
            i2.SetValue(Grid.ColumnProperty, g.ColumnDefinitions.Count - 1)
            If bLeft Then i2.SetValue(Grid.ColumnProperty, 0)

            i2.SetValue(Grid.RowSpanProperty, g.RowDefinitions.Count)
            g.Children.Add(i2)
        End If
    End Sub
    ''' <summary>
    ''' Adds a player picture placed the same way as AddLogoHighLight. The picture is loaded from
    ''' the path returned by fGetPPic, and nothing is added when that path is empty.
    ''' </summary>
    Sub AddPictureHighLight(ByVal pID As Integer, ByVal iT As Integer, ByRef g As Grid, Optional ByVal bLeft As Boolean = False)

        Dim sKey As String = Library_Graphics.fGetPPic(pID, iT)
        If sKey <> "" Then 'check if back exist
            Dim source = New Uri(sKey)
            Dim bg As New System.Windows.Media.Imaging.BitmapImage()
            bg.BeginInit()
            bg.UriSource = source
            ' OnLoad reads the whole image when EndInit runs, so the file is not held open
            ' afterwards.
            bg.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
            bg.EndInit()
            Dim i2 As New System.Windows.Controls.Image
            i2.Source = bg
            i2.Margin = New System.Windows.Thickness(GetThickness(4))
            i2.VerticalAlignment = VerticalAlignment.Center
            i2.SetValue(Grid.ColumnProperty, g.ColumnDefinitions.Count - 1)
            If bLeft Then i2.SetValue(Grid.ColumnProperty, 0)

            i2.SetValue(Grid.RowSpanProperty, g.RowDefinitions.Count)
            g.Children.Add(i2)
        End If
    End Sub


#End Region

End Module
