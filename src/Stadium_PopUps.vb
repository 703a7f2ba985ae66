' Shows pop-up cards over the scoreboard in the season window. Animate shows one player with a
' header and chosen stat columns, and AnimatePTD shows two players from one team after a
' touchdown. Both return at once under autoplay, size bdr_popup from the scoreboard and fill a new
' grid. They then call AnimateTimer, which shows the card and dims the scoreboard. It then blocks
' by polling until gltmr_Animate is stopped by Animate_tick. GetAnimateStatID maps a player UID to
' that player's stats row. AnimateTimerNew, Start_Animation and Stop_Animation share mStoryboard
' and AnimationIP for a timed opacity animation.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Stadium_PopUps

    ''' <summary>
    ''' Built by AnimateTimerNew and begun by Start_Animation; each AnimateTimerNew call replaces
    ''' it.
    ''' </summary>
    Dim mStoryboard As Animation.Storyboard
    ''' <summary>
    ''' True while the storyboard runs; Start_Animation sets it and waits on it, and Stop_Animation
    ''' clears it when the storyboard completes.
    ''' </summary>
    Dim AnimationIP As Boolean


    ''' <summary>
    ''' Title holds headings separated by "*", and Stats holds one 3-character stat index per
    ''' heading. For example, Title "ATT*YDS" with Stats "002004" shows Data(2) and Data(4). With
    ''' bSeason, season totals are added to the game values.
    ''' </summary>
    Public Sub Animate(pID As Integer, tID As Integer, Title As String, Stats As String, Header As String, Optional bSeason As Boolean = False)
        Dim r As Integer
        Dim c As Integer
        Dim grd As Controls.Grid

        If glGame(glGlobal.RTSGame).AutoPlay = True Then Exit Sub
        DisplayScoreboard(False)

        '----- Dimension Border and set Background
        With glSeasonW.bdr_popup
            ' The card is 80% of the scoreboard's rendered size, and Z-index 100 raises it above
            ' its siblings.
            .Height = glSeasonW.g_scoreboard.ActualHeight * 0.8
            glSeasonW.bdr_popup.Width = glSeasonW.g_scoreboard.ActualWidth * 0.8
            Panel.SetZIndex(glSeasonW.bdr_popup, 100)
            .Background = GetSkinBrushTB()
            .Background.Opacity = 0.6
            .Margin = New Thickness(GetThickness(4))
            .BorderThickness = New Thickness(GetThickness(4))
            .BorderBrush = New SolidColorBrush(glSkin.Fore)
        End With

        '----- Create Grid
        grd = New Controls.Grid()
        SetGrid(grd, 5, 3, 0, "111")
        grd.Margin = New Thickness(GetThickness(2))
        grd.HorizontalAlignment = HorizontalAlignment.Stretch
        grd.VerticalAlignment = VerticalAlignment.Stretch
        ' Setting Child replaces whatever the border showed before, so each pop-up starts from an
        ' empty card.
        glSeasonW.bdr_popup.Child = grd

        '----- Add Header
        AddGridTB(grd, Header, glGlobal.hbrush, 0, 0, "CB", 34, 1, 34)                          ' HEADER

        '----- Add Team Logo
        With glGame(glGlobal.RTSGame)
            Dim sPicture As String = fGetPPic(pID, glGA(glGlobal.RTSGame).TeamID(tID))
            ' The player picture and the team logo are added only when their lookups return a
            ' path.
            If sPicture <> "" Then
                AddGridImage(grd, sPicture, 1, 0, 4, , , )
            End If
        End With
        Dim sLogo As String = fGetTeamLogo(glGA(glGlobal.RTSGame).TeamID(tID), False)
        If sLogo <> "" Then 'Team Logo
            AddGridImage(grd, sLogo, 0, 2, 2, , , )
            ' The image just added is the last child, so this cast reaches the logo and
            ' right-aligns it.
            With CType(grd.Children.Item(grd.Children.Count - 1), Controls.Image)                  ' point to Total Grid image
                .HorizontalAlignment = HorizontalAlignment.Right
            End With
        End If
        AddGridTB(grd, glUIDDB(pID).cName, glGlobal.fBrush, 2, 1, "CB", 28)                     ' CNAME
        AddGridTB(grd, glUIDDB(pID).sName, glGlobal.fBrush, 3, 1, "CB", 28)                     ' SNAME

        '----- STATS
        r = GetAnimateStatID(pID, tID)
        ' Nested grid for the stat lines, placed in column 2 from row 2 and spanning 4 rows.
        Dim gStats As New Controls.Grid()
        Controls.Grid.SetRow(gStats, 2)
        Controls.Grid.SetRowSpan(gStats, 4)
        Controls.Grid.SetColumn(gStats, 2)
        Controls.Grid.SetColumnSpan(gStats, 1)
        gStats.VerticalAlignment = VerticalAlignment.Center
        grd.Children.Add(gStats)

        ' Three characters per index, so "002004" gives c = 2. The stat block is built only when c
        ' > 0.
        c = Len(Stats) / 3
        If c > 0 Then
            SetGrid(gStats, 4, 2, 0, "11")
            '----- Set Heading
            Dim sTitle() As String = Split(Title, "*")
            ' One heading per "*" piece goes in column 0, and the number of pieces drives all
            ' three stat loops.
            For i As Integer = 0 To UBound(sTitle)
                AddGridTB(gStats, sTitle(i), glGlobal.hbrush, i, 0, "R", 20)
            Next

            '----- Set Stats
            Dim iVal(c) As Integer
            For i As Integer = 0 To UBound(sTitle)
                ' Piece i reads characters 3i+1 to 3i+3. For i = 1 on "002004", that is "004",
                ' giving index 4.
                Dim iIndex As Integer = Val(Mid(Stats, 1 + (i * 3), 3))
                iVal(i) = glGA(glGlobal.RTSGame).GAStats(r).Data(iIndex)            'Integer
            Next
            '-- Add Season Stats too
            If bSeason = True Then
                With glUIDDB(pID)
                    Dim iID As Integer = .StatID
                    If iID > 0 Then
                        For i As Integer = 0 To UBound(sTitle)
                            Dim iIndex As Integer = Val(Mid(Stats, 1 + (i * 3), 3))
                            iVal(i) += glPStats(iID).Data(iIndex)
                        Next
                    End If
                End With
            End If
            For i As Integer = 0 To UBound(sTitle) 'Season
                Dim iIndex As Integer = Val(Mid(Stats, 1 + (i * 3), 3))
                ' Values are right-aligned in column 1 with two trailing spaces as padding.
                AddGridTB(gStats, Format(iVal(i), "") & "  ", glGlobal.fBrush, i, 1, "R", 24)
            Next
        End If
        ' AnimateTimer returns only after the card is hidden, so the cheer follows the pop-up and
        ' only for a "TOUCHDOWN" header.
        AnimateTimer()
        If Header = "TOUCHDOWN" Then ShowCheer(tID)
    End Sub

    ''' <summary>
    ''' Touchdown card for the game's AnimateP and AnimateP1, both looked up against team AnimateT.
    ''' The first player's stats sit under ATT/CMP/YDS/TD and the second's under REC/YDS/TD.
    ''' </summary>
    Public Sub AnimatePTD()
        Dim r As Integer
        Dim grd As Controls.Grid
        Dim sText As String

        If glGame(glGlobal.RTSGame).AutoPlay = True Then Exit Sub
        DisplayScoreboard(False)

        '----- Dimension Border and set Background
        With glSeasonW.bdr_popup
            .Height = glSeasonW.g_scoreboard.ActualHeight * 0.8
            ' The width is 90% here, rather than 80%, to fit the five columns.
            glSeasonW.bdr_popup.Width = glSeasonW.g_scoreboard.ActualWidth * 0.9
            Panel.SetZIndex(glSeasonW.bdr_popup, 100)
            .Background = GetSkinBrushTB()
            .Background.Opacity = 0.6
            .Margin = New Thickness(GetThickness(4))
            .BorderThickness = New Thickness(GetThickness(4))
            .BorderBrush = New SolidColorBrush(glSkin.Fore)
        End With

        '----- Create Grid
        grd = New Controls.Grid()
        SetGrid(grd, 5, 5, 0, "12121")
        grd.Margin = New Thickness(GetThickness(2))
        glSeasonW.bdr_popup.Child = grd

        '----- Add Header
        sText = ""
        AddGridTB(grd, "TOUCHDOWN", glGlobal.hbrush, 0, 0, "CB", 30, 1, 20)                        ' HEADER

        '----- Add Team Logo
        With glGame(glGlobal.RTSGame)
            ' Both pictures and the logo use AnimateT's team, so both players must be on that
            ' team's roster.
            Dim sPicture As String = fGetPPic(.AnimateP, glGA(glGlobal.RTSGame).TeamID(.AnimateT))
            If sPicture <> "" Then
                AddGridImage(grd, sPicture, 0, 0, 5, , , )
            End If

            Dim sLogo As String = fGetTeamLogo(glGA(glGlobal.RTSGame).TeamID(.AnimateT), False)
            If sLogo <> "" Then 'Team Logo
                AddGridImage(grd, sLogo, 0, 2, 5, , , )
                With CType(grd.Children.Item(grd.Children.Count - 1), Controls.Image)              ' point to Total Grid image
                    .HorizontalAlignment = HorizontalAlignment.Right
                End With
            End If

            sPicture = fGetPPic(.AnimateP1, glGA(glGlobal.RTSGame).TeamID(.AnimateT))
            If sPicture <> "" Then
                AddGridImage(grd, sPicture, 0, 4, 5, , , )
            End If
            AddGridTB(grd, glUIDDB(.AnimateP).cName, glGlobal.fBrush, 1, 1, "CB", 20)                   ' CNAME
            AddGridTB(grd, glUIDDB(.AnimateP).sName, glGlobal.fBrush, 2, 1, "CB", 20)                   ' SNAME
            AddGridTB(grd, glUIDDB(.AnimateP1).cName, glGlobal.fBrush, 1, 3, "CB", 20)                   ' CNAME
            AddGridTB(grd, glUIDDB(.AnimateP1).sName, glGlobal.fBrush, 2, 3, "CB", 20)                   ' SNAME

            '----- STATS
            r = GetAnimateStatID(.AnimateP, .AnimateT)

            Dim gStats As New Controls.Grid()
            Controls.Grid.SetRow(gStats, 3)
            Controls.Grid.SetRowSpan(gStats, 2)
            Controls.Grid.SetColumn(gStats, 1)
            grd.Children.Add(gStats)
            SetGrid(gStats, 4, 2, 0, "11")
            AddGridTB(gStats, "ATT", glGlobal.hbrush, 0, 0, "C", 16)
            AddGridTB(gStats, "CMP", glGlobal.hbrush, 1, 0, "C", 16)
            AddGridTB(gStats, "YDS", glGlobal.hbrush, 2, 0, "C", 16)
            AddGridTB(gStats, "TD", glGlobal.hbrush, 3, 0, "C", 16)
            ' Elements 1 to 4 are used, element 0 is not, and the array is reused for the second
            ' player.
            Dim iVal(4) As Integer
            iVal(1) = glGA(glGlobal.RTSGame).GAStats(r).Data(2)
            iVal(2) = glGA(glGlobal.RTSGame).GAStats(r).Data(3)
            iVal(3) = glGA(glGlobal.RTSGame).GAStats(r).Data(4)
            iVal(4) = glGA(glGlobal.RTSGame).GAStats(r).Data(6)
            AddGridTB(gStats, Format(iVal(1), ""), glGlobal.fBrush, 0, 1, "C", 16)
            AddGridTB(gStats, Format(iVal(2), ""), glGlobal.fBrush, 1, 1, "C", 16)
            AddGridTB(gStats, Format(iVal(3), ""), glGlobal.fBrush, 2, 1, "C", 16)
            AddGridTB(gStats, Format(iVal(4), ""), glGlobal.fBrush, 3, 1, "C", 16)

            ' r is moved to the second player's row, and the REC/YDS/TD values come from Data 78,
            ' 79 and 81.
            r = GetAnimateStatID(.AnimateP1, .AnimateT)
            Dim gRec As New Controls.Grid()
            Controls.Grid.SetRow(gRec, 3)
            Controls.Grid.SetRowSpan(gRec, 2)
            Controls.Grid.SetColumn(gRec, 3)
            grd.Children.Add(gRec)
            SetGrid(gRec, 3, 2, 0, "11")
            AddGridTB(gRec, "REC", glGlobal.hbrush, 0, 0, "R", 16)
            AddGridTB(gRec, "YDS", glGlobal.hbrush, 1, 0, "R", 16)
            AddGridTB(gRec, "TD", glGlobal.hbrush, 2, 0, "R", 16)
            iVal(1) = glGA(glGlobal.RTSGame).GAStats(r).Data(78)
            iVal(2) = glGA(glGlobal.RTSGame).GAStats(r).Data(79)
            iVal(3) = glGA(glGlobal.RTSGame).GAStats(r).Data(81)
            AddGridTB(gRec, Format(iVal(1), ""), glGlobal.fBrush, 0, 1, "R", 16)
            AddGridTB(gRec, Format(iVal(2), ""), glGlobal.fBrush, 1, 1, "R", 16)
            AddGridTB(gRec, Format(iVal(3), ""), glGlobal.fBrush, 2, 1, "R", 16)

        End With
        AnimateTimer()
        ' The cheer is for team AnimateT and runs after the card is hidden.
        ShowCheer(glGame(glGlobal.RTSGame).AnimateT)
    End Sub

    ''' <summary>
    ''' Fades the named Border's Opacity from 1 to 0 over 2 s and holds it at 1 from 2 s to 7 s. It
    ''' then fades from 0 to 1 from 7 s to 9 s. The animations target the border by name, and Begin
    ''' is called with glSeasonW, so that name must resolve in the window. Playback starts when the
    ''' border raises Loaded.
    ''' </summary>
    Public Sub AnimateTimerNew(Border As Border)

        Dim da As New Animation.DoubleAnimation()
        With da
            .From = 1
            .To = 0
            .Duration = New Duration(TimeSpan.FromSeconds(2))
        End With
        mStoryboard = New Animation.Storyboard()
        mStoryboard.Children.Add(da)
        Animation.Storyboard.SetTargetName(da, Border.Name)
        Animation.Storyboard.SetTargetProperty(da, New PropertyPath(Border.OpacityProperty))

        da = New Animation.DoubleAnimation()
        With da
            .From = 1
            .To = 1
            .Duration = New Duration(TimeSpan.FromSeconds(5))
            .BeginTime = TimeSpan.FromSeconds(2)
        End With
        mStoryboard.Children.Add(da)
        Animation.Storyboard.SetTargetName(da, Border.Name)
        Animation.Storyboard.SetTargetProperty(da, New PropertyPath(Border.OpacityProperty))

        da = New Animation.DoubleAnimation()
        With da
            .From = 0
            .To = 1
            .BeginTime = TimeSpan.FromSeconds(7)
            .Duration = New Duration(TimeSpan.FromSeconds(2))
        End With
        mStoryboard.Children.Add(da)
        Animation.Storyboard.SetTargetName(da, Border.Name)
        Animation.Storyboard.SetTargetProperty(da, New PropertyPath(Border.OpacityProperty))
        ' Completion clears AnimationIP, which ends the wait loop in Start_Animation.
        AddHandler mStoryboard.Completed, AddressOf Stop_Animation

        AddHandler Border.Loaded, AddressOf Start_Animation
    End Sub

    Public Sub Stop_Animation()
        AnimationIP = False
    End Sub

    ''' <summary>
    ''' Begins the storyboard, then keeps calling DoEvents until completion clears AnimationIP, so
    ''' this Loaded handler returns only after the storyboard ends.
    ''' </summary>
    Private Sub Start_Animation(ByVal sender As Object, ByVal e As RoutedEventArgs)
        AnimationIP = True
        mStoryboard.Begin(glSeasonW)
        Do While AnimationIP
            DoEvents()
        Loop
    End Sub


    ''' <summary>
    ''' Shows the card, dims the scoreboard to 0.4, then waits for the timer to stop before hiding
    ''' the card and restoring the scoreboard's opacity.
    ''' </summary>
    Public Sub AnimateTimer()
        glSeasonW.bdr_popup.Visibility = Visibility.Visible
        glSeasonW.g_scoreboard.Opacity = 0.4
        Dim delay As Integer = glUserOpt.PopupDelay
        If glInternet.Connected = True And glUserOpt.InternetSpeed = True Then
            ' When online with InternetSpeed set, the delay is capped at 2 seconds, so a
            ' PopupDelay of 5 becomes 2.
            If glUserOpt.PopupDelay > 2 Then delay = 2
        End If
        ' TimeSpan arguments are hours, minutes and seconds, so delay is whole seconds.
        gltmr_Animate.Interval = New TimeSpan(0, 0, delay)
        gltmr_Animate.Start()
        ' gltmr_Animate stays enabled until Animate_tick stops it, and that ends this loop.
        Do While gltmr_Animate.IsEnabled
            DoEvents()
        Loop
        glSeasonW.bdr_popup.Visibility = Visibility.Hidden
        glSeasonW.g_scoreboard.Opacity = 1
    End Sub

    ''' <summary>
    ''' Scans team iT's roster from index 1, skipping index 0. It returns the StatID of the first
    ''' entry whose UID matches, or 0 when none does.
    ''' </summary>
    Public Function GetAnimateStatID(iUID As Integer, iT As Integer) As Integer
        Dim i As Integer
        Dim iID As Integer = 0
        With glGame(glGlobal.RTSGame)
            For i = 1 To .Players(iT).Players.Count - 1
                With .Players(iT).Players(i)
                    If .UID = iUID Then iID = .StatID : Exit For
                End With
            Next
        End With
        Return iID
    End Function

    ''' <summary>
    ''' Stopping the timer clears IsEnabled, which releases the wait loop in AnimateTimer.
    ''' </summary>
    Public Sub Animate_tick()
        gltmr_Animate.Stop()
    End Sub

End Module
