' Prepares the stadium screen when a game is entered and rebuilds the scoreboard from the current
' game state. ToGame loads each side's logo, coach, uniform and helmet bitmaps into the glGlobal
' arrays, chooses the field and background pictures, sizes and skins the stadium panels, then
' hands over to InitialiseGame and the stadium menu. DisplayScoreboard reads those shared bitmaps
' along with drive, clock, timeout, down and weather data, and rebuilds g_scoreboard from nothing
' on every call. A click on a uniform image runs SwapUniforms, which flips the schedule entry's
' SwapHA flag, reloads only the uniforms and redraws the scoreboard. The scoreboard can show only
' images that ToGame or ReLoadUniforms has already put into glGlobal.
Imports System.Windows.Controls
Imports WPF = System.Windows
Module Game_ToGame
    ''' <summary>
    ''' Empties either g_OtherStuff (bOther True) or g_playcall (the default), removing its children
    ''' and its row and column definitions so the caller can lay the grid out again from scratch.
    ''' </summary>
    Public Sub ClearPCGrid(Optional ByVal bOther As Boolean = False)
        If bOther Then
            With glSeasonW.g_OtherStuff
                .Children.Clear()
                .RowDefinitions.Clear()
                .ColumnDefinitions.Clear()
            End With
        Else
            With glSeasonW.g_playcall
                .Children.Clear()
                .RowDefinitions.Clear()
                .ColumnDefinitions.Clear()
            End With
        End If
    End Sub

    Public Sub ToGame()
        Dim sPic As String

        ' The waiting state is set before any loading starts, so it is already in place while the
        ' rest of the setup runs.
        glInternet.WaitingFor = 5

        glGlobal.ShowDice = glUserOpt.ShowDice
        ' Index t is 0 and then 1, once per side, and the same index is used for glGA TeamID, the
        ' glGlobal image arrays and the uniform choice.
        For t = 0 To 1
            ' The flag is cleared only when the side's QB slot is above zero, so a zero slot never
            ' touches the roster.
            If glGame(glGlobal.RTSGame).QB(t) > 0 Then glGame(glGlobal.RTSGame).Players(t).Players(glGame(glGlobal.RTSGame).QB(t)).InjNew_Inj = False
            ' Every image below follows the same three outcomes. An empty path leaves a fresh
            ' BitmapImage with no UriSource. A path to a missing file leaves Nothing. Otherwise
            ' the image is loaded, and OnLoad reads the whole file at EndInit so the file is not
            ' held open.
            sPic = Library_Graphics.fGetTeamLogo(glGA(glGlobal.RTSGame).TeamID(t), False)
            glGlobal.TeamLogo(t) = New WPF.Media.Imaging.BitmapImage()
            If sPic <> "" Then
                If IO.File.Exists(sPic) = True Then
                    glGlobal.TeamLogo(t).BeginInit()
                    glGlobal.TeamLogo(t).UriSource = New Uri(sPic)
                    glGlobal.TeamLogo(t).CacheOption = WPF.Media.Imaging.BitmapCacheOption.OnLoad
                    glGlobal.TeamLogo(t).EndInit()
                Else
                    glGlobal.TeamLogo(t) = Nothing
                End If
            End If

            ' The coach picture is looked up from the team id and the team's ControlNew value,
            ' using the same empty-or-missing handling as the logo.
            sPic = Library_Graphics.fGetCoach(glGA(glGlobal.RTSGame).TeamID(t), True, glTeamDB(glGA(glGlobal.RTSGame).TeamID(t)).ControlNew)
            glGlobal.TeamCoach(t) = New WPF.Media.Imaging.BitmapImage()
            If sPic <> "" Then
                If IO.File.Exists(sPic) = True Then
                    glGlobal.TeamCoach(t).BeginInit()
                    glGlobal.TeamCoach(t).UriSource = New Uri(sPic)
                    glGlobal.TeamCoach(t).CacheOption = WPF.Media.Imaging.BitmapCacheOption.OnLoad
                    glGlobal.TeamCoach(t).EndInit()
                Else
                    glGlobal.TeamCoach(t) = Nothing
                End If
            End If

            ' SwapHA makes each side load the other uniform index. For example, with SwapHA True,
            ' side 0 asks for uniform 1 and side 1 asks for uniform 0.
            If glScheduleDB(glGA(glGlobal.RTSGame).id).SwapHA Then
                sPic = Library_Graphics.LoadUniform(glGA(glGlobal.RTSGame).TeamID(t), 1 - t)
            Else
                sPic = Library_Graphics.LoadUniform(glGA(glGlobal.RTSGame).TeamID(t), t)
            End If
            glGlobal.TeamUniform(t) = New WPF.Media.Imaging.BitmapImage()
            If sPic <> "" Then
                If IO.File.Exists(sPic) = True Then
                    glGlobal.TeamUniform(t).BeginInit()
                    glGlobal.TeamUniform(t).UriSource = New Uri(sPic)
                    glGlobal.TeamUniform(t).CacheOption = WPF.Media.Imaging.BitmapCacheOption.OnLoad
                    glGlobal.TeamUniform(t).EndInit()
                Else
                    glGlobal.TeamUniform(t) = Nothing
                End If
            End If

            sPic = Library_Graphics.LoadHelmet(glGA(glGlobal.RTSGame).TeamID(t))
            glGlobal.TeamHelmet(t) = New WPF.Media.Imaging.BitmapImage()
            If sPic <> "" Then
                If IO.File.Exists(sPic) = True Then
                    glGlobal.TeamHelmet(t).BeginInit()
                    glGlobal.TeamHelmet(t).UriSource = New Uri(sPic)
                    glGlobal.TeamHelmet(t).CacheOption = WPF.Media.Imaging.BitmapCacheOption.OnLoad
                    glGlobal.TeamHelmet(t).EndInit()
                Else
                    glGlobal.TeamHelmet(t) = Nothing
                End If
            End If
        Next t

        With glSeasonW
            ' The window's current height drives every stadium size below, so the layout follows
            ' the window height at the moment the game opens.
            glGlobal.StadiumHeight = glSeasonW.ActualHeight
            glGlobal.Menu = 2
            With .g_stadium_right
                ' The right panel is split into 2.5/9 and 3/9 of that height, with the rest going
                ' to the star row. With a height of 900 that gives 250 and 300, and the third row
                ' takes what remains.
                .RowDefinitions.Item(0).Height = New WPF.GridLength(glGlobal.StadiumHeight / 9 * 2.5)
                .RowDefinitions.Item(1).Height = New WPF.GridLength(glGlobal.StadiumHeight / 9 * 3)
                .RowDefinitions.Item(2).Height = New WPF.GridLength(1, WPF.GridUnitType.Star)
            End With

            'Menu
            With .g_playcall
                .HorizontalAlignment = WPF.HorizontalAlignment.Stretch
                .VerticalAlignment = WPF.VerticalAlignment.Stretch
                .Background = WPF.Media.Brushes.Transparent
            End With
            With .bdr_playcall
                .HorizontalAlignment = WPF.HorizontalAlignment.Stretch
                .VerticalAlignment = WPF.VerticalAlignment.Stretch
                .Background = New WPF.Media.SolidColorBrush(glSkin.Back_D)
                .Background.Opacity = glUserOpt.Stadium_Opacity
            End With

            With .g_OtherStuff
                .HorizontalAlignment = WPF.HorizontalAlignment.Stretch
                .VerticalAlignment = WPF.VerticalAlignment.Stretch
                .Background = WPF.Media.Brushes.Transparent
            End With
            With .bdr_OtherStuff
                .HorizontalAlignment = WPF.HorizontalAlignment.Stretch
                .VerticalAlignment = WPF.VerticalAlignment.Stretch
                .Background = New WPF.Media.SolidColorBrush(glSkin.Back_D)
                .Background.Opacity = glUserOpt.Stadium_Opacity
            End With

            With .g_scoreboard
                .Margin = New WPF.Thickness(0)
                .HorizontalAlignment = WPF.HorizontalAlignment.Stretch
                .VerticalAlignment = WPF.VerticalAlignment.Stretch
                .Background = WPF.Media.Brushes.Transparent
                ' The scoreboard height matches the first right-hand row (2.5/9), and
                ' DisplayScoreboard sizes its text from this value.
                .Height = glGlobal.StadiumHeight / 9 * 2.5
            End With

            'Stadium
            With .bdr_field
                .Margin = New WPF.Thickness(GetThickness(0))
                .Visibility = WPF.Visibility.Visible
                .SnapsToDevicePixels = True 'Added 10.0.10.0
            End With
            ' NeedOverlay starts False and is set by the field-picture rules that follow, while
            ' NeedWeather is always set True on entry.
            glGame(glGlobal.RTSGame).NeedOverlay = False
            glGame(glGlobal.RTSGame).NeedWeather = True
            With .cnv_field
                ' The stadium picture comes from the side-1 team. A neutral site with custom
                ' fields on discards it and asks for an overlay instead.
                sPic = Library_Graphics.fGetStadiumPic(glGame(glGlobal.RTSGame).Teams(1).ID)
                If glScheduleDB(glGA(glGlobal.RTSGame).id).Neutral And glUserOpt.FieldCustom Then
                    sPic = ""
                    glGame(glGlobal.RTSGame).NeedOverlay = True 'Added v2.7.6
                End If

                Dim sPicName As String = ""
                ' A named game with its own picture overrides the stadium picture, and with custom
                ' fields on it also asks for an overlay.
                If glScheduleDB(glGA(glGlobal.RTSGame).id).Name <> "" Then sPicName = Library_Graphics.fGetNamedGamePic(glScheduleDB(glGA(glGlobal.RTSGame).id).Name)
                If sPicName <> "" Then
                    sPic = sPicName
                    If glUserOpt.FieldCustom Then glGame(glGlobal.RTSGame).NeedOverlay = True 'Added v2.7.6
                End If

                ' The order of these rules matters. Turning custom fields off cancels any overlay,
                ' but an empty picture turns the overlay back on afterwards. For example, a
                ' neutral site with custom fields on and no named picture ends with sPic empty and
                ' NeedOverlay True.
                If Not glUserOpt.FieldCustom Then glGame(glGlobal.RTSGame).NeedOverlay = False

                If sPic = "" Then glGame(glGlobal.RTSGame).NeedOverlay = True 'Added v2.7.6

                Dim bi As New WPF.Media.Imaging.BitmapImage()
                ' The fallback field is blank grass, switched to blank turf whenever the stadium's
                ' Surface is anything but 1. Any chosen picture replaces both fallbacks.
                Dim sField As String = glPath & "pictures\blankgrass.jpg"
                Dim sd As New c_StadiumDB
                ' College mode reads the stadium from glStadiumsCDB and otherwise from
                ' glStadiumsPDB, both indexed by the schedule entry's Stadium value.
                If glUserOpt.College Then
                    sd = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium)
                Else
                    sd = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium)
                End If
                If sd.Surface <> 1 Then sField = glPath & "pictures\blankturf.jpg"
                If sPic <> "" Then sField = sPic
                bi.BeginInit()
                bi.UriSource = New Uri(sField)
                bi.CacheOption = WPF.Media.Imaging.BitmapCacheOption.OnLoad
                bi.EndInit()

                .HorizontalAlignment = WPF.HorizontalAlignment.Stretch
                .VerticalAlignment = WPF.VerticalAlignment.Stretch
                ' The field picture is stretched with Fill to cover the whole canvas, so it may
                ' lose its aspect ratio.
                Dim ib As New WPF.Media.ImageBrush(bi)
                ib.Stretch = WPF.Media.Stretch.Fill
                .Background = ib
                .SnapsToDevicePixels = True 'Added 10.0.10.0
            End With
            ' Mud and overlay canvases are emptied here so nothing drawn in an earlier game
            ' carries over before SetUpAnimation runs.
            With .cnv_mud
                .Background = Nothing
                .Children.Clear()
            End With
            With .cnv_overlay
                .Children.Clear()
            End With

            SetUpAnimation()
            With .bdr_Tables
                .Margin = New WPF.Thickness(3)
                .HorizontalAlignment = WPF.HorizontalAlignment.Stretch
                .VerticalAlignment = WPF.VerticalAlignment.Stretch
                .Background = New WPF.Media.SolidColorBrush(glSkin.Back_D)
                .Background.Opacity = glUserOpt.Stadium_Opacity
            End With

            With .bdr_comm
                .Margin = New WPF.Thickness(3)
                ' The commentary border uses the same 3/9 of stadium height as the second
                ' right-hand row.
                .Height = glGlobal.StadiumHeight / 9 * 3
                .HorizontalAlignment = WPF.HorizontalAlignment.Stretch
                .VerticalAlignment = WPF.VerticalAlignment.Stretch
                .Background = New WPF.Media.SolidColorBrush(glSkin.Back_D)
                .Background.Opacity = glUserOpt.Stadium_Opacity
            End With

            HideTable()

            ' Check if we need to show tosses
            If Not glGame(glGlobal.RTSGame).NeedToss Then
                glSeasonW.bdr_toss.Visibility = WPF.Visibility.Hidden
                glSeasonW.cnv_field.Visibility = WPF.Visibility.Visible
                glSeasonW.cnv_field.Refresh
                glSeasonW.bdr_toss.Refresh
            End If

            ' Row 1 of the commentary grid is set to 4/40, one tenth, of the window height.
            .g_comm.RowDefinitions.Item(1).Height = New WPF.GridLength(glSeasonW.ActualHeight / 40 * 4)
            ' The commentary, dice and notes stacks are cleared before SetDiceDisplay decides
            ' which of them are visible.
            glSeasonW.stk_comm.Children.Clear()
            glSeasonW.stk_dice.Children.Clear()
            glSeasonW.stk_notes.Children.Clear()
            SetDiceDisplay()
            If glGlobal.PreviewGame Then
                glSeasonW.bdr_toss.Visibility = WPF.Visibility.Hidden
                glSeasonW.cnv_field.Visibility = WPF.Visibility.Visible
                glSeasonW.cnv_field.Refresh
                glSeasonW.bdr_toss.Refresh
            End If
            InitialiseGame()
            ' The page background uses the side-1 team's picture, falling back to
            ' default_stadium.jpg when none is found.
            sPic = Library_Graphics.fGetBackgroundPic(glGame(glGlobal.RTSGame).Teams(1).ID)
            If sPic = "" Then sPic = glPath & "pictures\default_stadium.jpg"
            LoadBackground(sPic, glSeasonW.dp_main)
            StopSATIntroSound()
            ' The intro sound plays only when the option is on, the game is not a preview and the
            ' game has not already started, so re-entering a started game stays silent.
            If glUserOpt.GameIntroSound And Not glGlobal.PreviewGame And Not glGame(glGlobal.RTSGame).Started Then GameIntroSound()
            If glUserOpt.SATGame_Loop And Not glGlobal.PreviewGame Then StartGameLoop()

            SetStadiumMenu(1)
            ' The stadium panel is hidden while the main panel refreshes and the one-second delay
            ' runs, then shown again, so it appears only after the background has been drawn.
            .dp_stadium.Visibility = WPF.Visibility.Hidden
            .dp_main.Refresh()
            DelayNoGame(1.0)
            .dp_stadium.Visibility = WPF.Visibility.Visible
            If glGlobal.PreviewGame Then .dp_menu.Visibility = WPF.Visibility.Hidden
            ' Clearing OverrideCursor returns the mouse to the normal cursor for each element.
            WPF.Input.Mouse.OverrideCursor = Nothing
        End With
    End Sub

    ''' <summary>
    ''' Repeats only the uniform step of ToGame, with the same SwapHA choice and the same
    ''' empty-or-missing handling, so a swap does not reload logos, coaches or helmets.
    ''' </summary>
    Public Sub ReLoadUniforms()
        Dim sPic As String = ""
        'Load Uniforms
        For t = 0 To 1
            If glScheduleDB(glGA(glGlobal.RTSGame).id).SwapHA Then
                sPic = Library_Graphics.LoadUniform(glGA(glGlobal.RTSGame).TeamID(t), 1 - t)
            Else
                sPic = Library_Graphics.LoadUniform(glGA(glGlobal.RTSGame).TeamID(t), t)
            End If
            glGlobal.TeamUniform(t) = New WPF.Media.Imaging.BitmapImage()
            If sPic <> "" Then
                If IO.File.Exists(sPic) = True Then
                    glGlobal.TeamUniform(t).BeginInit()
                    glGlobal.TeamUniform(t).UriSource = New Uri(sPic)
                    glGlobal.TeamUniform(t).CacheOption = WPF.Media.Imaging.BitmapCacheOption.OnLoad
                    glGlobal.TeamUniform(t).EndInit()
                Else
                    glGlobal.TeamUniform(t) = Nothing
                End If
            End If
        Next t
    End Sub

    ''' <summary>
    ''' With dice shown, the commentary scroller keeps one cell so the dice and notes stacks have
    ''' room. With dice hidden, it spans two rows and two columns to take their space.
    ''' </summary>
    Public Sub SetDiceDisplay()
        With glSeasonW
            If glGlobal.ShowDice Then
                .stk_dice.Visibility = WPF.Visibility.Visible
                .stk_notes.Visibility = WPF.Visibility.Visible
                Grid.SetRowSpan(.sv_comm, 1)
                Grid.SetColumnSpan(.sv_comm, 1)
            Else
                .stk_dice.Visibility = WPF.Visibility.Hidden
                .stk_notes.Visibility = WPF.Visibility.Hidden
                Grid.SetRowSpan(.sv_comm, 2)
                Grid.SetColumnSpan(.sv_comm, 2)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds the wind cell for the scoreboard. Wind speed picks a size step from 8 to 20, and wind
    ''' direction picks one Wingdings 3 character from the eight-letter string.
    ''' </summary>
    Public Function ShowScoreboardWeather() As WPF.Controls.TextBlock
        Dim s As String = ""
        Dim wasz As Integer = 0
        ' Speeds fall into bands. For example, a WindS of 10 lands in 8 To 12, gives wasz 12, and
        ' the font size is then asked for at 24. A speed of 0 or below matches no case and leaves
        ' wasz at 0.
        Select Case fGetGameWeather(0).WindS
            Case 1 To 3
                wasz = 8
            Case 4 To 7
                wasz = 10
            Case 8 To 12
                wasz = 12
            Case 13 To 18
                wasz = 14
            Case 19 To 24
                wasz = 16
            Case 25 To 31
                wasz = 18
            Case Is > 31
                wasz = 20
        End Select

        Dim tbx As New WPF.Controls.TextBlock()
        With tbx
            .FontFamily = New WPF.Media.FontFamily(New Uri("pack://application:,,,/Fonts/"), "./#Wingdings 3")
            .Foreground = glGlobal.fBrush
            .Background = WPF.Media.Brushes.Transparent
            ' With wasz at 0 no text or size is set, so an empty TextBlock still fills row 1.
            ' WindD 1 picks the first character and 8 the last, and a value above 8 gives empty
            ' text.
            If wasz > 0 Then
                .FontSize = GetFontSize(wasz * 2, False)
                .Text = Mid("kgmilfjh", fGetGameWeather(0).WindD, 1)
            End If

            .HorizontalAlignment = WPF.HorizontalAlignment.Center
            .TextWrapping = WPF.TextWrapping.NoWrap
            .TextTrimming = WPF.TextTrimming.None
            .VerticalAlignment = WPF.VerticalAlignment.Center

            Grid.SetRow(tbx, 1)
        End With
        Return tbx
    End Function

    ''' <summary>
    ''' Rebuilds the whole scoreboard on each call. It returns at once during AutoPlay, which leaves
    ''' whatever was drawn before. HideButtons suppresses the per-team buttons.
    ''' </summary>
    Public Sub DisplayScoreboard(Optional HideButtons As Boolean = False)
        If glGame(glGlobal.RTSGame).AutoPlay Then Return
        glSeasonW.g_scoreboard.Children.Clear()
        SetGrid(glSeasonW.g_scoreboard, 4, 5, 0, "11311")

        ' The outer border spans all 4 rows and 5 columns to form the backing panel. The inner
        ' grid uses the same layout and sits inside it as its child.
        Dim bd As New WPF.Controls.Border
        Grid.SetRowSpan(bd, 4)
        Grid.SetColumnSpan(bd, 5)
        bd.Background = New WPF.Media.SolidColorBrush(glSkin.Back_D)
        bd.Background.Opacity = glUserOpt.Stadium_Opacity
        bd.Margin = New WPF.Thickness(GetThickness(4))
        bd.BorderThickness = New WPF.Thickness(GetThickness(4))
        bd.BorderBrush = New WPF.Media.SolidColorBrush(glSkin.Back_L)
        glSeasonW.g_scoreboard.Children.Add(bd)

        Dim grd As New WPF.Controls.Grid
        SetGrid(grd, 4, 5, 0, "11311")
        grd.Margin = New WPF.Thickness(GetThickness(2))
        bd.Child = grd

        'Team Names
        Dim sTemp As String = ""

        ' grd2 sits in row 2, column 2 and holds the wind and drive labels. When weather is on,
        ' SetGrid is called on it again so the wind cell gets its own column.
        Dim grd2 As New WPF.Controls.Grid
        grd.Children.Add(grd2)
        Grid.SetRow(grd2, 2)
        Grid.SetColumn(grd2, 2)
        grd2.VerticalAlignment = WPF.VerticalAlignment.Bottom
        SetGrid(grd2, 2, 1, 0, "13")

        'Weather
        If glSeasonOpt.Weather Then
            SetGrid(grd2, 2, 2, 0, "13")
            AddGridTB(grd2, "Wind", New WPF.Media.SolidColorBrush(glSkin.High), 0, 0, "Cv", 16, 1, 1, "", "", 0, 0, 0)
            grd2.Children.Add(ShowScoreboardWeather())
        End If
        AddGridTB(grd2, "Drive", New WPF.Media.SolidColorBrush(glSkin.High), 0, 1, "Cv", 16, 1, 1, "", "", 0, 0, 0)

        'Current Drive
        If Not glGame(glGlobal.RTSGame).Play.ThisPlay = WhatPlay.FP Then
            Dim s As String = Format(glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).NoOfPlays, "") & " Play"
            If glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).NoOfPlays = 1 Then
                s &= ", "
            Else
                s &= "s, "
            End If
            ' Yards are the current yard line minus where the drive began. For example, 45 − 20
            ' gives 25 yards. A pending extra point that has not been kicked adds 2, or 3 in
            ' college.
            Dim t As Integer = glGame(glGlobal.RTSGame).YardLine - glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).DriveBegan
            If glGame(glGlobal.RTSGame).Play.NeedXP And Not glGame(glGlobal.RTSGame).KickedXP Then
                t += 2
                If glUserOpt.College Then t += 1
            End If
            s &= Format(t, "") & " Yard"
            If t = 1 Then
                s &= ", ("
            Else
                s &= "s, ("
            End If
            ' Possession time is split into minutes and two-digit seconds. For example, 135
            ' seconds gives Int(135/60) = 2 and 135 − 120 = 15, shown as "(2:15)".
            s &= Format(Int(glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).TimePoss / 60), "#0")
            s &= ":"
            s &= Format(glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).TimePoss -
                        Int(glGA(glGlobal.RTSGame).GADrive(glGA(glGlobal.RTSGame).GADrive.Count - 1).TimePoss / 60) * 60, "00")
            s &= ")"

            AddGridTB(grd2, s, New WPF.Media.SolidColorBrush(glSkin.Fore), 1, 1, "C", 16, 1, 1, "", "", 0, 0, 0)

        End If

        'Stadium
        Dim sd As New c_StadiumDB
        If glUserOpt.College Then
            sd = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium)
        Else
            sd = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium)
        End If
        With sd
            sTemp = Trim(.Name)
            ' The stadium line is the trimmed name plus " - Dome" when Dome is 1. Surface 1 adds "
            ' - Grass", 2 adds " - Turf", and any other value adds nothing.
            If .Dome = 1 Then sTemp &= " - Dome"
            Select Case .Surface
                Case 1
                    sTemp &= " - Grass"
                Case 2
                    sTemp &= " - Turf"
            End Select
            AddGridTB(grd, sTemp, New WPF.Media.SolidColorBrush(glSkin.High), 3, 0, "CB", 16, 1, 5, "", "", 0, 0, 0)

        End With

        'Weather
        AddGridTB(grd, Weather_Display.fGetWeather(glGA(glGlobal.RTSGame).id), glGlobal.fBrush, 3, 0, "CIvW", 16, 1, 5, "", "", 0, 0, 0)

        'Pts and Helmets
        Dim br2 As New WPF.Controls.Border
        ' Side 0 uses column 0 and side 1 uses column 4 for helmet, logo and possession, while the
        ' points sit in columns 1 and 3. Column 2 is left for the clock and downs.
        For t = 0 To 1
            Dim helmetsOnScoreboard As Boolean = False

            'Helmet
            If fPreferHelmets() Or glUserOpt.HelmetsOnScoreboard Then
                If glGlobal.TeamHelmet(t) IsNot Nothing AndAlso glGlobal.TeamHelmet(t).UriSource IsNot Nothing Then
                    helmetsOnScoreboard = True
                    Dim img As New WPF.Controls.Image
                    img.VerticalAlignment = WPF.VerticalAlignment.Top
                    img.Source = glGlobal.TeamHelmet(t)
                    Grid.SetRow(img, 0)
                    Grid.SetRowSpan(img, 1)
                    Grid.SetColumn(img, t * 4)
                    ' With helmet reversing on, the right-hand option for college or pro decides
                    ' which side is mirrored. A True value mirrors side 1 and False mirrors side
                    ' 0.
                    If glUserOpt.ReverseHomeHelmet Then
                        Dim _e As Boolean = glUserOpt.HelmetsRightP
                        If glUserOpt.College Then _e = glUserOpt.HelmetsRightC
                        If (_e And t = 1) Or (Not _e And t = 0) Then
                            ' reverse 2nd team's helmet
                            Dim flipTrans As New WPF.Media.ScaleTransform
                            flipTrans.ScaleX = -1
                            Dim flipGroup As New WPF.Media.TransformGroup
                            flipGroup.Children.Add(flipTrans)
                            Dim pt As New WPF.Point
                            pt.X = 0.5
                            pt.Y = 0.5
                            img.RenderTransformOrigin = pt
                            img.RenderTransform = flipGroup
                        End If
                    End If

                    img.Margin = New WPF.Thickness(0)
                    img.Stretch = WPF.Media.Stretch.Uniform
                    grd.Children.Add(img)
                End If
            End If

            'Logo
            If glGlobal.TeamLogo(t) IsNot Nothing AndAlso glGlobal.TeamLogo(t).UriSource IsNot Nothing AndAlso Not helmetsOnScoreboard Then
                Dim img As New WPF.Controls.Image
                img.VerticalAlignment = WPF.VerticalAlignment.Top
                img.Source = glGlobal.TeamLogo(t)
                Grid.SetRow(img, 0)
                Grid.SetRowSpan(img, 1)
                Grid.SetColumn(img, t * 4)
                img.Margin = New WPF.Thickness(0)
                img.Stretch = WPF.Media.Stretch.Uniform
                grd.Children.Add(img)
            End If

            'Pts
            br2 = New WPF.Controls.Border
            br2.Background = New WPF.Media.SolidColorBrush(glSkin.Back_VD)
            br2.Background.Opacity = 0.3
            br2.CornerRadius = New WPF.CornerRadius(GetThickness(0))
            br2.BorderBrush = New WPF.Media.SolidColorBrush(glSkin.Fore)
            br2.BorderThickness = New WPF.Thickness(GetThickness(0))
            Grid.SetRow(br2, 0)
            Grid.SetColumn(br2, 1 + t * 2)
            grd.Children.Add(br2)
            AddBorderTB(br2, Format(glGA(glGlobal.RTSGame).Pts(0, t), ""), New WPF.Media.SolidColorBrush(glSkin.High), "C|", 40, "", "", 0, glSeasonW.g_scoreboard.Height / 5, 0)
        Next t

        'Team Name and Record
        Dim stk As New WPF.Controls.StackPanel
        Dim stk2 As New WPF.Controls.StackPanel
        With glGame(glGlobal.RTSGame)
            For t = 0 To 1
                ' The name stack spans two columns, 0–1 for side 0 and 3–4 for side 1. Text is
                ' right-justified for side 0 and left-justified for side 1 so both names lean
                ' toward the centre.
                stk = New WPF.Controls.StackPanel
                Grid.SetRow(stk, 1)
                Grid.SetColumn(stk, t * 3)
                Grid.SetColumnSpan(stk, 2)
                stk.Orientation = WPF.Controls.Orientation.Vertical
                grd.Children.Add(stk)

                Dim _j As String = "L"
                If t = 0 Then _j = "R"
                stk2 = New WPF.Controls.StackPanel
                stk.Children.Add(stk2)
                stk2.HorizontalAlignment = WPF.HorizontalAlignment.Right
                If t = 1 Then stk2.HorizontalAlignment = WPF.HorizontalAlignment.Left
                stk2.Orientation = WPF.Controls.Orientation.Horizontal
                AddStkTB(stk, fGetYearName(glGame(glGlobal.RTSGame).Teams(t).ID), 0, _j & "AB", "")
                AddStkTB(stk, glTeamDB(glGame(glGlobal.RTSGame).Teams(t).ID).Nickname, 0, _j & "I", "")

                'Possession
                stk = New WPF.Controls.StackPanel
                Grid.SetRow(stk, 2)
                Grid.SetRowSpan(stk, 2)
                Grid.SetColumn(stk, t * 4)
                stk.VerticalAlignment = WPF.VerticalAlignment.Top
                stk.HorizontalAlignment = WPF.HorizontalAlignment.Center
                If t = 1 Then stk.HorizontalAlignment = WPF.HorizontalAlignment.Center
                ' The ball image marks the side in possession and is left out while a toss is
                ' still pending. Its height is capped at 1/35 of the window height.
                If Not .NeedToss And .Poss = t Then
                    Dim img As New WPF.Controls.Image
                    img.VerticalAlignment = WPF.VerticalAlignment.Center
                    img.Source = glGlobal.Ball
                    img.MaxHeight = glSeasonW.ActualHeight / 35
                    stk.Children.Add(img)
                    img.Stretch = WPF.Media.Stretch.Uniform
                End If
                grd.Children.Add(stk)

                ' The button stack shares its cell with the possession stack, but it drops to the
                ' bottom when buttons are shown so the two do not overlap.
                stk = New WPF.Controls.StackPanel
                Grid.SetRow(stk, 2)
                Grid.SetRowSpan(stk, 2)
                Grid.SetColumn(stk, t * 4)
                stk.VerticalAlignment = WPF.VerticalAlignment.Top
                stk.HorizontalAlignment = WPF.HorizontalAlignment.Center
                If t = 1 Then stk.HorizontalAlignment = WPF.HorizontalAlignment.Center
                If Not HideButtons And Not .Viewing Then
                    stk.VerticalAlignment = WPF.VerticalAlignment.Bottom
                    ' C/W appears only for a side this client controls online, and the two AI
                    ' buttons appear only when not connected online. Each button's state is read
                    ' from ClockWatch or the team's AIOff/AIDef.
                    If AmIInternetTeam(t) Then stk.Children.Add(AddButton("C/W", Format(t, ""), 8, 3, 0, True, .ClockWatch(t), False, False, 1, 0, glSeasonW.ActualWidth / 30, 1, False, False, True, False, 1, "B-CW"))
                    If Not glInternet.Connected Then
                        stk.Children.Add(AddButton("AI Off", Format(t, ""), 9, 4, 0, True, .Teams(t).AIOff, False, False, 1, 0, glSeasonW.ActualWidth / 30, 1, False, False, True, False, 1, "B-AIO"))
                        stk.Children.Add(AddButton("AI Def", Format(t, ""), 10, 5, 0, True, .Teams(t).AIDef, False, False, 1, 0, glSeasonW.ActualWidth / 30, 1, False, False, True, False, 1, "B-AID"))
                    End If
                End If
                grd.Children.Add(stk)

                'Uniforms
                If Not IsNothing(glGlobal.TeamUniform(t)) Then
                    Dim img As New WPF.Controls.Image
                    img.Height = glGlobal.StadiumHeight / 40 * 3.8
                    img.VerticalAlignment = WPF.VerticalAlignment.Center
                    img.Margin = New WPF.Thickness(GetThickness(4))
                    img.Source = glGlobal.TeamUniform(t)
                    Grid.SetRow(img, 2)
                    Grid.SetRowSpan(img, 2)
                    Grid.SetColumn(img, 1 + t * 2)
                    img.Stretch = WPF.Media.Stretch.Uniform
                    grd.Children.Add(img)
                    ' A click handler is attached to each fresh image. Earlier images and their
                    ' handlers leave with the Children.Clear at the start of the next rebuild.
                    AddHandler img.MouseDown, AddressOf SwapUniforms
                End If
            Next t
        End With

        'New
        Dim stk3 As New WPF.Controls.StackPanel
        stk3.Orientation = WPF.Controls.Orientation.Vertical
        stk3.HorizontalAlignment = WPF.HorizontalAlignment.Stretch
        Grid.SetColumn(stk3, 2)
        Grid.SetRow(stk3, 0)
        grd.Children.Add(stk3)
        Dim grd3 As New WPF.Controls.Grid
        stk3.Children.Add(grd3)
        SetGrid(grd3, 2, 3, 0, "121")
        grd3.HorizontalAlignment = WPF.HorizontalAlignment.Stretch

        'Timeouts
        AddGridTB(grd3, "TO", glGlobal.fBrush, 0, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(grd3, "TO", glGlobal.fBrush, 0, 2, "C", 16, 1, 1, "", "", 0, 0, 0)

        Dim br3 As New WPF.Controls.Border
        br3.HorizontalAlignment = WPF.HorizontalAlignment.Center
        br3.Background = New WPF.Media.SolidColorBrush(glSkin.Back_VD)
        br3.Background.Opacity = 0.3
        br3.CornerRadius = New WPF.CornerRadius(GetThickness(1))
        br3.BorderBrush = New WPF.Media.SolidColorBrush(glSkin.Fore)
        br3.BorderThickness = New WPF.Thickness(GetThickness(1))
        br3.Margin = New WPF.Thickness(1)
        Grid.SetRow(br3, 1)
        Grid.SetColumn(br3, 0)
        ' Timeout counts are padded with a space on each side, and their height and width are tied
        ' to the scoreboard height and window width.
        AddBorderTB(br3, " " & Format(glGame(glGlobal.RTSGame).TimeOuts(0), "") & " ", New WPF.Media.SolidColorBrush(glSkin.High), "C|", 18, "", "", 0, glSeasonW.g_scoreboard.Height / 10, glSeasonW.ActualWidth / 40)
        grd3.Children.Add(br3)

        br3 = New WPF.Controls.Border
        br3.HorizontalAlignment = WPF.HorizontalAlignment.Center
        br3.Background = New WPF.Media.SolidColorBrush(glSkin.Back_VD)
        br3.Background.Opacity = 0.3
        br3.CornerRadius = New WPF.CornerRadius(GetThickness(1))
        br3.BorderBrush = New WPF.Media.SolidColorBrush(glSkin.Fore)
        br3.BorderThickness = New WPF.Thickness(GetThickness(1))
        br3.Margin = New WPF.Thickness(1)
        Grid.SetRow(br3, 1)
        Grid.SetColumn(br3, 2)
        AddBorderTB(br3, " " & Format(glGame(glGlobal.RTSGame).TimeOuts(1), "") & " ", New WPF.Media.SolidColorBrush(glSkin.High), "C|", 18, "", "", 0, glSeasonW.g_scoreboard.Height / 10, glSeasonW.ActualWidth / 40)
        grd3.Children.Add(br3)

        'Time
        br3 = New WPF.Controls.Border
        br3.HorizontalAlignment = WPF.HorizontalAlignment.Center
        br3.Background = New WPF.Media.SolidColorBrush(glSkin.Back_VD)
        br3.Background.Opacity = 0.3
        br3.CornerRadius = New WPF.CornerRadius(GetThickness(1))
        br3.BorderBrush = New WPF.Media.SolidColorBrush(glSkin.Fore)
        br3.BorderThickness = New WPF.Thickness(GetThickness(1))
        br3.Margin = New WPF.Thickness(0)
        Grid.SetRow(br3, 0)
        Grid.SetRowSpan(br3, 2)
        Grid.SetColumn(br3, 1)
        AddBorderTB(br3, " " & fGetTime() & " ", New WPF.Media.SolidColorBrush(glSkin.High), "C|", 40, "", "", 0, glSeasonW.g_scoreboard.Height / 5, glSeasonW.ActualWidth / 15)
        grd3.Children.Add(br3)

        ' A second middle-column stack is pushed down by a fixed margin and holds the four
        ' headings DOWN, TO GO, BALL ON and QTR over their values.
        stk3 = New WPF.Controls.StackPanel
        stk3.Orientation = WPF.Controls.Orientation.Vertical
        Grid.SetColumn(stk3, 2)
        Grid.SetRow(stk3, 1)
        Grid.SetRowSpan(stk3, 6)
        grd.Children.Add(stk3)
        stk3.Margin = New WPF.Thickness(0, GetThickness(10), 0, 0)

        grd3 = New WPF.Controls.Grid
        stk3.Children.Add(grd3)
        stk3.HorizontalAlignment = WPF.HorizontalAlignment.Stretch
        SetGrid(grd3, 2, 4, 0, "1111")
        AddGridTB(grd3, "DOWN", glGlobal.fBrush, 0, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(grd3, "TO GO", glGlobal.fBrush, 0, 1, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(grd3, "BALL ON", glGlobal.fBrush, 0, 2, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(grd3, "QTR", glGlobal.fBrush, 0, 3, "C", 16, 1, 1, "", "", 0, 0, 0)

        'Down, Ball On, Qtr
        br3 = New WPF.Controls.Border
        br3.HorizontalAlignment = WPF.HorizontalAlignment.Center
        br3.Background = New WPF.Media.SolidColorBrush(glSkin.Back_VD)
        br3.Background.Opacity = 0.3
        br3.CornerRadius = New WPF.CornerRadius(GetThickness(3))
        br3.BorderBrush = New WPF.Media.SolidColorBrush(glSkin.Fore)
        br3.BorderThickness = New WPF.Thickness(GetThickness(1))
        br3.Margin = New WPF.Thickness(0)

        Dim smsg As String = Format(glGA(glGlobal.RTSGame).Quarter, "")
        ' The quarter number is replaced by "OT" whenever the game is in overtime.
        If glGA(glGlobal.RTSGame).OT Then smsg = "OT"
        AddBorderTB(br3, " " & smsg & " ", New WPF.Media.SolidColorBrush(glSkin.High), "C|", 18, "", "", 0, glSeasonW.g_scoreboard.Height / 9, glSeasonW.ActualWidth / 40)
        grd3.Children.Add(br3)
        Grid.SetRow(br3, 1)
        Grid.SetColumn(br3, 3)



        br3 = New WPF.Controls.Border
        br3.HorizontalAlignment = WPF.HorizontalAlignment.Center
        br3.Background = New WPF.Media.SolidColorBrush(glSkin.Back_VD)
        br3.Background.Opacity = 0.3
        br3.CornerRadius = New WPF.CornerRadius(GetThickness(3))
        br3.BorderBrush = New WPF.Media.SolidColorBrush(glSkin.Fore)
        br3.BorderThickness = New WPF.Thickness(GetThickness(1))
        br3.Margin = New WPF.Thickness(0)
        grd3.Children.Add(br3)
        grd3.HorizontalAlignment = WPF.HorizontalAlignment.Stretch
        Grid.SetRow(br3, 1)
        Grid.SetColumn(br3, 0)
        With glGame(glGlobal.RTSGame)
            smsg = Format(.Down, "")
            ' Down and distance are blanked with three spaces during an extra-point try or an FP
            ' play, which keeps the box width without showing a number.
            If .Play.NeedXP Or .Play.ThisPlay = WhatPlay.FP Then smsg = "   " 'Created v2.2.2.4
            AddBorderTB(br3, " " & smsg & " ", New WPF.Media.SolidColorBrush(glSkin.High), "C|", 18, "", "", 0, glSeasonW.g_scoreboard.Height / 9, glSeasonW.ActualWidth / 40)

            br3 = New WPF.Controls.Border
            br3.HorizontalAlignment = WPF.HorizontalAlignment.Center
            br3.Background = New WPF.Media.SolidColorBrush(glSkin.Back_VD)
            br3.Background.Opacity = 0.3
            br3.CornerRadius = New WPF.CornerRadius(GetThickness(3))
            br3.BorderBrush = New WPF.Media.SolidColorBrush(glSkin.Fore)
            br3.BorderThickness = New WPF.Thickness(GetThickness(1))
            br3.Margin = New WPF.Thickness(0)
            grd3.Children.Add(br3)
            Grid.SetRow(br3, 1)
            Grid.SetColumn(br3, 1)
            If .YardLine + .ToGo >= 100 Then
                smsg = "GL"
            Else
                smsg = CStr(.ToGo)
            End If
            If .Play.NeedXP Or .Play.ThisPlay = WhatPlay.FP Then smsg = "   "
            AddBorderTB(br3, " " & smsg & " ", New WPF.Media.SolidColorBrush(glSkin.High), "C|", 18, "", "", 0, glSeasonW.g_scoreboard.Height / 9, glSeasonW.ActualWidth / 40)

            br3 = New WPF.Controls.Border
            br3.HorizontalAlignment = WPF.HorizontalAlignment.Center
            br3.Background = New WPF.Media.SolidColorBrush(glSkin.Back_VD)
            br3.Background.Opacity = 0.3
            br3.CornerRadius = New WPF.CornerRadius(GetThickness(3))
            br3.BorderBrush = New WPF.Media.SolidColorBrush(glSkin.Fore)
            br3.BorderThickness = New WPF.Thickness(GetThickness(1))
            br3.Margin = New WPF.Thickness(0)
            grd3.Children.Add(br3)
            Grid.SetRow(br3, 1)
            Grid.SetColumn(br3, 2)
            ' The ball position text comes from fGetYL and uses a smaller size, 15, than the other
            ' values, with the "W" format flag.
            smsg = fGetYL(.YardLine)
            AddBorderTB(br3, " " & smsg & " ", New WPF.Media.SolidColorBrush(glSkin.High), "C|W", 15, "", "", 0, glSeasonW.g_scoreboard.Height / 9, glSeasonW.ActualWidth / 30)
        End With
    End Sub

    ''' <summary>
    ''' Returns the college or pro helmet preference according to the current college mode.
    ''' </summary>
    Public Function fPreferHelmets() As Boolean
        If glUserOpt.College Then
            Return glUserOpt.PreferHelmetsC
        Else
            Return glUserOpt.PreferHelmetsP
        End If
    End Function

    ''' <summary>
    ''' Flips the schedule entry's SwapHA flag, reloads both uniforms under the new choice, then
    ''' redraws the scoreboard with buttons shown, so the swap appears at once.
    ''' </summary>
    Public Sub SwapUniforms()
        glScheduleDB(glGA(glGlobal.RTSGame).id).SwapHA = Not glScheduleDB(glGA(glGlobal.RTSGame).id).SwapHA
        ReLoadUniforms()
        DisplayScoreboard(False)
    End Sub
End Module
