' Builds the encyclopedia player screen inside the season window. It draws a header with franchise
' colours, the player photo, a logo and career rank badges, then a menu of five views with a
' regular-season/playoff selector, and then the grid for the chosen view: summary, offense,
' defense and special teams, scoring, or game highlights. Control enters through DisplayEncPlayer
' or the menu, filter and Detail click handlers, which set shared state in glGlobal and then call
' ShowEncPlayerMenu to dispatch to one view. Every view reads the player from glGlobal.Player and
' picks the regular or playoff collections from glGlobal.EncPlayerShowing. Stat rows are found
' through the player's StatsID/StatsIDPO lists: Year, Team and Franchise all 0 marks the career
' row, Year 0 with a Franchise marks a franchise total, and Year > 0 marks a season. The
' module-level mYear flags decide which seasons are expanded into game logs, and they persist
' across redraws.
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows

Module Display_EncPlayers
  Dim mStatsP() As Single
  ''' <summary>
  ''' Expand flags indexed by the glEncYear index stored in a stat row's Year field. True makes the
  ''' season row show "Hide" and draws that season's game log beneath it. The array is sized only by
  ''' DisplayEncPlayer with bClear, so that call must run before any line routine indexes it.
  ''' </summary>
  Dim mYear() As Boolean
  Dim mScreenFrom As Integer

#Region "Show Enc Players"
  ''' <summary>
  ''' Rebuilds stk_EncPlayerMenu from scratch on every redraw. It adds five numbered menu borders,
  ''' with the one matching glGlobal.PlayerMenu highlighted, followed by a combo box that chooses
  ''' regular season or playoffs.
  ''' </summary>
  Public Sub DisplayEncPlayerMenu()
    ' Splitting on "*" gives five labels. The backslash is part of the "Defense\ST" label text,
    ' not a separator. Position i + 1 is the view number that ShowEncPlayerMenu switches on.
    Dim sMenu() As String = Split("Summary*Offense*Defense\ST*Scoring*Highlights", "*")
    Dim i As Integer
    glSeasonW.stk_EncPlayerMenu.Children.Clear()

    For i = 0 To UBound(sMenu)
      ' Format(i + 1) becomes the border's tag, which EncPlayerMenu_Click turns back into a number
      ' with Val. The highlight flag is True only for the current view. Each item is one
      ' eighteenth of the window width.
      glSeasonW.stk_EncPlayerMenu.Children.Add(MenuBorder(Format(i + 1), sMenu(i), i = glGlobal.PlayerMenu - 1, "ENCPLAYER", CInt(glSeasonW.ActualWidth / 18)))
    Next

    Dim [cType] As New ComboBox
    [cType] = Display_V9.GetNewComboBox
    [cType].Background = New SolidColorBrush(glSkin.Back_L)
    [cType].Margin = New Thickness(2)
    [cType].FontSize = Library_AllProjects.GetFontSize(14)
    [cType].Foreground = Brushes.Black
    Dim tcbi As New ComboBoxItem
    [cType].MinWidth = glSeasonW.ActualWidth / 10


    ' [cType] is pointed at a new combo from Display_V9.GetNewComboBox. This instance is the one
    ' that receives the items and the handler and is added to the panel.
    [cType] = Display_V9.GetNewComboBox
    [cType].Background = New SolidColorBrush(glSkin.Back_L)
    [cType].Margin = New Thickness(2)
    [cType].FontSize = Library_AllProjects.GetFontSize(14)
    [cType].Foreground = Brushes.Black
    tcbi = New ComboBoxItem
    [cType].MinWidth = glSeasonW.ActualWidth / 10
    ' Caps the open drop-down at three quarters of the window height.
    [cType].MaxDropDownHeight = glSeasonW.ActualHeight * 0.75

    Dim h() As String = Split("Regular Season*Playoffs", "*")
    ' GetPlayerSummaryLine(True) searches the playoff rows whatever the current mode is. A result
    ' of 0 means the player has no playoff career row. The Playoffs entry is then left out and the
    ' mode is forced to 0, so SelectedIndex below stays within the one remaining item.
    If GetPlayerSummaryLine(True) = 0 Then
      glGlobal.EncPlayerShowing = 0
      h = Split("Regular Season", "*")
    End If
    For i = 0 To UBound(h)
      tcbi = New ComboBoxItem
      tcbi.FontSize = Library_AllProjects.GetFontSize(14)
      tcbi.Margin = New Thickness(2, 2, 5, 2)
      tcbi.Background = New SolidColorBrush(glSkin.Back_VD)
      tcbi.Content = h(i)
      ' The tag is assigned to the combo itself, not to each item. EncPlayerPOFilter reads it from
      ' the sender.
      [cType].Tag = "0001"
      [cType].Items.Add(tcbi)
    Next
    ' The selection is set before AddHandler runs, so setting the starting index does not raise
    ' EncPlayerPOFilter and trigger a second redraw.
    [cType].SelectedIndex = glGlobal.EncPlayerShowing

    AddHandler [cType].SelectionChanged, AddressOf EncPlayerPOFilter
    glSeasonW.stk_EncPlayerMenu.Children.Add([cType])

  End Sub
  ''' <summary>
  ''' Handles the season-type combo. Index 0 is regular season and index 1 is playoffs. The index is
  ''' stored as the global mode, and the current view is redrawn with bClear False so expanded
  ''' seasons stay open.
  ''' </summary>
  Public Sub EncPlayerPOFilter(ByVal sender As System.Object, e As SelectionChangedEventArgs)

    Dim itag As String = CStr(CType(sender, FrameworkElement).Tag)
    e.Handled = True
    ' SelectedIndex is -1 when nothing is selected. Ignoring it keeps -1 out of EncPlayerShowing,
    ' which every view compares against 0 or 1. The sender is typed Object, so selectedindex is
    ' resolved late at run time.
    If sender.selectedindex < 0 Then Exit Sub
    glGlobal.EncPlayerShowing = sender.selectedindex
    Display_EncPlayers.DisplayEncPlayer(glGlobal.PlayerMenu, False)


  End Sub
  ''' <summary>
  ''' Handles clicks on the menu borders. The tag set in DisplayEncPlayerMenu ("1" to "5") becomes
  ''' the view number, and False keeps the mYear expansion state.
  ''' </summary>
  Public Sub EncPlayerMenu_Click(ByVal sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
    Dim iBut As Integer
    e.Handled = True
    iBut = Val(CType(sender, FrameworkElement).Tag)
    Display_EncPlayers.DisplayEncPlayer(iBut, False)
  End Sub
  ''' <summary>
  ''' Main entry for the player screen. It optionally resets the expand flags, stores the view
  ''' number, redraws the header and then draws the menu and body. Pass bClear True when a different
  ''' player is opened, so mYear is sized to the current glEncYear list.
  ''' </summary>
  Public Sub DisplayEncPlayer(ByVal ID As Integer, ByVal bClear As Boolean)
    ' ReDim without Preserve gives Count elements (indices 0 to Count - 1), all False. That covers
    ' every glEncYear index a stat row's Year can hold.
    If bClear Then ReDim mYear(glEncYear.Count - 1)
    glGlobal.PlayerMenu = ID
    DisplayEncPlayerHeader()

    ShowEncPlayerMenu()
  End Sub
  ''' <summary>
  ''' Shows a wait cursor, rebuilds the menu and draws one view body. View numbers outside 1 to 5
  ''' leave only the menu. The header is not redrawn here, which is why EncPlog_Click can call this
  ''' directly.
  ''' </summary>
  Public Sub ShowEncPlayerMenu()

    Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait
    DisplayEncPlayerMenu()
    Select Case glGlobal.PlayerMenu
      Case 1 : ShowEncPlayerSummary()
      Case 2 : ShowEncPlayerOffense()
      Case 3 : ShowEncPlayerDefense()
      Case 4 : ShowEncPlayerScoring()
      Case 5 : ShowEncPlayerHighlights()
    End Select
    Input.Mouse.OverrideCursor = Nothing
  End Sub
#End Region

#Region "Header"
  ''' <summary>
  ''' Returns the franchise whose total row (Year 0, Franchise &gt; 0) has the largest Data(84) in
  ''' the current mode. Because the comparison is strict, the earlier row wins a tie. If no row has
  ''' Data(84) above 0, the result is 0. Example: franchise 3 with 12 and franchise 5 with 30 gives
  ''' 5.
  ''' </summary>
  Public Function GetBestPlayerFranchise() As Integer
    Dim i As Integer
    Dim iTotal As Integer
    ' Declared Integer despite its prefix. It holds the winning franchise index.
    Dim bFind As Integer
    If glGlobal.EncPlayerShowing = 1 Then

      ' Playoff mode walks StatsIDPO into glEncPlayerStatsPO, and the Else branch walks StatsID
      ' into glEncPlayerStats. The selection logic is the same in both.
      For i = 0 To glEncPlayers(glGlobal.Player).StatsIDPO.Count - 1
        With glEncPlayerStatsPO(glEncPlayers(glGlobal.Player).StatsIDPO(i))
          If .Year = 0 And .Franchise > 0 Then
            If .Data(84) > iTotal Then
              iTotal = .Data(84)
              bFind = .Franchise
            End If
          End If
        End With
      Next

    Else

      For i = 0 To glEncPlayers(glGlobal.Player).StatsID.Count - 1
        With glEncPlayerStats(glEncPlayers(glGlobal.Player).StatsID(i))
          If .Year = 0 And .Franchise > 0 Then
            If .Data(84) > iTotal Then
              iTotal = .Data(84)
              bFind = .Franchise
            End If
          End If
        End With
      Next

    End If
    Return bFind
  End Function
  ''' <summary>
  ''' Applies the same rule as GetBestPlayerFranchise but uses rows with Year 0 and Team &gt; 0 and
  ''' returns the Team value. The header uses it to choose the photo.
  ''' </summary>
  Public Function GetBestPlayerTeam() As Integer
    Dim i As Integer
    Dim iTotal As Integer
    Dim bFind As Integer
    If glGlobal.EncPlayerShowing = 1 Then

      For i = 0 To glEncPlayers(glGlobal.Player).StatsIDPO.Count - 1
        With glEncPlayerStatsPO(glEncPlayers(glGlobal.Player).StatsIDPO(i))
          If .Year = 0 And .Team > 0 Then
            If .Data(84) > iTotal Then
              iTotal = .Data(84)
              bFind = .Team
            End If
          End If
        End With
      Next

    Else

      For i = 0 To glEncPlayers(glGlobal.Player).StatsID.Count - 1
        With glEncPlayerStats(glEncPlayers(glGlobal.Player).StatsID(i))
          If .Year = 0 And .Team > 0 Then
            If .Data(84) > iTotal Then
              iTotal = .Data(84)
              bFind = .Team
            End If
          End If
        End With
      Next

    End If
    Return bFind
  End Function
  'Return the summary stats line
  Public Function GetPlayerSummaryLine(Optional ByVal bPO As Boolean = False) As Integer
    Dim i As Integer
    ' Because of the Or, bPO forces a playoff search even in regular-season mode.
    ' DisplayEncPlayerMenu and the header use this to test whether playoffs exist at all.
    If glGlobal.EncPlayerShowing = 1 Or bPO Then

      For i = 0 To glEncPlayers(glGlobal.Player).StatsIDPO.Count - 1
        With glEncPlayerStatsPO(glEncPlayers(glGlobal.Player).StatsIDPO(i))
          If .Year = 0 And .Team = 0 And .Franchise = 0 Then
            Return glEncPlayers(glGlobal.Player).StatsIDPO(i)
          End If
        End With
      Next

    Else

      For i = 0 To glEncPlayers(glGlobal.Player).StatsID.Count - 1
        With glEncPlayerStats(glEncPlayers(glGlobal.Player).StatsID(i))
          If .Year = 0 And .Team = 0 And .Franchise = 0 Then
            Return glEncPlayers(glGlobal.Player).StatsID(i)
          End If
        End With
      Next

    End If
    Return 0
  End Function
  ''' <summary>
  ''' Draws the top band. It colours it from the player's best franchise, adds the photo, the name
  ''' and team text and the franchise logo, then up to ten rank badges. Each badge shows a career
  ''' total and the player's position among all career rows in the current mode.
  ''' </summary>
  Public Sub DisplayEncPlayerHeader()
    Dim i, ID As Integer
    Dim x, xL As Long
    Dim sC As Color
    'personal data
    ID = 0
    ' This runs before any lookup so the colour, the team text and the badges all come from a mode
    ' that has a career row.
    If glGlobal.EncPlayerShowing = 1 And GetPlayerSummaryLine(True) = 0 Then
      glGlobal.EncPlayerShowing = 0
    End If

    ' i is the best franchise index and is reused below for the logo. When it is 0,
    ' glEncFranchises(0) supplies the colour.
    i = GetBestPlayerFranchise
    x = glEncFranchises(i).BColour
    ' fRGB_R, fRGB_G and fRGB_B split the packed BColour value into the three bytes for
    ' Color.FromRgb.
    sC = Color.FromRgb(fRGB_R(x), fRGB_G(x), fRGB_B(x))

    ' Start (0,0) and End1 (1,0) are relative brush coordinates. The result is a horizontal fade
    ' from the franchise colour on the left to transparent on the right.
    Dim Start As Point
    Start = New Point
    Start.X = 0
    Start.Y = 0

    Dim End1 As Point
    End1 = New Point
    End1.X = 1
    End1.Y = 0
    glSeasonW.g_EncPlayer_Header.Background = New LinearGradientBrush(sC, Colors.Transparent, Start, End1)
    glSeasonW.g_EncPlayer_Header.Children.Clear()
    ' The main border gets the same colour as a flat tint. Opacity is set on the brush just
    ' created, at 25%.
    glSeasonW.bdr_Main.Background = New SolidColorBrush(sC)
    glSeasonW.bdr_Main.Background.Opacity = 0.25

    ' This horizontal panel spans four header rows. It receives, in order, the photo, the
    ' name/team stack and every badge, so the badges line up to the right of the name.
    Dim stks As New StackPanel
    stks.Orientation = Orientation.Horizontal
    Grid.SetRowSpan(stks, 4)
    glSeasonW.g_EncPlayer_Header.Children.Add(stks)
    'add player photo
    Dim sP As String = Enc_Graphics.fGetEncPlayerPhoto(glGlobal.Player, ID, GetBestPlayerTeam())
    If sP <> "" Then
      Dim im As New Image
      Dim src As New BitmapImage(New Uri(sP))
      With im
        .Source = src
        .HorizontalAlignment = HorizontalAlignment.Left
        .VerticalAlignment = VerticalAlignment.Stretch
        .Margin = New Thickness(5, 2, 10, 2)
      End With
      stks.Children.Add(im)
    End If

    'add team logo
    Dim stk As StackPanel = New StackPanel
    Dim stk1 As StackPanel = New StackPanel
    Grid.SetRowSpan(stk, 4)
    Grid.SetColumn(stk, 3)
    glSeasonW.g_EncPlayer_Header.Children.Add(stk)
    stk.Orientation = Orientation.Horizontal
    stk.HorizontalAlignment = HorizontalAlignment.Right
    stk1.Orientation = Orientation.Vertical
    stk1.MinWidth = glSeasonW.ActualWidth / 7
    Grid.SetColumn(stk1, 1)
    Grid.SetRowSpan(stk1, 4)
    stks.Children.Add(stk1)

    ' The logo comes from the franchise chosen by GetBestPlayerFranchise.
    sP = Enc_Graphics.fGetFranchiseLogo(i)
    If sP <> "" Then

      Dim tsrc As New BitmapImage(New Uri(sP))

      Dim timag As New Image
      With timag
        .Source = tsrc
        .HorizontalAlignment = HorizontalAlignment.Right
        .VerticalAlignment = VerticalAlignment.Stretch
        .Margin = New Thickness(5, 2, 10, 2)
        Grid.SetRowSpan(timag, 4)
        Grid.SetColumn(timag, 4)
      End With
      stk.Children.Add(timag)
    End If

    ' x is reused. It held the packed colour above and now holds the career row index for the
    ' current mode, which the team text and every badge read.
    x = GetPlayerSummaryLine()

    Display_OptionsStuff.AddStkTB(stk1, fGetEncNameP(glGlobal.Player), 0, "LBIA")
    Display_OptionsStuff.AddStkTB(stk1, fGetEncPlayerTeam(x, glGlobal.EncPlayerShowing), 0, "L")

    Dim [iS] As Integer
    ' ID is reused as the badge counter from 1 to 10. Its value of 0 was only needed for the photo
    ' call above.
    For ID = 1 To 10
      ' The string is read as ten two-digit Data indexes, one per badge. ID 1 gives Mid(…, 1, 2) =
      ' "04", so Data(4). ID 3 gives Mid(…, 5, 2) = "79", so Data(79). ID 4 gives "00", which
      ' selects the computed kicking value below.
      [iS] = CInt(Val(Mid("04117900696064332024", 1 + (ID - 1) * 2, 2)))
      Dim seas As New Border
      Dim iT As Integer = 0
      With seas
        .BorderBrush = Brushes.Black
        .BorderThickness = New Thickness(1)
        .Margin = New Thickness(5, 2, 10, 2)
        .Width = glSeasonW.ActualWidth / 20
        Dim gT As New Grid
        gT.RowDefinitions.Add(New RowDefinition)
        gT.RowDefinitions.Add(New RowDefinition)
        gT.RowDefinitions.Add(New RowDefinition)
        .Child = gT
        Dim sN As String = ""
        Dim iTi As Integer = 0
        Dim iTie As Integer = -1
        ' The New instance is discarded straight away. tER becomes the career row for the mode.
        Dim tER As New c_EncPlayerStats

        If glGlobal.EncPlayerShowing = 1 Then
          tER = glEncPlayerStatsPO(x)
        Else
          tER = glEncPlayerStats(x)
        End If

        With tER
          If [iS] = 0 Then 'kps
            ' Kicking value = three per Data(37) plus Data(49). Example: 20 and 40 gives 20 × 3 +
            ' 40 = 100.
            iTi = (.Data(37) * 3) + .Data(49)
          Else
            iTi = .Data([iS])
          End If
          ' The badge border is built on every pass but is attached only when the player's value
          ' is positive. Zero-value categories therefore leave no gap.
          If iTi > 0 Then
            stks.Children.Add(seas)
            ' Each label is a fixed four-character slice. ID 3 gives "REC " and Trim gives "REC".
            ' ID 6 gives "KR  " and then "KR".
            AddGridTB(gT, Trim(Mid("PASSRUSHREC KICKPUNTKR  PR  TKL INT SACK", 1 + (ID - 1) * 4, 4)), Brushes.White, 0, 0, "CB")
            sN = Format(iTi)
            AddGridTB(gT, sN, Brushes.White, 1, 0, "CB")
            sN = ""
            ' Ranking scans the whole collection from index 1 and counts only career rows. Index 0
            ' is never compared.
            Dim iTo As Integer = glEncPlayerStats.Count - 1

            If glGlobal.EncPlayerShowing = 1 Then
              iTo = glEncPlayerStatsPO.Count - 1
            End If
            ' iT counts career rows whose value is at least the player's, including the player's
            ' own row. iTie starts at -1, so the player's own equal value brings it to 0, and
            ' afterwards it counts only other players with exactly the same value.
            For i = 1 To iTo
              Dim tEPS As New c_EncPlayerStats
              If glGlobal.EncPlayerShowing = 1 Then
                tEPS = glEncPlayerStatsPO(i)
              Else
                tEPS = glEncPlayerStats(i)
              End If
              With tEPS
                If .Franchise = 0 And .Team = 0 And .Year = 0 Then
                  If [iS] = 0 Then
                    If (.Data(37) * 3) + .Data(49) >= iTi Then
                      iT += 1
                      If (.Data(37) * 3) + .Data(49) = iTi Then iTie += 1
                    End If
                  Else
                    If .Data([iS]) >= iTi Then
                      iT += 1
                      If .Data([iS]) = iTi Then iTie += 1
                    End If
                  End If
                End If
              End With
            Next

            ' Rank = iT - iTie = players strictly ahead + 1. Example: 3 ahead and 2 others level
            ' gives iT = 6 and iTie = 2, so rank 4 with a "t " prefix. fGetTH formats that number
            ' for the third row.
            If iTie > 0 Then sN = "t "
            sN = sN & fGetTH(Math.Abs(iT - iTie))
            AddGridTB(gT, sN, Brushes.White, 2, 0, "CBI")
          End If
        End With
      End With
    Next

  End Sub
#End Region

#Region "Highlights"
  ''' <summary>
  ''' Collects the player's single-game highlight records that meet a per-category threshold. They
  ''' are ordered by category and then by the ranked stat, highest first. Each category gets a title
  ''' row, followed by cards placed three per grid row, showing the team, stat headers and values,
  ''' opponent, date, result and a Boxscore link.
  ''' </summary>
  Public Sub ShowEncPlayerHighlights()
    glSeasonW.g_EncPlayerstats.Children.Clear()
    SetGrid(glSeasonW.g_EncPlayerstats, 1, 3, 0, "111")
    glSeasonW.g_EncPlayerstats.VerticalAlignment = VerticalAlignment.Top
    ' This routine tests EncPlayerShowing > 0 rather than = 1 to choose the playoff list.
    Dim iTo As Integer = glEncIndHigh.Count - 1
    If glGlobal.EncPlayerShowing > 0 Then iTo = glEncIndHighPO.Count - 1
    Dim i As Integer
    Dim bFind As Boolean
    Dim iStat As Integer
    Dim il, i2 As Integer
    Dim sN As String
    Dim iTotal As Integer
    Dim iSort(0) As Integer
    Dim iGame(0) As Integer
    Dim iStatI(0) As Integer
    Dim tEGR As New c_EncGameRec
    Dim tEGR1 As New c_EncGameRec
    ' Holds one three-digit threshold per category id, read as Mid(sPer, 1 + (id - 1) × 3, 3). Id
    ' 1 gives "040", so 40. Id 2 gives "030", so 30.
    Dim sPer As String = "040030070300009005004030005130025100070003009100025003004004050004002006006005005300045040003005100030001005075015000006150020000003002001018003"
    ' Holds one digit per category id, naming which Stats slot is tested and sorted on. Id 1 gives
    ' "2", so Stats(2). Id 3 gives "3", so Stats(3).
    Dim sIndex As String = "213457829612341234213246561234512341234123412384"
    iTotal = 0
    For iStat = 0 To iTo
      tEGR = New c_EncGameRec
      If glGlobal.EncPlayerShowing > 0 Then
        tEGR = glEncIndHighPO(iStat)
      Else
        tEGR = glEncIndHigh(iStat)
      End If
      If tEGR.Player = glGlobal.Player Then
        ' A record qualifies when its chosen stat is at least the threshold. Example: id 1 with
        ' Stats(2) = 45 passes against 40, and 39 would not.
        If tEGR.Stats(Val(Mid(sIndex, tEGR.id, 1))) >= Val(Mid(sPer, 1 + (tEGR.id - 1) * 3, 3)) Then
          bFind = True
          If bFind = True Then
            iTotal += 1
            ' The three arrays are 1-based and grow together, so slot 0 is never used. iStatI
            ' keeps the index into the highlight list, iSort keeps the game and iGame keeps the
            ' category id.
            ReDim Preserve iSort(iTotal), iGame(iTotal), iStatI(iTotal)
            iStatI(iTotal) = iStat
            iSort(iTotal) = tEGR.Game
            iGame(iTotal) = tEGR.id
          End If
        End If
      End If
    Next
    ' Bubble sort by category id ascending. Records with the same id are ordered by their sIndex
    ' stat, descending. Every swap moves all three arrays so their slots stay aligned. Passes
    ' repeat until one completes with no swap.
    Dim bSort As Boolean = False
    Do Until bSort
      bSort = True
      For i = 1 To iTotal - 1
        Dim bFix As Boolean = False
        If iGame(i) > iGame(i + 1) Then bFix = True
        If iGame(i) = iGame(i + 1) Then
          If glGlobal.EncPlayerShowing > 0 Then
            tEGR = glEncIndHighPO(iStatI(i))
            tEGR1 = glEncIndHighPO(iStatI(i + 1))
          Else
            tEGR = glEncIndHigh(iStatI(i))
            tEGR1 = glEncIndHigh(iStatI(i + 1))
          End If
          ' For two records with the same id and stats of 120 and 150, the 120 record is ahead, so
          ' the swap moves 150 to the front.
          If tEGR.Stats(Val(Mid(sIndex, tEGR.id, 1))) < tEGR1.Stats(Val(Mid(sIndex, tEGR1.id, 1))) Then bFix = True
        End If
        If bFix = True Then
          bFix = False
          bSort = False
          il = iGame(i)
          iGame(i) = iGame(i + 1)
          iGame(i + 1) = il
          il = iStatI(i)
          iStatI(i) = iStatI(i + 1)
          iStatI(i + 1) = il
          il = iSort(i)
          iSort(i) = iSort(i + 1)
          iSort(i + 1) = il
        End If
      Next
    Loop

    'displaytstats
    Dim iFind As Integer = -1
    Dim iAvail As Integer = 0
    For i = 1 To iTotal
      If glGlobal.EncPlayerShowing > 0 Then
        tEGR = glEncIndHighPO(iStatI(i))
      Else
        tEGR = glEncIndHigh(iStatI(i))
      End If
      If iFind <> tEGR.id Then
        iFind = tEGR.id
        AddGridRow(glSeasonW.g_EncPlayerstats)
        Dim bTitle As Border = Display_Enc_Team.TitleBorder(glEncIndTitleMain(tEGR.id), False)
        Grid.SetRow(bTitle, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1)
        Grid.SetColumn(bTitle, 0)
        Grid.SetColumnSpan(bTitle, 3)
        glSeasonW.g_EncPlayerstats.Children.Add(bTitle)
        AddGridRow(glSeasonW.g_EncPlayerstats)
        iAvail = 0
      End If
      iAvail += 1
      ' A new grid row starts before the 4th, 7th and later cards of a category. The i <> 1 test
      ' stops the first card overall from adding one, because the title branch already added its
      ' row.
      If iAvail Mod 3 = 1 And i <> 1 Then AddGridRow(glSeasonW.g_EncPlayerstats)
      Dim iG As Integer = 0

      ' Maps the card count to a column: iAvail 1 goes to column 0, 2 to column 1, 3 to column 2,
      ' and 4 wraps back to column 0.
      Select Case iAvail Mod 3
        Case 0 : iG = 2
        Case 1 : iG = 0
        Case 2 : iG = 1
      End Select
      Dim il999 As Integer = 0
      Dim eg As New c_EncGames
      Dim iGameI As Integer = 0
      ' Finds the game by game number and year in the regular or playoff games list. iGameI is
      ' kept for the Boxscore tag.
      Select Case glGlobal.EncPlayerShowing
        Case 0 'ps
          iGameI = FindEncGame(tEGR.Game, tEGR.Year)
          eg = glEncGames(iGameI)
        Case Else 'po
          iGameI = FindEncGamePO(tEGR.Game, tEGR.Year)
          eg = glEncGamesP(iGameI)
      End Select
      Dim bG As New Border
      glSeasonW.g_EncPlayerstats.Children.Add(bG)
      With bG
        .BorderThickness = New Thickness(GetThickness(4))
        .CornerRadius = New CornerRadius(GetThickness(2))
        .Margin = New Thickness(GetThickness(5))
        .HorizontalAlignment = HorizontalAlignment.Center
        .Background = GetSkinBrushTB
        .Width = glSeasonW.ActualWidth / 3.5
        .BorderBrush = New SolidColorBrush(glSkin.Back_VD)
        .Background.Opacity = 0.5
      End With
      Dim gM As New Grid
      Grid.SetRow(bG, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1)
      Grid.SetColumn(bG, iG)
      bG.Child = gM
      gM.HorizontalAlignment = Windows.HorizontalAlignment.Center
      ' The column count is one more than the number of stat headers for the id. Column 0 is left
      ' empty. Ids 1–10 have 9 headers and get 10 columns, and ids 44–46 have 3 headers and get 4.
      ' The six rows hold the team, headers, values, game line and Boxscore in rows 1 to 5.
      Select Case tEGR.id
        Case 1 To 10 : SetGrid(gM, 6, 10, 0, "1111111111")
        Case 11 To 18, 27 To 43 : SetGrid(gM, 6, 6, 0, "1111111111")
        Case 19 To 26 : SetGrid(gM, 6, 7, 0, "1111111111")
        Case 44 To 46 : SetGrid(gM, 6, 4, 0, "1111111111")
        Case 47 To 48 : SetGrid(gM, 6, 9, 0, "1111111111")
      End Select
      ' Column 0 is set to zero width. Every other column gets sgW1, which is the card width
      ' divided by the column count, minus one.
      Dim sgW As Single = CSng(glSeasonW.ActualWidth / 3.5)
      Dim sgW1 As Single = sgW / gM.ColumnDefinitions.Count - 1
      For i2 = 0 To gM.ColumnDefinitions.Count - 1
        If i2 = 0 Then
          gM.ColumnDefinitions(i2).Width = New GridLength(0)
        Else
          gM.ColumnDefinitions(i2).Width = New GridLength(sgW1)
        End If
      Next
      With tEGR
        Dim sT() As String = Split("CMP*ATT*PC%*YDS*YPA*RAT*TD*INT*SACK", "*")
        ' One format code per header: 0 is a whole number, 1 is one decimal, and 2 is the value ×
        ' 100 with one decimal. The Select below compares these strings against numeric cases, so
        ' "1" matches Case 1.
        Dim sTX() As String = Split("0*0*1*0*1*1*0*0*0", "*")
        Select Case tEGR.id
          Case 11 To 14 : sT = Split("ATT*YDS*AVG*TD*LNG", "*") : sTX = Split("0*0*1*0*0", "*")
          Case 15 To 18 : sT = Split("REC*YDS*AVG*TD*LNG", "*") : sTX = Split("0*0*1*0*0", "*")
          Case 19 To 26 : sT = Split("FGM*FGA*LNG*50+*XPM*XPA", "*") : sTX = Split("0*0*0*0*0*0", "*")
          Case 27 To 31 : sT = Split("ATT*YDS*GAvg*NAvg*In20", "*") : sTX = Split("0*0*1*1*0", "*")
          Case 32 To 43 : sT = Split("RET*YDS*AVG*TD*LNG", "*") : sTX = Split("0*0*1*0*0", "*")
          Case 44 To 46 : sT = Split("SACK*INT*TD", "*") : sTX = Split("0*0*0", "*")
          Case 47 To 48 : sT = Split("TDR*TDP*TDO*TOT*PAT*FG*SAF*PTS", "*") : sTX = Split("0*0*0*0*0*0*0*0", "*")
        End Select
        ' The team abbreviation goes on row 1 and spans from column 1 across the card.
        AddGridTB(gM, glEncTeams(.ForT).AKA, glGlobal.fBrush, 1, 1, "CB", 16, 1, 99)
        sN = ""
        For i2 = 1 To UBound(sT) + 1
          AddGridTB(gM, sT(i2 - 1), glGlobal.fBrush, 2, i2, "C", 16, 1, 1)
          Dim glbr As New SolidColorBrush
          Dim ii As Integer = 0
          Dim ss As String = ""
          glbr = New SolidColorBrush(glSkin.Fore)
          ' SortNo marks the stat the record was ranked on. That value is drawn in the highlight
          ' colour, three points larger and bold.
          If .SortNo = i2 Then
            glbr = New SolidColorBrush(glSkin.High)
            ii = 3
            ss = "B"
          End If
          ' Stats is read 1-based. Header position i2 lines up with Stats(i2).
          sN = Format(.Stats(i2))
          Select Case sTX(i2 - 1)
            Case 1 : sN = Format(.Stats(i2), "#,##0.0")
            Case 2 : sN = Format(.Stats(i2) * 100, "#,##0.0")
          End Select
          AddGridTB(gM, sN, glbr, 3, i2, "C" & ss, 16 + ii, 1, 1)
        Next
      End With
      'add vs
      sN = "@ " & Trim(glEncTeams(eg.Teams(1)).AKA)
      If tEGR.ForT = eg.Teams(1) Then sN = "vs " & Trim(glEncTeams(eg.Teams(0)).AKA)

      ' The date is assembled from iDate(1) as the month name, iDate(0) as the ordinal day and
      ' iDate(2) as the year.
      sN = sN & ", " & fGetMonthName(eg.iDate(1)) & " " & fGetTH(eg.iDate(0)) & ", " & Format(eg.iDate(2)) & ". "
      ' The result is judged from the side the player's team played on. The winning score is
      ' written first. Example: own Score(0) = 17 and Score(1) = 24 gives "Lost, 24 - 17".
      Select Case tEGR.ForT = eg.Teams(0)
        Case True

          Select Case eg.Score(0) - eg.Score(1)
            Case Is < 0 : sN = sN & "Lost, " & Format(eg.Score(1)) & " - " & Format(eg.Score(0))
            Case 0 : sN = sN & "Tied, " & Format(eg.Score(0)) & " - " & Format(eg.Score(1))
            Case Else : sN = sN & "Won, " & Format(eg.Score(0)) & " - " & Format(eg.Score(1))
          End Select


      End Select

      ' This is the mirror case for Teams(1). If ForT matches neither side, no result text is
      ' added.
      Select Case tEGR.ForT = eg.Teams(1)
        Case True
          Select Case eg.Score(1) - eg.Score(0)
            Case Is < 0 : sN = sN & "Lost, " & Format(eg.Score(0)) & " - " & Format(eg.Score(1))
            Case 0 : sN = sN & "Tied, " & Format(eg.Score(1)) & " - " & Format(eg.Score(0))
            Case Else : sN = sN & "Won, " & Format(eg.Score(1)) & " - " & Format(eg.Score(0))
          End Select

      End Select

      AddGridTB(gM, sN, glGlobal.fBrush, 4, 1, "CI", 16, 1, 99)

      'add boxscore
      Dim tb9 As New TextBlock
      With tb9
        .FontSize = GetFontSize(15)
        .Cursor = Input.Cursors.Hand
        .Text = "Boxscore"
        ' The tag gives the game list type and index: "R:" for regular season, "P:" for modes 1
        ' and 2. Display_Enc_Team.EncBoxScore_Click receives it.
        Select Case glGlobal.EncPlayerShowing
          Case 0 : .Tag = "R:" & Format(iGameI)
          Case 1 : .Tag = "P:" & Format(iGameI)
          Case 2 : .Tag = "P:" & Format(iGameI)
        End Select
        .TextDecorations = TextDecorations.Underline
        .FontStyle = FontStyles.Italic
        .HorizontalAlignment = HorizontalAlignment.Center
        .TextAlignment = TextAlignment.Center
        AddHandler .MouseDown, AddressOf Display_Enc_Team.EncBoxScore_Click
        .TextWrapping = TextWrapping.Wrap
        .Margin = New Thickness(2, 2, 0, 2)
        .Foreground = New SolidColorBrush(glSkin.High)
        Grid.SetColumn(tb9, 1)
        Grid.SetColumnSpan(tb9, 99)
        Grid.SetRow(tb9, 5)

        gM.Children.Add(tb9)
      End With
    Next
  End Sub
#End Region

#Region "Summary"
  'Show an enc summary - grid version
  Public Sub ShowEncPlayerSummary()
    glSeasonW.g_EncPlayerstats.Children.Clear()
    SetGrid(glSeasonW.g_EncPlayerstats, 1, 1, 0, "1")
    glSeasonW.g_EncPlayerstats.VerticalAlignment = VerticalAlignment.Top
    Dim i As Integer
    Dim iLine As Long
    Dim sR, sT, sD As String
    sR = ""
    sT = ""
    sD = ""
    iLine = GetPlayerSummaryLine()
    ' Without a career row the body stays empty. It was cleared above.
    If iLine = 0 Then Exit Sub
    For i = 1 To 9
      Dim sTi(0) As String
      sR = ""
      sT = ""
      sD = ""
      Dim tEPS As New c_EncPlayerStats
      If glGlobal.EncPlayerShowing = 1 Then
        tEPS = glEncPlayerStatsPO(iLine)
      Else
        tEPS = glEncPlayerStats(iLine)
      End If
      With tEPS
        Select Case i
          Case 1
            If .Data(2) > 0 Then
              ' sR and sT are read in three-character chunks, one per column after Team. sR chunks
              ' are Data indexes for the replay line and sT chunks are RealStats indexes for the
              ' REAL line. Example: the first chunk "084" fills the "G" column from Data(84). In
              ' sT, "-01", "-02" and "-03" are computed values, and "000" leaves the cell blank.
              sD = "PASSING" : sTi = Split("Team*G*Att*Cmp*Pct*Yds*YPA*YPC*TD*%*Int*%*Sk*SkY*Rate", "*")
              sR = "084002003092004095096006094007093008009091"
              sT = "001002003004005006-01007-02008-03009010011"
            End If
          Case 2
            If .Data(10) > 0 Then
              sD = "RUSHING" : sTi = Split("Team*G*Att*Yards*Avg*Long*TD*20+*40+", "*")
              sR = "084010011099012013014089"
              sT = "001012013014016015000000"
            End If
          Case 3
            If .Data(79) > 0 Then
              sD = "RECEIVING" : sTi = Split("Team*G*Rec*Yards*Avg*Long*TD*20+*40+", "*")
              sR = "084078079102080081082083"
              sT = "001017018019021020000000"
            End If
          Case 4
            ' Categories without a single gate count add two fields, so a player with attempts in
            ' either part still gets the block.
            If .Data(36) + .Data(48) > 0 Then
              sD = "KICKING" : sTi = Split("Team*G*FGM*FGA*Pct*Long*XPM*XPA*Pct*Blk", "*")
              sR = "084037036105050049048106052"
              sT = "001042043055041044045056000"
            End If
          Case 5
            If .Data(68) > 0 Then
              sD = "PUNTING" : sTi = Split("Team*G*Att*Yds*NAvg*GAvg*Long*FC*TB*In20*OB/RD*Blk*TD", "*")
              sR = "084068069108107071072073075076074077"
              sT = "001033034039040035000000000000036000"
            End If
          Case 6
            If .Data(60) > 0 Then
              sD = "KICKOFF RETURNS" : sTi = Split("Team*G*No*Yds*Avg*TD*Long", "*")
              sR = "084059060109061062"
              sT = "001028029030032031"
            End If
          Case 7
            If .Data(63) + .Data(67) > 0 Then
              sD = "PUNT RETURNS" : sTi = Split("Team*G*No*Yds*Avg*FC*TD*Long", "*")
              sR = "084063064110067065066"
              sT = "001022023024025027026"
            End If
          Case 8
            If .Data(20) + .Data(24) > 0 Then
              sD = "DEFENSE" : sTi = Split("Team*G*Sacks*Ints*Yds*TD*Long", "*")
              sR = "084024020021022023"
              sT = "001046048049051050"
            End If
          Case 9
            If .Data(112) > 0 Then
              sD = "SCORING" : sTi = Split("Team*G*RuTD*ReTD*OTD*PAT*FG*Saf*Pts", "*")
              sR = "084013081-01049037026112"
              sT = "001015020054044042047053"
            End If
        End Select
      End With

      ' An empty sD means the category was not used for this player, and nothing is added.
      If sD <> "" Then
        AddGridRow(glSeasonW.g_EncPlayerstats)
        Dim stk As New Border
        stk.Visibility = Windows.Visibility.Visible
        stk.Background = GetSkinBrushTBD()
        stk.VerticalAlignment = Windows.VerticalAlignment.Top
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
        stk.Background.Opacity = 0.6
        stk.BorderBrush = glGlobal.fBrush
        stk.BorderThickness = New Thickness(GetThickness(2))
        stk.CornerRadius = New CornerRadius(GetThickness(2))
        Dim gs As New Grid
        stk.Child = gs
        stk.Margin = New Thickness(GetThickness(3))
        stk.Padding = New Thickness(GetThickness(5))
        Grid.SetRow(stk, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1)
        glSeasonW.g_EncPlayerstats.Children.Add(stk)
        ' There is one column per title entry. Row 0 holds the category name and row 1 the
        ' headers. Data lines are added below.
        SetGrid(gs, 2, UBound(sTi) + 1, 0, "1111111111111111111111111111111111111111")
        Dim i2 As Integer
        For i2 = 0 To gs.ColumnDefinitions.Count - 1
          If i2 = 0 Then
            ' The Team column is twice as wide as a stat column. Widths follow the window's
            ' current ActualWidth.
            gs.ColumnDefinitions(i2).Width = New GridLength((glSeasonW.ActualWidth / 25) * 2)
          Else
            gs.ColumnDefinitions(i2).Width = New GridLength((glSeasonW.ActualWidth / 25))
          End If

        Next
        AddGridTB(gs, sD, glGlobal.hbrush, 0, 0, "CB", 16, 1, 50)
        For i2 = 0 To UBound(sTi)
          If i2 = 0 Then
            AddGridTB(gs, sTi(i2), glGlobal.hbrush, 1, i2, "LB")
          Else
            AddGridTB(gs, sTi(i2), glGlobal.hbrush, 1, i2, "RB")
          End If
        Next

        Dim iR As Integer = 0
        ' Gathers the player's franchise-total row indexes into a 1-based list, in the order they
        ' appear in StatsID/StatsIDPO.
        Dim lT() As Long
        ReDim lT(0)
        If glGlobal.EncPlayerShowing = 1 Then
          For i2 = 0 To glEncPlayers(glGlobal.Player).StatsIDPO.Count - 1
            With glEncPlayerStatsPO(glEncPlayers(glGlobal.Player).StatsIDPO(i2))
              If .Year = 0 And .Franchise > 0 Then
                iR += 1
                ReDim Preserve lT(iR)
                lT(iR) = glEncPlayers(glGlobal.Player).StatsIDPO(i2)
              End If
            End With
          Next
        Else
          For i2 = 0 To glEncPlayers(glGlobal.Player).StatsID.Count - 1
            With glEncPlayerStats(glEncPlayers(glGlobal.Player).StatsID(i2))
              If .Year = 0 And .Franchise > 0 Then
                iR += 1
                ReDim Preserve lT(iR)
                lT(iR) = glEncPlayers(glGlobal.Player).StatsID(i2)
              End If
            End With
          Next
        End If
        For i2 = 1 To iR
          AddGridRow(gs)
          ' bSingle is True only when there is one franchise. That line then gets the REAL row,
          ' because no career line follows to carry it.
          ShowEncPlayerSummaryLine(gs, lT(i2), sTi, sR, sT, iR = 1)
        Next
        ' The career line appears only for multi-franchise players. Its Franchise of 0 both
        ' highlights it and triggers the REAL row inside ShowEncPlayerSummaryLine.
        If iR > 1 Then
          AddGridRow(gs)
          ShowEncPlayerSummaryLine(gs, iLine, sTi, sR, sT, iR = 1)
        End If

      End If
    Next

  End Sub
  ''' <summary>
  ''' Draws the kicking, punting, return and defense table. It has 26 columns: year, team, games,
  ''' four stat groups each followed by a spacer, INT and SACK, and a Detail column at 25. Season
  ''' lines come first in calendar order, each possibly expanded into its game log. Franchise totals
  ''' follow, each with a real-stats line, and the career total comes last.
  ''' </summary>
  Public Sub ShowEncPlayerDefense()
    glSeasonW.g_EncPlayerstats.Children.Clear()
    glSeasonW.g_EncPlayerstats.Background = GetSkinBrushTBD()
    glSeasonW.g_EncPlayerstats.Background.Opacity = 0.6
    SetGrid(glSeasonW.g_EncPlayerstats, 2, 26, 0, "141111111111111111111111112")
    glSeasonW.g_EncPlayerstats.VerticalAlignment = VerticalAlignment.Top
    Dim i As Integer
    For i = 0 To glSeasonW.g_EncPlayerstats.ColumnDefinitions.Count - 1
      Select Case i
        ' Columns 1 (team) and 25 (Detail) get double width. Columns 7, 12, 17 and 22 are narrow
        ' spacers between the groups.
        Case 1, 25 : glSeasonW.g_EncPlayerstats.ColumnDefinitions(i).Width = New GridLength((glSeasonW.ActualWidth / 30) * 2)
        Case 7, 12, 17, 22 : glSeasonW.g_EncPlayerstats.ColumnDefinitions(i).Width = New GridLength((glSeasonW.ActualWidth / 90))
        Case Else : glSeasonW.g_EncPlayerstats.ColumnDefinitions(i).Width = New GridLength((glSeasonW.ActualWidth / 26))
      End Select
    Next
    ' There are 25 header entries for columns 0 to 24. The empty entries fall on the spacer
    ' columns.
    Dim sH() As String = Split("YEAR*TEAM*G*FGM*FGA*XPM*XPA**ATT*YDS*AVG*LNG**ATT*YDS*AVG*TD**ATT*YDS*AVG*TD**INT*SACK", "*")
    ' The group titles on row 0 start at columns 3, 8, 13 and 18 and span four columns each.
    ' DEFENSE spans the two final stat columns.
    AddGridTB(glSeasonW.g_EncPlayerstats, "KICKING", glGlobal.hbrush, 0, 3, "CB", 16, 1, 4)
    AddGridTB(glSeasonW.g_EncPlayerstats, "PUNTING", glGlobal.hbrush, 0, 8, "CB", 16, 1, 4)
    AddGridTB(glSeasonW.g_EncPlayerstats, "KICKOFF RETURNS", glGlobal.hbrush, 0, 13, "CB", 16, 1, 4)
    AddGridTB(glSeasonW.g_EncPlayerstats, "PUNT RETURNS", glGlobal.hbrush, 0, 18, "CB", 16, 1, 4)
    AddGridTB(glSeasonW.g_EncPlayerstats, "DEFENSE", glGlobal.hbrush, 0, 23, "CB", 16, 1, 2)
    For i = 0 To UBound(sH)
      If i = 0 Then
        AddGridTB(glSeasonW.g_EncPlayerstats, sH(i), glGlobal.hbrush, 1, i, "LB")
      ElseIf i = 1 Then
        AddGridTB(glSeasonW.g_EncPlayerstats, sH(i), glGlobal.hbrush, 1, i, "LB")
      Else
        AddGridTB(glSeasonW.g_EncPlayerstats, sH(i), glGlobal.hbrush, 1, i, "RB")
      End If
    Next


    Dim lT() As Long
    Dim iR As Integer
    Dim i2, i3 As Integer
    ReDim lT(0)
    If glGlobal.EncPlayerShowing = 1 Then
      For i = 0 To glEncPlayers(glGlobal.Player).StatsIDPO.Count - 1
        With glEncPlayerStatsPO(glEncPlayers(glGlobal.Player).StatsIDPO(i))
          ' Season rows are those with Year > 0 that belong to a franchise.
          If .Year > 0 And .Franchise > 0 Then
            iR += 1
            ReDim Preserve lT(iR)
            lT(iR) = glEncPlayers(glGlobal.Player).StatsIDPO(i)
          End If
        End With
      Next
      ' Sorts by the calendar value glEncYear(index).Year, because the stored Year is only an
      ' index into glEncYear. Example: seasons whose glEncYear values are 1982 and 1979 swap so
      ' that 1979 is first.
      Dim bOrd As Boolean = False
      Do While bOrd = False
        bOrd = True
        For i2 = 1 To iR - 1
          If glEncYear(glEncPlayerStatsPO(lT(i2)).Year).Year > glEncYear(glEncPlayerStatsPO(lT(i2 + 1)).Year).Year Then
            i3 = lT(i2)
            lT(i2) = lT(i2 + 1)
            lT(i2 + 1) = i3
            bOrd = False
          End If
        Next
      Loop
    Else
      For i = 0 To glEncPlayers(glGlobal.Player).StatsID.Count - 1
        With glEncPlayerStats(glEncPlayers(glGlobal.Player).StatsID(i))
          If .Year > 0 And .Franchise > 0 Then
            iR += 1
            ReDim Preserve lT(iR)
            lT(iR) = glEncPlayers(glGlobal.Player).StatsID(i)
          End If
        End With
      Next
      Dim bOrd As Boolean = False
      Do While bOrd = False
        bOrd = True
        For i2 = 1 To iR - 1
          If glEncYear(glEncPlayerStats(lT(i2)).Year).Year > glEncYear(glEncPlayerStats(lT(i2 + 1)).Year).Year Then
            i3 = lT(i2)
            lT(i2) = lT(i2 + 1)
            lT(i2 + 1) = i3
            bOrd = False
          End If
        Next
      Loop
    End If
    ' Each call draws the season row and, when that season's mYear flag is set, its game rows
    ' directly beneath it.
    For i2 = 1 To iR
      ShowEncPlayerDefLine(lT(i2))
    Next

    ' A spacer row one fortieth of the window height separates the seasons from the totals.
    AddGridRow(glSeasonW.g_EncPlayerstats, glSeasonW.ActualHeight / 40)
    iR = 0
    ReDim lT(0)
    If glGlobal.EncPlayerShowing = 1 Then
      For i = 0 To glEncPlayers(glGlobal.Player).StatsIDPO.Count - 1
        With glEncPlayerStatsPO(glEncPlayers(glGlobal.Player).StatsIDPO(i))
          If .Year = 0 And .Franchise > 0 Then
            iR += 1
            ReDim Preserve lT(iR)
            lT(iR) = glEncPlayers(glGlobal.Player).StatsIDPO(i)
          End If
        End With
      Next
    Else
      For i = 0 To glEncPlayers(glGlobal.Player).StatsID.Count - 1
        With glEncPlayerStats(glEncPlayers(glGlobal.Player).StatsID(i))
          If .Year = 0 And .Franchise > 0 Then
            iR += 1
            ReDim Preserve lT(iR)
            lT(iR) = glEncPlayers(glGlobal.Player).StatsID(i)
          End If
        End With
      Next
    End If
    For i2 = 1 To iR
      ' Franchise totals are drawn highlighted, each followed by its real-stats row. That row is
      ' omitted in playoff mode.
      ShowEncPlayerDefLine(lT(i2), True)
      ShowEncPlayerDefRealLine(lT(i2))
    Next
    AddGridRow(glSeasonW.g_EncPlayerstats, glSeasonW.ActualHeight / 40)
    ' GetPlayerSummaryLine is evaluated separately for each call. Both calls return the same
    ' career row because nothing changes between them.
    ShowEncPlayerDefLine(GetPlayerSummaryLine, True)
    ShowEncPlayerDefRealLine(GetPlayerSummaryLine)


  End Sub
  ''' <summary>
  ''' Draws the passing, rushing and receiving table in the same pattern as the defense view. It has
  ''' 22 columns: year, team, games, eight passing columns, a spacer, four rushing, a spacer, four
  ''' receiving and a wide Detail column at 21.
  ''' </summary>
  Public Sub ShowEncPlayerOffense()
    glSeasonW.g_EncPlayerstats.Children.Clear()
    glSeasonW.g_EncPlayerstats.Background = GetSkinBrushTBD()
    glSeasonW.g_EncPlayerstats.Background.Opacity = 0.6
    SetGrid(glSeasonW.g_EncPlayerstats, 2, 22, 0, "141111111111111111111112")
    glSeasonW.g_EncPlayerstats.VerticalAlignment = VerticalAlignment.Top
    Dim i As Integer
    For i = 0 To glSeasonW.g_EncPlayerstats.ColumnDefinitions.Count - 1
      Select Case i
        Case 1 : glSeasonW.g_EncPlayerstats.ColumnDefinitions(i).Width = New GridLength((glSeasonW.ActualWidth / 25) * 2)
        ' Columns 11 and 16 are spacers. Column 21 is three units wide for the Detail/Hide link.
        Case 11, 16 : glSeasonW.g_EncPlayerstats.ColumnDefinitions(i).Width = New GridLength((glSeasonW.ActualWidth / 50))
        Case 21 : glSeasonW.g_EncPlayerstats.ColumnDefinitions(i).Width = New GridLength((glSeasonW.ActualWidth / 25) * 3)
        Case Else : glSeasonW.g_EncPlayerstats.ColumnDefinitions(i).Width = New GridLength((glSeasonW.ActualWidth / 25))
      End Select
    Next
    Dim sH() As String = Split("YEAR*TEAM*G*ATT*CMP*PCT*YDS*YPA*TD*INT*RAT**ATT*YDS*AVG*TD**ATT*YDS*AVG*TD", "*")
    ' PASSING spans columns 3 to 10, RUSHING 12 to 15 and RECEIVING 17 to 20, matching the header
    ' positions in sH.
    AddGridTB(glSeasonW.g_EncPlayerstats, "PASSING", glGlobal.hbrush, 0, 3, "CB", 16, 1, 8)
    AddGridTB(glSeasonW.g_EncPlayerstats, "RUSHING", glGlobal.hbrush, 0, 12, "CB", 16, 1, 4)
    AddGridTB(glSeasonW.g_EncPlayerstats, "RECEIVING", glGlobal.hbrush, 0, 17, "CB", 16, 1, 4)
    For i = 0 To UBound(sH)
      If i = 0 Then
        AddGridTB(glSeasonW.g_EncPlayerstats, sH(i), glGlobal.hbrush, 1, i, "LB")
      ElseIf i = 1 Then
        AddGridTB(glSeasonW.g_EncPlayerstats, sH(i), glGlobal.hbrush, 1, i, "LB")
      Else
        AddGridTB(glSeasonW.g_EncPlayerstats, sH(i), glGlobal.hbrush, 1, i, "RB")
      End If
    Next


    Dim lT() As Long
    Dim iR As Integer
    Dim i2, i3 As Integer
    ReDim lT(0)
    If glGlobal.EncPlayerShowing = 1 Then
      For i = 0 To glEncPlayers(glGlobal.Player).StatsIDPO.Count - 1
        With glEncPlayerStatsPO(glEncPlayers(glGlobal.Player).StatsIDPO(i))
          If .Year > 0 And .Franchise > 0 Then
            iR += 1
            ReDim Preserve lT(iR)
            lT(iR) = glEncPlayers(glGlobal.Player).StatsIDPO(i)
          End If
        End With
      Next
      ' Bubble sort by calendar year, done the same way as in the defense view.
      Dim bOrd As Boolean = False
      Do While bOrd = False
        bOrd = True
        For i2 = 1 To iR - 1
          If glEncYear(glEncPlayerStatsPO(lT(i2)).Year).Year > glEncYear(glEncPlayerStatsPO(lT(i2 + 1)).Year).Year Then
            i3 = lT(i2)
            lT(i2) = lT(i2 + 1)
            lT(i2 + 1) = i3
            bOrd = False
          End If
        Next
      Loop
    Else
      For i = 0 To glEncPlayers(glGlobal.Player).StatsID.Count - 1
        With glEncPlayerStats(glEncPlayers(glGlobal.Player).StatsID(i))
          If .Year > 0 And .Franchise > 0 Then
            iR += 1
            ReDim Preserve lT(iR)
            lT(iR) = glEncPlayers(glGlobal.Player).StatsID(i)
          End If
        End With
      Next
      Dim bOrd As Boolean = False
      Do While bOrd = False
        bOrd = True
        For i2 = 1 To iR - 1
          If glEncYear(glEncPlayerStats(lT(i2)).Year).Year > glEncYear(glEncPlayerStats(lT(i2 + 1)).Year).Year Then
            i3 = lT(i2)
            lT(i2) = lT(i2 + 1)
            lT(i2 + 1) = i3
            bOrd = False
          End If
        Next
      Loop
    End If
    For i2 = 1 To iR
      ShowEncPlayeroffLine(lT(i2))
    Next

    AddGridRow(glSeasonW.g_EncPlayerstats, glSeasonW.ActualHeight / 40)
    iR = 0
    ReDim lT(0)
    If glGlobal.EncPlayerShowing = 1 Then
      For i = 0 To glEncPlayers(glGlobal.Player).StatsIDPO.Count - 1
        With glEncPlayerStatsPO(glEncPlayers(glGlobal.Player).StatsIDPO(i))
          If .Year = 0 And .Franchise > 0 Then
            iR += 1
            ReDim Preserve lT(iR)
            lT(iR) = glEncPlayers(glGlobal.Player).StatsIDPO(i)
          End If
        End With
      Next
    Else
      For i = 0 To glEncPlayers(glGlobal.Player).StatsID.Count - 1
        With glEncPlayerStats(glEncPlayers(glGlobal.Player).StatsID(i))
          If .Year = 0 And .Franchise > 0 Then
            iR += 1
            ReDim Preserve lT(iR)
            lT(iR) = glEncPlayers(glGlobal.Player).StatsID(i)
          End If
        End With
      Next
    End If
    For i2 = 1 To iR
      ShowEncPlayeroffLine(lT(i2), True)
      ShowEncPlayeroffRealLine(lT(i2))
    Next
    AddGridRow(glSeasonW.g_EncPlayerstats, glSeasonW.ActualHeight / 40)
    ShowEncPlayeroffLine(GetPlayerSummaryLine, True)
    ShowEncPlayeroffRealLine(GetPlayerSummaryLine)

  End Sub
  ''' <summary>
  ''' Draws the touchdown and points table. It has 18 columns: year, team, games, seven touchdown
  ''' columns, SAF, PAT, FGM and PTS separated by spacers at 10, 12 and 15, and a Detail column at
  ''' 17.
  ''' </summary>
  Public Sub ShowEncPlayerScoring()
    glSeasonW.g_EncPlayerstats.Children.Clear()
    glSeasonW.g_EncPlayerstats.Background = GetSkinBrushTBD()
    glSeasonW.g_EncPlayerstats.Background.Opacity = 0.6
    SetGrid(glSeasonW.g_EncPlayerstats, 2, 18, 0, "141111111111111111111112")
    glSeasonW.g_EncPlayerstats.VerticalAlignment = VerticalAlignment.Top
    Dim i As Integer
    For i = 0 To glSeasonW.g_EncPlayerstats.ColumnDefinitions.Count - 1
      Select Case i
        Case 1, 17 : glSeasonW.g_EncPlayerstats.ColumnDefinitions(i).Width = New GridLength((glSeasonW.ActualWidth / 25) * 2)
        Case 10, 12, 15 : glSeasonW.g_EncPlayerstats.ColumnDefinitions(i).Width = New GridLength((glSeasonW.ActualWidth / 90))
        Case Else : glSeasonW.g_EncPlayerstats.ColumnDefinitions(i).Width = New GridLength((glSeasonW.ActualWidth / 22))
      End Select
    Next
    ' Header positions 3 to 9 fall under the TOUCHDOWNS title, which spans seven columns from
    ' column 3.
    Dim sH() As String = Split("YEAR*TEAM*G*RUSH*REC*KOR*PR*INT*OTH*TOT**SAF**PAT*FGM**PTS", "*")
    AddGridTB(glSeasonW.g_EncPlayerstats, "TOUCHDOWNS", glGlobal.hbrush, 0, 3, "CB", 16, 1, 7)

    For i = 0 To UBound(sH)
      If i = 0 Then
        AddGridTB(glSeasonW.g_EncPlayerstats, sH(i), glGlobal.hbrush, 1, i, "LB")
      ElseIf i = 1 Then
        AddGridTB(glSeasonW.g_EncPlayerstats, sH(i), glGlobal.hbrush, 1, i, "LB")
      Else
        AddGridTB(glSeasonW.g_EncPlayerstats, sH(i), glGlobal.hbrush, 1, i, "RB")
      End If
    Next


    Dim lT() As Long
    Dim iR As Integer
    Dim i2, i3 As Integer
    ReDim lT(0)
    If glGlobal.EncPlayerShowing = 1 Then
      For i = 0 To glEncPlayers(glGlobal.Player).StatsIDPO.Count - 1
        With glEncPlayerStatsPO(glEncPlayers(glGlobal.Player).StatsIDPO(i))
          If .Year > 0 And .Franchise > 0 Then
            iR += 1
            ReDim Preserve lT(iR)
            lT(iR) = glEncPlayers(glGlobal.Player).StatsIDPO(i)
          End If
        End With
      Next
      Dim bOrd As Boolean = False
      Do While bOrd = False
        bOrd = True
        For i2 = 1 To iR - 1
          If glEncYear(glEncPlayerStatsPO(lT(i2)).Year).Year > glEncYear(glEncPlayerStatsPO(lT(i2 + 1)).Year).Year Then
            i3 = lT(i2)
            lT(i2) = lT(i2 + 1)
            lT(i2 + 1) = i3
            bOrd = False
          End If
        Next
      Loop
    Else
      For i = 0 To glEncPlayers(glGlobal.Player).StatsID.Count - 1
        With glEncPlayerStats(glEncPlayers(glGlobal.Player).StatsID(i))
          If .Year > 0 And .Franchise > 0 Then
            iR += 1
            ReDim Preserve lT(iR)
            lT(iR) = glEncPlayers(glGlobal.Player).StatsID(i)
          End If
        End With
      Next
      Dim bOrd As Boolean = False
      Do While bOrd = False
        bOrd = True
        For i2 = 1 To iR - 1
          If glEncYear(glEncPlayerStats(lT(i2)).Year).Year > glEncYear(glEncPlayerStats(lT(i2 + 1)).Year).Year Then
            i3 = lT(i2)
            lT(i2) = lT(i2 + 1)
            lT(i2 + 1) = i3
            bOrd = False
          End If
        Next
      Loop
    End If
    For i2 = 1 To iR
      ShowEncPlayerScoringLine(lT(i2))
    Next

    AddGridRow(glSeasonW.g_EncPlayerstats, glSeasonW.ActualHeight / 40)
    iR = 0
    ReDim lT(0)
    If glGlobal.EncPlayerShowing = 1 Then
      For i = 0 To glEncPlayers(glGlobal.Player).StatsIDPO.Count - 1
        With glEncPlayerStatsPO(glEncPlayers(glGlobal.Player).StatsIDPO(i))
          If .Year = 0 And .Franchise > 0 Then
            iR += 1
            ReDim Preserve lT(iR)
            lT(iR) = glEncPlayers(glGlobal.Player).StatsIDPO(i)
          End If
        End With
      Next

    Else
      For i = 0 To glEncPlayers(glGlobal.Player).StatsID.Count - 1
        With glEncPlayerStats(glEncPlayers(glGlobal.Player).StatsID(i))
          If .Year = 0 And .Franchise > 0 Then
            iR += 1
            ReDim Preserve lT(iR)
            lT(iR) = glEncPlayers(glGlobal.Player).StatsID(i)
          End If
        End With
      Next
    End If
    For i2 = 1 To iR
      ShowEncPlayerScoringLine(lT(i2), True)
      ShowEncPlayerScoringRealLine(lT(i2))
    Next
    AddGridRow(glSeasonW.g_EncPlayerstats, glSeasonW.ActualHeight / 40)
    ShowEncPlayerScoringLine(GetPlayerSummaryLine, True)
    ShowEncPlayerScoringRealLine(GetPlayerSummaryLine)

  End Sub
#End Region

#Region "Real Lines"
  ''' <summary>
  ''' Adds an italic, faded row of the real-life offense figures under a franchise or career line.
  ''' It is skipped in playoff mode. sT maps grid column i to a RealStats index, and 0 leaves the
  ''' cell blank.
  ''' </summary>
  Public Sub ShowEncPlayeroffRealLine(ByVal iStat As Long)
    If glGlobal.EncPlayerShowing = 1 Then Exit Sub

    ' Example: column 2 reads RealStats(1) and column 5 reads RealStats(4), which is shown × 100.
    ' Entries 11 and 16 are the spacer columns.
    Dim sT() As String = Split("0*0*1*2*3*4*5*6*7*8*11*0*12*13*14*15*0*17*18*19*20", "*")
    Dim sTN As String = ""

    AddGridRow(glSeasonW.g_EncPlayerstats)
    Dim tEPS As c_EncPlayerStats = glEncPlayerStats(iStat)

    For i As Integer = 2 To UBound(sT)
      sTN = ""
      Select Case Val(sT(i))
        Case 0
        Case 4 : sTN = Format(tEPS.RealStats(Val(sT(i))) * 100, "#,##0.0")
        Case 6, 11, 14, 19 : sTN = Format(glEncPlayerStats(iStat).RealStats(Val(sT(i))), "#,##0.0")
        Case Else : sTN = Format(glEncPlayerStats(iStat).RealStats(Val(sT(i))), "#,###,##0")
      End Select
      Select Case i
        ' Each group is blanked when its count is zero. Passing uses RealStats(2), rushing
        ' RealStats(12) and receiving RealStats(17), so a player with no real passing shows empty
        ' passing cells instead of zeros.
        Case 3 To 10 : If tEPS.RealStats(2) = 0 Then sTN = ""
        Case 12 To 15 : If tEPS.RealStats(12) = 0 Then sTN = ""
        Case 17 To 20 : If tEPS.RealStats(17) = 0 Then sTN = ""
      End Select

      AddGridTB(glSeasonW.g_EncPlayerstats, sTN, glGlobal.fBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, i, "R")
      ' AddGridTB appends the TextBlock last, so the last child is the cell just added. It is
      ' restyled as italic at 60% opacity to set real stats apart.
      Dim tI As TextBlock = CType(glSeasonW.g_EncPlayerstats.Children(glSeasonW.g_EncPlayerstats.Children.Count - 1), TextBlock)
      tI.FontStyle = FontStyles.Italic
      tI.Opacity = 0.6
    Next
  End Sub
  ''' <summary>
  ''' Adds the real-life scoring row. Columns 3 to 8 read six RealStats touchdown fields directly.
  ''' The TOT column (code -1) is their sum. Example: 4 + 3 + 1 + 0 + 1 + 1 gives 10.
  ''' </summary>
  Public Sub ShowEncPlayerScoringRealLine(ByVal iStat As Long)
    If glGlobal.EncPlayerShowing = 1 Then Exit Sub
    Dim sT() As String = Split("0*0*1*15*20*32*27*51*54*-1*0*47*0*44*42*0*53", "*")
    Dim sTN As String = ""

    AddGridRow(glSeasonW.g_EncPlayerstats)
    Dim tEPS As c_EncPlayerStats = glEncPlayerStats(iStat)

    For i As Integer = 2 To UBound(sT)

      Select Case Val(sT(i))
        Case 0 : sTN = ""
        Case -1 : sTN = Format(tEPS.RealStats(15) + tEPS.RealStats(20) + tEPS.RealStats(32) + tEPS.RealStats(27) + tEPS.RealStats(51) + tEPS.RealStats(54), "#,###,##0")
        Case Else : sTN = Format(glEncPlayerStats(iStat).RealStats(Val(sT(i))), "#,###,##0")
      End Select

      AddGridTB(glSeasonW.g_EncPlayerstats, sTN, glGlobal.fBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, i, "R")
      Dim tI As TextBlock = CType(glSeasonW.g_EncPlayerstats.Children(glSeasonW.g_EncPlayerstats.Children.Count - 1), TextBlock)
      tI.FontStyle = FontStyles.Italic
      tI.Opacity = 0.6
    Next
  End Sub
  ''' <summary>
  ''' Adds the real-life kicking, punting, return and defense row. Codes 40, 30 and 24 are shown
  ''' with one decimal, and each group is blanked when its count fields are zero.
  ''' </summary>
  Public Sub ShowEncPlayerDefRealLine(ByVal iStat As Long)
    If glGlobal.EncPlayerShowing = 1 Then Exit Sub
    Dim sT() As String = Split("0*0*1*42*43*44*45*0*33*34*40*35*0*28*29*30*32*0*22*23*24*27*0*48*46", "*")
    Dim sTN As String = ""

    AddGridRow(glSeasonW.g_EncPlayerstats)
    Dim tEPS As c_EncPlayerStats = glEncPlayerStats(iStat)

    For i As Integer = 2 To UBound(sT)
      sTN = ""

      Select Case Val(sT(i))
        Case 0 'end
        Case 40, 30, 24 : sTN = Format(glEncPlayerStats(iStat).RealStats(Val(sT(i))), "#,##0.0")
        Case Else : sTN = Format(glEncPlayerStats(iStat).RealStats(Val(sT(i))), "#,###,##0")
      End Select
      Select Case i
        ' The kicking cells stay only if RealStats(43) + RealStats(45) is non-zero. The DEFENSE
        ' pair at 23–24 uses RealStats(48) + RealStats(46) in the same way.
        Case 3 To 6 : If tEPS.RealStats(43) + tEPS.RealStats(45) = 0 Then sTN = ""
        Case 8 To 11 : If tEPS.RealStats(33) = 0 Then sTN = ""
        Case 13 To 16 : If tEPS.RealStats(28) = 0 Then sTN = ""
        Case 18 To 21 : If tEPS.RealStats(22) = 0 Then sTN = ""
        Case 23 To 24 : If tEPS.RealStats(48) + tEPS.RealStats(46) = 0 Then sTN = ""
      End Select
      AddGridTB(glSeasonW.g_EncPlayerstats, sTN, glGlobal.fBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, i, "R")
      Dim tI As TextBlock = CType(glSeasonW.g_EncPlayerstats.Children(glSeasonW.g_EncPlayerstats.Children.Count - 1), TextBlock)
      tI.FontStyle = FontStyles.Italic
      tI.Opacity = 0.6
    Next
  End Sub
#End Region

#Region "Actual Lines"
  ''' <summary>
  ''' Draws one replay row in the defense table for a season, franchise total or career row. bTotal
  ''' switches to the highlight brush, labels the team cell with the franchise or "CAREER", and
  ''' suppresses striping and the Detail link.
  ''' </summary>
  Public Sub ShowEncPlayerDefLine(ByVal iStat As Long, Optional ByVal bTotal As Boolean = False)
    ' Maps column i2 to a Data index. Example: column 4 shows Data(36) and column 10 shows
    ' Data(107) with one decimal. Zeros at 7, 12, 17 and 22 are spacers.
    Dim sT() As String = Split("0*0*84*37*36*49*48*0*68*69*107*71*0*59*60*109*61*0*63*64*110*65*0*20*24", "*")
    Dim sTN As String = ""
    Dim glBrush As New SolidColorBrush
    Dim i2 As Integer
    glBrush = glGlobal.fBrush
    If bTotal Then glBrush = glGlobal.hbrush
    AddGridRow(glSeasonW.g_EncPlayerstats)

    ' Stripes every other season row. The border is added before the cells, so it sits behind them
    ' in the grid's drawing order.
    If glSeasonW.g_EncPlayerstats.RowDefinitions.Count Mod 2 = 0 And bTotal = False Then AddGridBorder(glSeasonW.g_EncPlayerstats, glGlobal.bBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 0, 1, 40)
    Dim tEPS As New c_EncPlayerStats
    If glGlobal.EncPlayerShowing = 1 Then
      tEPS = glEncPlayerStatsPO(iStat)
    Else
      tEPS = glEncPlayerStats(iStat)
    End If
    With tEPS
      ' Only season rows show a year. Totals have Year 0 and leave column 0 blank.
      If .Year > 0 Then AddGridTB(glSeasonW.g_EncPlayerstats, glEncYear(.Year).Year, glBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 0, "L")
      If bTotal Then
        If .Franchise = 0 Then
          AddGridTB(glSeasonW.g_EncPlayerstats, "CAREER", glBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 1, "L")
        Else
          AddGridTB(glSeasonW.g_EncPlayerstats, glEncFranchises(.Franchise).AKA, glBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 1, "L")
        End If
      Else
        AddGridTB(glSeasonW.g_EncPlayerstats, glEncTeams(.Team).AKA, glBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 1, "L")
      End If
      For i2 = 2 To UBound(sT)
        sTN = ""
        Select Case Val(sT(i2))
          Case 0
          Case 107, 109, 110 : sTN = Format(.Data(Val(sT(i2))), "#,##0.0")
          Case Else : sTN = Format(.Data(Val(sT(i2))), "#,###,##0")
        End Select
        Select Case i2
          ' Each group is blanked when its gate is zero. Kicking uses Data(36) + Data(48), punting
          ' Data(68), kick returns Data(59), punt returns Data(63), and defense Data(24) +
          ' Data(20).
          Case 3 To 6 : If .Data(36) + .Data(48) = 0 Then sTN = ""
          Case 8 To 11 : If .Data(68) = 0 Then sTN = ""
          Case 13 To 16 : If .Data(59) = 0 Then sTN = ""
          Case 18 To 21 : If .Data(63) = 0 Then sTN = ""
          Case 23 To 24 : If .Data(24) + .Data(20) = 0 Then sTN = ""
        End Select
        AddGridTB(glSeasonW.g_EncPlayerstats, sTN, glBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, i2, "R")
      Next
      ' Season rows get a Detail or Hide link tagged with the glEncYear index. That tag is the
      ' value EncPlog_Click uses to flip the matching mYear flag.
      If Not bTotal = True Then
        If mYear(.Year) = True Then
          AddGridTB(glSeasonW.g_EncPlayerstats, "Hide", glGlobal.hbrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 25, "CIU", 16, 1, 1, Format(.Year), , 123)
        Else
          AddGridTB(glSeasonW.g_EncPlayerstats, "Detail", glGlobal.hbrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 25, "CIU", 16, 1, 1, Format(.Year), , 123)
        End If

        ' Game rows are added immediately after the season row, so the log appears directly under
        ' the season it expands.
        If mYear(.Year) = True Then ShowEncGameLogDef(.Year)
      End If
    End With
  End Sub
  ''' <summary>
  ''' Draws one replay row of the scoring table. It follows the same rules as ShowEncPlayerDefLine
  ''' for the brush, striping, labels and the Detail link at column 17.
  ''' </summary>
  Public Sub ShowEncPlayerScoringLine(ByVal iStat As Long, Optional ByVal bTotal As Boolean = False)
    ' Code -1 is the OTH column, computed below. Column 9 shows the total from Data(111), and
    ' column 16 shows points from Data(112).
    Dim sT() As String = Split("0*0*84*13*81*61*65*22*-1*111*0*26*0*49*37*0*112", "*")
    Dim sTN As String = ""
    Dim glBrush As New SolidColorBrush
    Dim i2 As Integer
    glBrush = glGlobal.fBrush
    If bTotal Then glBrush = glGlobal.hbrush
    AddGridRow(glSeasonW.g_EncPlayerstats)

    If glSeasonW.g_EncPlayerstats.RowDefinitions.Count Mod 2 = 0 And bTotal = False Then AddGridBorder(glSeasonW.g_EncPlayerstats, glGlobal.bBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 0, 1, 40)
    Dim tEPS As New c_EncPlayerStats
    If glGlobal.EncPlayerShowing = 1 Then
      tEPS = glEncPlayerStatsPO(iStat)
    Else
      tEPS = glEncPlayerStats(iStat)
    End If

    With tEPS
      If .Year > 0 Then AddGridTB(glSeasonW.g_EncPlayerstats, glEncYear(.Year).Year, glBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 0, "L")
      If bTotal Then
        If .Franchise = 0 Then
          AddGridTB(glSeasonW.g_EncPlayerstats, "CAREER", glBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 1, "L")
        Else
          AddGridTB(glSeasonW.g_EncPlayerstats, glEncFranchises(.Franchise).AKA, glBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 1, "L")
        End If
      Else
        AddGridTB(glSeasonW.g_EncPlayerstats, glEncTeams(.Team).AKA, glBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 1, "L")
      End If
      For i2 = 2 To UBound(sT)
        sTN = ""
        Select Case Val(sT(i2))
          Case 0
          ' OTH = total touchdowns minus the five specific kinds. Example: 10 - 4 - 3 - 1 - 0 - 1
          ' = 1.
          Case -1 : sTN = Format(.Data(111) - .Data(13) - .Data(81) - .Data(61) - .Data(65) - .Data(22), "#,###,##0")
          Case Else : sTN = Format(.Data(Val(sT(i2))), "#,###,##0")
        End Select
        AddGridTB(glSeasonW.g_EncPlayerstats, sTN, glBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, i2, "R")

      Next
      If Not bTotal = True Then
        If mYear(.Year) = True Then
          AddGridTB(glSeasonW.g_EncPlayerstats, "Hide", glGlobal.hbrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 17, "CIU", 16, 1, 1, Format(.Year), , 123)
        Else
          AddGridTB(glSeasonW.g_EncPlayerstats, "Detail", glGlobal.hbrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 17, "CIU", 16, 1, 1, Format(.Year), , 123)
        End If
        If mYear(.Year) = True Then ShowEncGameLogScoring(.Year)
      End If
    End With
  End Sub
  ''' <summary>
  ''' Writes one row into the block grid g. The first cell is the franchise abbreviation, or
  ''' "CAREER" in the highlight brush. The stat cells come from the three-character codes in
  ''' ReplayD. In regular-season mode a faded REAL row from RealD follows for the career row, or
  ''' when bSingle is set.
  ''' </summary>
  Public Sub ShowEncPlayerSummaryLine(ByVal g As Grid, ByVal iStat As Long, ByVal Title() As String, ByVal ReplayD As String, ByVal RealD As String, ByVal bSingle As Boolean)
    Dim sN As String = ""
    Dim icolor As New SolidColorBrush
    Dim tEPS As New c_EncPlayerStats
    If glGlobal.EncPlayerShowing = 1 Then
      tEPS = glEncPlayerStatsPO(iStat)
    Else
      tEPS = glEncPlayerStats(iStat)
    End If
    With tEPS
      icolor = glGlobal.fBrush
      If .Franchise = 0 Then icolor = glGlobal.hbrush

      If .Franchise = 0 Then
        AddGridTB(g, "CAREER", icolor, g.RowDefinitions.Count - 1, 0, "L")
      Else
        AddGridTB(g, glEncFranchises(.Franchise).AKA, icolor, g.RowDefinitions.Count - 1, 0, "L")
      End If
      'replay
      For i As Integer = 1 To Len(ReplayD) / 3
        Dim il As Integer
        il = CInt(Val(Mid(ReplayD, 1 + (i - 1) * 3, 3)))
        sN = ""
        Select Case il
          Case 0 'end
          ' Replay "-01" = total touchdowns minus two kinds. Example: Data(111) 10 - Data(13) 4 -
          ' Data(81) 3 = 3.
          Case -1 : sN = Format(.Data(111) - .Data(13) - .Data(81), "#,###,##0")
          ' These indexes are stored as fractions and shown as percentages. 0.625 displays as
          ' 62.5.
          Case 92, 93, 94, 105, 106 : sN = Format(.Data(il) * 100, "#,##0.0")
          Case 91, 95, 96, 99, 102, 107, 108, 109, 110 : sN = Format(.Data(il), "#,##0.0")
          Case Else : sN = Format(.Data(il), "#,###,##0")
        End Select
        AddGridTB(g, sN, icolor, g.RowDefinitions.Count - 1, i, "R")
      Next

      ' A REAL row is added only in regular-season mode, and only for the career line or a lone
      ' franchise line. This matches the Summary caller, which draws a career line only when there
      ' is more than one franchise.
      If (.Franchise = 0 Or bSingle = True) And glGlobal.EncPlayerShowing = 0 Then
        AddGridRow(g)
        AddGridTB(g, "REAL", glGlobal.fBrush, g.RowDefinitions.Count - 1, 0, "L")
        Dim tI As TextBlock = CType(g.Children(g.Children.Count - 1), TextBlock)
        tI.FontStyle = FontStyles.Italic
        tI.Opacity = 0.6

        For i As Integer = 1 To Len(RealD) / 3
          Dim il As Integer = CInt(Val(Mid(RealD, 1 + (i - 1) * 3, 3)))
          sN = ""

          Select Case il
            ' Computed real values. -3 and -2 are RealStats(8) or RealStats(7) as a percentage of
            ' RealStats(2). Example: 20 / 400 × 100 = 5.0. -1 is RealStats(5) / RealStats(3). Each
            ' one is left blank when its divisor is 0.
            Case -3 : If .RealStats(2) > 0 Then sN = Format(.RealStats(8) / .RealStats(2) * 100, "#,##0.0")
            Case -2 : If .RealStats(2) > 0 Then sN = Format(.RealStats(7) / .RealStats(2) * 100, "#,##0.0")
            Case -1 : If .RealStats(3) > 0 Then sN = Format(.RealStats(5) / .RealStats(3), "#,##0.0")
            Case 0 'end
            Case 4, 55, 56 : sN = Format(.RealStats(il) * 100, "#,##0.0")
            Case 6, 11, 14, 19, 24, 30, 39, 40 : sN = Format(.RealStats(il), "#,##0.0")
            Case Else : sN = Format(.RealStats(il), "#,###,##0")
          End Select
          AddGridTB(g, sN, glGlobal.fBrush, g.RowDefinitions.Count - 1, i, "R")
          tI = CType(g.Children(g.Children.Count - 1), TextBlock)
          tI.FontStyle = FontStyles.Italic
          tI.Opacity = 0.6

        Next
      End If
    End With
  End Sub
  ''' <summary>
  ''' Draws one replay row of the offense table. It has the same brush, striping, label and Detail
  ''' rules as the other line routines, with the link at column 21.
  ''' </summary>
  Public Sub ShowEncPlayeroffLine(ByVal iStat As Long, Optional ByVal bTotal As Boolean = False)
    ' Example: column 5 shows Data(92) × 100 and column 7 shows Data(95) with one decimal. Columns
    ' 11 and 16 are spacers.
    Dim sT() As String = Split("0*0*84*2*3*92*4*95*6*7*91*0*10*11*99*13*0*78*79*102*81", "*")
    Dim sTN As String = ""
    Dim glBrush As New SolidColorBrush
    Dim i2 As Integer
    glBrush = glGlobal.fBrush
    If bTotal Then glBrush = glGlobal.hbrush
    Dim tEPS As New c_EncPlayerStats
    If glGlobal.EncPlayerShowing = 1 Then
      tEPS = glEncPlayerStatsPO(iStat)
    Else
      tEPS = glEncPlayerStats(iStat)
    End If
    With tEPS
      'year team
      AddGridRow(glSeasonW.g_EncPlayerstats)

      If glSeasonW.g_EncPlayerstats.RowDefinitions.Count Mod 2 = 0 And bTotal = False Then AddGridBorder(glSeasonW.g_EncPlayerstats, glGlobal.bBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 0, 1, 40)
      If .Year > 0 Then AddGridTB(glSeasonW.g_EncPlayerstats, glEncYear(.Year).Year, glBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 0, "L")
      If bTotal Then
        If .Franchise = 0 Then
          AddGridTB(glSeasonW.g_EncPlayerstats, "CAREER", glBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 1, "L")
        Else
          AddGridTB(glSeasonW.g_EncPlayerstats, glEncFranchises(.Franchise).AKA, glBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 1, "L")
        End If
      Else
        AddGridTB(glSeasonW.g_EncPlayerstats, glEncTeams(.Team).AKA, glBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 1, "L")
      End If
      For i2 = 2 To UBound(sT)
        sTN = ""
        Select Case Val(sT(i2))
          Case 0
          Case 92 : sTN = Format(.Data(Val(sT(i2))) * 100, "#,##0.0")
          Case 95, 91, 99, 102 : sTN = Format(.Data(Val(sT(i2))), "#,##0.0")
          Case Else : sTN = Format(.Data(Val(sT(i2))), "#,###,##0")
        End Select
        Select Case i2
          ' The passing columns blank when Data(2) is 0, rushing when Data(10) is 0, and receiving
          ' when Data(79) is 0.
          Case 3 To 10 : If .Data(2) = 0 Then sTN = ""
          Case 12 To 15 : If .Data(10) = 0 Then sTN = ""
          Case 17 To 20 : If .Data(79) = 0 Then sTN = ""
        End Select
        AddGridTB(glSeasonW.g_EncPlayerstats, sTN, glBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, i2, "R")
      Next


      If Not bTotal = True Then
        If mYear(.Year) = True Then
          AddGridTB(glSeasonW.g_EncPlayerstats, "Hide", glGlobal.hbrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 21, "CIU", 16, 1, 1, Format(.Year), , 123)
        Else
          AddGridTB(glSeasonW.g_EncPlayerstats, "Detail", glGlobal.hbrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 21, "CIU", 16, 1, 1, Format(.Year), , 123)
        End If

        If mYear(.Year) = True Then ShowEncGameLogOff(.Year)
      End If
    End With
  End Sub
  ''' <summary>
  ''' Lists the player's scoring games for one glEncYear index under the expanded season row, in the
  ''' current mode. Each row shows the opponent, the values after the "SC" marker in the game's
  ''' StatS text, and a Boxscore link in column 17.
  ''' </summary>
  Public Sub ShowEncGameLogScoring(ByVal iYear As Integer)
    Dim glbr As New SolidColorBrush
    glbr = New SolidColorBrush(glSkin.Disable)

    ' The loop runs over every log entry. The game lookup happens for each entry, and only entries
    ' whose Year equals iYear add rows.
    Dim i As Integer = glEncPlayers(glGlobal.Player).GameLog.Count - 1
    If glGlobal.EncPlayerShowing = 1 Then i = glEncPlayers(glGlobal.Player).GameLogPO.Count - 1

    Dim l, il, i2 As Integer

    Dim oP As String = ""
    Dim tEGL As New c_EncGameLog
    For i2 = 0 To i

      tEGL = New c_EncGameLog
      il = 0
      If glGlobal.EncPlayerShowing = 0 Then

        tEGL = glEncPlayers(glGlobal.Player).GameLog(i2)
        l = FindEncGame(tEGL.gID, tEGL.Year)
        ' The default is "vs Teams(0)". When the player's team is Teams(0), the opponent becomes
        ' Teams(1) with "@ ".
        il = glEncGames(l).Teams(0)
        oP = "vs "
        If tEGL.Team = il Then
          il = glEncGames(l).Teams(1)
          oP = "@ "
        End If
      Else
        tEGL = glEncPlayers(glGlobal.Player).GameLogPO(i2)
        l = FindEncGamePO(tEGL.gID, tEGL.Year)
        il = glEncGamesP(l).Teams(0)
        oP = "vs "
        If tEGL.Team = il Then
          il = glEncGamesP(l).Teams(1)
          oP = "@ "
        End If
      End If
      If tEGL.Year = iYear Then
        AddGridRow(glSeasonW.g_EncPlayerstats)
        If glSeasonW.g_EncPlayerstats.RowDefinitions.Count Mod 2 = 0 Then AddGridBorder(glSeasonW.g_EncPlayerstats, glGlobal.bBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 0, 1, 40)
        AddGridTB(glSeasonW.g_EncPlayerstats, oP & glEncTeams(il).AKA, glbr, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 1, "L")
        ' StatS is a "*"-separated list in which a marker token such as "SC" is followed by that
        ' section's values.
        Dim sT() As String = Split(tEGL.StatS, "*")
        Dim i21 As Integer = 2
        For il = 0 To UBound(sT)
          If sT(il) = "SC" Then
            ' Takes the 11 values after "SC" (il + 1 to il + 11). They are placed from column 3,
            ' and the cursor jumps past spacer columns 10, 12 and 15. That puts values in 3–9, 11,
            ' 13, 14 and 16, under the table's headers.
            For i3 As Integer = il + 1 To il + 8 + 2 + 1
              i21 += 1
              Dim sN As String = sT(i3)
              AddGridTB(glSeasonW.g_EncPlayerstats, sN, glbr, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, i21, "R")
              If i21 = 9 Then i21 += 1
              If i21 = 11 Then i21 += 1
              If i21 = 14 Then i21 += 1
            Next
          End If
        Next

        'add boxscore
        Dim tb9 As New TextBlock
        With tb9
          .FontSize = GetFontSize(15)
          .Cursor = Input.Cursors.Hand
          .Text = "Boxscore"
          If glGlobal.EncPlayerShowing > 0 Then
            ' The tag carries the game index l from FindEncGame or FindEncGamePO, prefixed "P:" or
            ' "R:" as in the highlight cards.
            .Tag = "P:" & Format(l)
          Else
            .Tag = "R:" & Format(l)
          End If

          .TextDecorations = TextDecorations.Underline
          .FontStyle = FontStyles.Italic
          .HorizontalAlignment = HorizontalAlignment.Center
          .TextAlignment = TextAlignment.Center
          AddHandler .MouseDown, AddressOf Display_Enc_Team.EncBoxScore_Click
          .TextWrapping = TextWrapping.Wrap
          .Margin = New Thickness(2, 2, 0, 2)
          .Foreground = New SolidColorBrush(glSkin.Fore)
          Grid.SetColumn(tb9, 17)
          Grid.SetRow(tb9, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1)

          glSeasonW.g_EncPlayerstats.Children.Add(tb9)
        End With
      End If
    Next
  End Sub
  ''' <summary>
  ''' Lists one season's games under the defense table. It fills the four values after "KI", "PU",
  ''' "KR" and "PR" into columns 3, 8, 13 and 18 onward, and the two after "DF" into 23–24. The
  ''' Boxscore link goes in column 25.
  ''' </summary>
  Public Sub ShowEncGameLogDef(ByVal iYear As Integer)
    Dim glbr As New SolidColorBrush
    glbr = New SolidColorBrush(glSkin.Disable)
    Dim i As Integer = glEncPlayers(glGlobal.Player).GameLog.Count - 1
    If glGlobal.EncPlayerShowing = 1 Then i = glEncPlayers(glGlobal.Player).GameLogPO.Count - 1
    Dim l, il, i2 As Integer
    Dim oP As String = ""
    Dim tEGL As New c_EncGameLog
    For i2 = 0 To i

      tEGL = New c_EncGameLog
      il = 0
      If glGlobal.EncPlayerShowing = 0 Then

        tEGL = glEncPlayers(glGlobal.Player).GameLog(i2)
        l = FindEncGame(tEGL.gID, tEGL.Year)
        il = glEncGames(l).Teams(0)
        oP = "vs "
        If tEGL.Team = il Then
          il = glEncGames(l).Teams(1)
          oP = "@ "
        End If
      Else
        tEGL = glEncPlayers(glGlobal.Player).GameLogPO(i2)
        l = FindEncGamePO(tEGL.gID, tEGL.Year)
        il = glEncGamesP(l).Teams(0)
        oP = "vs "
        If tEGL.Team = il Then
          il = glEncGamesP(l).Teams(1)
          oP = "@ "
        End If
      End If
      If tEGL.Year = iYear Then
        AddGridRow(glSeasonW.g_EncPlayerstats)
        If glSeasonW.g_EncPlayerstats.RowDefinitions.Count Mod 2 = 0 Then AddGridBorder(glSeasonW.g_EncPlayerstats, glGlobal.bBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 0, 1, 40)
        AddGridTB(glSeasonW.g_EncPlayerstats, oP & glEncTeams(il).AKA, glbr, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 1, "L")
        Dim sT() As String = Split(tEGL.StatS, "*")
        Dim i21 As Integer = 2
        For il = 0 To UBound(sT)
          If sT(il) = "KI" Then
            For i3 As Integer = il + 1 To il + 4
              i21 += 1
              Dim sN As String = sT(i3)
              AddGridTB(glSeasonW.g_EncPlayerstats, sN, glbr, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, i21, "R")
            Next
          End If
        Next
        ' The column cursor is reset before each section, so a section missing from StatS just
        ' leaves its group blank.
        i21 = 7
        For il = 0 To UBound(sT)
          If sT(il) = "PU" Then
            For i3 As Integer = il + 1 To il + 4
              i21 += 1
              Dim sN As String = sT(i3)
              AddGridTB(glSeasonW.g_EncPlayerstats, sN, glbr, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, i21, "R")
            Next
          End If
        Next
        i21 = 12
        For il = 0 To UBound(sT)
          If sT(il) = "KR" Then
            For i3 As Integer = il + 1 To il + 4
              i21 += 1
              Dim sN As String = sT(i3)
              AddGridTB(glSeasonW.g_EncPlayerstats, sN, glbr, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, i21, "R")
            Next
          End If
        Next
        i21 = 17
        For il = 0 To UBound(sT)
          If sT(il) = "PR" Then
            For i3 As Integer = il + 1 To il + 4
              i21 += 1
              Dim sN As String = sT(i3)
              AddGridTB(glSeasonW.g_EncPlayerstats, sN, glbr, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, i21, "R")
            Next
          End If
        Next
        i21 = 22
        For il = 0 To UBound(sT)
          If sT(il) = "DF" Then
            For i3 As Integer = il + 1 To il + 2
              i21 += 1
              Dim sN As String = sT(i3)
              AddGridTB(glSeasonW.g_EncPlayerstats, sN, glbr, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, i21, "R")
            Next
          End If
        Next
        'add boxscore
        Dim tb9 As New TextBlock
        With tb9
          .FontSize = GetFontSize(15)
          .Cursor = Input.Cursors.Hand
          .Text = "Boxscore"
          If glGlobal.EncPlayerShowing > 0 Then
            .Tag = "P:" & Format(l)
          Else
            .Tag = "R:" & Format(l)
          End If
          .TextDecorations = TextDecorations.Underline
          .FontStyle = FontStyles.Italic
          .HorizontalAlignment = HorizontalAlignment.Center
          .TextAlignment = TextAlignment.Center
          AddHandler .MouseDown, AddressOf Display_Enc_Team.EncBoxScore_Click
          .TextWrapping = TextWrapping.Wrap
          .Margin = New Thickness(2, 2, 0, 2)
          .Foreground = New SolidColorBrush(glSkin.Fore)
          Grid.SetColumn(tb9, 25)
          Grid.SetRow(tb9, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1)

          glSeasonW.g_EncPlayerstats.Children.Add(tb9)
        End With
      End If
    Next
  End Sub
  ''' <summary>
  ''' Lists one season's games under the offense table. The passing values follow "PA", and the four
  ''' values after "RU" and "RE" go to columns 12–15 and 17–20. The Boxscore link is placed at
  ''' column 22.
  ''' </summary>
  Public Sub ShowEncGameLogOff(ByVal iYear As Integer)

    Dim glbr As New SolidColorBrush
    glbr = New SolidColorBrush(glSkin.Disable)

    Dim i As Integer = glEncPlayers(glGlobal.Player).GameLog.Count - 1
    If glGlobal.EncPlayerShowing = 1 Then i = glEncPlayers(glGlobal.Player).GameLogPO.Count - 1
    Dim l, il, i2 As Integer

    Dim oP As String = ""
    Dim tEGL As New c_EncGameLog
    For i2 = 0 To i

      tEGL = New c_EncGameLog
      il = 0
      If glGlobal.EncPlayerShowing = 0 Then

        tEGL = glEncPlayers(glGlobal.Player).GameLog(i2)
        l = FindEncGame(tEGL.gID, tEGL.Year)
        il = glEncGames(l).Teams(0)
        oP = "vs "
        If tEGL.Team = il Then
          il = glEncGames(l).Teams(1)
          oP = "@ "
        End If


      Else
        tEGL = glEncPlayers(glGlobal.Player).GameLogPO(i2)
        l = FindEncGamePO(tEGL.gID, tEGL.Year)
        il = glEncGamesP(l).Teams(0)
        oP = "vs "
        If tEGL.Team = il Then
          il = glEncGamesP(l).Teams(1)
          oP = "@ "
        End If

      End If
      If tEGL.Year = iYear Then
        AddGridRow(glSeasonW.g_EncPlayerstats)
        If glSeasonW.g_EncPlayerstats.RowDefinitions.Count Mod 2 = 0 Then AddGridBorder(glSeasonW.g_EncPlayerstats, glGlobal.bBrush, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 0, 1, 40)

        AddGridTB(glSeasonW.g_EncPlayerstats, oP & glEncTeams(il).AKA, glbr, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, 1, "L")
        Dim sT() As String = Split(tEGL.StatS, "*")
        Dim i21 As Integer = 2
        For il = 0 To UBound(sT)
          If sT(il) = "PA" Then
            ' The passing values run from the element after "PA" up to element 8 of the split
            ' array. With "PA" first, that fills columns 3 to 10.
            For i3 As Integer = il + 1 To 8
              i21 += 1
              Dim sN As String = sT(i3)
              AddGridTB(glSeasonW.g_EncPlayerstats, sN, glbr, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, i21, "R")
            Next
          End If
        Next
        i21 = 11
        For il = 0 To UBound(sT)
          If sT(il) = "RU" Then
            For i3 As Integer = il + 1 To il + 4
              i21 += 1
              Dim sN As String = sT(i3)
              AddGridTB(glSeasonW.g_EncPlayerstats, sN, glbr, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, i21, "R")
            Next
          End If
        Next
        i21 = 16
        For il = 0 To UBound(sT)
          If sT(il) = "RE" Then
            For i3 As Integer = il + 1 To il + 4
              i21 += 1
              Dim sN As String = sT(i3)
              AddGridTB(glSeasonW.g_EncPlayerstats, sN, glbr, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1, i21, "R")
            Next
          End If
        Next

        'add boxscore
        Dim tb9 As New TextBlock
        With tb9
          .FontSize = GetFontSize(15)
          .Cursor = Input.Cursors.Hand
          .Text = "Boxscore"
          If glGlobal.EncPlayerShowing > 0 Then
            .Tag = "P:" & Format(l)
          Else
            .Tag = "R:" & Format(l)
          End If
          .TextDecorations = TextDecorations.Underline
          .FontStyle = FontStyles.Italic
          .HorizontalAlignment = HorizontalAlignment.Center
          .TextAlignment = TextAlignment.Center
          AddHandler .MouseDown, AddressOf Display_Enc_Team.EncBoxScore_Click
          .TextWrapping = TextWrapping.Wrap
          .Margin = New Thickness(2, 2, 0, 2)
          .Foreground = New SolidColorBrush(glSkin.Fore)
          Grid.SetColumn(tb9, 22)
          Grid.SetRow(tb9, glSeasonW.g_EncPlayerstats.RowDefinitions.Count - 1)

          glSeasonW.g_EncPlayerstats.Children.Add(tb9)
        End With
      End If
    Next
  End Sub
#End Region

  ''' <summary>
  ''' Handles the Detail/Hide links. The tag is a glEncYear index, and its mYear flag is toggled.
  ''' Only the menu and body are redrawn, so the header and scroll state are rebuilt without
  ''' reloading the player.
  ''' </summary>
  Public Sub EncPlog_Click(ByVal sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)

    e.Handled = True
    mYear(Val(CType(sender, FrameworkElement).Tag)) = Not mYear(Val(CType(sender, FrameworkElement).Tag))

    ShowEncPlayerMenu()
  End Sub

#Region "Old"
  ''' <summary>
  ''' Draws a per-game log into g_Playerstats for the player glGlobal.pUID. iW 1 shows offensive
  ''' columns and 2 shows return, kickoff, kicking and punting columns. For each of six stat-team
  ''' slots it walks the schedule, loads every game involving that team, and writes a row for each
  ''' game where the player appears in the loaded box score.
  ''' </summary>
  Public Sub ShowPlayerLog(ByVal iW As Integer)
    '1 offense
    '2 defense
    Dim mRowHeight As Integer
    ' All rows share one height, one thirtieth of the window height.
    mRowHeight = glSeasonW.ActualHeight / 30
    glSeasonW.g_Playerstats.RowDefinitions.Clear()
    glSeasonW.g_Playerstats.ColumnDefinitions.Clear()
    glSeasonW.g_Playerstats.Children.Clear()

    glSeasonW.g_Playerstats.HorizontalAlignment = Windows.HorizontalAlignment.Stretch

    Dim bd2 As New Border
    bd2.Padding = New Thickness(GetThickness(3))
    bd2.BorderThickness = New Thickness(GetThickness(4))
    bd2.CornerRadius = New CornerRadius(GetThickness(2))
    bd2.Margin = New Thickness(GetThickness(5))
    bd2.HorizontalAlignment = HorizontalAlignment.Stretch
    bd2.VerticalAlignment = VerticalAlignment.Top

    bd2.Background = GetSkinBrushTB()
    bd2.BorderBrush = New SolidColorBrush(glSkin.Back_VD)
    bd2.Background.Opacity = 0.5
    glSeasonW.g_Playerstats.Children.Add(bd2)

    Dim gG As New Grid
    bd2.Child = gG

    gG.HorizontalAlignment = Windows.HorizontalAlignment.Stretch

    'setup global grid structure
    SetGrid(gG, 1, 24, mRowHeight, "222222222222222222222222222")
    gG.VerticalAlignment = System.Windows.VerticalAlignment.Top

    ' The bordered frame and grid are built before this check, so a player with StatID 0 gets an
    ' empty frame and not a blank area.
    If glUIDDB(glGlobal.pUID).StatID = 0 Then Exit Sub

    Dim i, i2, i3 As Integer
    ' Checks six team slots. A slot with team 0 is skipped. bCheck makes sure each team's heading
    ' is added once, and only when at least one game is found.
    For i = 0 To 5
      Dim bCheck As Boolean

      bCheck = False

      'First we get team 
      Dim iTeam As Integer = glUIDDB(glGlobal.pUID).StatTeam(i)
      Dim iT2 As Integer = 0
      If iTeam > 0 Then

        'now cycle game
        For i2 = 1 To glScheduleDB.Count - 1

          Dim iHA As Integer = 0
          Dim sHA As String = "  @"
          With glScheduleDB(i2)
            ' Games where the team is on either side are kept. Being t(1) sets iHA = 1 and the
            ' "vs" prefix. Otherwise the prefix stays "@".
            If .t(0) = iTeam Or .t(1) = iTeam Then

              If .t(1) = iTeam Then
                iHA = 1
                sHA = "  vs"
              End If

              'boxscore check
              Dim iSShoot As Integer = 0

              ' fLoad_GA loads game i2 into glGA(0). The player's row is searched for from index 2
              ' by matching Data(0) to pUID. Exit For leaves only this search loop.
              If File_Load_Save.fLoad_GA(i2, True, 0) Then
                For i3 = 2 To glGA(0).GAStats.Count - 1
                  With glGA(0).GAStats(i3)
                    If .Data(0) = glGlobal.pUID Then iSShoot = i3 : Exit For
                  End With
                Next

                If iSShoot > 0 Then
                  If bCheck = False Then
                    ' The grid starts with one row. Every heading after the first is preceded by
                    ' two blank rows to separate the teams.
                    If gG.RowDefinitions.Count <> 1 Then
                      AddGridRow(gG, mRowHeight)
                      AddGridRow(gG, mRowHeight)
                    End If
                    AddGridTB(gG, "  For " & fGetYearTeam(iTeam), glGlobal.hbrush, gG.RowDefinitions.Count - 1, 0, "LB", 16, 1, 20)
                    bCheck = True
                    AddGridRow(gG, mRowHeight)
                    Dim iR As Integer = gG.RowDefinitions.Count - 1

                    If iW = 1 Then 'offense
                      AddGridTB(gG, "PASSING", glGlobal.hbrush, iR, 2, "CB*", 16, 1, 6)
                      AddGridTB(gG, "RUSHING", glGlobal.hbrush, iR, 8, "CB*", 16, 1, 4)
                      AddGridTB(gG, "RECEIVING", glGlobal.hbrush, iR, 12, "CB*", 16, 1, 4)
                      AddGridTB(gG, "INTS", glGlobal.hbrush, iR, 16, "CB*", 16, 1, 4)
                      AddGridTB(gG, "TACKLES", glGlobal.hbrush, iR, 20, "CB*", 16, 1, 2)
                    Else 'defense

                      AddGridTB(gG, "KICK RETURNS", glGlobal.hbrush, iR, 2, "CB*", 16, 1, 4)
                      AddGridTB(gG, "PUNT RETURNS", glGlobal.hbrush, iR, 6, "CB*", 16, 1, 5)
                      AddGridTB(gG, "KICKOFFS", glGlobal.hbrush, iR, 11, "CB*", 16, 1, 3)
                      AddGridTB(gG, "KICKING", glGlobal.hbrush, iR, 14, "CB*", 16, 1, 6)
                      AddGridTB(gG, "PUNTING", glGlobal.hbrush, iR, 20, "CB*", 16, 1, 4)

                    End If

                    AddGridRow(gG, mRowHeight)
                    iR = gG.RowDefinitions.Count - 1
                    ' The header labels are placed from column 2. Columns 0 and 1 hold the
                    ' opponent and the Box link.
                    Dim sT() As String = Split("CMP*ATT*YDS*TD*INT*SACK*ATT*YDS*TD*LG*REC*YDS*TD*LG*NO*YDS*LG*TD*TKL*AST*SACK", "*")
                    If iW = 2 Then
                      sT = Split("NO*YDS*TD*LG*NO*FC*YDS*LG*TD*NO*AVG*TB*FGM*FGA*LG*XPM*XPA*PTS*NO*AVG*IN20*LG", "*")
                    End If
                    For i3 = 0 To UBound(sT)
                      AddGridTB(gG, sT(i3), glGlobal.hbrush, iR, i3 + 2, "RB", 16, 1, 1)
                    Next
                  End If

                  AddGridRow(gG, mRowHeight)
                  iT2 += 1
                  Dim iRR As Integer = gG.RowDefinitions.Count - 1
                  ' iT2 counts games within the current team, so striping restarts with each team
                  ' section.
                  If iT2 Mod 2 = 1 Then
                    Dim bR As New Border
                    With bR
                      .HorizontalAlignment = Windows.HorizontalAlignment.Stretch
                      .VerticalAlignment = VerticalAlignment.Stretch
                      .Background = GetSkinBrushTB()
                      .BorderBrush = New SolidColorBrush(glSkin.Back_VD)
                      .Background.Opacity = 0.8
                      Grid.SetRow(bR, iRR)
                      Grid.SetColumnSpan(bR, 99)
                      gG.Children.Add(bR)
                    End With

                  End If

                  'add team away/home
                  AddGridTB(gG, sHA & " " & fGetYearNameS(glScheduleDB(i2).t(1 - iHA)), glGlobal.fBrush, iRR, 0, "L")

                  'boxscore
                  AddGridTB(gG, "Box", glGlobal.hbrush, iRR, 1, "CIU", 14, 1, 1, "0:" & Format(i2), , 2)


                  With glGA(0).GAStats(iSShoot)


                    If iW = 2 Then
                      ' Each group is written only when its count is positive, which also keeps
                      ' the averages below from dividing by zero.
                      If .Data(59) > 0 Then
                        AddGridTB(gG, Format(.Data(59)), glGlobal.fBrush, iRR, 2, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(60)), glGlobal.fBrush, iRR, 3, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(61)), glGlobal.fBrush, iRR, 4, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(62)), glGlobal.fBrush, iRR, 5, "R0", , 1, 1)
                      End If
                      If .Data(63) + .Data(67) > 0 Then
                        AddGridTB(gG, Format(.Data(63)), glGlobal.fBrush, iRR, 6, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(67)), glGlobal.fBrush, iRR, 7, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(64)), glGlobal.fBrush, iRR, 8, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(66)), glGlobal.fBrush, iRR, 9, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(65)), glGlobal.fBrush, iRR, 10, "R0", , 1, 1)

                      End If
                      If .Data(53) > 0 Then
                        AddGridTB(gG, Format(.Data(53)), glGlobal.fBrush, iRR, 11, "R0", , 1, 1)
                        ' Average = Data(54) / Data(53). Example: 120 / 5 gives 24.0.
                        AddGridTB(gG, Format(.Data(54) / .Data(53), "###.0"), glGlobal.fBrush, iRR, 12, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(51)), glGlobal.fBrush, iRR, 13, "R0", , 1, 1)
                      End If
                      If .Data(36) + .Data(48) > 0 Then
                        AddGridTB(gG, Format(.Data(37)), glGlobal.fBrush, iRR, 14, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(36)), glGlobal.fBrush, iRR, 15, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(50)), glGlobal.fBrush, iRR, 16, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(49)), glGlobal.fBrush, iRR, 17, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(48)), glGlobal.fBrush, iRR, 18, "R0", , 1, 1)
                        ' The points cell uses the same formula as the header's kicking badge,
                        ' three per Data(37) plus Data(49). Example: 2 and 3 gives 9.
                        AddGridTB(gG, Format(.Data(37) * 3 + .Data(49)), glGlobal.fBrush, iRR, 19, "R0", , 1, 1)

                      End If
                      If .Data(68) > 0 Then
                        AddGridTB(gG, Format(.Data(68)), glGlobal.fBrush, iRR, 20, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(69) / .Data(68), "###.0"), glGlobal.fBrush, iRR, 21, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(75)), glGlobal.fBrush, iRR, 22, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(71)), glGlobal.fBrush, iRR, 23, "R0", , 1, 1)
                      End If

                    Else
                      If .Data(2) + .Data(8) > 0 Then
                        AddGridTB(gG, Format(.Data(3)), glGlobal.fBrush, iRR, 2, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(2)), glGlobal.fBrush, iRR, 3, "R0", , 1, 1)
                        ' Values from 300 up are bold and in the highlight brush. The rushing and
                        ' receiving cells below use the same styling when the value is over 100.
                        If .Data(4) >= 300 Then
                          AddGridTB(gG, Format(.Data(4)), glGlobal.hbrush, iRR, 4, "RB0", , 1, 1)
                        Else
                          AddGridTB(gG, Format(.Data(4)), glGlobal.fBrush, iRR, 4, "R0", , 1, 1)
                        End If

                        AddGridTB(gG, Format(.Data(6)), glGlobal.fBrush, iRR, 5, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(7)), glGlobal.fBrush, iRR, 6, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(8)), glGlobal.fBrush, iRR, 7, "R0", , 1, 1)
                      End If
                      If .Data(10) > 0 Then
                        AddGridTB(gG, Format(.Data(10)), glGlobal.fBrush, iRR, 8, "R0", , 1, 1)
                        If .Data(11) > 100 Then
                          AddGridTB(gG, Format(.Data(11)), glGlobal.hbrush, iRR, 9, "RB0", , 1, 1)
                        Else
                          AddGridTB(gG, Format(.Data(11)), glGlobal.fBrush, iRR, 9, "R0", , 1, 1)
                        End If

                        AddGridTB(gG, Format(.Data(13)), glGlobal.fBrush, iRR, 10, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(12)), glGlobal.fBrush, iRR, 11, "R0", , 1, 1)
                      End If
                      If .Data(78) > 0 Then
                        AddGridTB(gG, Format(.Data(78)), glGlobal.fBrush, iRR, 12, "R0", , 1, 1)
                        If .Data(79) > 100 Then
                          AddGridTB(gG, Format(.Data(79)), glGlobal.hbrush, iRR, 13, "RB0", , 1, 1)
                        Else
                          AddGridTB(gG, Format(.Data(79)), glGlobal.fBrush, iRR, 13, "R0", , 1, 1)
                        End If

                        AddGridTB(gG, Format(.Data(81)), glGlobal.fBrush, iRR, 14, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(80)), glGlobal.fBrush, iRR, 15, "R0", , 1, 1)
                      End If
                      If .Data(20) + .Data(33) + .Data(32) + .Data(24) > 0 Then
                        AddGridTB(gG, Format(.Data(20)), glGlobal.fBrush, iRR, 16, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(21)), glGlobal.fBrush, iRR, 17, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(23)), glGlobal.fBrush, iRR, 18, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(22)), glGlobal.fBrush, iRR, 19, "R0", , 1, 1)

                        AddGridTB(gG, Format(.Data(33)), glGlobal.fBrush, iRR, 20, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(32)), glGlobal.fBrush, iRR, 21, "R0", , 1, 1)
                        AddGridTB(gG, Format(.Data(24)), glGlobal.fBrush, iRR, 22, "R0", , 1, 1)

                      End If
                    End If
                  End With

                End If
              End If
            End If
          End With
        Next
      End If
    Next
  End Sub

#End Region
End Module
