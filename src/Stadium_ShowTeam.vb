' Builds the in-game play-calling screen of a football game inside the shared window grids: a
' button bar, a team header, panels for the quarterback, running backs, receivers, kicker and
' punter, and centered dialogs for kickoffs, punts, field goals and extra points. ShowTeam drives
' each rebuild from the current game, glGame(glGlobal.RTSGame). It first calls IsPlayCall to
' decide whether the user may call the play, then calls the panel builders in a fixed order. The
' order matters because ShowRBPlay leaves the back count in mNoRB, which ShowRecPlay uses for
' placement, and ShowRecPlay sets mSTRow for the kicker and punter panels. Clickable cells and
' buttons carry tag strings such as "FM:1:7" or "RK:12" plus numeric codes passed to AddButton and
' AddGridTB. Defensive key buttons are kept in mKey so that Key_Click can change the defense's run
' key, pass key and double coverage, and SetKeyOptions can re-highlight or hide them.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

''' <summary>
''' The module fields below hold layout state that lasts only for one rebuild of g_playcall and is
''' shared by the builders that ShowTeam calls in sequence.
''' </summary>
Module Stadium_ShowTeam
    ''' <summary>
    ''' Row height unit, set by ShowTeam to one 38th of glGlobal.StadiumHeight. The dialogs and
    ''' panels size images and a spacer row in multiples of it, so they rely on ShowTeam having run
    ''' first in the current layout.
    ''' </summary>
    Private mRowH As Single
    ''' <summary>
    ''' Number of rows ShowRBPlay added for backs plus a running quarterback. ShowRecPlay places its
    ''' button strip at row 9 + mNoRB and its scroll viewer one row lower, so ShowRBPlay has to run
    ''' before it.
    ''' </summary>
    Private mNoRB As Integer
    ''' <summary>
    ''' Defensive key buttons built when a panel is drawn for the defense. ShowTeam clears the
    ''' collection before drawing the player panels, ShowRBPlay and ShowRecPlay add to it, and
    ''' SetKeyOptions walks it. Each button's tag is a two-letter kind, a colon and a player index,
    ''' such as "PK:9".
    ''' </summary>
    Private mKey As New System.Collections.ObjectModel.Collection(Of Border)
    ''' <summary>
    ''' When True, the QB and receiver panels offer every play-calling choice whatever the quarter,
    ''' clock, down or field position.
    ''' </summary>
    Private mTestPC As Boolean
    ''' <summary>
    ''' Row of g_playcall where ShowPuntPlay(Integer) and ShowKickPlay put their panels. ShowRecPlay
    ''' sets it to 34, so those two are called after it in ShowTeam.
    ''' </summary>
    Private mSTRow As Integer
#Region "Playcall Buttons"
    ''' <summary>
    ''' Adds a horizontal button bar to g_OtherStuff when bOther is True, otherwise to g_playcall.
    ''' No row is set on the bar, so in g_playcall it lands in row 0, which ShowTeam makes 1.5 row
    ''' units tall. Each button width is a fraction of the window's ActualWidth at the moment the
    ''' bar is built, so a resize does not change existing bars.
    ''' </summary>
    Public Sub ShowPCButtons(ByVal bOther As Boolean)
        Dim stk As New StackPanel
        Grid.SetColumnSpan(stk, 99)
        If bOther = True Then glSeasonW.g_OtherStuff.Children.Add(stk) Else glSeasonW.g_playcall.Children.Add(stk)
        With stk
            .Children.Clear()
            .Orientation = Orientation.Horizontal
            .HorizontalAlignment = HorizontalAlignment.Left
            .Margin = New Thickness(GetThickness(5))
            ' While the game is being auto-watched, only a right-aligned "Stop A/W" button with
            ' code 211 is offered, and the help icon is left out.
            If glGame(glGlobal.RTSGame).Viewing = True Then
                .HorizontalAlignment = HorizontalAlignment.Right
                .Children.Add(AddButton("Stop A/W", "1", 211, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 20), 1))
            Else
                ' The first button is labeled with the name of the team not being shown and is
                ' passed -1 - (1 - TeamShowing): -2 when team 0 is shown and -1 when team 1 is
                ' shown, so it refers to the other side.
                .Children.Add(AddButton(fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(1 - glGame(glGlobal.RTSGame).TeamShowing)), "1", 202, 0, 0, True, False, False, False, 1, -1 - (1 - glGame(glGlobal.RTSGame).TeamShowing), CInt(glSeasonW.ActualWidth / 25), 1))
                .Children.Add(AddButton("OL/Defense", "1", 203, 0, 0, False, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 20), 1))
                .Children.Add(AddButton("PC", "1", 205, 0, 0, False, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 30), 1))
                .Children.Add(AddButton("ADJ", "1", 206, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 30), 1))
                .Children.Add(AddButton("Preview", "1", 209, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 20), 1))
                .Children.Add(AddButton("Play Calling", "1", 207, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 16), 1))
                ' The Scenario button appears only in exhibition or test games, and only while
                ' offline.
                If (glSeasonOpt.Exhibition Or glGlobal.Test) And glInternet.Connected = False Then .Children.Add(AddButton("Scenario", "1", 208, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 20), 1))
                If glInternet.Connected = False Then .Children.Add(AddButton("A/W", "1", 210, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 30), 1))
                ' An internet client gets neither Save nor Close. For everyone else the same code
                ' 213 is labeled "Close" once AllOver is set and "Save" before that.
                If Not (glInternet.Connected = True And glInternet.AmIClient = True) Then
                    If glGame(glGlobal.RTSGame).AllOver = True Then
                        .Children.Add(AddButton("Close", "1", 213, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 30), 1, , True))
                    Else
                        .Children.Add(AddButton("Save", "1", 213, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 30), 1, , True))
                    End If
                End If
                'help
                Dim img As New Image
                ' BitmapCacheOption.OnLoad makes EndInit read the whole image into memory, so
                ' help.png under glPath is not kept open by the image afterwards.
                Dim bm As New BitmapImage()
                bm.BeginInit()
                bm.UriSource = New Uri(glPath & "pictures\help.png")
                bm.CacheOption = BitmapCacheOption.OnLoad
                bm.EndInit()
                ' The icon height follows one 30th of the window height; Stretch.Uniform keeps its
                ' proportions inside that limit.
                img.MaxHeight = glSeasonW.ActualHeight / 30
                img.Margin = New Thickness(15, 0, 0, 0)
                img.Source = bm
                img.Stretch = Stretch.Uniform
                AddHandler img.MouseDown, AddressOf MainHelp_Click
                img.Tag = "040205"
                img.Cursor = Cursors.Hand
                .Children.Add(img)
                'end help
            End If
        End With
    End Sub

    ''' <summary>
    ''' Adds a right-aligned bar to g_OtherStuff holding only a Close button. The button uses the
    ''' same code 213 as the Save/Close button that ShowPCButtons builds.
    ''' </summary>
    Public Sub SetPreviewExit()
        Dim stk As New StackPanel
        Grid.SetColumnSpan(stk, 99)
        glSeasonW.g_OtherStuff.Children.Add(stk)
        With stk
            .Children.Clear()
            .Orientation = Orientation.Horizontal
            .HorizontalAlignment = HorizontalAlignment.Right
            .Margin = New Thickness(GetThickness(5))
            .Children.Add(AddButton("Close", "1", 213, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 30), 1, , True))
        End With
    End Sub

#End Region
#Region "Show Team"
    ''' <summary>
    ''' Flips TeamShowing between 0 and 1 with 1 - value, then redraws whichever view StadiumShowing
    ''' names. View 1 is redrawn only offline, using the defensive layout when the newly shown team
    ''' has the ball and DefShowing is set; online the flag still flips but the panels stay as
    ''' drawn. StadiumShowing values other than 1, 2, 4 and 5 redraw nothing.
    ''' </summary>
    Public Sub ChangeTeam_Click()
        With glGame(glGlobal.RTSGame)
            .TeamShowing = 1 - .TeamShowing
            Select Case .StadiumShowing
                Case 1
                    If glInternet.Connected = False Then
                        If .TeamShowing = .Poss And .DefShowing = True Then ShowTeam(.TeamShowing, True) Else ShowTeam(.TeamShowing)
                    End If
                Case 2
                    ShowOLD(glGame(glGlobal.RTSGame).TeamShowing)
                Case 4
                    ShowAdjustments(glGame(glGlobal.RTSGame).TeamShowing)
                Case 5
                    ShowGamePC(glGame(glGlobal.RTSGame).TeamShowing)
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Shows the OL/defense view for the team currently shown, then calls MakeSureNoPreview.
    ''' ADJ_Click and GamePC_Click below follow the same two steps for their own views.
    ''' </summary>
    Public Sub OLD_Click()
        ShowOLD(glGame(glGlobal.RTSGame).TeamShowing)
        MakeSureNoPreview()
    End Sub

    Public Sub ADJ_Click()
        ShowAdjustments(glGame(glGlobal.RTSGame).TeamShowing)
        MakeSureNoPreview()
    End Sub

    Public Sub GamePC_Click()
        ShowGamePC(glGame(glGlobal.RTSGame).TeamShowing)
        MakeSureNoPreview()
    End Sub

    ''' <summary>
    ''' Switches back to view 1 by visibility alone: g_playcall is not rebuilt here, so it shows
    ''' whatever ShowTeam last drew into it, and the side area is collapsed.
    ''' </summary>
    Public Sub PC_Click()
        glGame(glGlobal.RTSGame).StadiumShowing = 1
        glSeasonW.g_Preview2.Visibility = Visibility.Collapsed
        glSeasonW.sv_comm.Visibility = Visibility.Visible
        glSeasonW.stk_dice.Visibility = Visibility.Visible
        glSeasonW.stk_notes.Visibility = Visibility.Visible
        glSeasonW.bdr_playcall.Visibility = Visibility.Visible
        glSeasonW.bdr_OtherStuff.Visibility = Visibility.Collapsed
        MakeSureNoPreview()
    End Sub

    ''' <summary>
    ''' Rebuilds g_playcall for team iT. With bDef set, play calling is turned off, key buttons are
    ''' placed beside the picked backs and receivers, and no kicker or punter panel is drawn.
    ''' bNoShow leaves out the top button bar, except where a dialog path below adds it back, and it
    ''' also suppresses key buttons. While auto-watching, only ShowAutoWatchSummary runs, and
    ''' TeamShowing and StadiumShowing keep their old values.
    ''' </summary>
    Public Sub ShowTeam(ByVal iT As Integer, Optional ByVal bDef As Boolean = False, Optional ByVal bNoShow As Boolean = False)
        ' For example, a StadiumHeight of 760 gives a unit of 20, so row 0 becomes 30 high.
        mRowH = glGlobal.StadiumHeight / 38
        ClearPCGrid()
        glSeasonW.bdr_playcall.Margin = New Thickness(GetThickness(3), 0, GetThickness(3), 0)
        glSeasonW.bdr_playcall.Padding = New Thickness(0)
        glSeasonW.g_playcall.VerticalAlignment = VerticalAlignment.Stretch
        ' This exit comes before SetGrid, so the summary gets the grid exactly as ClearPCGrid left
        ' it, with the margins above applied.
        If glGame(glGlobal.RTSGame).Viewing = True Then ShowAutoWatchSummary() : Exit Sub

        ' The grid has 39 rows and 2 columns. Many children span 99 columns or rows, which simply
        ' clamps to the grid's size, and the panels are placed by row index within this layout.
        SetGrid(glSeasonW.g_playcall, 39, 2, , "11")
        glSeasonW.g_playcall.RowDefinitions(0).Height = New GridLength(mRowH * 1.5)
        With glGame(glGlobal.RTSGame)
            .TeamShowing = iT
            .StadiumShowing = 1
            ' When the team with the ball has no players counted in its three formation slots, an
            ' opening formation is chosen, except on kickoffs (play 6).
            If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) = 0 Then If Not .Play.ThisPlay = 6 Then OpeningFormation()
            Dim bInGame As Boolean
            ' IsPlayCall sets .PCall from the game, network and AI state. A defensive view then
            ' forces it off, which removes every clickable play-call cell from the panels below.
            IsPlayCall(bInGame, iT)
            If bDef = True Then .PCall = False
            Dim bFlag As Boolean = False
            ShowTeamHeader(iT)
            ' Within this If, Viewing is always False, since that case returned above, so the bar
            ' depends on bNoShow alone.
            If bNoShow = False Or .Viewing = True Then ShowPCButtons(False)
            ' Kickoffs get their own dialog. Plays 5, 13, 17, 7, 15 and 8 draw no player panels
            ' here and get dialogs in the second Select. Every other value, 18 included, draws the
            ' panels in the order QB, backs, receivers and then, for the offensive view, kicker
            ' and punter. That order is required because of mNoRB and mSTRow.
            Select Case .Play.ThisPlay
                Case 6 'kickoff
                    ' An internet client that has no kickoff returner yet marks KickoffTry and
                    ' returns. This leaves only the header and possibly the bar, and skips the
                    ' visibility and menu updates at the end.
                    If glInternet.Connected And glInternet.AmIClient And .Play.KORec(1) = 0 Then
                        glInternet.KickoffTry = True
                        Exit Sub
                    End If
                    ShowKOPlay()
                    ' With bNoShow the bar was skipped above, so it is added after the dialog. The
                    ' kickoff screen therefore always has one.
                    If bNoShow = True Then ShowPCButtons(False)
                    ' bFlag records that a dialog carries its own action buttons, which keeps the
                    ' "Next Play" button from being added below.
                    bFlag = True
                Case 5, 13, 17 'enforce
                Case 7, 15 'FG
                Case 8 'xp
                Case Else
                    ' The key buttons belong to the panels about to be rebuilt, so stale ones from
                    ' the previous screen are dropped first.
                    mKey.Clear()
                    ShowQBPlay(iT, bDef, bNoShow)
                    ShowRBPlay(iT, bDef, bNoShow)
                    ShowRecPlay(iT, bDef, bNoShow)
                    ' Called with an Integer, ShowPuntPlay resolves to the punter-panel overload,
                    ' not the punt dialog that takes a Boolean.
                    If bDef = False Then ShowKickPlay(iT) : ShowPuntPlay(iT)
            End Select
            ' A pooch punt draws the offensive panels even on play types the first Select skipped,
            ' such as the punt plays 5, 13 and 17. On those plays the punt-return dialog below is
            ' not shown while PoochPunt is set.
            If .PoochPunt = True Then
                mKey.Clear()
                ShowQBPlay(iT, bDef, bNoShow)
                ShowRBPlay(iT, bDef, bNoShow)
                ShowRecPlay(iT, bDef, bNoShow)
                If bDef = False Then ShowKickPlay(iT) : ShowPuntPlay(iT)
            End If
            Dim bNoQB As Boolean = False
            Dim sNext As String = "Next Play"
            Select Case .Play.ThisPlay
                ' Play 18 reached the Case Else above, so its field-goal dialog is laid over the
                ' full player panels. Plays 7 and 15 get the dialog on an otherwise empty grid.
                Case 7, 15, 18 'fg, xp, def xp
                    ShowFGKick()
                    ' ShowFGKick adds its Kick button only when the possessing team's AIOff flag
                    ' is set. That is the same test used here, so bFlag is raised exactly when the
                    ' dialog has buttons of its own.
                    If .Teams(.Poss).AIOff = True Then
                        If bNoShow = True Then ShowPCButtons(False)
                        bFlag = True
                    End If
                Case 8
                    ShowXPKick()
                    If .Teams(.Poss).AIOff = True Then
                        If bNoShow = True Then ShowPCButtons(False)
                        bFlag = True
                    End If
                Case 5, 13, 17
                    ' The punt-return dialog is shown when the possessing team has AIOff set and
                    ' the punt is not a pooch punt, or when glInternet.Punt asks for it.
                    ' glInternet.Punt is cleared afterwards, so the next rebuild does not show the
                    ' dialog again on that account.
                    If (.Teams(.Poss).AIOff = True And .PoochPunt = False) Or glInternet.Punt = True Then
                        ShowPuntPlay(True)
                        ' The dialog clears the grid, so the grid, header and button bar are set up
                        ' again and the dialog is put back on top, as with the kickoff dialog.
                        Dim brdPunt As UIElement = glSeasonW.g_playcall.Children(0)
                        SetGrid(glSeasonW.g_playcall, 39, 2, , "11")
                        glSeasonW.g_playcall.RowDefinitions(0).Height = New GridLength(mRowH * 1.5)
                        ShowTeamHeader(iT)
                        ShowPCButtons(False)
                        glSeasonW.g_playcall.Children.Add(brdPunt)
                        bFlag = True
                        glInternet.Punt = False
                    End If
                Case 6

                Case 14

                Case 16

            End Select

            ' "Next Play" is offered only when the possessing team has AIOff set, the other team
            ' has AIDef set, no dialog supplied buttons and the game is not auto-watched. For
            ' example, a human-vs-AI pass play, with both flags set on the two teams, gets it; a
            ' kickoff does not, because bFlag was raised.
            If .Teams(.Poss).AIOff = True And (.Teams(1 - .Poss).AIDef = True Or bNoQB = True) And bFlag = False And .Viewing = False Then
                Dim stk As New StackPanel
                stk.HorizontalAlignment = HorizontalAlignment.Center
                stk.Orientation = Orientation.Horizontal
                Grid.SetRow(stk, 20)
                ' Row 20 is sized to one 20th of the window height so the button fits, whatever
                ' height the grid gave that row before.
                glSeasonW.g_playcall.RowDefinitions(20).Height = New GridLength(glSeasonW.ActualHeight / 20)
                Grid.SetColumnSpan(stk, 99)
                glSeasonW.g_playcall.Children.Add(stk)
                ' Code 12 with tag "12" identifies this button to AddButton; the extra True
                ' argument is passed only on some buttons in this module.
                stk.Children.Add(AddButton(sNext, "12", 12, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, True))
                If bNoShow = True Then ShowPCButtons(False)
            End If
        End With
        ' Shows the play-calling border and hides the side area. This matters after views such as
        ' Preview or A/W had the side area showing.
        glSeasonW.bdr_OtherStuff.Visibility = Visibility.Collapsed
        glSeasonW.bdr_playcall.Visibility = Visibility.Visible
        ShowMenuNew(1)
    End Sub
#End Region

    ''' <summary>
    ''' Lays a centered field-goal dialog over g_playcall, showing the distance, the kicker's
    ''' picture and name, and a success percentage. Buttons are added only when the game is not
    ''' auto-watched and the possessing team has AIOff set. The Punt and GFI override choices
    ''' additionally need glGlobalOpt.AIOverRide and a defending team without AIDef.
    ''' </summary>
    Public Sub ShowFGKick()
        With glGame(glGlobal.RTSGame)
            Dim brd As New Border
            glSeasonW.bdr_playcall.Margin = New Thickness(GetThickness(3), 0, GetThickness(3), 0)
            glSeasonW.bdr_playcall.Padding = New Thickness(0)
            ' The dialog spans 99 rows and columns and is centered, so it sits in the middle of
            ' g_playcall whatever the grid's size. Its width is a quarter of the window, and the
            ' skin brush is drawn at half opacity.
            brd.BorderThickness = New Thickness(GetThickness(5))
            brd.BorderBrush = New SolidColorBrush(glSkin.Back_L)
            brd.CornerRadius = New CornerRadius(GetThickness(5))
            brd.Background = GetSkinBrushTBL()
            brd.Background.Opacity = 0.5
            Grid.SetColumnSpan(brd, 99)
            Grid.SetRowSpan(brd, 99)
            brd.HorizontalAlignment = HorizontalAlignment.Center
            brd.VerticalAlignment = VerticalAlignment.Center
            glSeasonW.g_playcall.Children.Add(brd)
            Dim g As New Grid
            brd.Child = g
            SetGrid(g, 4, 3, , "111")
            brd.Width = glSeasonW.ActualWidth / 4
            ' The distance shown is 100 minus the gap between YardLine and FGDist. For example,
            ' YardLine 70 and FGDist 17 give 100 - 53 = 47, labeled "47 yd FG Attempt".
            Dim yfg As Integer = 100 - (.YardLine - .FGDist)
            AddGridTB(g, Format(yfg, "") & " yd FG Attempt", glGlobal.fBrush, 0, 0, "CBW", 16, 1, 3)
            With .Players(.Poss).Players(.Kick(.Poss))
                ' The picture is added only when fGetPPic returns a non-empty path, and its height
                ' is capped at four row units.
                If fGetPPic(.UID, .Team) <> "" Then AddGridImage(g, fGetPPic(.UID, .Team), 1, 0, 2, 1, 0, mRowH * 4)
                AddGridTB(g, fGetNameP(.UID), glGlobal.fBrush, 1, 1, "CBW", 16, 1)
                AddGridTB(g, Format(fGetFGRating(False, 0, True), "") & "%", glGlobal.hbrush, 1, 2, "CB", 36, 2)
            End With
            ' Nothing after this point is built while auto-watching or when the possessing team's
            ' AIOff flag is clear, so in those cases the dialog has no buttons.
            If .Viewing = True Or .Teams(.Poss).AIOff = False Then Exit Sub
            Dim stk As New StackPanel
            stk.HorizontalAlignment = HorizontalAlignment.Center
            stk.Orientation = Orientation.Horizontal
            Grid.SetRow(stk, 3)
            Grid.SetColumnSpan(stk, 99)
            g.Children.Add(stk)
            If glGlobalOpt.AIOverRide = True And .Teams(.Poss).AIOff = True And .Teams(1 - .Poss).AIDef = False Then stk.Children.Add(AddButton("Punt", "AIPUNT", 98, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1, False, True, , , 1, "B-AIPUNT"))
            ' The Kick button's tag is the current KoType, formatted as text, and its code is 17.
            stk.Children.Add(AddButton("Kick", Format(.KoType, ""), 17, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1))
            If glGlobalOpt.AIOverRide = True And .Teams(.Poss).AIOff = True And .Teams(1 - .Poss).AIDef = False Then stk.Children.Add(AddButton("GFI", "AIGFI", 98, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1, False, True, , , 1, "B-AIGFI"))
        End With
    End Sub

    ''' <summary>
    ''' Lays a centered extra-point dialog over g_playcall with the same frame as the field-goal
    ''' dialog. It shows the PAT kicker and a success percentage adjusted for the spot of the ball,
    ''' and adds a Kick button only under the same Viewing and AIOff rule as ShowFGKick.
    ''' </summary>
    Public Sub ShowXPKick()
        With glGame(glGlobal.RTSGame)
            Dim brd As New Border
            glSeasonW.bdr_playcall.Margin = New Thickness(GetThickness(3), 0, GetThickness(3), 0)
            glSeasonW.bdr_playcall.Padding = New Thickness(0)
            brd.BorderThickness = New Thickness(GetThickness(5))
            brd.BorderBrush = New SolidColorBrush(glSkin.Back_L)
            brd.CornerRadius = New CornerRadius(GetThickness(5))
            brd.Background = GetSkinBrushTBL()
            brd.Background.Opacity = 0.5
            Grid.SetColumnSpan(brd, 99)
            Grid.SetRowSpan(brd, 99)
            brd.HorizontalAlignment = HorizontalAlignment.Center
            brd.VerticalAlignment = VerticalAlignment.Center
            glSeasonW.g_playcall.Children.Add(brd)
            Dim g As New Grid
            brd.Child = g
            SetGrid(g, 4, 3, , "111")
            brd.Width = glSeasonW.ActualWidth / 4
            Dim iC As Integer = 0
            ' iG is the spot from which the kicker's XP rating is used unchanged: 98 normally and
            ' 97 when glUserOpt.College is set.
            Dim iG As Integer = 98
            If glUserOpt.College = True Then iG = 97
            ' A ball short of iG loses one point per yard. For example, XP 95 with YardLine 95 and
            ' iG 98 gives 95 + (95 - 98) = 92%. A spot at or past iG shows the plain rating.
            If .YardLine < iG Then
                iC = .Players(.Poss).Players(.PATKick(.Poss)).K.XP + (.YardLine - iG)
            Else
                iC = .Players(.Poss).Players(.PATKick(.Poss)).K.XP
            End If
            AddGridTB(g, "Extra Point Attempt", glGlobal.fBrush, 0, 0, "CBW", 16, 1, 3)
            With .Players(.Poss).Players(.PATKick(.Poss))
                If fGetPPic(.UID, .Team) <> "" Then AddGridImage(g, fGetPPic(.UID, .Team), 1, 0, 2, 1, 0, mRowH * 4)
                AddGridTB(g, fGetNameP(.UID), glGlobal.fBrush, 1, 1, "CBW", 16, 1)
                AddGridTB(g, Format(iC, "") & "%", glGlobal.hbrush, 1, 2, "CB", 36, 2)
            End With
            If .Viewing = True Or .Teams(.Poss).AIOff = False Then Exit Sub
            Dim stk As New StackPanel
            stk.HorizontalAlignment = HorizontalAlignment.Center
            stk.Orientation = Orientation.Horizontal
            Grid.SetRow(stk, 3)
            Grid.SetColumnSpan(stk, 99)
            g.Children.Add(stk)
            stk.Children.Add(AddButton("Kick", Format(.KoType, ""), 17, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1, True))
        End With
    End Sub

    ''' <summary>
    ''' Marks the routed click as handled so that ancestor elements do not process it as well. It
    ''' then empties g_playcall, refreshes it so the cleared state is drawn, and calls Snap to run
    ''' the kick.
    ''' </summary>
    Public Sub Kick_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
        ClearPCGrid()
        glSeasonW.g_playcall.Refresh()
        Snap()
    End Sub

#Region "KO Play"

    ''' <summary>
    ''' Lays the kickoff dialog over g_playcall: the kicking team's return-defense rating, the
    ''' kicker and his kickoff totals, a wind line, and one or two returners for the receiving team.
    ''' Kick choices are added only for a team this side controls and only when the game is not
    ''' auto-watched.
    ''' </summary>
    Public Sub ShowKOPlay()
        With glGame(glGlobal.RTSGame)
            ' Clearing KickoffTry undoes the wait flag that ShowTeam sets when an internet client
            ' has no returner yet.
            glInternet.KickoffTry = False
            Dim brd As New Border
            glSeasonW.bdr_playcall.Margin = New Thickness(GetThickness(3), 0, GetThickness(3), 0)
            glSeasonW.bdr_playcall.Padding = New Thickness(0)
            brd.BorderThickness = New Thickness(GetThickness(5))
            brd.BorderBrush = New SolidColorBrush(glSkin.Back_L)
            brd.CornerRadius = New CornerRadius(GetThickness(5))
            brd.Background = GetSkinBrushTBL()
            brd.Background.Opacity = 0.5
            Grid.SetColumnSpan(brd, 99)
            Grid.SetRowSpan(brd, 99)
            brd.HorizontalAlignment = HorizontalAlignment.Center
            brd.VerticalAlignment = VerticalAlignment.Center
            glSeasonW.g_playcall.Children.Add(brd)
            Dim g As New Grid
            brd.Child = g
            ' The dialog grid has 19 rows and 13 columns. Returners sit in rows 10 to 16, and row
            ' 17 is fixed at one row unit as a gap above the button row 18.
            SetGrid(g, 19, 13, , "1111111111111")
            g.RowDefinitions(17).Height = New GridLength(mRowH)
            brd.Width = glSeasonW.ActualWidth / 4
            '*****KO Returner Rating
            AddGridTB(g, "KR Def", glGlobal.fBrush, 1, 9, "C", 16, 1, 4)
            ' The "KR Def" figure is read from the kicking team's own team record, glTeamDB for
            ' .Teams(.Poss).
            AddGridTB(g, Format(glTeamDB(.Teams(.Poss).ID).KOR, ""), glGlobal.hbrush, 2, 9, "BC", 28, 2, 4)
            With .Players(.Poss).Players(.KOKick(.Poss))
                If fGetPPic(.UID, .Team) <> "" Then AddGridImage(g, fGetPPic(.UID, .Team), 0, 0, 4, 99, 0, mRowH * 4)
                AddGridTB(g, fGetNameP(.UID), glGlobal.fBrush, 4, 0, "CBW", 16, 1, 99)
                ' The kickoff totals appear only for a kicker with at least one kickoff attempt;
                ' otherwise the kicker's row shows just the picture and name.
                If .K.KO_Att > 0 Then
                    AddGridTB(g, "ATT", glGlobal.fBrush, 5, 5, "C", 16, 1, , , "HDR-KOATT")
                    AddGridTB(g, Format(.K.KO_Att, ""), glGlobal.hbrush, 6, 5, "BC", 16, 1)
                    AddGridTB(g, "TB", glGlobal.fBrush, 5, 6, "C", 16, 1, , , "HDR-KOTB")
                    AddGridTB(g, Format(.K.TB, ""), glGlobal.hbrush, 6, 6, "BC", 16, 1)
                    AddGridTB(g, "KOR", glGlobal.fBrush, 5, 7, "C", 16, 1, , , "HDR-KOKOR")
                    AddGridTB(g, Format(.K.KOR, ""), glGlobal.hbrush, 6, 7, "BC", 16, 1)
                End If
            End With
            AddGridTB(g, "will kickoff for " & fGetYearName(.Teams(.Poss).ID), glGlobal.fBrush, 7, 0, "C", 16, 1, 99)
            AddGridTB(g, GetWindDes(), glGlobal.hbrush, 8, 0, "C", 16, 1, 99)
            AddGridTB(g, "facing", glGlobal.fBrush, 9, 0, "C", 16, 1, 99)
            ' When no returner has been chosen, GetKOReceiver is asked to fill one in for the
            ' receiving side, 1 - .Poss, before the loop reads KORec.
            If .Play.KOReceiver = 0 Then GetKOReceiver(1 - .Poss)
            For i As Integer = 1 To 2
                If .Play.KORec(i) > 0 Then
                    ' irow is passed in the column position of each cell. Returner 1 starts at
                    ' column 1 and returner 2 at column 8, each 4 columns wide; a lone returner is
                    ' moved to column 4 so that he sits in the middle.
                    Dim irow As Integer = (i - 1) * 7 + 1
                    If i = 1 And .Play.KORec(2) = 0 Then irow = 4
                    With .Players(1 - .Poss).Players(.Play.KORec(i))
                        If fGetPPic(.UID, .Team) <> "" Then AddGridImage(g, fGetPPic(.UID, .Team), 10, irow, 4, 4, 0, mRowH * 4)
                        AddGridTB(g, fGetNameP(.UID), glGlobal.fBrush, 14, irow, "CBW", 16, 1, 4)
                        AddGridTB(g, "ATT", glGlobal.fBrush, 15, irow, "C", 16, 1, , , "HDR-RetATT")
                        AddGridTB(g, Format(.KR.KR_Att, ""), glGlobal.hbrush, 16, irow, "BC", 16, 1)
                        AddGridTB(g, "RAT", glGlobal.fBrush, 15, irow + 1, "C", 16, 1, , , "HDR-RetRAT")
                        AddGridTB(g, Format(.KR.Rat, ""), glGlobal.hbrush, 16, irow + 1, "BC", 16, 1)
                        AddGridTB(g, "LG", glGlobal.fBrush, 15, irow + 2, "C", 16, 1, , , "HDR-RetLG")
                        AddGridTB(g, Format(.KR.LGR, ""), glGlobal.hbrush, 16, irow + 2, "BC", 16, 1)
                        AddGridTB(g, "TD", glGlobal.fBrush, 15, irow + 3, "C", 16, 1, , , "HDR-RetTD")
                        AddGridTB(g, Format(.KR.TD, ""), glGlobal.hbrush, 16, irow + 3, "BC", 16, 1)
                    End With
                End If
            Next
            Dim stk As New StackPanel
            stk.HorizontalAlignment = HorizontalAlignment.Center
            stk.Orientation = Orientation.Horizontal
            Grid.SetRow(stk, 18)
            Grid.SetColumnSpan(stk, 99)
            g.Children.Add(stk)
            If .Viewing = False Then
                ' Kick choices appear only when AmIInternetTeam reports that this side controls
                ' the kicking team.
                If AmIInternetTeam(.Poss) = True Then 'Return
                    ' With the kicking team's AIOff flag set, AIOffense runs while the dialog is
                    ' being drawn, and a single Kickoff button carries KoType as its tag.
                    ' Otherwise the user picks the kick: Deep "1", Squib "2", Onside "3" or
                    ' Freekick "4", all with code 104.
                    If .Teams(.Poss).AIOff = True Then 'kickoff
                        AIOffense()
                        stk.Children.Add(AddButton("Kickoff", Format(.KoType, ""), 104, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1))
                    Else
                        stk.Children.Add(AddButton("Deep", "1", 104, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1))
                        If glSeasonRules.KO2024 = False Then stk.Children.Add(AddButton("Squib", "2", 104, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1))
                        Dim bo As Boolean = True
                        Dim iSit As Integer = GetSituation()
                        ' Under the KO2024 rule the Squib choice is gone, and Onside is offered
                        ' only in quarter 4 when GetSituation returns a negative value. Without
                        ' that rule, Onside is always offered.
                        If glSeasonRules.KO2024 = True Then
                            If glGA(glGlobal.RTSGame).Quarter <> 4 Then bo = False
                            If iSit >= 0 Then bo = False
                        End If
                        If bo = True Then stk.Children.Add(AddButton("Onside", "3", 104, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1))
                        ' Freekick is offered only while the game's FreeKick flag is set.
                        If .FreeKick = True Then stk.Children.Add(AddButton("Freekick", "4", 104, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1))
                    End If
                End If
            End If
        End With
    End Sub

#End Region

#Region "Punt Play"

    ''' <summary>
    ''' Lays the punt dialog over g_playcall: the return-defense rating, the punter's totals, a wind
    ''' line, and the punt returner with his totals in a small sub-grid. With bReturn False, the
    ''' punting side gets option toggles and Punt, Fake Punt and Cancel buttons; with bReturn True,
    ''' the receiving side gets return choices. This Boolean overload shares its name with the
    ''' punter-panel ShowPuntPlay(Integer), and the argument type decides which one runs.
    ''' </summary>
    Public Sub ShowPuntPlay(Optional ByVal bReturn As Boolean = False)
        With glGame(glGlobal.RTSGame)
            ' The grid is emptied first, which is why ShowTeam rebuilds the header and bar after
            ' calling this with True.
            ClearPCGrid()
            Dim brd As New Border
            glSeasonW.bdr_playcall.Margin = New Thickness(GetThickness(3), 0, GetThickness(3), 0)
            glSeasonW.bdr_playcall.Padding = New Thickness(0)
            brd.BorderThickness = New Thickness(GetThickness(5))
            brd.BorderBrush = New SolidColorBrush(glSkin.Back_L)
            brd.CornerRadius = New CornerRadius(GetThickness(5))
            brd.Background = GetSkinBrushTBL()
            brd.Background.Opacity = 0.5
            Grid.SetColumnSpan(brd, 99)
            Grid.SetRowSpan(brd, 99)
            brd.HorizontalAlignment = HorizontalAlignment.Center
            brd.VerticalAlignment = VerticalAlignment.Center
            glSeasonW.g_playcall.Children.Add(brd)
            Dim g As New Grid
            brd.Child = g
            SetGrid(g, 19, 13, , "1111111111111")
            g.RowDefinitions(17).Height = New GridLength(mRowH)
            brd.Width = glSeasonW.ActualWidth / 4
            '*****Punt Returner Rating
            AddGridTB(g, "PR Def", glGlobal.fBrush, 1, 0, "C", 16, 1, 4)
            ' "PR Def" is read from the punting team's record, glTeamDB for .Teams(.Poss), not
            ' from the receiving team's record.
            AddGridTB(g, Format(glTeamDB(.Teams(.Poss).ID).PR, ""), glGlobal.hbrush, 2, 0, "BC", 28, 2, 4)
            With .Players(.Poss).Players(.Punt(.Poss))
                If fGetPPic(.UID, .Team) <> "" Then AddGridImage(g, fGetPPic(.UID, .Team), 0, 0, 4, 99, 0, mRowH * 4)
                AddGridTB(g, fGetNameP(.UID), glGlobal.fBrush, 4, 0, "CBW", 16, 1, 99)
                AddGridTB(g, "ATT", glGlobal.fBrush, 5, 5, "C", 16, 1, , , "HDR-PATT")
                AddGridTB(g, Format(.P.P_Att, ""), glGlobal.hbrush, 6, 5, "BC", 16, 1)
                AddGridTB(g, "RAT", glGlobal.fBrush, 5, 6, "C", 16, 1, , , "HDR-PRAT")
                AddGridTB(g, Format(.P.Rating, ""), glGlobal.hbrush, 6, 6, "BC", 16, 1)
                AddGridTB(g, "LNG", glGlobal.fBrush, 5, 7, "C", 16, 1, , , "HDR-PLNG")
                AddGridTB(g, Format(.P.LG, ""), glGlobal.hbrush, 6, 7, "BC", 16, 1)
            End With
            AddGridTB(g, "will Punt for " & fGetYearName(.Teams(.Poss).ID), glGlobal.fBrush, 7, 0, "C", 16, 1, 99)
            AddGridTB(g, GetWindDes(), glGlobal.hbrush, 8, 0, "C", 16, 1, 99)
            AddGridTB(g, "facing", glGlobal.fBrush, 9, 0, "C", 16, 1, 99)
            ' When no punt returner has been chosen, GetPuntReceiver picks one for the receiving
            ' side before his record is read.
            If .Play.PuntReceiver = 0 Then GetPuntReceiver(1 - .Poss)
            Dim irow As Integer = 4
            With .Players(1 - .Poss).Players(.Play.PuntReceiver)
                If fGetPPic(.UID, .Team) <> "" Then AddGridImage(g, fGetPPic(.UID, .Team), 10, irow, 4, 5, 0, mRowH * 4)
                ' The returner's totals go into a 2 by 4 sub-grid placed at rows 15 and 16,
                ' columns 4 to 8, below his picture and name, so that the four labels share his
                ' 5-column width.
                Dim g2 As New Grid
                SetGrid(g2, 2, 4, , "1111")
                Grid.SetRow(g2, 15)
                Grid.SetRowSpan(g2, 2)
                Grid.SetColumnSpan(g2, 5)
                Grid.SetColumn(g2, irow)
                g.Children.Add(g2)
                AddGridTB(g, fGetNameP(.UID), glGlobal.fBrush, 14, irow, "CBW", 16, 1, 5)
                AddGridTB(g2, "ATT", glGlobal.fBrush, 0, 0, "C", 16, 1, , , "HDR-RetATT")
                AddGridTB(g2, Format(.PR.PR_Att, ""), glGlobal.hbrush, 1, 0, "BC", 16, 1)
                AddGridTB(g2, "RAT", glGlobal.fBrush, 0, 1, "C", 16, 1, , , "HDR-RetRAT")
                AddGridTB(g2, Format(.PR.Rat, ""), glGlobal.hbrush, 1, 1, "BC", 16, 1)
                AddGridTB(g2, "LG", glGlobal.fBrush, 0, 2, "C", 16, 1, , , "HDR-RetLG")
                AddGridTB(g2, Format(.PR.LGR, ""), glGlobal.hbrush, 1, 2, "BC", 16, 1)
                AddGridTB(g2, "TD", glGlobal.fBrush, 0, 3, "C", 16, 1, , , "HDR-RetTD")
                AddGridTB(g2, Format(.PR.TD, ""), glGlobal.hbrush, 1, 3, "BC", 16, 1)
            End With
            ' A new stack replaces glGlobal.PuntStk on every call, so the global always refers to
            ' the toggles of the latest punt dialog, even when none were added to it.
            glGlobal.PuntStk = New StackPanel
            Dim stkopt As New StackPanel
            If bReturn = False And .Viewing = False Then 'punt
                glGlobal.PuntStk.HorizontalAlignment = HorizontalAlignment.Center
                glGlobal.PuntStk.VerticalAlignment = VerticalAlignment.Top
                glGlobal.PuntStk.Orientation = Orientation.Vertical
                Grid.SetRow(glGlobal.PuntStk, 1)
                Grid.SetRowSpan(glGlobal.PuntStk, 6)
                Grid.SetColumnSpan(glGlobal.PuntStk, 6)
                Grid.SetColumn(glGlobal.PuntStk, 10)
                g.Children.Add(glGlobal.PuntStk)
                ' Each toggle is drawn highlighted from the game's current MaxP, POB, Delay or
                ' IntSafety value, and all four share code 106, told apart by tags "1" to "4".
                glGlobal.PuntStk.Children.Add(AddButton("Max P", "1", 106, 0, 0, True, .MaxP, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1, , , True, , 1, "B-MaxP"))
                glGlobal.PuntStk.Children.Add(AddButton("Safe", "2", 106, 0, 0, True, .POB, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1, , , True, , 1, "B-Safe"))
                glGlobal.PuntStk.Children.Add(AddButton("D/G", "3", 106, 0, 0, True, .Delay, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1, , , True, , 1, "B-DG"))
                glGlobal.PuntStk.Children.Add(AddButton("Safety", "4", 106, 0, 0, True, .IntSafety, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1, , , True, , 1, "B-Safety"))
            End If
            ' The FG and GFI override choices go in the same cell as the punt toggles (row 1,
            ' column 10, spanning 6 by 6), so when both stacks have buttons they overlap there.
            If glGlobalOpt.AIOverRide = True And .Teams(.Poss).AIOff = True And .Teams(1 - .Poss).AIDef = False Then
                stkopt.HorizontalAlignment = HorizontalAlignment.Center
                stkopt.VerticalAlignment = VerticalAlignment.Top
                stkopt.Orientation = Orientation.Vertical
                Grid.SetRow(stkopt, 1)
                Grid.SetRowSpan(stkopt, 6)
                Grid.SetColumnSpan(stkopt, 6)
                Grid.SetColumn(stkopt, 10)
                g.Children.Add(stkopt)
                ' FG is offered only when fCanFG allows a field goal from the current spot; GFI is
                ' always offered within this override block.
                If fCanFG() = True Then stkopt.Children.Add(AddButton("FG", "AIFG", 98, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1, False, True, , , 1, "B-AIFG"))
                stkopt.Children.Add(AddButton("GFI", "AIGFI", 98, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1, False, True, , , 1, "B-AIGFI"))
            End If
            Dim stk As New StackPanel
            stk.HorizontalAlignment = HorizontalAlignment.Center
            stk.Orientation = Orientation.Horizontal
            Grid.SetRow(stk, 18)
            Grid.SetColumnSpan(stk, 99)
            g.Children.Add(stk)

            If bReturn = True And .Viewing = False Then
                ' When the receiving team has AIDef set, there is one "Punt" button with tag "0".
                ' Otherwise the return choices Normal, Return, Rush, Fake and Roll carry tags "1"
                ' to "5", all with code 107.
                If .Teams(1 - .Poss).AIDef = True Then
                    stk.Children.Add(AddButton("Punt", "0", 107, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 20), 1))
                Else
                    stk.Children.Add(AddButton("Normal", "1", 107, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1, , , , , 1, "B-PR-N"))
                    stk.Children.Add(AddButton("Return", "2", 107, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1, , , , , 1, "B-PR-RET"))
                    stk.Children.Add(AddButton("Rush", "3", 107, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1, , , , , 1, "B-PR-RUSH"))
                    stk.Children.Add(AddButton("Fake", "4", 107, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1, , , , , 1, "B-PR-FAKE"))
                    stk.Children.Add(AddButton("Roll", "5", 107, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 25), 1, , , , , 1, "B-PR-ROLL"))
                End If
            ElseIf .Viewing = False Then
                stk.Children.Add(AddButton("Punt", "1", 105, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 20), 1))
                ' Fake Punt is not offered while the Delay or IntSafety toggle is on.
                If .Delay = False And .IntSafety = False Then stk.Children.Add(AddButton("Fake Punt", "2", 105, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 20), 1,, True))
                stk.Children.Add(AddButton("Cancel", "3", 105, 0, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 20), 1))
            End If
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Draws the team bar in row 1 of g_playcall, across 4 columns, in the team's own colors. It
    ''' shows name and nickname, plays run against the rest base, the two fumble figures, the
    ''' penalty difference and, when glGlobalOpt.CGF is set, the clutch factor.
    ''' </summary>
    Public Sub ShowTeamHeader(ByVal iT As Integer)
        Dim brd As New Border
        Dim ID As Integer = glGame(glGlobal.RTSGame).Teams(iT).ID
        brd.Background = GetTeamBrushB(ID, iT)
        brd.BorderThickness = New Thickness(GetThickness(1))
        brd.BorderBrush = GetTeamBrushH(ID, iT)
        brd.HorizontalAlignment = HorizontalAlignment.Stretch
        brd.Margin = New Thickness(GetThickness(3), 0, GetThickness(3), 0)
        Grid.SetColumnSpan(brd, 4)
        Grid.SetRow(brd, 1)
        glSeasonW.g_playcall.Children.Add(brd)
        Dim g As New Grid
        brd.Child = g
        Dim bw As Brush = GetTeamBrushF(ID, iT)
        SetGrid(g, 1, 5, , "21111")

        AddGridTB(g, glTeamDB(ID).Name & " " & glTeamDB(ID).Nickname, bw, 0, 0, "LB")
        With glGame(glGlobal.RTSGame).Teams(iT)
            ' The figure in parentheses is the game's RestBase, shown beside the team's play count
            ' so the two can be compared.
            Dim Stuff As String = "Plays: " & Format(.Plays, "") & " (" & Format(glGame(glGlobal.RTSGame).RestBase, "") & ")"
            AddGridTB(g, Stuff, bw, 0, 1, "CB")
            Dim iTemp As Integer
            ' With individual fumbles on, the first figure is the rounded sum of the team's
            ' OffFumb, the team's FumbleAdj and the opponent's DefFumb. Otherwise it is just
            ' OffFumb plus the opponent's DefFumb.
            If glGlobalOpt.IndFumble = True Then
                iTemp = fRoundMe0(.Ratings.OffFumb + glTeamDB(ID).FumbleAdj + glGame(glGlobal.RTSGame).Teams(1 - iT).Ratings.DefFumb)
            Else
                iTemp = CInt(.Ratings.OffFumb + glGame(glGlobal.RTSGame).Teams(1 - iT).Ratings.DefFumb)
            End If
            ' In a clutch situation, ClutchDiff times ClutchFumbMult is subtracted for the clutch
            ' team and added for the other. For example, ClutchDiff 1.5 and a multiplier of 2 take
            ' 3 off the clutch team's figure and add 3 to the opponent's.
            If glGame(glGlobal.RTSGame).Clutch = True Then
                If glGame(glGlobal.RTSGame).ClutchTeam = iT Then
                    iTemp = CInt(iTemp - (glGame(glGlobal.RTSGame).ClutchDiff * glOptions.ClutchFumbMult))
                Else
                    iTemp = CInt(iTemp + (glGame(glGlobal.RTSGame).ClutchDiff * glOptions.ClutchFumbMult))
                End If
            End If
            Stuff = "Fumble: " & Format(fRoundMe0(iTemp), "") & " / "
            ' The second figure uses OffFumbL and DefFumbL with the same clutch shift but without
            ' FumbleAdj; the two figures are shown as "Fumble: a / b".
            iTemp = CInt(.Ratings.OffFumbL + glGame(glGlobal.RTSGame).Teams(1 - iT).Ratings.DefFumbL)
            If glGame(glGlobal.RTSGame).Clutch = True Then
                If glGame(glGlobal.RTSGame).ClutchTeam = iT Then
                    iTemp = CInt(iTemp - (glGame(glGlobal.RTSGame).ClutchDiff * glOptions.ClutchFumbMult))
                Else
                    iTemp = CInt(iTemp + (glGame(glGlobal.RTSGame).ClutchDiff * glOptions.ClutchFumbMult))
                End If
            End If
            Stuff = Stuff & Format(fRoundMe0(iTemp), "")
            AddGridTB(g, Stuff, bw, 0, 2, "CB")

            ' Penalty is the team's Pen minus the opponent's, so 12 against 9 shows "Penalty: 3"
            ' and the opponent's header shows -3.
            iTemp = .Ratings.Pen - glGame(glGlobal.RTSGame).Teams(1 - iT).Ratings.Pen
            AddGridTB(g, "Penalty: " & Format(iTemp, ""), bw, 0, 3, "CB")

            ' The sign names the side the clutch factor favors: "+" on the clutch team's header
            ' and "-" on the other. There is no sign when ClutchDiff is 0, and the value is
            ' formatted with one decimal.
            If glGlobalOpt.CGF = True Then
                If glGame(glGlobal.RTSGame).ClutchDiff = 0 Then
                    Stuff = "CGF: "
                Else
                    If glGame(glGlobal.RTSGame).ClutchTeam = iT Then Stuff = "CGF: + " Else Stuff = "CGF: - "
                End If
                AddGridTB(g, Stuff & Format(glGame(glGlobal.RTSGame).ClutchDiff, "0.0"), bw, 0, 4, "CB")
            End If
        End With
    End Sub

#Region "QB Play"

    ''' <summary>
    ''' Draws the quarterback panel in rows 2 to 6 of g_playcall: picture, name, run and pass
    ''' ratings, and a coach or logo image. When .PCall is set, it also draws the play-calling
    ''' choices: special runs in column 11, pace or hurry buttons in column 10, and option buttons
    ''' in column 9. A defensive view on fourth down can instead offer the Punt and FG override
    ''' buttons.
    ''' </summary>
    Public Sub ShowQBPlay(ByVal iT As Integer, ByVal bDef As Boolean, ByVal bNoShow As Boolean)
        Dim brd As New Border
        brd.Background = Brushes.Transparent
        brd.BorderThickness = New Thickness(0)
        brd.BorderBrush = New SolidColorBrush(glSkin.Fore)
        brd.CornerRadius = New CornerRadius(GetThickness(3))
        brd.Margin = New Thickness(GetThickness(3))
        Grid.SetColumnSpan(brd, 14)
        Grid.SetRowSpan(brd, 5)
        Grid.SetRow(brd, 2)
        With glSeasonW.g_playcall
            .Children.Add(brd)
        End With
        Dim g As New Grid
        brd.Child = g

        ' The variable is reused for an inner border. The first border stays in the tree as the
        ' panel's frame, holding grid g.
        brd = New Border
        brd.Background = Brushes.Transparent
        brd.BorderThickness = New Thickness(0)
        brd.BorderBrush = New SolidColorBrush(glSkin.Fore)
        brd.CornerRadius = New CornerRadius(GetThickness(3))
        brd.Margin = New Thickness(GetThickness(3))
        Grid.SetColumnSpan(brd, 9)
        Grid.SetRowSpan(brd, 5)
        Grid.SetRow(brd, 0)
        g.Children.Add(brd)


        Dim w As Brush = New SolidColorBrush(glSkin.Fore)
        Dim h As Brush = New SolidColorBrush(glSkin.High)
        ' The width string has one digit per column, 13 in all; the QB picture spans column 0 and
        ' rows 0 to 4.
        SetGrid(g, 5, 13, , "4213321223225")
        Dim brdq As New Border
        ' The dark red half-transparent strip covers all rows of the first 7 columns. It is added
        ' before the panel's cells, so it is drawn behind them, and only when fISNewQB reports a
        ' quarterback change.
        Grid.SetRowSpan(brdq, 99)
        Grid.SetColumnSpan(brdq, 7)
        brdq.Background = New SolidColorBrush(Colors.DarkRed)
        brdq.Background.Opacity = 0.5
        If fISNewQB() = True Then g.Children.Add(brdq)

        With glGame(glGlobal.RTSGame)
            Dim bm As New BitmapImage
            ' The coach image takes precedence; the team logo is used only when there is no coach
            ' image for this side.
            If IsNothing(glGlobal.TeamCoach(iT)) = False Then bm = glGlobal.TeamCoach(iT) Else If IsNothing(glGlobal.TeamLogo(iT)) = False Then bm = glGlobal.TeamLogo(iT)
            If IsNothing(bm) = False Then AddGridImageF(g, bm, 0, 12, 5, 2, 0)
            ' The coach's name is placed in g_playcall itself at row 7, column 1, just under the
            ' QB panel rather than inside it.
            AddGridTB(glSeasonW.g_playcall, fGetCoachN(iT, 2), w, 7, 1, "RI%", 16, 1)
            With .Players(iT).Players(.QB(iT))
                ' With no quarterback assigned (QB index 0), the panel shows only the prompt
                ' lines. The "QBC" cell carries code 101 so that it stays clickable and a QB can
                ' be chosen.
                If glGame(glGlobal.RTSGame).QB(iT) = 0 Then
                    AddGridTB(g, "NO QUARTERBACK", h, 0, 1, "CB", 16, 1, 6, , "QBC", 101)
                    AddGridTB(g, "Click above to select next QB", h, 1, 1, "CI", 16, 1, 6)
                    AddGridTB(g, "Then (optionally) click QB name to select next QB", h, 2, 1, "CI", 16, 1, 6)
                Else
                    Dim xstart As Integer = 1
                    Dim bkg As Brush = Brushes.White
                    If glGame(glGlobal.RTSGame).WildCat = True Then
                        AddGridTB(g, "WILDCAT FORMATION", h, 0, 1, "CB", 16, 1, 6)
                    Else
                        AddGridImage(g, fGetPPic(.UID, .Team), 0, 0, 5)
                        Dim ic As Integer = 101
                        ' The name cell's final argument is 101 only when this side controls the
                        ' team with the ball and play calling is on; otherwise it is 0.
                        If AmIInternetTeam(glGame(glGlobal.RTSGame).Poss) = False Or glGame(glGlobal.RTSGame).PCall = False Then ic = 0
                        If fISNewQB() = True Then
                            AddGridTB(g, "**NEW QB " & fGetNameP(.UID), h, 0, 1, "CB", 16, 1, 6, , "QBC", ic)
                        Else
                            AddGridTB(g, fGetNameP(.UID), h, 0, 1, "CB", 16, 1, 6, , "QBC", ic)
                        End If
                        AddGridTB(g, "ATT", w, 1, 1, "C", 16, 1, , , "H-ATT")
                        AddGridTB(g, Format(.QB.ATTS, ""), w, 1, 2, "BR", 16, 1)
                        AddGridTB(g, "SCR", w, 2, 1, "C", 16, 1, , , "H-SCR")
                        AddGridTB(g, "SNK", w, 3, 1, "C", 16, 1, , , "H-SNK")
                        AddGridTB(g, Format(fRoundMe0(.QBRB.Runs), ""), w, 2, 2, "BR", 16, 1)
                        ' Sneak is shown as a letter: 1 gives "a" and 3 gives "c".
                        AddGridTB(g, Format(Chr(96 + .QBRB.Sneak), ""), w, 3, 2, "BR", 16, 1)
                        AddGridTB(g, "INT", w, 1, 3, "C", 16, 1, , , "H-INT")
                        AddGridTB(g, "HUR", w, 1, 4, "C", 16, 1, , , "H-HUR")
                        ' The INT figure is the CGF adjustment from fGetINTCGF plus the rounded QB
                        ' Intercept rating less the defense's Intercept and the weather term. For
                        ' example, 40 - 5 - 2 plus an adjustment of 1 shows 34.
                        Dim iTemp As Single = fGetINTCGF(iT)
                        Dim iW As Single = glGame(glGlobal.RTSGame).Weather(5, 0)
                        Dim iD As Single = glGame(glGlobal.RTSGame).Teams(1 - iT).Ratings.Intercept
                        Dim iInt As Single = iTemp + fRoundMe0(.QB.Intercept - iD - iW)
                        Dim iHUR As Integer = CInt(.QB.HUR)
                        AddGridTB(g, Format(iInt, ""), w, 2, 3, "CB", 30, 2)
                        AddGridTB(g, Format(iHUR, ""), w, 2, 4, "CB", 30, 2)
                        AddGridTB(g, "SCR", w, 1, 5, "L", 16, 1, , , "H-PASSSCR")
                        AddGridTB(g, "SEC R", w, 2, 5, "L", 16, 1, , , "H-SECR")
                        AddGridTB(g, "SACK", w, 3, 5, "L", 16, 1, , , "H-SACK")
                        AddGridTB(g, Format(.QB.SCR, ""), w, 1, 6, "BR", 16, 1)
                        Dim iAdj As Single = glGame(glGlobal.RTSGame).Teams(1 - iT).Ratings.Sack
                        ' SACK is 101 minus the QB's Sack rating net of the defense's Sack rating,
                        ' and SEC R is what remains of 100 after SACK and SCR. For example, Sack
                        ' 95 against 3 gives 101 - 92 = 9, and with SCR 20, SEC R is 71.
                        Dim iSack As Integer = fRoundMe0(101 - (.QB.Sack - iAdj))
                        Dim iSecR As Integer = 100 - iSack - .QB.SCR
                        AddGridTB(g, Format(iSecR, ""), w, 2, 6, "BR", 16, 1)
                        AddGridTB(g, Format(iSack, ""), w, 3, 6, "BR", 16, 1)
                    End If
                    With glGame(glGlobal.RTSGame)
                        ' The override buttons appear only on a defensive view that shows keys, on
                        ' fourth down, when glGlobalOpt.AIOverRide is on, the offense has AIOff
                        ' set and the defense does not have AIDef set.
                        If glGlobalOpt.AIOverRide = True And bDef = True And bNoShow = False And .Down = 4 And .Teams(.Poss).AIOff = True And .Teams(1 - .Poss).AIDef = False Then
                            Dim stkq As New StackPanel
                            stkq.Orientation = Orientation.Vertical
                            stkq.VerticalAlignment = VerticalAlignment.Center
                            Grid.SetColumn(stkq, 10)
                            Grid.SetRowSpan(stkq, 5)
                            g.Children.Add(stkq)
                            stkq.Children.Add(AddButton("Punt", "AIPUNT", 98, 0, 0, True, False, True, False, 1, 0, , 1, False, True, , , 1, "B-AIPUNT"))
                            If fCanFG() = True Then stkq.Children.Add(AddButton("FG", "AIFG", 98, 0, 0, True, False, True, False, 1, 0, , 1, False, True, , , 1, "B-AIFG"))
                        End If
                    End With
                    ' Play-calling cells are yellow and stack down column 11 starting at row 0,
                    ' and xstart moves down one row for each choice added.
                    If glGame(glGlobal.RTSGame).PCall = True Then
                        xstart = 0
                        bkg = New SolidColorBrush(glSkin.Yellow)
                        'First Check for game changing stuff
                        With glGA(glGlobal.RTSGame)
                            ' The "HM" choice is offered in quarters 2 and 4, and in quarter 5
                            ' outside playoffs, with 8 seconds or less left and the ball between
                            ' the 31 and the 69.
                            If mTestPC = True Or ((.Quarter = 2 Or .Quarter = 4 Or (.Quarter = 5 And glSeasonOpt.Playoff = False)) And glGame(glGlobal.RTSGame).Seconds <= 8 And (glGame(glGlobal.RTSGame).YardLine < 70 And glGame(glGlobal.RTSGame).YardLine > 30)) Then AddGridTB(g, "HM", bkg, xstart, 11, "C", 16, 1, 1, "HM", "HM", 99) : xstart = xstart + 1
                        End With
                        'End game changing
                        If mTestPC = True Or glGame(glGlobal.RTSGame).ToGo = 1 Or glGame(glGlobal.RTSGame).YardLine = 99 Then
                            Dim sTemp As String = "SN"
                            If .QBRB.Sneak > 0 Then AddGridTB(g, sTemp, bkg, xstart, 11, "C", 16, 1, 1, "SN", "SN", 99) : xstart = xstart + 1
                        End If
                        'QBK
                        With glGame(glGlobal.RTSGame)
                            ' And binds tighter than Or, so mTestPC alone is enough; otherwise
                            ' kneeling needs SlowDown, the Kneel rule and the ball past the 1, or
                            ' past the 2 for college.
                            If .WildCat = False And (mTestPC = True Or .SlowDown(.Poss) And glSeasonRules.Kneel = True And ((.YardLine > 1 And glUserOpt.College = False) Or (.YardLine > 2 And glUserOpt.College = True))) Then
                                AddGridTB(g, "KN", bkg, xstart, 11, "C", 16, 1, 1, "KN", "KN", 99)
                                xstart = xstart + 1
                            End If
                            If .WildCat = False And (mTestPC = True Or .Down < 4) Then
                                ' xstart is advanced before "Qck K" is placed, leaving an empty
                                ' row above it.
                                xstart = xstart + 1
                                AddGridTB(g, "Qck K", bkg, xstart, 11, "C", 16, 1, 1, "QK", "QK", 99)
                                xstart = xstart + 1
                            End If
                            Dim stkq As New StackPanel
                            stkq.Orientation = Orientation.Vertical
                            stkq.VerticalAlignment = VerticalAlignment.Center
                            Grid.SetColumn(stkq, 10)
                            Grid.SetRowSpan(stkq, 5)
                            g.Children.Add(stkq)
                            ' Hurry controls replace pace controls in quarter 2 with 300 seconds
                            ' or less, in quarter 3 when Hurry3 is set, in all of quarter 4, and
                            ' in quarter 5 with 300 seconds or less outside playoffs.
                            If mTestPC = True Or (glGA(glGlobal.RTSGame).Quarter = 2 And .Seconds <= 300) Or (glGA(glGlobal.RTSGame).Quarter = 3 And glGlobalOpt.Hurry3 = True) Or glGA(glGlobal.RTSGame).Quarter = 4 Or (glGA(glGlobal.RTSGame).Quarter = 5 And .Seconds <= 300 And glSeasonOpt.Playoff = False) Then
                                stkq.Children.Add(AddButton("HU", "HU", 98, 0, 0, True, .Hurry(iT), True, False, 1, 0, , 1, False, , , False, 1, "B-HU"))
                                ' SHU needs the clock at or below glOptions.SHU, and it is never
                                ' offered in quarter 3.
                                If mTestPC = True Or .Seconds <= glOptions.SHU And glGA(glGlobal.RTSGame).Quarter <> 3 Then stkq.Children.Add(AddButton("SHU", "SHU", 98, 0, 0, True, .sHurry(iT), True, False, 1, 0, , 1, False, , , False, 1, "B-SHU"))
                                stkq.Children.Add(AddButton("SD", "SD", 98, 0, 0, True, .SlowDown(iT) <> 0, True, False, 1, 0, , 1, False, , , False, 1, "B-SD"))
                                ' Inside the hurry window any pace choice is reset, so Fast or
                                ' Slow does not carry over while hurry controls are showing.
                                .Pace(.Poss) = 0
                            Else
                                If glGlobalOpt.Pace = True Or mTestPC = True Then
                                    stkq.Children.Add(AddButton("Fast", "Pace+", 98, 0, 0, True, .Pace(iT) = 1, True, False, 1, 0, , 1, , , True, , 1, "B-Pace+"))
                                    stkq.Children.Add(AddButton("Slow", "Pace-", 98, 0, 0, True, .Pace(iT) = -1, True, False, 1, 0, , 1, , , True, , 1, "B-Pace-"))
                                End If
                            End If
                            'option Play
                            If mTestPC = True Or (glSeasonOpt.OptionPlay = True And .WildCat = False) Then
                                ' Option buttons need the season option, no Wildcat, a QB with
                                ' running plays (RPG above 0), and the ball short of the 98. They
                                ' show 1 or 2 as selected from .OptionPlay.
                                If mTestPC = True Or (.Players(.Poss).Players(.QB(.Poss)).RB.RPG > 0 And .YardLine < 98) Then
                                    stkq = New StackPanel
                                    stkq.Orientation = Orientation.Vertical
                                    stkq.VerticalAlignment = VerticalAlignment.Center
                                    Grid.SetColumn(stkq, 9)
                                    Grid.SetRowSpan(stkq, 5)
                                    g.Children.Add(stkq)
                                    stkq.Children.Add(AddButton("Opt-Q", "Opt-Q", 98, 0, 0, True, .OptionPlay = 1, True, False, 1, 0, , 1, , , True, , 1, "B-OptQ"))
                                    stkq.Children.Add(AddButton("Opt-R", "Opt-R", 98, 0, 0, True, .OptionPlay = 2, True, False, 1, 0, , 1, , , True, , 1, "B-OptR"))
                                End If
                            End If
                        End With
                    End If
                End If
            End With
        End With
    End Sub

    ''' <summary>
    ''' Reports whether the quarterback now on the field differs from the one in the possessing
    ''' team's most recent relevant play. It walks glGA play-by-play entries backwards from Count -
    ''' 2 down to 1, so the newest entry and entry 0 are never examined. The first entry of the
    ''' possessing team whose play type is in the listed set decides the answer. For example, if
    ''' that entry's LastQB is 512 and the current QB's UID is 640, it returns True. If no entry
    ''' qualifies, it returns False.
    ''' </summary>
    Public Function fISNewQB() As Boolean
        Dim iTeam As Integer = glGame(glGlobal.RTSGame).Poss
        Dim iQB As Integer = glGame(glGlobal.RTSGame).Players(iTeam).Players(glGame(glGlobal.RTSGame).QB(iTeam)).UID
        For i As Integer = glGA(glGlobal.RTSGame).GAPBP.Count - 2 To 1 Step -1
            With glGA(glGlobal.RTSGame).GAPBP(i)
                If .Team = iTeam Then
                    Select Case .Play
                        Case 1 To 6, 11, 12, 13, 17, 23, 24, 26, 37
                            If .LastQB <> iQB Then
                                Return True
                            Else
                                Return False
                            End If
                        Case Else
                    End Select
                End If
            End With
        Next
        Return False
    End Function

#End Region

#Region "RB Play"

    ''' <summary>
    ''' Draws the running-backs table in row 8 of g_playcall, one row per back and then, if he runs,
    ''' a row for the quarterback. It counts those rows in mNoRB for ShowRecPlay. Each row shows
    ''' rest, name, position, attempts left, whack letter, adjusted run rating, fumble rating,
    ''' long-gain value and option data. When play calling is on, the picked backs also get yellow
    ''' choice cells: OR and IR or RN, DW, SY, option roles and OP.
    ''' </summary>
    Public Sub ShowRBPlay(ByVal iT As Integer, ByVal bDef As Boolean, ByVal bNoShow As Boolean)
        Dim bThreeTE As Boolean = False
        mNoRB = 0
        With glGame(glGlobal.RTSGame)
            If .Teams(iT).AIOff = False And .Teams(iT).Y50 = False And glSeasonOpt.TE3 = True Then
                If iT = .Poss Then
                    If .Formation(.Poss, 1) = 2 Then
                        If .Formation(.Poss, 2) = 2 Then
                            If .Formation(.Poss, 3) = 0 Then
                                If .TE3(.Poss) = False Then
                                    bThreeTE = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End With
        ' The table grid starts with a single header row, and rows are added as backs are listed.
        ' Column 1 holds names at 10 star, and a defensive view widens column 0 to 3 star for the
        ' key buttons.
        Dim brd As New Border
        Dim g As New Grid
        brd.Child = g
        SetGrid(g, 1, 14, , "292222222222222222")
        g.ColumnDefinitions(1).Width = New GridLength(10, GridUnitType.Star)
        If bDef = True Then g.ColumnDefinitions(0).Width = New GridLength(3, GridUnitType.Star)
        Grid.SetRow(brd, 8)
        Grid.SetColumnSpan(brd, 18)
        glSeasonW.g_playcall.Children.Add(brd)
        brd.BorderBrush = New SolidColorBrush(glSkin.Fore)
        brd.BorderThickness = New Thickness(0)
        brd.Margin = New Thickness(0)
        brd.Padding = New Thickness(0)

        With glGame(glGlobal.RTSGame)
            '***Common
            Dim iT2 As Integer = .Teams(iT).Plays
            Dim iRow As Integer = 0
            AddGridTB(g, "Running Backs", glGlobal.hbrush, iRow, 1, "LB", 16, 1, 6)
            ' The leading "*" gives an empty first label, so "CG", "WH", "RT", "FM" and "LG" land
            ' on columns 3 to 7 above their data and column 2 stays blank over the position codes.
            Dim arr() As String = Split("*CG*WH*RT*FM*LG", "*")
            ' Inside the 3 yard line, and only on the offense's own view, the third label changes
            ' to "SY".
            If .YardLine > 97 And iT = .Poss Then arr = Split("*CG*WH*SY*FM*LG", "*")
            For i As Integer = 0 To UBound(arr)
                AddGridTB(g, arr(i), glGlobal.hbrush, iRow, 2 + i, "RB", 16, 1, , , "HDR-" & arr(i))
            Next
            If glGlobalOpt.Rest = True And bDef = False Then
                AddGridTB(g, "R", glGlobal.hbrush, iRow, 0, "CB", 16, 1, , , "HDR-R")
            End If
            Dim sName As String = ""

            ' The OR and IR headers appear in columns 9 and 10 only when fOutRun is true, the ball
            ' is short of the 98, the view is offensive and no option play is set.
            If fOutRun() = True And .YardLine < 98 And bDef = False And .OptionPlay = 0 Then
                AddGridTB(g, "OR", glGlobal.hbrush, iRow, 9, "RB", 16, 1, , , "HDR-OR")
                AddGridTB(g, "IR", glGlobal.hbrush, iRow, 10, "RB", 16, 1, , , "HDR-IR")
            End If

            AddGridTB(g, "OP", glGlobal.hbrush, iRow, 8, "RB", 16, 1, , , "HDR-OP")
            '***Run RB
            Dim ypp As Single = fGetYPP(1 - iT, 2)
            Dim c As Integer = CInt(-fGetCGF(iT, 2))
            If iT <> .Poss Then ypp = 0
            ' Pass 1 lists backs and pass 2 lists the quarterback, so the QB row always comes
            ' after the backs. Player index 0 is never listed, and players that fGameInjured flags
            ' are skipped.
            For cc As Integer = 1 To 2
                For i2 As Integer = 1 To .Players(iT).Players.Count - 1
                    Dim i As Integer = i2
                    With .Players(iT).Players(i)
                        If fGameInjured(i, iT) = False Then
                            ' On a defensive view, only picked backs and the quarterback are
                            ' listed; on an offensive view, every back that passes the filter is
                            ' listed.
                            If .PickedRB = True Or i = glGame(glGlobal.RTSGame).QB(iT) Or bDef = False Then
                                Dim bt As Brush = New SolidColorBrush(glSkin.Disable)
                                If .InjTemp = 0 Then bt = glGlobal.fBrush
                                Dim bp As Brush = bt
                                ' Picked backs of the team with the ball are yellow on an
                                ' offensive view, unless this side does not control that team, in
                                ' which case the plain brush is used.
                                If (.PickedRB = True) And bDef = False And glGame(glGlobal.RTSGame).Poss = iT Then bp = New SolidColorBrush(glSkin.Yellow)
                                If bDef = False And AmIInternetTeam(glGame(glGlobal.RTSGame).Poss) = False Then bp = bt
                                Dim bContinue As Boolean = False
                                If cc = 1 Then
                                    ' In pass 1 a player needs a position above 0 and either
                                    ' position 1 or 2, running plays, or catches. The quarterback
                                    ' is excluded there even if he qualifies.
                                    If ((.RB.Pos = 1 Or .RB.Pos = 2 Or .RB.RPG > 0 Or .Rec.CPG > 0)) And .RB.Pos > 0 And Not i = glGame(glGlobal.RTSGame).QB(iT) Then bContinue = True
                                Else
                                    If .RB.RPG > 0 And i = glGame(glGlobal.RTSGame).QB(iT) And glGame(glGlobal.RTSGame).WildCat = False Then bContinue = True
                                End If
                                If bContinue = True Then
                                    mNoRB = mNoRB + 1
                                    g.RowDefinitions.Add(New RowDefinition)
                                    iRow = iRow + 1
                                    Dim extra As String = ""
                                    sName = fGetNameP(.UID)
                                    If (.PickedRB = True) And glGame(glGlobal.RTSGame).Poss = iT Then sName = UCase(sName)
                                    ' The name cell is clickable with tag "FM:1:index" only for a
                                    ' healthy back of the team with the ball, in pass 1, on an
                                    ' offensive view, and when this side controls that team. In
                                    ' every other case the tag and the final argument are cleared.
                                    Dim stemp As String = "FM:1:" & Format(i, "")
                                    If glGame(glGlobal.RTSGame).Poss <> iT Then stemp = ""
                                    If .InjNew_Inj = True Then stemp = ""
                                    If bDef = True Then stemp = ""
                                    If cc = 2 Then stemp = ""
                                    If AmIInternetTeam(glGame(glGlobal.RTSGame).Poss) = False Then stemp = ""
                                    Dim iFont As Integer = 99
                                    If stemp = "" Then iFont = 0
                                    AddGridTB(g, sName, bp, iRow, 1, "L" & extra, 16, 1, , stemp, "FM", iFont)
                                    sName = "bbfbrbhb"
                                    extra = ""
                                    If (.PickedRB = True) And glGame(glGlobal.RTSGame).Poss = iT Then sName = UCase(sName)
                                    Dim ss As String = "QB"
                                    ' The two-letter code comes from slicing "bbfbrbhb" by
                                    ' position. Position 3 takes characters 5 and 6, and a picked
                                    ' back's code is in upper case.
                                    If cc = 1 Then ss = Mid(sName, 1 + (.RB.Pos - 1) * 2, 2)
                                    AddGridTB(g, ss, bp, iRow, 2, "R" & extra, 16, 1)
                                    If bDef = True And bNoShow = False Then
                                        stemp = "RK:" & Format(i, "")
                                        ' Key buttons are drawn only on a defensive view that is
                                        ' not bNoShow. Each "RK:index" button is kept in mKey and
                                        ' placed in column 0 of the back's row.
                                        mKey.Add(AddButton("RK", stemp, 999, iRow, 0, True, , , , , , CInt(glSeasonW.ActualWidth / 40), 1))
                                        g.Children.Add(mKey(mKey.Count - 1))
                                    End If
                                    'rest
                                    If glGlobalOpt.Rest = True And bDef = False And cc = 1 Then
                                        Dim iPlays As Integer = .Plays
                                        Dim iMorePct As Integer = 0
                                        ' iMorePct is the back's plays as a whole percent of the
                                        ' team's plays, and it stays 0 before the team has run any
                                        ' plays. For example, 45 plays of 50 gives 90.
                                        If iT2 > 0 Then iMorePct = CInt(Int((iPlays * 100) / iT2))
                                        bp = glGlobal.hbrush
                                        ' The rest cell appears only while rest is still owed,
                                        ' that is, while Rest_Plays exceeds the plays the back has
                                        ' sat out. For example, Rest_Plays 10 with 50 team plays
                                        ' and 45 by the back shows 5.
                                        If .Rest_Plays - (iT2 - iPlays) > 0 Then
                                            extra = Format(.Rest_Plays - (iT2 - iPlays), "")
                                            Dim bBack As Boolean = False
                                            Dim bUp As Boolean = False
                                            If iT2 - iPlays >= .Rest_Plays Then
                                                bp = New SolidColorBrush(glSkin.Green)
                                            ElseIf iMorePct > glOptions.Rest_Pct - 5 Then
                                                bp = New SolidColorBrush(glSkin.Yellow)
                                                bBack = True
                                                If iT2 > glGame(glGlobal.RTSGame).RestBase Then
                                                    bp = New SolidColorBrush(glSkin.Red)
                                                ElseIf iMorePct > glOptions.Rest_Pct Then
                                                    bp = New SolidColorBrush(glSkin.Orange)
                                                    bUp = True
                                                End If
                                            End If
                                            ' Under 30 team plays, the warning background is
                                            ' dropped and the figure is shown in the plain brush.
                                            If iT2 < 30 Then bBack = False : bp = glGlobal.fBrush
                                            If .InjNew_Inj = True Then
                                                bp = New SolidColorBrush(glSkin.Disable)
                                            ElseIf bBack = True Then
                                                ' Warning levels draw a colored block behind the
                                                ' cell. The text is black on orange and white on
                                                ' yellow or red so that it stays readable.
                                                Dim bRecBorder As New Border
                                                bRecBorder.HorizontalAlignment = Windows.HorizontalAlignment.Center
                                                bRecBorder.Width = glSeasonW.g_playcall.ActualWidth / 30
                                                bRecBorder.Margin = New Thickness(0)
                                                bRecBorder.VerticalAlignment = Windows.VerticalAlignment.Stretch
                                                bRecBorder.Background = bp
                                                bRecBorder.BorderThickness = New Thickness(0)
                                                bRecBorder.BorderBrush = Brushes.White
                                                If bUp = True Then
                                                    bp = New SolidColorBrush(Colors.Black)
                                                Else
                                                    bp = New SolidColorBrush(Colors.White)
                                                End If
                                                g.Children.Add(bRecBorder)
                                                Grid.SetRow(bRecBorder, iRow)
                                                Grid.SetColumn(bRecBorder, 0)
                                            End If
                                            ' A "*" marks a back whose Rest_Plays equals half of
                                            ' glOptions.Rest_Rested.
                                            If .Rest_Plays = glOptions.Rest_Rested / 2 Then extra = "*" & extra
                                            If .InjNew_Inj = True Then bp = New SolidColorBrush(glSkin.Disable)
                                            AddGridTB(g, extra, bp, iRow, 0, "C", 16, 1)
                                        End If
                                    End If
                                    'atts
                                    Dim inorun As Integer = 0
                                    ' Runs already made come from the game stats, Data(10) of the
                                    ' back's stat record. fGetQBCalled overrides that count
                                    ' whenever it returns 0 or more.
                                    If .StatID > 0 Then inorun = glGA(glGlobal.RTSGame).GAStats(.StatID).Data(10)
                                    Dim iTemp As Integer = fGetQBCalled(.UID, iT)
                                    If iTemp > -1 Then inorun = iTemp
                                    bp = glGlobal.fBrush
                                    extra = Format(.RB.RPG - inorun, "")
                                    ' Runs left is RPG minus runs made. A negative result on a
                                    ' healthy back gets a red block behind column 3; for example,
                                    ' RPG 12 with 14 runs shows -2 in white on red.
                                    If .RB.RPG - inorun < 0 And .InjNew_Inj = False Then
                                        Dim bRecBorder As New Border
                                        bRecBorder.HorizontalAlignment = Windows.HorizontalAlignment.Right
                                        bRecBorder.Width = glSeasonW.g_playcall.ActualWidth / 30
                                        bRecBorder.Margin = New Thickness(0)
                                        bRecBorder.VerticalAlignment = Windows.VerticalAlignment.Stretch
                                        bRecBorder.Background = New SolidColorBrush(glSkin.Red)
                                        bRecBorder.BorderThickness = New Thickness(0)
                                        bRecBorder.BorderBrush = Brushes.White
                                        bp = New SolidColorBrush(Colors.White)
                                        g.Children.Add(bRecBorder)
                                        Grid.SetRow(bRecBorder, iRow)
                                        Grid.SetColumn(bRecBorder, 3)
                                    End If
                                    ' A "g" is added for a back flagged SeasonRB whose RPGS is 1.
                                    If .SeasonRB = True And .RB.RPGS = 1 Then extra = extra & "g"
                                    If .InjNew_Inj = True Then bp = New SolidColorBrush(glSkin.Disable)
                                    AddGridTB(g, extra, bp, iRow, 3, "R", 16, 1)

                                    'RATINGS
                                    bp = glGlobal.fBrush
                                    If .InjNew_Inj = True Then bp = New SolidColorBrush(glSkin.Disable)
                                    Dim newrat As Single = .RB.Rat
                                    ' Inside the 3 yard line, the base run rating is replaced with
                                    ' a goal-line value.
                                    If glGame(glGlobal.RTSGame).YardLine > 97 Then
                                        If cc = 2 Then
                                            Dim iT2s As Integer = .QBRB.Sneak
                                            newrat = 1 + ((6 - iT2s) * 5)
                                            ' For the quarterback row only this If decides the
                                            ' value: 6 with no sneak rating, otherwise 24 - 3 *
                                            ' Sneak, so Sneak 3 gives 15.
                                            If iT2s = 0 Then
                                                newrat = 6
                                            Else
                                                newrat = 24 - (3 * iT2s)
                                            End If
                                        Else
                                            ' For backs, RatTD works the same way: 0 gives 6, and
                                            ' RatTD 4 gives 24 - 12 = 12.
                                            If .RB.RatTD = 0 Then newrat = 6 Else newrat = 24 - (3 * .RB.RatTD)
                                        End If
                                    End If
                                    Dim newLGT As Integer = .RB.LGR
                                    ' RecalcRB receives the working rating and long-gain value
                                    ' before the fatigue and red-play reductions below are
                                    ' applied.
                                    RecalcRB(i, iT, newrat, newLGT)

                                    ' A fatigued back loses 5 rating points, and a long-gain value
                                    ' above 2 is halved, rounding up, with a floor of 2. For
                                    ' example, 7 becomes 4 and 3 becomes 2.
                                    If fIsFatigued(iT, i) = True Then
                                        If newLGT > 2 Then
                                            newLGT = CInt(Int((newLGT + 1) / 2))
                                            If newLGT < 2 Then newLGT = 2
                                        End If
                                        newrat = newrat - 5
                                    Else
                                        ' Without fatigue, each red play costs one rating point,
                                        ' up to 5.
                                        Dim tempRP As Single = .RedPlays
                                        If tempRP > 5 Then tempRP = 5
                                        If tempRP > 0 Then newrat = newrat - tempRP
                                    End If

                                    ' Players whose trimmed sName is "Blocking Back" get only
                                    ' name, position, rest and attempts; every rating column is
                                    ' left empty.
                                    If Not Trim(.sName) = "Blocking Back" Then

                                        ' The RT figure is the working rating plus the defense's
                                        ' RunDef, the yards-per-play term and the CGF term,
                                        ' rounded. Outside the 3 yard line, a "*" marks RatA = 1.
                                        extra = Format(fRoundMe0(newrat + glGame(glGlobal.RTSGame).Teams(1 - iT).Ratings.RunDef + ypp + c), "")
                                        If glGame(glGlobal.RTSGame).YardLine < 98 Then
                                            If .RB.RatA = 1 Then extra = "*" & extra
                                        End If
                                        AddGridTB(g, extra, bp, iRow, 5, "R", 16, 1)
                                        bp = glGlobal.fBrush
                                        If .InjNew_Inj = True Then bp = New SolidColorBrush(glSkin.Disable)
                                        extra = ""
                                        Dim c1 As Integer = 0
                                        ' c1 is the clutch shift on fumbles. It is negative for
                                        ' the clutch team and positive for the other, using the
                                        ' same ClutchDiff times ClutchFumbMult as the header.
                                        If glGame(glGlobal.RTSGame).Clutch = True Then
                                            If glGame(glGlobal.RTSGame).ClutchTeam = iT Then
                                                c1 = CInt(-(glGame(glGlobal.RTSGame).ClutchDiff * glOptions.ClutchFumbMult))
                                            Else
                                                c1 = CInt((glGame(glGlobal.RTSGame).ClutchDiff * glOptions.ClutchFumbMult))
                                            End If
                                        End If
                                        ' The FM column is filled only with individual fumbles on.
                                        ' A back with his own Fumble value (above -1) uses his
                                        ' FumbRat; the quarterback row and backs without one use
                                        ' the team formula from the header.
                                        If glGlobalOpt.IndFumble = True Then
                                            If .RB.Fumble > -1 And cc = 1 Then
                                                extra = Format(fRoundMe0(.RB.FumbRat + glGame(glGlobal.RTSGame).Teams(1 - iT).Ratings.DefFumb + c1), "")
                                            Else
                                                extra = Format(fRoundMe0(glGame(glGlobal.RTSGame).Teams(iT).Ratings.OffFumb + glTeamDB(glGA(glGlobal.RTSGame).TeamID(iT)).FumbleAdj + glGame(glGlobal.RTSGame).Teams(1 - iT).Ratings.DefFumb + c1), "")
                                            End If
                                        End If
                                        AddGridTB(g, extra, bp, iRow, 6, "R", 16, 1)
                                        '*****Whack
                                        extra = ""
                                        bp = glGlobal.fBrush
                                        If .InjNew_Inj = True Then bp = New SolidColorBrush(glSkin.Disable)
                                        Dim iH As Integer
                                        ' Whack values from 1 to 5 show as letters "a" to "e", and
                                        ' anything else leaves the cell blank. Inside the 3 yard
                                        ' line, fAdjWHSY is used and a value above RatTD gets a
                                        ' red block.
                                        If glGame(glGlobal.RTSGame).YardLine > 97 Then
                                            iH = fAdjWHSY(i, iT, (cc = 2))
                                            If iH < 1 Or iH > 5 Then
                                                extra = ""
                                            Else
                                                extra = extra & Chr(96 + iH)
                                                If iH > .RB.RatTD And .InjNew_Inj = False Then 'red brush rating
                                                    Dim bRecBorder As New Border
                                                    bRecBorder.HorizontalAlignment = Windows.HorizontalAlignment.Right
                                                    bRecBorder.Width = glSeasonW.g_playcall.ActualWidth / 30
                                                    bRecBorder.Margin = New Thickness(0)
                                                    bRecBorder.VerticalAlignment = Windows.VerticalAlignment.Stretch
                                                    bRecBorder.Background = New SolidColorBrush(glSkin.Red)
                                                    bRecBorder.BorderThickness = New Thickness(1)
                                                    bRecBorder.BorderBrush = Brushes.White
                                                    bp = New SolidColorBrush(Colors.White)
                                                    g.Children.Add(bRecBorder)
                                                    Grid.SetRow(bRecBorder, iRow)
                                                    Grid.SetColumn(bRecBorder, 4)
                                                End If
                                            End If
                                        Else
                                            ' Elsewhere fAdjWH is used, and the red block needs
                                            ' the value to exceed both the back's WH and RatTD.
                                            iH = fAdjWH(i, iT, (cc = 2))
                                            If iH < 1 Or iH > 5 Then
                                                extra = ""
                                            Else
                                                extra = extra & Chr(96 + iH)
                                                If iH > .RB.WH Then
                                                    If iH > .RB.RatTD And .InjNew_Inj = False Then 'red brush rating
                                                        Dim bRecBorder As New Border
                                                        bRecBorder.HorizontalAlignment = Windows.HorizontalAlignment.Right
                                                        bRecBorder.Width = glSeasonW.g_playcall.ActualWidth / 30
                                                        bRecBorder.Margin = New Thickness(0)
                                                        bRecBorder.VerticalAlignment = Windows.VerticalAlignment.Stretch
                                                        bRecBorder.Background = New SolidColorBrush(glSkin.Red)
                                                        bRecBorder.BorderThickness = New Thickness(0)
                                                        bRecBorder.BorderBrush = Brushes.White
                                                        bp = New SolidColorBrush(Colors.White)
                                                        g.Children.Add(bRecBorder)
                                                        Grid.SetRow(bRecBorder, iRow)
                                                        Grid.SetColumn(bRecBorder, 4)
                                                    End If
                                                End If
                                            End If
                                        End If
                                        AddGridTB(g, extra & " ", bp, iRow, 4, "R", 16, 1)


                                        bp = glGlobal.fBrush
                                        If .InjNew_Inj = True Then bp = New SolidColorBrush(glSkin.Disable)
                                        ' For a fatigued back, the long-gain value is recomputed
                                        ' from the raw LGR as Int((1 + LGR) / 2) whenever the
                                        ' working value is above 2.
                                        If fIsFatigued(iT, i) = True Then
                                            If newLGT > 2 Then newLGT = CInt(Int((1 + .RB.LGR) / 2))
                                        End If
                                        extra = Format(newLGT, "")
                                        ' A "d" is added when LGRD is 1 and the long-gain value is
                                        ' above 3.
                                        If .RB.LGRD = 1 And newLGT > 3 Then extra = extra & "d"
                                        AddGridTB(g, extra, bp, iRow, 7, "R", 16, 1)
                                        ' When the back is not a play-calling choice, column 8
                                        ' shows his option data as text. For example, OptionP 3,
                                        ' OptionY 2 and OptionF 4 give "3B-4".
                                        If glGame(glGlobal.RTSGame).PCall = False Or .PickedRB = False Or bDef = True Then
                                            If .RB.OptionF > 0 Then
                                                extra = Format(.RB.OptionP, "")
                                                extra = extra & Chr(64 + .RB.OptionY)
                                                extra = extra & "-" & Format(.RB.OptionF, "")
                                            Else
                                                extra = ""
                                            End If
                                            AddGridTB(g, extra, bp, iRow, 8, "R", 16, 1)
                                        End If

                                        'option pick
                                        If glGame(glGlobal.RTSGame).PCall = True And .InjNew_Inj = False And (.PickedRB = True Or cc = 2) Then
                                            bp = New SolidColorBrush(glSkin.Yellow)
                                            ' During an option play, backs with a position above 2
                                            ' get one role cell: "Trailing RB" when OptionPlay is
                                            ' 1 and "Ball Carrier" otherwise.
                                            If glGame(glGlobal.RTSGame).OptionPlay > 0 And cc = 1 Then
                                                If .RB.Pos > 2 Then
                                                    If glGame(glGlobal.RTSGame).OptionPlay = 1 Then
                                                        AddGridTB(g, "Trailing RB", bp, iRow, 10, "L", 16, 1, 5, "TR:" & Format(i, ""), "TR", 99)
                                                    Else
                                                        AddGridTB(g, "Ball Carrier", bp, iRow, 10, "L", 16, 1, 5, "BC:" & Format(i, ""), "BC", 99)
                                                    End If
                                                End If
                                            Else
                                                If Not (cc = 2 And glGame(glGlobal.RTSGame).OptionPlay > 0) Then
                                                    If glGame(glGlobal.RTSGame).YardLine < 98 Then
                                                        ' Short of the 98, a pass-1 back gets OR and IR
                                                        ' cells when the team is hurrying or slowing down,
                                                        ' or when fOutRun is true, and a single RN cell
                                                        ' otherwise. With fOutRun, OR and IR show numbers
                                                        ' built from RatO and RatI in the same way as the RT
                                                        ' figure.
                                                        If (cc = 1 And (glGame(glGlobal.RTSGame).Hurry(iT) = True Or glGame(glGlobal.RTSGame).SlowDown(iT) Or fOutRun() = True)) Then
                                                            extra = "OR"
                                                            If fOutRun() = True Then
                                                                newrat = .RB.RatO
                                                                RecalcRB(i, iT, newrat, newLGT)
                                                                extra = Format(fRoundMe0(newrat + glGame(glGlobal.RTSGame).Teams(1 - iT).Ratings.RunDef + ypp + c), "")
                                                            End If
                                                            AddGridTB(g, extra, bp, iRow, 9, "R", 16, 1, 1, "OR:" & Format(i, ""), "OR", 99)
                                                            extra = "IR"
                                                            If fOutRun() = True Then
                                                                newrat = .RB.RatI
                                                                RecalcRB(i, iT, newrat, newLGT)
                                                                extra = Format(fRoundMe0(newrat + glGame(glGlobal.RTSGame).Teams(1 - iT).Ratings.RunDef + ypp + c), "")
                                                            End If
                                                            AddGridTB(g, extra, bp, iRow, 10, "R", 16, 1, 1, "IR:" & Format(i, ""), "IR", 99)
                                                        Else
                                                            extra = "RN"
                                                            AddGridTB(g, extra, bp, iRow, 9, "R", 16, 1, 1, "RN:" & Format(i, ""), "RN", 99)
                                                        End If
                                                        ' The DW choice is added in column 11 for every
                                                        ' listed row that reaches this branch.
                                                        extra = "DW"
                                                        AddGridTB(g, extra, bp, iRow, 11, "R", 16, 1, 1, "DW:" & Format(i, ""), "DW", 99)
                                                    Else
                                                        ' Inside the 3 yard line, the only run choice is SY
                                                        ' in column 9.
                                                        extra = "SY"
                                                        AddGridTB(g, extra, bp, iRow, 9, "R", 16, 1, 1, "SY:" & Format(i, ""), "SY", 99)
                                                    End If
                                                End If
                                            End If
                                            If .RB.OptionF > 0 Then
                                                extra = Format(.RB.OptionP, "")
                                                extra = extra & Chr(64 + .RB.OptionY)
                                                extra = extra & "-" & Format(.RB.OptionF, "")
                                            Else
                                                extra = ""
                                            End If
                                            iFont = 99
                                            If extra = "" Then iFont = 0
                                            ' The OP cell gets its "OP:index" tag only for a
                                            ' healthy picked back with option data. Otherwise it
                                            ' is placed without a tag.
                                            If glGame(glGlobal.RTSGame).PCall = True And .InjNew_Inj = False And .PickedRB = True And extra <> "" Then
                                                AddGridTB(g, extra, bp, iRow, 8, "R", 16, 1, 1, "OP:" & Format(i, ""), "OP", iFont)
                                            Else
                                                AddGridTB(g, extra, bp, iRow, 8, "R", 16, 1, 1, , "OP", iFont)
                                            End If
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
            Next
            ' The table border spans as many g_playcall rows as the table has rows, header
            ' included.
            Grid.SetRowSpan(brd, iRow + 1)
        End With
    End Sub

    ''' <summary>
    ''' Decides whether the user may call the play for team iT, storing the answer in .PCall and a
    ''' copy in .PCallXP. bInGame is returned as the game's ShowDef flag, cleared when a play is in
    ''' progress against an AI defense. The rules run in order and a later one can override an
    ''' earlier one: only the Wildcat and three-TE checks can turn play calling back on, and every
    ''' check after them can only turn it off.
    ''' </summary>
    Public Sub IsPlayCall(ByRef bInGame As Boolean, ByVal iT As Integer)
        With glGame(glGlobal.RTSGame)
            ' Play calling starts enabled exactly when the defensive display (ShowDef) is off.
            .PCall = Not .ShowDef
            bInGame = .ShowDef
            If .BlockPC = True Then .PCall = False
            ' These formation checks run only while no extra point is pending. Play calling needs
            ' a quarterback and exactly 5 players across the three formation slots.
            If .Play.NeedXP = False Then
                If .QB(.Poss) = 0 Then .PCall = False
                If .Formation(.Poss, 1) + .Formation(.Poss, 2) + .Formation(.Poss, 3) <> 5 Then .PCall = False
                .WildCat = False
                ' A 3 + 3 split, 6 in all, is the Wildcat. It turns play calling back on, past the
                ' count-of-5 rule, unless play calling is blocked or the season option is off.
                If .Formation(.Poss, 1) = 3 And .Formation(.Poss, 2) + .Formation(.Poss, 3) = 3 Then
                    If glSeasonOpt.Wildcat = True And .BlockPC = False Then .WildCat = True : .PCall = True
                End If
                ' A 2 + 2 + 0 formation with three tight ends chosen also re-enables play calling.
                ' Any other formation clears the three-TE choice.
                If .Formation(.Poss, 1) = 2 And .Formation(.Poss, 2) = 2 And .Formation(.Poss, 3) = 0 Then
                    If .TE3(.Poss) = True And .BlockPC = False Then .PCall = True
                Else
                    .TE3(.Poss) = False
                End If
            End If
            If glInternet.PlayBlock = True Then .PCall = False
            If .PlayInProgress = True Then If .Teams(1 - .Poss).AIDef = True Then bInGame = False
            ' On either end of an online game, only the local side's team may call plays, and only
            ' while it has the ball.
            If glInternet.AmIClient = True Then
                If glInternet.ClientTeam = iT Then
                    If Not iT = .Poss Then .PCall = False
                Else
                    .PCall = False
                End If
            End If
            If glInternet.AmIServer = True Then
                If glInternet.ServerTeam = iT Then
                    If Not iT = .Poss Then .PCall = False
                Else
                    .PCall = False
                End If
            End If
            If .Viewing = True Then .PCall = False
            If .AllOver = True Then .PCall = False
            If .PlayInProgress = True Then .PCall = False
            If .Teams(iT).AIOff = True Then .PCall = False
            If Not iT = .Poss Then .PCall = False
            ' The copy is taken before the extra-point and network-wait rules, so PCallXP can
            ' allow the XP kick choice in ShowKickPlay while PCall stays off.
            .PCallXP = .PCall
            ' When an extra point is pending, play calling stays off unless the PT2 rule is on.
            If .Play.NeedXP = True AndAlso glSeasonRules.PT2 = False Then .PCall = False
            If glInternet.Connected And glInternet.WaitingFor = 6 Then .PCall = False
        End With
    End Sub

#End Region

#Region "Receiver Play"

    ''' <summary>
    ''' Draws the receivers table inside a scroll viewer placed just below the running backs: wide
    ''' receivers, then tight ends, then backs with catches. Each row shows rest, name, position,
    ''' EAR, red-zone rating, catches left, PR letter, long-gain value and five pass-depth values
    ''' with trend marks. With play calling on, picked players also get yellow choice cells for
    ''' depth, EAR, SC, EZ and OP. The strip above the table can hold the 3 TE, In, Out and P/A
    ''' buttons.
    ''' </summary>
    Public Sub ShowRecPlay(ByVal iT As Integer, ByVal bDef As Boolean, ByVal bNoShow As Boolean)
        Dim brd As New Border
        Dim sv As New ScrollViewer
        SetSDCB()
        RegisterName("sv_rec", sv)
        Dim g As New Grid
        brd.Child = g
        sv.Content = brd
        sv.Margin = New Thickness(0)
        sv.Padding = New Thickness(0)
        g.VerticalAlignment = Windows.VerticalAlignment.Top
        sv.VerticalScrollBarVisibility = ScrollBarVisibility.Auto

        ' The grid has 21 columns. Column 1 holds names at 11 star, and a defensive view widens
        ' column 0 to 3 star for key buttons.
        SetGrid(g, 1, 21, , "292222222222222222222")
        g.ColumnDefinitions(1).Width = New GridLength(11, GridUnitType.Star)
        If bDef = True Then g.ColumnDefinitions(0).Width = New GridLength(3, GridUnitType.Star)

        ' The loop runs for columns 8, 10, 12, 14 and 16. Each depth value column gets 1.6 star
        ' and the trend column after it gets 0.4 star.
        For i As Integer = 8 To 16 Step 2
            g.ColumnDefinitions(i).Width = New GridLength(1.6, GridUnitType.Star)
            g.ColumnDefinitions(i + 1).Width = New GridLength(0.4, GridUnitType.Star)
        Next
        ' TENum counts the rows the table will list, players not pre-injured and, on a defensive
        ' view, only picked ones. It is used only to size the scroll viewer.
        Dim TENum As Integer = 0
        With glGame(glGlobal.RTSGame)
            For i As Integer = 1 To .Players(iT).Players.Count - 1
                Dim r As Integer = i
                With .Players(iT).Players(r)
                    If .InjNew_Pre = False Then
                        If bDef = True AndAlso (.PickedRB = False And .PickedRec = False) Then
                        Else
                            If (.Rec.CPG > 0 Or .Rec.EARFreq > 0 Or .Rec.Pos = 5) Then TENum = TENum + 1
                        End If
                    End If
                End With
            Next
            ' The "THIRD TE" row added after the tight ends is counted as well.
            If (bDef = True Or bNoShow = True) And .TE3(.Poss) = True Then TENum = TENum + 1


            'adjust based on rbs
            Grid.SetRow(sv, 10 + mNoRB)
            ' The kicker and punter panels use row 34 regardless of how many rows the tables take
            ' up.
            mSTRow = 34
            Dim stk0 As New StackPanel
            stk0.HorizontalAlignment = HorizontalAlignment.Right
            stk0.Orientation = Orientation.Horizontal
            Grid.SetRow(stk0, 9 + mNoRB)
            Dim bHasTE3 As Boolean = False
            Grid.SetColumnSpan(stk0, 2)
            glSeasonW.g_playcall.Children.Add(stk0)
            If glSeasonOpt.TE3 = True Then
                ' The 3 TE toggle is offered only for a 2 + 2 + 0 formation, when the season
                ' allows it.
                If .Formation(.Poss, 1) = 2 And .Formation(.Poss, 2) = 2 And .Formation(.Poss, 3) = 0 Then
                    stk0.Children.Add(AddButton("3 TE", "TE3", 98, 0, 0, True, .TE3(.Poss), , , 1, 0, CInt(glSeasonW.ActualWidth / 40), 1, , , , , 1, "B-3TE"))
                    bHasTE3 = True
                End If
            End If
            If .PCall = True Then
                ' In and Out appear only in a super-hurry with no extra point pending, in the same
                ' late-game windows as the QB panel's hurry controls.
                If mTestPC = True Or (.sHurry(.Poss) = True AndAlso .Play.NeedXP = False AndAlso ((glGA(glGlobal.RTSGame).Quarter = 2 And .Seconds <= 300) Or (glGA(glGlobal.RTSGame).Quarter = 3 And glGlobalOpt.Hurry3 = True) Or glGA(glGlobal.RTSGame).Quarter = 4 Or (glGA(glGlobal.RTSGame).Quarter = 5 And .Seconds <= 300 And glSeasonOpt.Playoff = False))) Then
                    stk0.Children.Add(AddButton("In", "Pass-In", 98, 0, 0, True, (.Outside = False), , , 1, 0, CInt(glSeasonW.ActualWidth / 40), 1, , , , , 1, "B-PIN"))
                    stk0.Children.Add(AddButton("Out", "Pass-Out", 98, 0, 0, True, .Outside, , , 1, 0, CInt(glSeasonW.ActualWidth / 40), 1, , , , , 1, "B-POUT"))
                End If
                If Not glGame(glGlobal.RTSGame).WildCat = True Then stk0.Children.Add(AddButton("P/A", "PA", 98, 0, 0, True, .PlayAction, , , 1, 0, CInt(glSeasonW.ActualWidth / 40), 1, , , , , 1, "B-PA"))
                bHasTE3 = True
            End If
            ' The strip's row gets one 30th of the window height whenever a button may be in it.
            ' With play calling on, it is sized even when P/A was skipped for the Wildcat.
            If bHasTE3 = True Then glSeasonW.g_playcall.RowDefinitions(9 + mNoRB).Height = New GridLength(glSeasonW.ActualHeight / 30)


            Grid.SetColumnSpan(sv, 18)
            ' The scroll viewer spans TENum + 3 rows, at most 38 - mNoRB - 14. For example, 4 back
            ' rows allow 20, so 9 listed players span 12 rows.
            Dim iRowMax As Integer = 38 - mNoRB - 14
            Dim iRowSpan As Integer = TENum + 3
            If iRowSpan > iRowMax Then iRowSpan = iRowMax
            Grid.SetRowSpan(sv, iRowSpan)
            sv.VerticalAlignment = Windows.VerticalAlignment.Top
            sv.Margin = New Thickness(0)
            sv.Padding = New Thickness(0)
            glSeasonW.g_playcall.Children.Add(sv)
            brd.BorderBrush = New SolidColorBrush(glSkin.Fore)
            brd.BorderThickness = New Thickness(0)
            brd.Margin = New Thickness(0)
            brd.Padding = New Thickness(0)

            Dim iPROD As Integer = 0
            ' Beyond the 79 yard line, every pass value gets the QB's RZP rating plus fGetRZOpt
            ' for the spot. As with ypp, it is zeroed for a team without the ball.
            If .YardLine > 79 Then
                iPROD = CInt(.Players(iT).Players(.QB(iT)).QB.RZP + fGetRZOpt(.YardLine))
            End If
            Dim ypp As Single = fGetYPP(1 - iT, 1)
            Dim c As Single = -fGetCGF(iT, 1)

            If iT <> .Poss Then ypp = 0 : iPROD = 0
            Dim bRUN As Boolean = fGetLastPlay()
            Dim iT2 As Integer = .Teams(iT).Plays
            Dim iRow As Integer = 0
            AddGridTB(g, "Receivers", glGlobal.hbrush, iRow, 1, "LB", 16, 1, 6)
            ' Splitting on "*" gives an empty first label, then CG, PR, ER, RZ and LG on columns 3
            ' to 7, the depth labels on columns 8 to 16 with blanks over the trend columns, and OP
            ' on column 19.
            Dim arr() As String = Split("*CG*PR*ER*RZ*LG*L**ML**M**MS**S***OP", "*")
            For i As Integer = 0 To UBound(arr)
                AddGridTB(g, arr(i), glGlobal.hbrush, iRow, 2 + i, "RB", 16, 1, , , "HDR-" & arr(i))
            Next
            If glGlobalOpt.Rest = True And bDef = False Then
                AddGridTB(g, "R", glGlobal.hbrush, iRow, 0, "CB", 16, 1, , , "HDR-R")
            End If

            If .PCall = True Then SetSDCB()
            Dim iaD(5) As Single
            ' The five depth bases add the QB's PC rating for each depth to the defense's PC.
            ' Depth 1 also adds LPD and depth 2 adds MLPD. Depth 1 feeds the leftmost value
            ' column, 8.
            iaD(1) = .Players(iT).Players(.QB(iT)).QB.PC(1) + .Teams(1 - iT).Ratings.PC + .Teams(1 - iT).Ratings.LPD
            iaD(2) = .Players(iT).Players(.QB(iT)).QB.PC(2) + .Teams(1 - iT).Ratings.PC + .Teams(1 - iT).Ratings.MLPD
            iaD(3) = .Players(iT).Players(.QB(iT)).QB.PC(3) + .Teams(1 - iT).Ratings.PC
            iaD(4) = .Players(iT).Players(.QB(iT)).QB.PC(4) + .Teams(1 - iT).Ratings.PC
            iaD(5) = .Players(iT).Players(.QB(iT)).QB.PC(5) + .Teams(1 - iT).Ratings.PC
            Dim bFirst As Boolean = True
            ' Pass 1 lists RecNos players at receiver position 6, pass 2 those at position 5, and
            ' pass 3 RBNos players with catches. Once any row exists, each later pass starts with
            ' a thin spacer row one 80th of the window high.
            For cc As Integer = 1 To 3
                Dim bb As Integer = (.Teams(iT).RecNos.Count - 1)
                If cc = 3 Then bb = (.Teams(iT).RBNos.Count - 1)
                If cc > 1 And Not bFirst Then
                    g.RowDefinitions.Add(New RowDefinition)
                    g.RowDefinitions(g.RowDefinitions.Count - 1).Height = New GridLength(glSeasonW.ActualHeight / 80)
                    iRow = iRow + 1
                End If
                For i2 As Integer = 1 To bb
                    Dim i As Integer = i2
                    Dim r As Integer
                    Select Case cc
                        Case 1, 2
                            r = .Teams(iT).RecNos.Item(i)
                        Case 3
                            r = .Teams(iT).RBNos.Item(i)
                    End Select
                    With .Players(iT).Players(r)
                        Dim bShowNormal As Boolean = False
                        If fGameInjured(r, iT) = False Then
                            Select Case cc
                                Case 1, 2
                                    bShowNormal = (.Rec.Pos = 7 - cc)
                                    ' On a defensive view, only picked receivers, or picked backs
                                    ' in pass 3, are listed.
                                    If bDef = True AndAlso .PickedRec = False Then bShowNormal = False
                                Case 3
                                    bShowNormal = (.Rec.CPG > 0)
                                    If bDef = True AndAlso .PickedRB = False Then bShowNormal = False
                            End Select
                            Dim bFatigue As Boolean = fIsFatigued(iT, r)
                            ' i1 compares the catches allowed with passes already thrown to the
                            ' player, counting Intended(1) twice. For example, CPG 3 with Intended
                            ' 4 and 1 gives 8 - 8 - 1 = -1.
                            Dim i1 As Integer = ((.Rec.CPG + 1) * 2) - (.Intended(1) * 2) - .Intended(2)
                            Dim extra As String = ""
                            Dim bt As Brush = glGlobal.fBrush
                            If .InjTemp <> 0 Then bt = New SolidColorBrush(glSkin.Disable)
                            ' The current quarterback, and anyone with a temporary injury, is
                            ' greyed in this table.
                            Dim bIsQB As Boolean = (.UID = glGame(glGlobal.RTSGame).Players(iT).Players(glGame(glGlobal.RTSGame).QB(iT)).UID)
                            If bIsQB = True Then bt = New SolidColorBrush(glSkin.Disable)
                            Dim bp As Brush = bt
                            If ((.PickedRB = True And cc = 3) Or (.PickedRec = True And Not cc = 3)) And bDef = False And glGame(glGlobal.RTSGame).Poss = iT Then bp = New SolidColorBrush(glSkin.Yellow)
                            If bDef = False AndAlso AmIInternetTeam(glGame(glGlobal.RTSGame).Poss) = False Then bp = glGlobal.fBrush
                            ' A row needs catches, an EAR frequency or tight-end position 5, and
                            ' must also pass the pass's own filter above.
                            If (.Rec.CPG > 0 Or .Rec.EARFreq > 0 Or .Rec.Pos = 5) And bShowNormal = True Then
                                g.RowDefinitions.Add(New RowDefinition)
                                iRow = iRow + 1
                                bFirst = False
                                Dim sName As String = fGetNameP(.UID)
                                If .UID = 0 Then sName = .sName
                                Dim extra2 As String = ""
                                If (.PickedRB = True And cc = 3) Or (.PickedRec = True And Not cc = 3) Then If glGame(glGlobal.RTSGame).Poss = iT Then sName = UCase(sName)
                                ' When the player is the assigned target of one of the defense's
                                ' cover corners on the offense's view, the corner's Star(1) adds "
                                ' **" for 2 or " *" for 1 to the name.
                                If glGame(glGlobal.RTSGame).Play.CB_WR(1) = r And iT = glGame(glGlobal.RTSGame).Poss Then
                                    Dim rrc As Integer = glGame(glGlobal.RTSGame).Play.CB(1)
                                    If glGame(glGlobal.RTSGame).Players(1 - iT).Players(rrc).Def.Star(1) = 2 Then sName = sName & " **"
                                    If glGame(glGlobal.RTSGame).Players(1 - iT).Players(rrc).Def.Star(1) = 1 Then sName = sName & " *"
                                End If
                                If glGame(glGlobal.RTSGame).Play.CB_WR(2) = r And iT = glGame(glGlobal.RTSGame).Poss Then
                                    Dim rrc As Integer = glGame(glGlobal.RTSGame).Play.CB(2)
                                    If glGame(glGlobal.RTSGame).Players(1 - iT).Players(rrc).Def.Star(1) = 2 Then sName = sName & " **"
                                    If glGame(glGlobal.RTSGame).Players(1 - iT).Players(rrc).Def.Star(1) = 1 Then sName = sName & " *"
                                End If
                                If glGame(glGlobal.RTSGame).Play.CB_WR3 = r And iT = glGame(glGlobal.RTSGame).Poss Then
                                    Dim rrc As Integer = glGame(glGlobal.RTSGame).Play.CB3
                                    If glGame(glGlobal.RTSGame).Players(1 - iT).Players(rrc).Def.Star(1) = 2 Then sName = sName & " **"
                                    If glGame(glGlobal.RTSGame).Players(1 - iT).Players(rrc).Def.Star(1) = 1 Then sName = sName & " *"
                                End If
                                ' The name cell is clickable with "FM:2:index" only for a healthy
                                ' receiver, not a back, of the team with the ball, on an offensive
                                ' view controlled by this side.
                                Dim tempnew As String = "FM:2:" & Format(r, "")
                                If cc = 3 Then tempnew = ""
                                If bDef = True Then tempnew = ""
                                If .InjNew_Inj = True Then tempnew = ""
                                If Not glGame(glGlobal.RTSGame).Poss = iT Then tempnew = ""
                                If AmIInternetTeam(glGame(glGlobal.RTSGame).Poss) = False Then tempnew = ""
                                Dim iFont As Integer = 99
                                If tempnew = "" Then iFont = 0
                                AddGridTB(g, sName, bp, iRow, 1, "L" & extra2, 16, 1, , tempnew, "FM", iFont)
                                ' Teams with Y50 set show "End" for position 5 and "fl" otherwise;
                                ' other teams show "wr" or "te", and backs in pass 3 take their
                                ' code from the two-letter slice.
                                If glGame(glGlobal.RTSGame).Teams(iT).Y50 = True Then
                                    If .Rec.Pos = 5 Then sName = "End" Else sName = "fl"
                                Else
                                    Select Case .Rec.Pos
                                        Case 6
                                            sName = "wr"
                                        Case 5
                                            sName = "te"
                                    End Select
                                End If
                                If cc = 3 Then sName = Mid("bbfbrbhb", 1 + (.RB.Pos - 1) * 2, 2)
                                extra2 = ""
                                If (.PickedRB = True And cc = 3) Or (.PickedRec = True And Not cc = 3) Then sName = UCase(sName)
                                AddGridTB(g, sName, bp, iRow, 2, "R" & extra2, 16, 1)

                                ' On a defensive view that shows keys, backs get "PK:index"
                                ' buttons and receivers get "DC:index" buttons. They are kept in
                                ' mKey for SetKeyOptions.
                                If bDef = True AndAlso bNoShow = False Then
                                    extra = ""
                                    If cc = 3 Then
                                        extra = "PK:" & Format(r, "")
                                        mKey.Add(AddButton("PK", extra, 999, iRow, 0, True, , , , , , CInt(glSeasonW.ActualWidth / 40), 1))
                                    Else
                                        extra = "DC:" & Format(r, "")
                                        mKey.Add(AddButton("DC", extra, 999, iRow, 0, True, , , , , , CInt(glSeasonW.ActualWidth / 40), 1))
                                    End If
                                    g.Children.Add(mKey(mKey.Count - 1))
                                End If
                                '---------------------------------Rest
                                If glGlobalOpt.Rest = True And Not cc = 3 And bDef = False Then
                                    Dim iPlays As Integer = .Plays
                                    Dim iMorePct As Integer = 0
                                    If iT2 = 0 Then iMorePct = 0 Else iMorePct = CInt(Int((iPlays * 100) / iT2))
                                    bp = glGlobal.fBrush
                                    sName = Format(.Rest_Plays - (iT2 - iPlays), "")
                                    Dim bBack As Boolean = False
                                    Dim bUp As Boolean = False
                                    If iT2 - iPlays >= .Rest_Plays Then
                                        bp = New SolidColorBrush(glSkin.Green)
                                    Else
                                        If iMorePct > glOptions.Rest_Pct - 5 Then
                                            bp = New SolidColorBrush(glSkin.Yellow)
                                            bBack = True
                                            If iT2 > glGame(glGlobal.RTSGame).RestBase Then
                                                bp = New SolidColorBrush(glSkin.Red)
                                            Else
                                                If iMorePct > glOptions.Rest_Pct Then
                                                    bp = New SolidColorBrush(glSkin.Orange)
                                                    bUp = True
                                                End If
                                            End If
                                        End If
                                    End If
                                    If iT2 < 30 Then
                                        bBack = False
                                        bp = glGlobal.fBrush
                                    End If
                                    If .InjNew_Inj = True Then
                                        bp = New SolidColorBrush(glSkin.Disable)
                                    ElseIf bBack = True Then
                                        Dim bRecBorder As New Border
                                        bRecBorder.HorizontalAlignment = Windows.HorizontalAlignment.Center
                                        bRecBorder.Width = glSeasonW.g_playcall.ActualWidth / 30
                                        bRecBorder.Margin = New Thickness(0)
                                        bRecBorder.VerticalAlignment = Windows.VerticalAlignment.Stretch
                                        bRecBorder.Background = bp
                                        bRecBorder.BorderThickness = New Thickness(0)
                                        bRecBorder.BorderBrush = Brushes.White
                                        If bUp = True Then
                                            bp = New SolidColorBrush(Colors.Black)
                                        Else
                                            bp = New SolidColorBrush(Colors.White)
                                        End If
                                        g.Children.Add(bRecBorder)
                                        Grid.SetRow(bRecBorder, iRow)
                                        Grid.SetColumn(bRecBorder, 0)
                                    End If
                                    If .Rest_Plays - (iT2 - iPlays) > 0 Then
                                        If .Rest_Plays = glOptions.Rest_Rested / 2 Then sName = sName & "*"
                                        AddGridTB(g, sName, bp, iRow, 0, "C", 16, 1)
                                    End If
                                End If
                                bp = glGlobal.fBrush
                                If .InjNew_Inj = True Then
                                    bp = New SolidColorBrush(glSkin.Disable)
                                End If
                                If .Rec.EARFreq > 0 Then
                                    Dim bRecp As Boolean = False
                                    If glGame(glGlobal.RTSGame).PCall = True And .PickedRec = True And glGame(glGlobal.RTSGame).WildCat = False Then
                                        bp = New SolidColorBrush(glSkin.Yellow)
                                        bRecp = True
                                    End If
                                    ' EAR shows the frequency and then a letter from
                                    ' fGetEARRatDisplay, with a "+" or "-" from EARPlus. For
                                    ' example, frequency 4 and rating 2 with EARPlus 1 give "4b+".
                                    Dim sRat As String = Format(.Rec.EARFreq, "") & Chr(96 + fGetEARRatDisplay(iT, r))
                                    If .Rec.EARPlus = 1 Then sRat = sRat & "+" Else If .Rec.EARPlus = -1 Then sRat = sRat & "-"
                                    extra = "ER:" & Format(r, "")
                                    If bRecp = False Then extra = ""
                                    iFont = 99
                                    If extra = "" Then iFont = 0
                                    AddGridTB(g, sRat, bp, iRow, 5, "R", 16, 1, 1, extra, "ER", iFont)
                                End If
                                ' The remaining columns are filled only for players with a real
                                ' UID; the rows above already fell back to sName for the name.
                                If .UID > 0 Then
                                    bp = glGlobal.fBrush
                                    If .InjNew_Inj = True Then bp = New SolidColorBrush(glSkin.Disable)
                                    sName = ""
                                    ' RZ shows the rating followed by as many stars as RZPlus, so
                                    ' RZRat 6 with RZPlus 2 gives "6**".
                                    If .Rec.RZRat > 0 Then sName = Format(.Rec.RZRat, "") & Left("**", .Rec.RZPlus)
                                    AddGridTB(g, sName, bp, iRow, 6, "R", 16, 1)
                                    Dim iGIR As Integer = 0
                                    ' Catches used come from Data(78) of the player's game stats.
                                    ' Catches left is CPG minus that, and a negative value gets a
                                    ' red block in column 3.
                                    If .StatID > 0 Then iGIR = glGA(glGlobal.RTSGame).GAStats(.StatID).Data(78)
                                    Dim irec As Integer = .Rec.CPG - iGIR
                                    sName = Format(irec, "")
                                    If .SeasonWR = True And .Rec.CPGS = 1 Then sName = sName & "g"

                                    If .InjNew_Inj = True Then
                                        bp = New SolidColorBrush(glSkin.Disable)
                                    ElseIf irec < 0 Then
                                        Dim bRecBorder As New Border
                                        bRecBorder.HorizontalAlignment = Windows.HorizontalAlignment.Right
                                        bRecBorder.Width = glSeasonW.g_playcall.ActualWidth / 30
                                        bRecBorder.Margin = New Thickness(0)
                                        bRecBorder.VerticalAlignment = Windows.VerticalAlignment.Stretch
                                        bRecBorder.Background = New SolidColorBrush(glSkin.Red)
                                        bRecBorder.BorderThickness = New Thickness(0)
                                        bRecBorder.BorderBrush = Brushes.White
                                        bp = New SolidColorBrush(Colors.White)
                                        g.Children.Add(bRecBorder)
                                        Grid.SetRow(bRecBorder, iRow)
                                        Grid.SetColumn(bRecBorder, 3)
                                    End If
                                    ' A player whose OriginalCPG is 0 shows no catches, PR,
                                    ' long-gain or depth values.
                                    If .OriginalCPG = 0 Then sName = ""
                                    AddGridTB(g, sName, bp, iRow, 3, "R", 16, 1)

                                    ' PR is the fAdjPRR value as a letter. A value above the
                                    ' player's own PRR gets a narrower red block, but only when
                                    ' the catches cell was not blanked.
                                    irec = fAdjPRR(iT, r)
                                    bp = glGlobal.fBrush
                                    If .InjNew_Inj = True Then
                                        bp = New SolidColorBrush(glSkin.Disable)
                                    ElseIf irec > .Rec.PRR And Not sName = "" Then
                                        Dim bRecBorder As New Border
                                        bRecBorder.HorizontalAlignment = Windows.HorizontalAlignment.Right
                                        bRecBorder.Width = glSeasonW.g_playcall.ActualWidth / 36
                                        bRecBorder.Margin = New Thickness(0)
                                        bRecBorder.VerticalAlignment = Windows.VerticalAlignment.Stretch
                                        bRecBorder.Background = New SolidColorBrush(glSkin.Red)
                                        bRecBorder.BorderThickness = New Thickness(0)
                                        bRecBorder.BorderBrush = Brushes.White
                                        bp = New SolidColorBrush(Colors.White)
                                        g.Children.Add(bRecBorder)
                                        Grid.SetRow(bRecBorder, iRow)
                                        Grid.SetColumn(bRecBorder, 4)
                                    End If
                                    If irec < 1 Then
                                        sName = ""
                                    Else
                                        sName = Chr(96 + irec)
                                    End If
                                    If .OriginalCPG = 0 Then sName = ""
                                    AddGridTB(g, sName & " ", bp, iRow, 4, "R", 16, 1)
                                    bp = glGlobal.fBrush
                                    If .InjNew_Inj = True Then bp = New SolidColorBrush(glSkin.Disable)
                                    sName = Format(.Rec.LGR, "")
                                    If .OriginalCPG = 0 Then sName = ""
                                    ' Fatigue takes 8 off every depth value and halves the
                                    ' long-gain value, rounding up. Otherwise each red play takes
                                    ' 2, up to 8.
                                    Dim iLGTAdj As Integer = 0
                                    If bFatigue = True Then If .Rec.LGR > 2 And .OriginalCPG <> 0 Then sName = Format(Int((1 + .Rec.LGR) / 2), "")
                                    If bFatigue = True Then
                                        iLGTAdj = -8
                                    Else
                                        irec = .RedPlays * 2
                                        If irec > 8 Then irec = 8
                                        If irec > 0 Then iLGTAdj = -irec
                                    End If
                                    AddGridTB(g, sName, bp, iRow, 7, "R", 16, 1)
                                    bp = glGlobal.fBrush
                                    If .InjNew_Inj = True Then bp = New SolidColorBrush(glSkin.Disable)
                                    Dim bRPR As Boolean = False
                                    If glGame(glGlobal.RTSGame).PCall = True And ((.PickedRB = True And cc = 3) Or (.PickedRec = True And cc < 3)) And glGame(glGlobal.RTSGame).WildCat = False Then
                                        bp = New SolidColorBrush(glSkin.Yellow)
                                        bRPR = True
                                    End If
                                    ' iPS is the spread between the player's two depth limits,
                                    ' Yds(1) minus Yds(0), and it limits which shallower depths
                                    ' share the trend bump.
                                    Dim iPS As Integer = .Rec.Yds(1) - .Rec.Yds(0)
                                    Dim extra4 As String = ""
                                    ' Depths run from 5, the deepest, down to 1, and each is
                                    ' placed at column 8 + (5 - depth) * 2, so depth 5 lands on
                                    ' column 8 and depth 1 on column 16.
                                    For i4 As Integer = 5 To 1 Step -1
                                        Dim i42 As Integer = 0
                                        Select Case i4
                                            Case 5
                                                ' The deepest two depths use PCRL and their own
                                                ' weather terms, and the shorter three use PCRS. All
                                                ' five add Weather(2, 0), the fatigue or red-play
                                                ' adjustment and the CGF term.
                                                i42 = CInt(iLGTAdj + iaD(6 - i4) + .Rec.PCRL + glGame(glGlobal.RTSGame).Weather(2, 0) + glGame(glGlobal.RTSGame).Weather(4, 0) + c)
                                                ' When i1 is 0 or less, the value loses 4 * |i1 -
                                                ' 1|. i1 = 0 costs 4 and i1 = -1 costs 8.
                                                If Not (i1 > 0) Then i42 = CInt(iLGTAdj + iaD(6 - i4) + .Rec.PCRL + glGame(glGlobal.RTSGame).Weather(2, 0) + glGame(glGlobal.RTSGame).Weather(4, 0) - (4 * Math.Abs(i1 - 1)) + c)
                                            Case 4
                                                i42 = CInt(iLGTAdj + iaD(6 - i4) + .Rec.PCRL + glGame(glGlobal.RTSGame).Weather(2, 0) + glGame(glGlobal.RTSGame).Weather(3, 0) + c)
                                                If Not (i1 > 0) Then i42 = CInt(iLGTAdj + iaD(6 - i4) + .Rec.PCRL + glGame(glGlobal.RTSGame).Weather(2, 0) + glGame(glGlobal.RTSGame).Weather(3, 0) - (4 * Math.Abs(i1 - 1)) + c)
                                            Case 3, 2
                                                i42 = CInt(iLGTAdj + iaD(6 - i4) + .Rec.PCRS + glGame(glGlobal.RTSGame).Weather(2, 0) + c)
                                                If Not (i1 > 0) Then i42 = CInt(iLGTAdj + iaD(6 - i4) + .Rec.PCRS + glGame(glGlobal.RTSGame).Weather(2, 0) - (4 * Math.Abs(i1 - 1)) + c)
                                            Case 1
                                                i42 = CInt(iLGTAdj + iaD(6 - i4) + .Rec.PCRS + glGame(glGlobal.RTSGame).Weather(2, 0) + c)
                                                If Not (i1 > 0) Then i42 = CInt(iLGTAdj + iaD(6 - i4) + .Rec.PCRS + glGame(glGlobal.RTSGame).Weather(2, 0) - (4 * Math.Abs(i1 - 1)) + c)
                                        End Select
                                        ' The red-zone and yards-per-play terms are added last,
                                        ' before RoundMe rounds the value that is shown.
                                        i42 = CInt(i42 + (iPROD + ypp))
                                        Dim i41 As Single = i42
                                        RoundMe(i41)
                                        i42 = CInt(i41)
                                        sName = Format(i42, "")
                                        If i4 = 1 Then extra4 = sName
                                        ' Depth 5 is skipped for a fatigued player and beyond the
                                        ' 75, and depth 4 is skipped beyond the 89.
                                        If Not (bFatigue = True And i4 = 5) And Not (i4 = 5 And glGame(glGlobal.RTSGame).YardLine > 75) And Not (i4 = 4 And glGame(glGlobal.RTSGame).YardLine > 89) Then
                                            ' A depth is shown only if either limit reaches it. A
                                            ' player with Yds(1) = 3 shows depths 3, 2 and 1.
                                            If .Rec.Yds(0) > i4 - 1 Or .Rec.Yds(1) > i4 - 1 Then
                                                Dim ibump As Integer = 0
                                                ' The bump is YDSPM at exactly Yds(1). Shallower
                                                ' depths within the spread get it capped at 1, and
                                                ' fGetYPM is then added with the total clamped to
                                                ' -2..2. For example, Yds 1 and 3 with YDSPM 2 give
                                                ' 2 at depth 3, 1 at depth 2 and 0 at depth 1,
                                                ' before fGetYPM.
                                                If .Rec.Yds(1) = i4 Then ibump = .Rec.YDSPM
                                                If .Rec.Yds(1) = i4 + 1 And iPS > 1 Then ibump = .Rec.YDSPM : If ibump > 1 Then ibump = 1
                                                If .Rec.Yds(1) = i4 + 2 And iPS > 2 Then ibump = .Rec.YDSPM : If ibump > 1 Then ibump = 1
                                                If .Rec.Yds(1) = i4 + 3 And iPS > 3 Then ibump = .Rec.YDSPM : If ibump > 1 Then ibump = 1
                                                If .Rec.Yds(1) = i4 + 4 And iPS > 4 Then ibump = .Rec.YDSPM : If ibump > 1 Then ibump = 1
                                                ibump = ibump + fGetYPM(i4, iT)
                                                If ibump < -2 Then ibump = -2
                                                If ibump > 2 Then ibump = 2
                                                extra4 = ""
                                                ' The depth cell's tag is "PS:d:index", with d = 6 -
                                                ' depth, so the deepest value is "PS:1" and the
                                                ' shortest is "PS:5".
                                                If bRPR = True Then extra4 = "PS:" & Format(6 - i4, "") & ":" & Format(r, "")
                                                iFont = 99
                                                If extra4 = "" Then iFont = 0
                                                AddGridTB(g, sName, bp, iRow, 8 + ((5 - i4) * 2), "R", 16, 1, 1, extra4, "PS" & Format(6 - i4, ""), iFont)
                                                ' The 3-character slices of the mark string turn the
                                                ' bump -2 to 2 into "--", "-", blank, "+" and "++".
                                                sName = Trim(Mid("-- -     +  ++ ++ ", 1 + (ibump + 2) * 3, 3))
                                                AddGridTB(g, sName, bp, iRow, 9 + ((5 - i4) * 2), "L", 16, 1)
                                            End If
                                        End If
                                    Next
                                    ' Receivers, but not backs, get their option data in column
                                    ' 19, tagged "OP:index" only when they are a healthy picked
                                    ' play-calling choice.
                                    If cc < 3 Then
                                        If .RB.OptionF > 0 Then
                                            sName = Format(.RB.OptionP, "")
                                            sName = sName & Chr(64 + .RB.OptionY)
                                            sName = sName & "-" & Format(.RB.OptionF, "")
                                        Else
                                            sName = ""
                                        End If
                                        iFont = 99
                                        If sName = "" Then iFont = 0
                                        If glGame(glGlobal.RTSGame).PCall = True And .InjNew_Inj = False And .PickedRec = True And sName <> "" Then
                                            AddGridTB(g, sName, bp, iRow, 19, "R", 16, 1, 1, "OP:" & Format(r, ""), "OP", iFont)
                                        Else
                                            AddGridTB(g, sName, bp, iRow, 19, "R", 16, 1, 1, , "OP", iFont)
                                        End If
                                    End If

                                    If .OriginalCPG <> 0 Then
                                        If glGame(glGlobal.RTSGame).PCall = True And .InjNew_Inj = False And ((.PickedRB = True And cc = 3) Or (.PickedRec = True And cc < 3)) And glGame(glGlobal.RTSGame).WildCat = False Then
                                            bp = New SolidColorBrush(glSkin.Yellow)
                                            AddGridTB(g, "SC", bp, iRow, 18, "C", 16, 1, 1, "SC:" & Format(r, ""), "SC", 99)
                                            ' EZ needs no pending extra point, or the PT2 rule;
                                            ' fGetLastPlay true; and the ball past the 79. The
                                            ' player's reach must exceed 1 beyond the 94, 2 beyond
                                            ' the 89, or 3 otherwise. For example, on the 92 a
                                            ' depth limit of 3 is needed.
                                            If (glGame(glGlobal.RTSGame).Play.NeedXP = False OrElse glSeasonRules.PT2 = True) AndAlso bRUN = True AndAlso glGame(glGlobal.RTSGame).YardLine > 79 Then
                                                sName = ""
                                                Select Case glGame(glGlobal.RTSGame).YardLine
                                                    Case Is > 94
                                                        If .Rec.Yds(0) > 1 Or .Rec.Yds(1) > 1 Then sName = "EZ"
                                                    Case Is > 89
                                                        If .Rec.Yds(0) > 2 Or .Rec.Yds(1) > 2 Then sName = "EZ"
                                                    Case Is > 79
                                                        If .Rec.Yds(0) > 3 Or .Rec.Yds(1) > 3 Then sName = "EZ"
                                                End Select
                                                If sName <> "" Then AddGridTB(g, sName, bp, iRow, 20, "C", 16, 1, 1, "EZ:" & Format(r, ""), "EZ", 99)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
                ' On defensive or bNoShow views with three tight ends chosen, a fixed "THIRD TE"
                ' row follows the tight ends.
                If cc = 2 And (bDef = True Or bNoShow = True) And .TE3(.Poss) = True Then
                    '3rd TE
                    g.RowDefinitions.Add(New RowDefinition)
                    iRow = iRow + 1
                    Dim extra As String = "THIRD TE"
                    AddGridTB(g, extra, glGlobal.fBrush, iRow, 1, "LB")
                    AddGridTB(g, "TE", glGlobal.fBrush, iRow, 2, "RB")
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Returns the EAR rating of player sP on team sT, or 6 when he has already used up his
    ''' expected EAR share, which the receivers table then shows as the letter "f". The games count
    ''' falls back from the player's own to the team's and then to the season's GamesPT. For
    ''' example, 48 adjusted attempts over 16 games give 3 per game, so an EARed of 3 or more
    ''' returns 6. With EARed equal to 1, 6 is returned only when the adjusted count is under 12.
    ''' </summary>
    Public Function fGetEARRatDisplay(ByVal sT As Integer, ByVal sP As Integer) As Integer
        With glGame(glGlobal.RTSGame).Players(sT).Players(sP)
            Dim sRat As Integer = .Rec.EARRat
            Dim g As Integer = .Games
            If g = 0 Then g = glGame(glGlobal.RTSGame).Teams(sT).Games
            If g = 0 Then g = glSeasonOpt.GamesPT
            Dim iNum As Integer = fAdjustAttVNew(.Rec.EARFreq, .GIn, .GOut, sT, .Games,  , .Team, .OnRoster)
            Dim iP As Integer = CInt(Int(iNum / g))
            Select Case .EARed
                Case Is > 1
                    If .EARed >= iP Then sRat = 6
                Case 1
                    If iNum < 12 Then sRat = 6
            End Select
            Return sRat
        End With
    End Function

#End Region

#Region "Punt Player"

    ''' <summary>
    ''' Draws the punter panel at row mSTRow, column 0: picture, name, rating, long and block
    ''' values. A yellow PUNT choice is added when play calling is on and no extra point is pending.
    ''' The name cell's final argument is 102 only when this side controls the team with the ball
    ''' and play calling is on.
    ''' </summary>
    Public Sub ShowPuntPlay(ByVal iT As Integer)
        Dim brd As New Border
        brd.Background = Brushes.Transparent
        brd.BorderThickness = New Thickness(0)
        brd.BorderBrush = New SolidColorBrush(glSkin.Fore)
        brd.CornerRadius = New CornerRadius(GetThickness(3))
        brd.Margin = New Thickness(GetThickness(4), GetThickness(2), GetThickness(4), GetThickness(2))
        Grid.SetRowSpan(brd, 4)
        Grid.SetRow(brd, mSTRow)
        With glSeasonW.g_playcall
            .Children.Add(brd)
        End With
        Dim g As New Grid
        brd.Child = g

        Dim w As Brush = New SolidColorBrush(glSkin.Fore)
        Dim h As Brush = New SolidColorBrush(glSkin.High)
        SetGrid(g, 4, 5, , "31113")
        With glGame(glGlobal.RTSGame)
            With .Players(iT).Players(.Punt(iT))
                Dim str As String = fGetPPic(.UID, .Team)
                If str <> "" Then AddGridImage(g, str, 0, 0, 5, 1, mRowH * 4)
            End With
            AddGridTB(g, "PUNTER", w, 0, 1, "CB", 16, 1, 3)
            With .Players(iT).Players(.Punt(iT))
                Dim i As Integer = 102
                If AmIInternetTeam(glGame(glGlobal.RTSGame).Poss) = False Or glGame(glGlobal.RTSGame).PCall = False Then i = 0
                AddGridTB(g, fGetNameP(.UID), h, 1, 1, "CB", 16, 1, 3, , "PCHANGEP", i)
                AddGridTB(g, "RAT", w, 2, 1, "C", 16, 1, , , "HDR-PRAT")
                AddGridTB(g, Format(.P.Rating, ""), w, 3, 1, "BC", 16, 1)
                AddGridTB(g, "LNG", w, 2, 2, "C", 16, 1, , , "HDR-PLNG")
                AddGridTB(g, Format(.P.LG, ""), w, 3, 2, "BC", 16, 1)
                AddGridTB(g, "BLK", w, 2, 3, "C", 16, 1, , , "HDR-PBLK")
                AddGridTB(g, Format(.P.Blk, ""), w, 3, 3, "BC", 16, 1)
            End With
            If .PCall = True And .Play.NeedXP = False Then AddGridTB(g, "PUNT", New SolidColorBrush(glSkin.Yellow), 1, 4, "C", 16, 2, 1, "PT", "PT", 99)
        End With
    End Sub

    ''' <summary>
    ''' Draws the kicker panel at row mSTRow, column 1, using the PAT kicker while an extra point is
    ''' pending and the field-goal kicker otherwise. Outside extra points, it shows the fGetFGRating
    ''' value when fCanFG allows a kick, or R30 under a different header key otherwise, plus
    ''' fGetMaxLength as LNG.
    ''' </summary>
    Public Sub ShowKickPlay(ByVal iT As Integer)
        Dim brd As New Border
        brd.Background = Brushes.Transparent
        brd.BorderThickness = New Thickness(0)
        brd.BorderBrush = New SolidColorBrush(glSkin.Fore)
        brd.CornerRadius = New CornerRadius(GetThickness(3))
        brd.Margin = New Thickness(GetThickness(4), GetThickness(2), GetThickness(4), GetThickness(2))
        Grid.SetRowSpan(brd, 4)
        Grid.SetRow(brd, mSTRow)
        Grid.SetColumn(brd, 1)
        With glSeasonW.g_playcall
            .Children.Add(brd)
        End With
        Dim g As New Grid
        brd.Child = g

        Dim w As Brush = New SolidColorBrush(glSkin.Fore)
        Dim h As Brush = New SolidColorBrush(glSkin.High)
        SetGrid(g, 4, 4, , "6336")
        Dim iKicker As Integer
        With glGame(glGlobal.RTSGame)
            iKicker = .Kick(iT)
            If .Play.NeedXP = True Then iKicker = .PATKick(iT)
            With .Players(iT).Players(iKicker)
                Dim str As String = fGetPPic(.UID, .Team)
                If str <> "" Then AddGridImage(g, str, 0, 0, 4, 1, mRowH * 4)
            End With
        End With
        AddGridTB(g, "KICKER", w, 0, 1, "CB", 16, 1, 2)
        With glGame(glGlobal.RTSGame).Players(iT).Players(iKicker)
            ' The name cell's final argument is 103, or 104 on extra points. It drops to 0 for the
            ' team without the ball, for a team this side does not control, or when play calling
            ' is off outside extra points.
            Dim i As Integer = 103
            If glGame(glGlobal.RTSGame).Play.NeedXP = True Then i = 104
            If Not iT = glGame(glGlobal.RTSGame).Poss Then i = 0
            If AmIInternetTeam(glGame(glGlobal.RTSGame).Poss) = False Then i = 0
            If glGame(glGlobal.RTSGame).Play.NeedXP = False And glGame(glGlobal.RTSGame).PCall = False Then i = 0
            AddGridTB(g, fGetNameP(.UID), h, 1, 1, "CB", 16, 1, 2, , "PCHANGEK", i)
            If glGame(glGlobal.RTSGame).Play.NeedXP = True Then
                AddGridTB(g, "RAT", w, 2, 1, "C", 16, 1, , , "HDR-XPRAT")
                AddGridTB(g, Format(.K.XP, ""), h, 3, 1, "BC", 16, 1)
            Else
                If fCanFG() = True Then
                    AddGridTB(g, "RAT", w, 2, 1, "C", 16, 1, , , "HDR-FGRAT")
                    AddGridTB(g, Format(fGetFGRating(), ""), h, 3, 1, "BC", 16, 1)
                Else
                    AddGridTB(g, Format(.K.R30, ""), w, 3, 1, "BC", 16, 1)
                    AddGridTB(g, "RAT", w, 2, 1, "C", 16, 1, , , "HDR-FGRATOR")
                End If
                AddGridTB(g, "LNG", w, 2, 2, "C", 16, 1, , , "HDR-KLNG")
                AddGridTB(g, Format(fGetMaxLength(), ""), w, 3, 2, "BC", 16, 1)
            End If
        End With
        If glGame(glGlobal.RTSGame).PCall = True Or glGame(glGlobal.RTSGame).Play.NeedXP = True Then
            If glGame(glGlobal.RTSGame).Play.NeedXP = False Then
                ' Kick FG needs fCanFG and play calling, and Fake FG is added on fourth down when
                ' the team's Trick value is 0.
                If fCanFG() = True And glGame(glGlobal.RTSGame).PCall = True Then
                    AddGridTB(g, "Kick FG", New SolidColorBrush(glSkin.Yellow), 1, 4, "C", 16, 1, 1, "FG", "FG", 99)
                    If glGame(glGlobal.RTSGame).Trick(iT) = 0 And glGame(glGlobal.RTSGame).Down = 4 Then
                        AddGridTB(g, "Fake FG", New SolidColorBrush(glSkin.Yellow), 3, 4, "C", 16, 1, 1, "FK", "FK", 99)
                    End If
                End If
            Else
                ' The XP choice follows PCallXP, the copy IsPlayCall took before the extra-point
                ' rule. It is left out in college overtime once the team's OTPoss count reaches 3.
                If glGame(glGlobal.RTSGame).PCallXP = True Then
                    If Not (glUserOpt.College = True And glGA(glGlobal.RTSGame).OT = True And glGame(glGlobal.RTSGame).OTPoss(glGame(glGlobal.RTSGame).Poss) >= 3) Then  'college sec double
                        AddGridTB(g, "Kick XP", New SolidColorBrush(glSkin.Yellow), 2, 4, "C", 16, 1, 1, "XP", "XP", 99)
                    End If
                End If
            End If
        End If
    End Sub

#End Region


    ''' <summary>
    ''' The clicked element's Tag, read with Val, picks which ClockWatch entry to toggle, and the
    ''' enclosing Border found by FindAncestor is re-highlighted to match.
    ''' </summary>
    Public Sub CWScoreboard_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim wtag As Object = CType(sender, FrameworkElement).Tag
        Dim b As Border = CType(FindAncestor(sender), Border)
        With glGame(glGlobal.RTSGame)
            .ClockWatch(CInt(Val(wtag))) = Not .ClockWatch(CInt(Val(wtag)))
            HighlightButton(b, .ClockWatch(CInt(Val(wtag))))
        End With
    End Sub

    ''' <summary>
    ''' Toggles AIOff for the team whose index is in the Tag and re-highlights the button. It then
    ''' calls ResetPlay before FallThrough, so the current play setup is reset when offensive
    ''' control changes.
    ''' </summary>
    Public Sub AIOff_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim wtag As Object = CType(sender, FrameworkElement).Tag
        Dim b As Border = CType(FindAncestor(sender), Border)
        With glGame(glGlobal.RTSGame)
            .Teams(CInt(Val(wtag))).AIOff = Not .Teams(CInt(Val(wtag))).AIOff
            HighlightButton(b, .Teams(CInt(Val(wtag))).AIOff)
            ResetPlay()
            FallThrough()
        End With
    End Sub

    ''' <summary>
    ''' Toggles AIDef for the team in the Tag and calls FallThrough. Unlike AIOff_Click, it does not
    ''' call ResetPlay.
    ''' </summary>
    Public Sub AIDef_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim wtag As Object = CType(sender, FrameworkElement).Tag
        Dim b As Border = CType(FindAncestor(sender), Border)
        With glGame(glGlobal.RTSGame)
            .Teams(CInt(Val(wtag))).AIDef = Not .Teams(CInt(Val(wtag))).AIDef
            HighlightButton(b, .Teams(CInt(Val(wtag))).AIDef)
            FallThrough()
        End With
    End Sub

    ''' <summary>
    ''' Applies a defensive key button. The tag "XX:n" is split into its two-letter kind and the
    ''' number after the colon, so "DC:12" gives "DC" and 12. Clicking an active key turns it off.
    ''' Choosing a key clears the keys it cannot be combined with, and then the buttons and the
    ''' defensive formation are redrawn.
    ''' </summary>
    Public Sub Key_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
        Dim s As String = CStr(CType(sender, FrameworkElement).Tag)
        Dim s1 As String = Left(s, 2)
        Dim s2 As Integer = CInt(Val(Right(s, Len(s) - 3)))
        Dim b As Border = CType(FindAncestor(sender), Border)
        With glGame(glGlobal.RTSGame).Defense
            Select Case s1
                Case "RK"
                    ' Everything after Else on this line belongs to the Else, so setting a run key
                    ' also clears the pass key and both double-coverage slots.
                    If .RunKey = s2 Then .RunKey = 0 Else .RunKey = s2 : .PassKey = 0 : .DC(1) = 0 : .DC(2) = 0
                Case "PK"
                    If .PassKey = s2 Then
                        .PassKey = 0
                    Else
                        ' A pass key clears the run key and the second coverage slot. The first
                        ' slot is kept only in defenses 4, 6 and 15 with D2DB set.
                        .PassKey = s2 : .RunKey = 0 : .DC(2) = 0
                        Select Case .DDefense
                            Case 4, 6, 15
                                If .D2DB = False Then .DC(1) = 0
                            Case Else
                                .DC(1) = 0
                        End Select
                    End If
                Case "DC"
                    If .DC(1) = s2 Then
                        .DC(1) = 0
                    Else
                        If .DC(2) = s2 Then
                            .DC(2) = 0
                        Else
                            ' Defenses 8, 9 and 10 allow one double-coverage target, and choosing
                            ' one clears both keys.
                            Select Case .DDefense
                                Case 8, 9, 10
                                    .DC(1) = s2
                                    .DC(2) = 0
                                    .PassKey = 0
                                    .RunKey = 0
                                Case 4, 6, 15
                                    ' In defenses 4, 6 and 15 with D2DB on and TRP off, a pass key
                                    ' allows only slot 1. Without a pass key the first free slot
                                    ' is filled, and when both slots are full the second is
                                    ' replaced.
                                    If .D2DB = True And .TRP = False Then
                                        If .PassKey > 0 Then .DC(2) = 0 : .DC(1) = s2 Else If .DC(1) = 0 Then .DC(1) = s2 Else .DC(2) = s2
                                    Else
                                        .PassKey = 0 : .RunKey = 0 : .DC(2) = 0 : .DC(1) = s2
                                    End If
                                Case Else
                                    .PassKey = 0 : .RunKey = 0 : .DC(2) = 0 : .DC(1) = s2
                            End Select
                        End If
                    End If
            End Select
        End With
        SetKeyOptions()
        ShowDefFormation()
    End Sub

    ''' <summary>
    ''' Re-highlights every button in mKey from the defense's RunKey, PassKey and DC slots, and
    ''' shows or hides it by defense type. Hidden, unlike Collapsed, keeps each button's space, so
    ''' the table columns do not shift.
    ''' </summary>
    Public Sub SetKeyOptions()
        For i As Integer = 0 To mKey.Count - 1
            With glGame(glGlobal.RTSGame).Defense
                Dim s1 As String = Left(CStr(mKey(i).Tag), 2)
                ' The number after the colon is parsed the same way as in Key_Click, so "RK:5" is
                ' compared with RunKey 5.
                Dim s2 As Integer = CInt(Val(Right(CStr(mKey(i).Tag), Len(mKey(i).Tag) - 3)))
                Select Case s1
                    Case "RK"
                        HighlightButton(mKey(i), s2 = .RunKey)
                        Select Case .DDefense
                            ' Run keys are offered in defenses 1, 2, 3, 5, 13 and 14; pass keys
                            ' and coverage in defenses 3, 4, 5, 6 and 15.
                            Case 1, 2, 3, 5, 13, 14
                                mKey(i).Visibility = Windows.Visibility.Visible
                            Case Else
                                mKey(i).Visibility = Windows.Visibility.Hidden
                        End Select
                    Case "PK"
                        HighlightButton(mKey(i), s2 = .PassKey)
                        Select Case .DDefense
                            Case 3, 4, 5, 6, 15
                                mKey(i).Visibility = Windows.Visibility.Visible
                            Case Else
                                mKey(i).Visibility = Windows.Visibility.Hidden
                        End Select
                    Case "DC"
                        HighlightButton(mKey(i), s2 = .DC(1) Or s2 = .DC(2))
                        Select Case .DDefense
                            Case 3, 4, 5, 6, 15
                                mKey(i).Visibility = Windows.Visibility.Visible
                            ' Coverage buttons are also offered in defenses 8 and 9, but only when
                            ' D2DB is set.
                            Case 8, 9
                                If .D2DB = True Then
                                    mKey(i).Visibility = Windows.Visibility.Visible
                                Else
                                    mKey(i).Visibility = Windows.Visibility.Hidden
                                End If
                            Case Else
                                mKey(i).Visibility = Windows.Visibility.Hidden
                        End Select
                End Select
            End With
        Next
    End Sub
End Module
