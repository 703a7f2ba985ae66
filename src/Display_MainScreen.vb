' Builds and runs the program's start screen and its switching between screens. SetUpMainScreen
' draws the top picture, drops any remembered "last played" season that no longer matches a known
' season, and picks between the image slideshow and the internet connection box. It then fills the
' main menu stack through AddMainStkTB, which attaches hover and click handlers by link number.
' HideShow is the shared navigator: it collapses the panel recorded in glGlobal.LastScreen, shows
' the panel for the requested number, and stores that number as the new LastScreen. The remaining
' subs are click targets that set flags such as glUserOpt.College and then call HideShow.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Module Display_MainScreen


    ''' <summary>
    ''' Fills the existing bdr_Internet_Connect border with a new grid holding a "Connected" label
    ''' and a Disconnect button, then makes it visible. Each call builds a fresh grid and replaces
    ''' the border's previous Child.
    ''' </summary>
    Public Sub ShowInternetConnection()
        With glSeasonW.bdr_Internet_Connect
            .BorderBrush = glGlobal.fBrush
            .Margin = New Thickness(GetThickness(10))
            .Padding = New Thickness(GetThickness(10))
            .BorderThickness = New Thickness(1)
            .VerticalAlignment = Windows.VerticalAlignment.Top
            .HorizontalAlignment = Windows.HorizontalAlignment.Center

            Dim g_main As New Grid
            SetGrid(g_main, 2, 1, 0, "1")
            .Child = g_main

            AddGridTB(g_main, "Connected", glGlobal.fBrush, 0, 0, "C", 14, 1, 1, "", "", 0, 0, 0)
            ' The button width is one fifteenth of the window's current ActualWidth. For example,
            ' a 1500-pixel-wide window gives 100.
            g_main.Children.Add(AddButton("Disconnect", "99", -99, 1, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 15), 1, False, False, False, False, 1, ""))
            .Visibility = Visibility.Visible
        End With
    End Sub
    ''' <summary>
    ''' Builds the whole main screen. It ends with HideShow(0), so the main panel becomes visible
    ''' and LastScreen is reset to 0.
    ''' </summary>
    Public Sub SetUpMainScreen()
        'add the top picture
        Dim main As New Image
        Dim bi3 As New BitmapImage()
        bi3.BeginInit()
        bi3.UriSource = New Uri(glPath & "Pictures\main.png")
        ' OnLoad decodes the whole file during EndInit, so the bitmap does not depend on the file
        ' after this point.
        bi3.CacheOption = BitmapCacheOption.OnLoad
        bi3.EndInit()
        ' Menu and TeamMenu are reset to 0 each time the main screen is rebuilt.
        glGlobal.Menu = 0
        glGlobal.TeamMenu = 0

        main.Source = bi3

        main.Margin = New Thickness(GetThickness(4))
        main.HorizontalAlignment = Windows.HorizontalAlignment.Right
        main.VerticalAlignment = Windows.VerticalAlignment.Center
        main.Stretch = Stretch.Uniform
        Grid.SetColumn(main, 3)
        Grid.SetRowSpan(main, 2)
        glSeasonW.g_mainscreen.Children.Add(main)

        'load the screen elements
        Dim bP, bC As Boolean
        ' A remembered default season stays only if some entry in glSeasons has the same name, the
        ' matching Pro flag (college for C, pro for P), and a Type other than 9. Otherwise it is
        ' cleared below, and its "(Last Played)" menu line is not added.
        For i = 0 To glSeasons.Count - 1
            If glSeasons(i).Name = glUserOpt.DefaultSeasonC And Not glSeasons(i).Pro And glSeasons(i).Type <> 9 Then bC = True
            If glSeasons(i).Name = glUserOpt.DefaultSeasonP And glSeasons(i).Pro And glSeasons(i).Type <> 9 Then bP = True
        Next
        If Not bC Then glUserOpt.DefaultSeasonC = ""
        If Not bP Then glUserOpt.DefaultSeasonP = ""

        'slideshow
        If glUserOpt.SlideShow And Not glInternet.Connected Then
            StartSlideShow()
        Else
            glSeasonW.img_splash.Visibility = Windows.Visibility.Hidden
        End If

        If glInternet.Connected Then
            glSeasonW.bdr_Internet.Visibility = Windows.Visibility.Visible
            ShowInternetConnection()
        Else
            glSeasonW.bdr_Internet_Connect.Visibility = Windows.Visibility.Collapsed
            glSeasonW.bdr_Internet.Visibility = Windows.Visibility.Collapsed
        End If


        'fiddly bits
        If glUserOpt.SATIntroSound Then
            SATIntroSound()
        Else
            StopSATIntroSound()
        End If

        With glSeasonW.stk_mainmenu
            ' The stack is cleared first, so calling this sub again does not duplicate the menu
            ' entries.
            .Children.Clear()

            .Background = New SolidColorBrush(glSkin.Back_VD) : .Background.Opacity = 0.25

            'pro first
            AddMainStkTB("Pro", 22, "L")
            ' A "Last Played" line needs both a remembered name and an existing folder: seasons\
            ' for pro, seasons_c\ for college.
            If glUserOpt.DefaultSeasonP <> "" And Directory.Exists(glUserPath + "seasons\" + glUserOpt.DefaultSeasonP) Then AddMainStkTB(glUserOpt.DefaultSeasonP + " (Last Played)", 18, "LM", 1)
            AddMainStkTB("Play Existing Season", 18, "LM", 2)
            ' Exhibition entries are left out in demo mode. Link numbers 3 and 7 are then never
            ' wired.
            If Not glRegister.Demo Then AddMainStkTB("New Exhibition Game", 18, "LM", 3)
            AddMainStkTB("Season Tools", 18, "LM", 4)
            AddMainStkTB("Draft/Team File Tools", 18, "LM", 9)


            AddMainStkTB("College", 22, "L")
            If glUserOpt.DefaultSeasonC <> "" And Directory.Exists(glUserPath + "seasons_c\" + glUserOpt.DefaultSeasonC) Then AddMainStkTB(glUserOpt.DefaultSeasonC + " (Last Played)", 18, "LM", 5)
            AddMainStkTB("Play Existing Season", 18, "LM", 6)
            If Not glRegister.Demo Then AddMainStkTB("New Exhibition Game", 18, "LM", 7)
            AddMainStkTB("Season Tools", 18, "LM", 8)
            AddMainStkTB("Draft/Team File Tools", 18, "LM", 10)
        End With


        'registration
        If glUserOpt.EncON Then
            ' The sections after the With block still land in stk_mainmenu, because AddMainStkTB
            ' always adds to that panel itself. Lines with no Link are section headers and get no
            ' click handler.
            AddMainStkTB("Encyclopedia", 22, "L")

            AddMainStkTB("Encyclopedia", 18, "LM", 13)
        End If
        AddMainStkTB("Registration", 22, "L")
        AddMainStkTB("Register Program/Seasons", 18, "LM", 12)

        'options
        AddMainStkTB("Options", 22, "L")
        AddMainStkTB("Main Options", 18, "LM", 11)


        AddMainStkTB("Internet", 22, "L")
        AddMainStkTB("Host", 18, "LM", 15)
        AddMainStkTB("Connect", 18, "LM", 16)
        AddMainStkTB("Contacts", 18, "LM", 19)

        AddMainStkTB("Help", 22, "L")
        AddMainStkTB("Help Files", 18, "LM", 17)
        AddMainStkTB("About", 18, "LM", 18)


        ' If LastScreen is already 0, HideShow first collapses the main panel and stops the
        ' slideshow. It then shows the panel again and restarts the slideshow when the same
        ' conditions hold.
        HideShow(0)
    End Sub
    Public Sub StartSlideShow()
        ' Loads one image right away, so the splash is not empty until the first timer tick.
        LoadSlideImage()
        glSeasonW.img_splash.Visibility = Windows.Visibility.Visible
        ' The four-argument TimeSpan is days, hours, minutes and seconds, so SlideShowSpeed is a
        ' number of seconds between images.
        gltmr_Splash.Interval = New TimeSpan(0, 0, 0, glUserOpt.SlideShowSpeed)
        gltmr_Splash.Start()
    End Sub
    Public Sub StopSlideShow()
        gltmr_Splash.Stop()
        glSeasonW.img_splash.Visibility = Windows.Visibility.Hidden
    End Sub

    Public Sub Splash_Tick()
        LoadSlideImage()
    End Sub

    ''' <summary>
    ''' Picks one random image from the splash folder across the .bmp, .jpg and .png files, and
    ''' shows it in img_splash. If the folder holds none of these, the current image is left as it
    ''' is.
    ''' </summary>
    Public Sub LoadSlideImage()


        Dim sFile As String
        Dim Typ As Integer
        ' Num(0) is the total count. Num(2), Num(3) and Num(4) count .bmp, .jpg and .png files.
        ' Num(1) is never incremented here, so it stays zero in the sums below.
        Dim Num(4) As Integer
        Dim Rnd1, Rnd2 As Integer
        Dim sPicExt As String = ""
        Dim bAll As Boolean = True
        Dim sThirdPicName As String = ""

        ' Dir with a pattern returns the first match. Each following Dir() call returns the next
        ' match, and an empty string ends the list.
        sFile = Dir(glGraphicsPath + "pictures\splash\*.bmp")
        Do While sFile <> ""
            Num(2) += 1
            Num(0) += 1
            sFile = Dir()
        Loop

        sFile = Dir(glGraphicsPath + "pictures\splash\*.jpg")
        Do While sFile <> ""
            Num(3) += 1
            Num(0) += 1
            sFile = Dir()
        Loop

        sFile = Dir(glGraphicsPath + "pictures\splash\*.png")
        Do While sFile <> ""
            Num(4) += 1
            Num(0) += 1
            sFile = Dir()
        Loop

        If Num(0) = 0 Then
            Exit Sub
        End If


        Rnd2 = fRand(Num(0), 0)

        ' Rnd2 is mapped onto the extension groups in the order bmp, jpg, png, and Rnd1 becomes
        ' the position inside the chosen group. Example: with 2 bmp, 3 jpg and 1 png, Num(0) is 6.
        ' An Rnd2 of 4 is above 2 but at most 5, so a jpg is chosen with Rnd1 = 4 - 2 - 0 = 2.
        If Rnd2 <= Num(1) + Num(2) Then
            Typ = 2
            sPicExt = ".bmp"
            Rnd1 = Rnd2 - Num(1)
        ElseIf Rnd2 <= Num(1) + Num(2) + Num(3) Then
            Typ = 3
            Rnd1 = Rnd2 - Num(2) - Num(1)
            sPicExt = ".jpg"
        Else
            Typ = 4
            Rnd1 = Rnd2 - Num(3) - Num(2) - Num(1)
            sPicExt = ".png"
        End If

        sFile = Dir(glGraphicsPath + "pictures\splash\" & "*" & sPicExt)
        ' Rnd1 is decremented before the test, so the Rnd1-th file Dir returns is the one loaded.
        ' With Rnd1 = 2, the first file brings it to 1 and the second to 0, which loads that file
        ' and ends the loop. If Rnd1 starts at zero or below, nothing is loaded.
        Do While sFile <> "" And Rnd1 > 0
            Rnd1 -= 1
            If Rnd1 = 0 Then
                Try
                    Dim bi3 As New BitmapImage()
                    bi3.BeginInit()
                    bi3.UriSource = New Uri(glGraphicsPath & "pictures\splash\" & sFile)
                    bi3.CacheOption = BitmapCacheOption.OnLoad
                    bi3.EndInit()
                    glSeasonW.img_splash.Source = bi3
                    glSeasonW.img_splash.Margin = New Thickness(GetThickness(10))
                    glSeasonW.img_splash.Stretch = Stretch.Uniform
                Catch
                    RooMessage("Slideshow Error", glGraphicsPath & "pictures\splash\" & sFile, "Cannot be loaded.", 2, True)
                End Try
            End If
            sFile = Dir()
        Loop
    End Sub


    ''' <summary>
    ''' Switches screens by number. The first Select hides whatever LastScreen points to, and the
    ''' second shows the target. Numbers 7 and 22 share the season tools panel. A number with no
    ''' case on a side does nothing there, but it still becomes LastScreen.
    ''' </summary>
    Public Sub HideShow(ByVal iTo As Integer)

        ' The outgoing screen number is kept in LastScreenHold before anything changes.
        glGlobal.LastScreenHold = glGlobal.LastScreen

        Select Case glGlobal.LastScreen
            Case 0
                glSeasonW.dp_mainscreen.Visibility = Windows.Visibility.Collapsed
                StopSlideShow()


            Case 4
                ' When leaving the options screen (4) with a season year loaded, the year folder's
                ' options.s10, global.xml and rules.xml are passed to LSBinary and LSxml, both
                ' with False as the last argument.
                If glGlobal.Year <> "" Then
                    LSBinary(glSeasonOpt, glUserPath + fGetSeasonDir() + "\" + glGlobal.Year + "\options.s10", False)
                    LSxml(glGlobalOpt, glUserPath + fGetSeasonDir() + "\" + glGlobal.Year + "\global.xml", False)
                    LSxml(glSeasonRules, glUserPath + fGetSeasonDir() + "\" + glGlobal.Year + "\rules.xml", False)
                End If


                glSeasonW.dp_Options.Visibility = Windows.Visibility.Collapsed


            Case 5 : glSeasonW.dp_stadium.Visibility = Windows.Visibility.Collapsed

            Case 24
                glSeasonW.dp_EncSummary.Visibility = Windows.Visibility.Collapsed
            Case 27
                glSeasonW.dp_EncTeam.Visibility = Windows.Visibility.Collapsed
            Case 31
                glSeasonW.dp_EncPlayer.Visibility = Windows.Visibility.Collapsed
            Case 30
                glSeasonW.dp_EncCoachScreen.Visibility = Windows.Visibility.Collapsed

            Case 32
                glSeasonW.dp_EncHigh.Visibility = Windows.Visibility.Collapsed
            Case 25
                glSeasonW.dp_EncStandings.Visibility = Windows.Visibility.Collapsed
            Case 29
                glSeasonW.dp_EncCoaches.Visibility = Windows.Visibility.Collapsed
            Case 26
                glSeasonW.dp_Encstats.Visibility = Windows.Visibility.Collapsed
            Case 28
                glSeasonW.dp_EncOptions.Visibility = Windows.Visibility.Collapsed

            Case 1 : glSeasonW.dp_Schedule.Visibility = Windows.Visibility.Collapsed
            Case 3 : glSeasonW.dp_Team.Visibility = Windows.Visibility.Collapsed
            Case 2 : glSeasonW.dp_Standings.Visibility = Windows.Visibility.Collapsed
            Case 6 : glSeasonW.dp_boxscore.Visibility = Windows.Visibility.Collapsed


            Case 7, 22 : glSeasonW.dp_SeasonTools.Visibility = Windows.Visibility.Collapsed
            Case 8 : glSeasonW.dp_stats.Visibility = Windows.Visibility.Collapsed
            Case 9 : glSeasonW.dp_Leaders.Visibility = Windows.Visibility.Collapsed
            Case 10 : glSeasonW.dp_High.Visibility = Windows.Visibility.Collapsed
            Case 11 : glSeasonW.dp_SeasonCreation.Visibility = Windows.Visibility.Collapsed
            Case 12 : glSeasonW.dp_RTS.Visibility = Windows.Visibility.Collapsed
            Case 13 : glSeasonW.dp_DraftPool.Visibility = Windows.Visibility.Collapsed
            Case 14 : glSeasonW.dp_Draft.Visibility = Windows.Visibility.Collapsed
            Case 15 : glSeasonW.dp_DraftStart.Visibility = Windows.Visibility.Collapsed
            Case 16 : glSeasonW.dp_DraftReview.Visibility = Windows.Visibility.Collapsed
            Case 17 : glSeasonW.dp_Trades.Visibility = Windows.Visibility.Collapsed

            Case 18 : glSeasonW.dp_AllPro.Visibility = Windows.Visibility.Collapsed
            Case 19 : glSeasonW.dp_Bracket.Visibility = Windows.Visibility.Collapsed
            Case 20 : glSeasonW.dp_Player.Visibility = Windows.Visibility.Collapsed
            Case 21 : glSeasonW.dp_Output.Visibility = Windows.Visibility.Collapsed


        End Select
        Select Case iTo
            Case 0
                glSeasonW.dp_mainscreen.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Collapsed
                ' Returning to the main screen restarts the slideshow under the same rule used in
                ' SetUpMainScreen.
                If glUserOpt.SlideShow And Not glInternet.Connected Then StartSlideShow()

            Case 27
                glSeasonW.dp_EncTeam.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible

            Case 31
                glSeasonW.dp_EncPlayer.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible

            Case 24
                glSeasonW.dp_EncSummary.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible
            Case 32
                glSeasonW.dp_EncHigh.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible
            Case 28
                glSeasonW.dp_EncOptions.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible
            Case 25
                glSeasonW.dp_EncStandings.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible
            Case 29
                glSeasonW.dp_EncCoaches.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible
            Case 30
                glSeasonW.dp_EncCoachScreen.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible
            Case 26
                glSeasonW.dp_Encstats.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible

            Case 4
                ' LastScreen is still the screen being left at this point, so OptionsFrom records
                ' where the options screen was opened from. Example: coming from standings (2)
                ' stores 2. The same holds for BoxFrom in case 6.
                glGlobal.OptionsFrom = glGlobal.LastScreen
                glSeasonW.dp_Options.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible
            Case 1
                glSeasonW.dp_Schedule.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible
            Case 8
                glSeasonW.dp_stats.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible
            Case 5
                glSeasonW.dp_stadium.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible

            Case 3
                glSeasonW.dp_Team.Visibility = Windows.Visibility.Visible
                ' While drafting, the team screen leaves the menu panel in whatever state it
                ' already had.
                If Not glGlobal.Drafting Then glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible
            Case 2
                glSeasonW.dp_Standings.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible
            Case 9
                glSeasonW.dp_Leaders.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible
            Case 10
                glSeasonW.dp_High.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible

            Case 6
                glGlobal.BoxFrom = glGlobal.LastScreen
                glSeasonW.dp_boxscore.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Collapsed

            Case 7, 22
                ' Cases 7/22 and 11 do not touch dp_menu, so its previous visibility carries over.
                glSeasonW.dp_SeasonTools.Visibility = Windows.Visibility.Visible

            Case 11 : glSeasonW.dp_SeasonCreation.Visibility = Windows.Visibility.Visible
            Case 12 : glSeasonW.dp_RTS.Visibility = Windows.Visibility.Visible : glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible
            Case 13
                glSeasonW.dp_DraftPool.Visibility = Windows.Visibility.Visible
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Collapsed
            Case 14 : glSeasonW.dp_Draft.Visibility = Windows.Visibility.Visible : glSeasonW.dp_menu.Visibility = Windows.Visibility.Collapsed
            Case 15 : glSeasonW.dp_DraftStart.Visibility = Windows.Visibility.Visible : glSeasonW.dp_menu.Visibility = Windows.Visibility.Collapsed
            Case 16 : glSeasonW.dp_DraftReview.Visibility = Windows.Visibility.Visible : glSeasonW.dp_menu.Visibility = Windows.Visibility.Collapsed
            Case 17 : glSeasonW.dp_Trades.Visibility = Windows.Visibility.Visible : glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible

            Case 18 : glSeasonW.dp_AllPro.Visibility = Windows.Visibility.Visible : glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible
            Case 19 : glSeasonW.dp_Bracket.Visibility = Windows.Visibility.Visible : glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible

            Case 20 : glSeasonW.dp_Player.Visibility = Windows.Visibility.Visible : glSeasonW.dp_menu.Visibility = Windows.Visibility.Collapsed
            Case 21 : glSeasonW.dp_Output.Visibility = Windows.Visibility.Visible : glSeasonW.dp_menu.Visibility = Windows.Visibility.Visible


        End Select

        ' Updated last, so both Select blocks and the From fields above see the old value.
        glGlobal.LastScreen = iTo
    End Sub
    ''' <summary>
    ''' Adds one styled TextBlock to the main menu stack. Note is a set of single-letter flags, each
    ''' tested with InStr, and Link selects the click handler. Flags without a check here, such as
    ''' "L", have no effect.
    ''' </summary>
    Public Sub AddMainStkTB(ByVal sText As String, Optional ByVal Size As Integer = 16, Optional ByVal Note As String = "", Optional ByVal Link As Integer = 0, Optional ToolTip As String = "")
        Dim cTB As New Windows.Controls.TextBlock
        cTB.Text = sText
        cTB.TextAlignment = TextAlignment.Left
        cTB.FontSize = GetFontSize(Size, False)
        If InStr(Note, "R") > 0 Then cTB.TextAlignment = TextAlignment.Right
        ' The checks run in order, so "C" overrides "R" when both are present.
        If InStr(Note, "C") > 0 Then cTB.TextAlignment = TextAlignment.Center
        If InStr(Note, "U") > 0 Then cTB.TextDecorations = TextDecorations.Underline
        If InStr(Note, "I") > 0 Then cTB.FontStyle = FontStyles.Italic
        If InStr(Note, "B") > 0 Then
            cTB.FontWeight = FontWeights.Bold
            ' Bold also fixes the font size at 15, replacing whatever came from Size.
            cTB.FontSize = GetFontSize(15, False)
        End If
        cTB.Foreground = New SolidColorBrush(glSkin.Fore)
        cTB.SnapsToDevicePixels = True

        cTB.Margin = New Thickness(0)
        cTB.TextWrapping = TextWrapping.Wrap
        cTB.VerticalAlignment = Windows.VerticalAlignment.Center
        cTB.Padding = New Thickness(0)
        cTB.Margin = New Thickness(4, 0, 4, 0)
        ' Later margin flags overwrite earlier ones, so the priority is "M" over "+" over "F".
        ' Example: "LM" gives only the left indent from GetThickness(40).
        If InStr(Note, "F") > 0 Then cTB.Margin = New Thickness(10, 0, 4, 0)
        If InStr(Note, "+") > 0 Then cTB.Margin = New Thickness(10, 10, 10, 10)
        If InStr(Note, "Z") > 0 Then cTB.HorizontalAlignment = Windows.HorizontalAlignment.Center
        If InStr(Note, "M") > 0 Then
            cTB.Margin = New Thickness(GetThickness(40), 0, 0, 0)
        End If
        If ToolTip <> "" Then
            ' ToolTip is expected as "title:text". Both parts are indexed, so the string must
            ' contain a colon.
            Dim ar As String() = Split(ToolTip, ":")
            If glUserOpt.ToolTips Then cTB.ToolTip = GetToolTip(ar(0), ar(1), "", "")
        End If

        ' A connected client gets greyed-out entries with no handlers, so the main menu cannot be
        ' used from the client side.
        If glInternet.Connected And glInternet.AmIClient Then
            cTB.Foreground = New SolidColorBrush(glSkin.Disable)
        Else
            If Link > 0 Then
                ' Hover handlers are attached for any positive Link, including numbers with no
                ' click case below, such as 14.
                AddHandler cTB.MouseLeave, AddressOf MainMenu_Leave
                AddHandler cTB.MouseEnter, AddressOf MainMenu_Enter

            End If
            Select Case Link
                ' The targets take no parameters. VB's relaxed delegate conversion lets these
                ' parameterless subs serve as MouseDown handlers.
                Case 1 : AddHandler cTB.MouseDown, AddressOf Open_Default_Pro
                Case 2 : AddHandler cTB.MouseDown, AddressOf Select_Pro
                Case 3 : AddHandler cTB.MouseDown, AddressOf EX_Pro
                Case 4 : AddHandler cTB.MouseDown, AddressOf Season_Tools_Pro
                Case 5 : AddHandler cTB.MouseDown, AddressOf Open_Default_College
                Case 6 : AddHandler cTB.MouseDown, AddressOf Select_College
                Case 7 : AddHandler cTB.MouseDown, AddressOf EX_College
                Case 8 : AddHandler cTB.MouseDown, AddressOf Season_Tools_College
                Case 9 : AddHandler cTB.MouseDown, AddressOf Draft_Tools_Pro
                Case 10 : AddHandler cTB.MouseDown, AddressOf Draft_Tools_College
                Case 11 : AddHandler cTB.MouseDown, AddressOf Main_Options
                Case 12 : AddHandler cTB.MouseDown, AddressOf Register
                Case 13 : AddHandler cTB.MouseDown, AddressOf ShowEncSetup
                Case 15 : AddHandler cTB.MouseDown, AddressOf Display_Server
                Case 16 : AddHandler cTB.MouseDown, AddressOf Display_Client
                Case 17 : AddHandler cTB.MouseDown, AddressOf Main_Help
                Case 18 : AddHandler cTB.MouseDown, AddressOf ShowAboutScreen
                Case 19 : AddHandler cTB.MouseDown, AddressOf ShowMainContact
                Case 99 : AddHandler cTB.MouseDown, AddressOf ShowtestInternet
                Case 999 : AddHandler cTB.MouseDown, AddressOf ShowTestInternet1

            End Select
        End If
        glSeasonW.stk_mainmenu.Children.Add(cTB)
    End Sub
    ''' <summary>
    ''' Deletes any previous Internet.zip in the user folder, then downloads a file from the game's
    ''' web site to that path. The DownloadFile arguments pass empty credentials, no progress
    ''' dialog, a 500 ms timeout, and overwrite enabled.
    ''' </summary>
    Public Sub ShowtestInternet()

        Dim Dummy As String = "DOWNLOAD_KEY_PLACEHOLDER"
        Dim sFile1 As String = "http://www.gamesite.example/sat_internet/" + Dummy

        KillFile(glUserPath + "Internet.zip")
        Dim zTo As String = glUserPath + "Internet.zip"
        My.Computer.Network.DownloadFile(sFile1, zTo, "", "", False, 500, True)
    End Sub
    ''' <summary>
    ''' Performs the same delete-then-download as ShowtestInternet, but through a plain WebClient.
    ''' This call has no timeout argument and no overwrite flag.
    ''' </summary>
    Public Sub ShowTestInternet1()
        Dim Dummy As String = "DOWNLOAD_KEY_PLACEHOLDER"

        Dim sFile1 As String = "http://www.gamesite.example/sat_internet/" + Dummy
        KillFile(glUserPath + "Internet.zip")
        Dim zTo As String = glUserPath + "Internet.zip"


        Dim Client As New System.Net.WebClient
        Client.DownloadFile(sFile1, zTo)
    End Sub


    Public Sub Main_Help()
        ShowHelp(0, 1, 0)
    End Sub

    Public Sub Register()
        ShowRegistrationScreen(False)
    End Sub
    ''' <summary>
    ''' HideShow(4) records OptionsFrom as the current screen and makes the menu visible. The menu
    ''' is then collapsed again afterwards, so opening options from the main screen shows no menu.
    ''' This order must be kept.
    ''' </summary>
    Public Sub Main_Options()

        glGlobal.MainToOpt = True
        DisplayOptionsScreen(1)
        HideShow(4)
        glSeasonW.dp_menu.Visibility = Windows.Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' The College flag chooses pro or college for ShowSeasonTools and must be set before the call.
    ''' OverrideCursor holds the wait cursor over the whole window until it is reset to Nothing.
    ''' </summary>
    Public Sub Season_Tools_Pro()
        Mouse.OverrideCursor = Cursors.Wait
        glGlobal.MainToOpt = True
        glUserOpt.College = False
        ShowSeasonTools()
        HideShow(7)
        Mouse.OverrideCursor = Nothing
    End Sub
    Public Sub Season_Tools_College()
        Mouse.OverrideCursor = Cursors.Wait
        glGlobal.MainToOpt = True
        glUserOpt.College = True

        ShowSeasonTools()
        HideShow(7)
        Mouse.OverrideCursor = Nothing
    End Sub
    ''' <summary>
    ''' Draft tools open in the same panel as season tools: HideShow(7) shows dp_SeasonTools.
    ''' </summary>
    Public Sub Draft_Tools_Pro()
        Mouse.OverrideCursor = Cursors.Wait
        glGlobal.MainToOpt = True
        glUserOpt.College = False

        ShowDraftTools()
        HideShow(7)
        Mouse.OverrideCursor = Nothing
    End Sub
    Public Sub Draft_Tools_College()
        Mouse.OverrideCursor = Cursors.Wait
        glGlobal.MainToOpt = True
        glUserOpt.College = True

        ShowDraftTools()
        HideShow(7)
        Mouse.OverrideCursor = Nothing
    End Sub

    ''' <summary>
    ''' Loads the remembered college season. College and Year are set before LoadSaveSeason runs. If
    ''' the season fails the registration check, the message is closed, a demo-specific or purchase
    ''' notice is shown, BrightScreen is called, and the season menu is not opened.
    ''' </summary>
    Public Sub Open_Default_College()
        Mouse.SetCursor(Cursors.Wait)

        glUserOpt.College = True
        glGlobal.Year = glUserOpt.DefaultSeasonC
        Mouse.SetCursor(Cursors.Wait)
        ' Only the college variant sends a chat line to a connected session before loading.
        If glInternet.Connected Then Internet_SendChat("Setting Up Season")

        ShowDisplayMessage("Loading Season", "Please Wait", "")
        LoadSaveSeason(True, False)
        If fRegisteredSeasonNew() = False Then
            CloseDisplayMessage()
            If glRegister.Demo Then
                RooMessage("Invalid Season", "You are only able to use the original 2011 season in DEMO mode.", "", 2, True)
            Else
                RooMessage("Invalid Season", "You must purchase this season to use it.", "", 2, True)
            End If

            BrightScreen()
            Exit Sub

        End If

        ' Menu and Weekly are set before SetSeasonMenu(1) builds the season menu.
        glGlobal.Menu = 1
        If glScheduleDB.Count - 1 > 0 Then

        End If

        glGlobal.Weekly = False

        SetSeasonMenu(1)

        Mouse.SetCursor(Nothing)
        CloseDisplayMessage()
    End Sub
    ''' <summary>
    ''' Follows the same load, check and menu steps as Open_Default_College, for the remembered pro
    ''' season, without the chat message.
    ''' </summary>
    Public Sub Open_Default_Pro()
        Mouse.SetCursor(Cursors.Wait)

        glUserOpt.College = False
        glGlobal.Year = glUserOpt.DefaultSeasonP
        Mouse.SetCursor(Cursors.Wait)
        ShowDisplayMessage("Loading Season", "Please Wait", "")
        LoadSaveSeason(True, False)

        If fRegisteredSeasonNew() = False Then
            CloseDisplayMessage()
            If glRegister.Demo Then
                RooMessage("Invalid Season", "You are only able to use the original 2011 season in DEMO mode.", "", 2, True)
            Else
                RooMessage("Invalid Season", "You must purchase this season to use it.", "", 2, True)
            End If

            BrightScreen()
            Exit Sub

        End If

        glGlobal.Menu = 1
        If glScheduleDB.Count - 1 > 0 Then

        End If

        glGlobal.Weekly = False

        SetSeasonMenu(1)

        Mouse.SetCursor(Nothing)
        CloseDisplayMessage()
    End Sub
    ''' <summary>
    ''' Keeps the wait cursor up while ShowV9Conversion runs. Mouse.SetCursor only sets the cursor
    ''' for the moment, unlike OverrideCursor.
    ''' </summary>
    Public Sub Convert_V9()

        Mouse.SetCursor(Cursors.Wait)
        ShowV9Conversion(False)
        Mouse.SetCursor(Nothing)
    End Sub

    ''' <summary>
    ''' Hover highlight for menu lines: italic and bold. The sender cast assumes a TextBlock, which
    ''' holds because only AddMainStkTB attaches this handler. Handled stops the event from bubbling
    ''' to parent elements.
    ''' </summary>
    Public Sub MainMenu_Enter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        e.Handled = True
        Dim o As TextBlock = sender
        o.FontStyle = FontStyles.Italic
        o.FontWeight = FontWeights.Bold
    End Sub

    ''' <summary>
    ''' Undoes MainMenu_Enter by setting normal style and weight. Entries created with "I" or "B"
    ''' flags lose that styling after the first hover.
    ''' </summary>
    Public Sub MainMenu_Leave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        e.Handled = True
        Dim o As TextBlock = sender
        o.FontStyle = FontStyles.Normal
        o.FontWeight = FontWeights.Normal
    End Sub



End Module
