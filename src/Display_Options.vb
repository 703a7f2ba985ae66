' Builds the options screens of the season window in code. DisplayOptionsScreen sets the title and
' header, then ShowOptionsScreen rebuilds the menu and calls one builder that fills the three
' option stack panels with grouped checkboxes, sliders, text boxes, radio buttons and buttons.
' Builders that start a view clear all three panels first. ShowTestOptions and ShowGlobalOptions
' only append, so they rely on ShowGeneralOptions having cleared the panels. Radio buttons and a
' few handlers write their choice straight into shared globals such as glSeasonRules and
' glUserOpt, and FinishOptions applies a changed blocking-back setting by rewriting RB positions
' in glPlayersDB.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Display_Options
    ''' <summary>
    ''' Entry point for the options screen. iW is the 1-based menu entry to open and is passed
    ''' unchanged to ShowOptionsScreen. glGlobal.MainToOpt decides both the title wording and
    ''' whether a Close button is added.
    ''' </summary>
    Public Sub DisplayOptionsScreen(ByVal iW As Integer)
        glGlobal.ToOptions = True

        glSeasonW.lblOptionsName.FontSize = GetFontSize(20, False)
        If glGlobal.MainToOpt Then
            glSeasonW.lblOptionsName.Content = "Main Options Screen"
        Else
            ' When the screen is not reached from the main screen, the title starts with the
            ' current season year converted to text.
            glSeasonW.lblOptionsName.Content = CStr(glGlobal.Year) & " Options Screen"
        End If

        ' Removes the element tagged "Remove" that an earlier call added, so reopening the screen
        ' does not stack a second Close button. Exit For is required because RemoveAt shifts later
        ' children down while the loop bound was fixed at the start. Continuing would skip an
        ' element and could index past the end. Only the first tagged child is removed, which
        ' matches the single panel added per call below.
        For i = 0 To glSeasonW.g_options_Header.Children.Count - 1
            With glSeasonW.g_options_Header
                If CType(.Children(i), FrameworkElement).Tag = "Remove" Then
                    glSeasonW.g_options_Header.Children.RemoveAt(i) : Exit For
                End If
            End With
        Next

        ' The Close panel goes in header column 2 and is tagged "Remove" so the loop above finds
        ' and removes it on the next call. It is only created when the screen was opened from the
        ' main screen.
        If glGlobal.MainToOpt Then
            Dim stk_Back As New StackPanel
            Grid.SetColumn(stk_Back, 2)
            stk_Back.Orientation = Orientation.Horizontal
            stk_Back.Tag = "Remove"
            stk_Back.HorizontalAlignment = Windows.HorizontalAlignment.Center
            glSeasonW.g_options_Header.Children.Add(stk_Back)

            ' Button width is a twentieth of the window's ActualWidth at the moment the screen
            ' opens, so it does not follow later resizing.
            stk_Back.Children.Add(AddButton("Close", "0", 21, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 20, 1, False, False, False, False, 1, ""))
        End If

        ' The tag and hand cursor are assigned after SetHeader, so these are the values left on
        ' the logo image.
        SetHeader(glSeasonW.bdroptions, True, glSeasonW.imgOptionsLogo)
        glSeasonW.imgOptionsLogo.Tag = "020202"
        glSeasonW.imgOptionsLogo.Cursor = Cursors.Hand
        ShowOptionsScreen(iW, glGlobal.MainToOpt)
    End Sub

    ''' <summary>
    ''' Rebuilds the menu from scratch and fills the content area for entry iWhich, expected to be 1
    ''' to 6, recording it in glGlobal.SubMenu. A value outside that range still rebuilds the menu
    ''' but runs no view builder and highlights no entry.
    ''' </summary>
    Public Sub ShowOptionsScreen(ByVal iWhich As Integer, Optional ByVal bMain As Boolean = False)
        Dim stk_Main As Windows.Controls.StackPanel
        glGlobal.SubMenu = iWhich

        ' Clearing first keeps menu entries from piling up, since this runs on every menu click.
        stk_Main = glSeasonW.stk_options_menu : stk_Main.Children.Clear()
        ' The six captions are in menu order. Array index i maps to entry number i + 1, which is
        ' the text given to MenuBorder and the value compared with iWhich.
        Dim s() As String = Split("General Options*Official Rules*Season Options*In-Game Options*Tie Breakers*Team Edit", "*")
        If Not glGlobal.Test Then s = Split("General Options*Official Rules*Season Options*In-Game Options*Tie Breakers*Team Edit", "*")
        For i = 0 To UBound(s)
            Dim bDisplay As Boolean = True
            ' In menu mode 2, and when opened from the main screen, indexes 1, 2, 4 and 5 are
            ' hidden. That leaves only General Options (entry 1) and In-Game Options (entry 4).
            If glGlobal.Menu = 2 Then
                Select Case i
                    Case 1, 2, 4, 5 : bDisplay = False
                End Select
            End If
            If glGlobal.MainToOpt Then
                Select Case i
                    Case 1, 2, 4, 5 : bDisplay = False
                End Select
            End If
            ' Tie Breakers (index 4) is also dropped for college play, exhibition seasons and
            ' playoff seasons. The highlight test compares the 0-based index with the 1-based
            ' iWhich; for example iWhich = 4 highlights index 3, In-Game Options.
            If bDisplay And Not (i = 4 And (glUserOpt.College Or glSeasonOpt.Exhibition Or glSeasonOpt.Playoff)) Then
                stk_Main.Children.Add(MenuBorder(Format(i + 1), s(i), (i = iWhich - 1), "OPTIONS", glSeasonW.ActualWidth / 12, 0, False))
            End If
        Next

        ' Dispatch to the view builder. Entry 1 adds the test panel only in test mode, and entry 5
        ' builds both tie-breaker lists. Entry 6 shows a wait cursor while ShowTeamEdit runs and
        ' clears the override afterwards.
        Select Case iWhich
            Case 1
                ShowGeneralOptions()
                If glGlobal.Test = True Then ShowTestOptions()
            Case 2 : ShowSeasonRules()
            Case 3 : ShowSeasonOptions()
            Case 4 : ShowInGameOptions()
            Case 5
                ShowDivTB()
                ShowWCTB()
            Case 6
                Mouse.OverrideCursor = Cursors.Wait
                ShowTeamEdit()
                Mouse.OverrideCursor = Nothing
        End Select


        ' Team Edit has its own scroll viewer, so the two viewers are swapped: exactly one of
        ' sv_options and sv_Team_Edit is visible after every call.
        If iWhich = 6 Then
            glSeasonW.sv_options.Visibility = Visibility.Collapsed
            glSeasonW.sv_Team_Edit.Visibility = Visibility.Visible
        Else
            glSeasonW.sv_options.Visibility = Visibility.Visible
            glSeasonW.sv_Team_Edit.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Menu click handler. Marking the event handled stops it bubbling to parent elements.
    ''' </summary>
    Public Sub OptionsMenu_Click(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        e.Handled = True
        ' Val reads the leading number of the clicked element's Tag, so a tag of "3" opens Season
        ' Options. A tag without a number gives 0, which rebuilds the menu with no view shown.
        Dim iWhich As Integer = Val(CType(sender, FrameworkElement).Tag)

        ShowOptionsScreen(iWhich)
    End Sub

    ''' <summary>
    ''' Appends test-only controls to the third panel without clearing it. ShowOptionsScreen calls
    ''' it right after ShowGeneralOptions, which has already cleared the panels, so it has to run
    ''' after that builder.
    ''' </summary>
    Public Sub ShowTestOptions()
        Dim grd As Grid

        grd = AddGridStructureOption("Test Options", glSeasonW.stk_options3, glSeasonW)
        ' Each checkbox gets the grid, its label and the key of the setting it edits. The numeric
        ' argument is 1 throughout this panel.
        grd.Children.Add(GetOptionsCheckbox(grd, "Input Dice", "InputDice", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Track AI", "TrackAI", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Output Pass Matrix", "PassMatrix", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "AI Playcalling", "AIPlayCalling", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Force OT", "ForceOT", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Test Output", "TestOutput", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Force Injury", "TestInjury", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Force FCTB", "Test_FCTB", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Quick Edit", "QuickEdit", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "No Pos on Roster", "ShowOnRoster", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Force Poor QB", "Test_Lateral", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Text to Speech", "Speech", 1, False, ""))

        ' Each button gets a fresh row, and Count - 1 right after the Add is the index of that new
        ' last row, so buttons stack one per row in the order written. All share the same third
        ' argument and are told apart by the string in the second.
        grd.RowDefinitions.Add(New RowDefinition())
        grd.Children.Add(AddButton("Build Commentary", "1", 20, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 6, 1, False, False, False, False, 1, ""))

        grd.RowDefinitions.Add(New RowDefinition())
        grd.Children.Add(AddButton("AP From File - Pro", "2", 20, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 6, 1, False, False, False, False, 1, ""))
        grd.RowDefinitions.Add(New RowDefinition())
        grd.Children.Add(AddButton("AP From File - College", "3", 20, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 6, 1, False, False, False, False, 1, ""))
        grd.RowDefinitions.Add(New RowDefinition())
        grd.Children.Add(AddButton("Backup (Reset) all - Pro", "4", 20, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 6, 1, False, False, False, False, 1, ""))
        grd.RowDefinitions.Add(New RowDefinition())
        grd.Children.Add(AddButton("Backup (Reset) all - College", "8", 20, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 6, 1, False, False, False, False, 1, ""))
        grd.RowDefinitions.Add(New RowDefinition())
        grd.Children.Add(AddButton("Create Pro Season From File", "6", 20, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 6, 1, False, False, False, False, 1, ""))
        grd.RowDefinitions.Add(New RowDefinition())
        grd.Children.Add(AddButton("Create College Season From File", "7", 20, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 6, 1, False, False, False, False, 1, ""))

        grd.RowDefinitions.Add(New RowDefinition())
        grd.Children.Add(AddButton("Create Team Files from Stats (Pro)", "9", 20, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 6, 1, False, False, False, False, 1, ""))
        grd.RowDefinitions.Add(New RowDefinition())
        grd.Children.Add(AddButton("Create Team Files from Stats (College)", "10", 20, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 6, 1, False, False, False, False, 1, ""))

        grd.RowDefinitions.Add(New RowDefinition())
        ' grd is rebound to a new group here, so the controls below land in the Force Penalty
        ' section rather than Test Options.
        grd = AddGridStructureOption("Force Penalty", glSeasonW.stk_options3, glSeasonW)
        grd.Children.Add(GetOptionsCheckbox(grd, "Run", "Test_PenRun", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Pass", "Test_PenPass", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Kick", "Test_PenKick", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Return", "Test_PenReturn", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Def Holding", "Test_PenDefHold", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Delay of Game", "Test_PenDelay", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Ill Forward Pass", "Test_PenIllPass", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "FalseStart", "Test_PenFalseStart", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Encroachment", "Test_PenEncroachment", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Excessive Celebration", "Test_PenExcessive", 1, False, ""))

    End Sub

    ''' <summary>
    ''' Builds the In-Game view: display and sound groups in the first panel, and general play,
    ''' simulcast and, in test mode, speech groups in the second. All three panels are cleared first
    ''' so no group from a previous view remains.
    ''' </summary>
    Public Sub ShowInGameOptions()
        Dim grd As Grid

        glSeasonW.stk_options1.Children.Clear() : glSeasonW.stk_options2.Children.Clear() : glSeasonW.stk_options3.Children.Clear()
        grd = AddGridStructureOption("Display Options", glSeasonW.stk_options1, glSeasonW)
        ' The two trailing numbers line up with the end captions: -5 and 5 for Small and Large on
        ' PBPFontAdd, 0 and 7 for PBPSpeed, and 0 and 10 seconds for PopupDelay.
        grd.Children.Add(GetOptionsSlider(grd, "Transparency", " Full ", " None", "Stadium_Opacity", 1, 0, 1))
        grd.Children.Add(GetOptionsCheckbox(grd, "Display ToolTips", "ToolTips", 1, False, ""))
        grd.Children.Add(GetOptionsSlider(grd, "PBP Font Size", " Small ", " Large", "PBPFontAdd", 1, -5, 5))
        grd.Children.Add(GetOptionsSlider(grd, "PBP Speed", " Slow ", " Fast", "PBPSpeed", 1, 0, 7))
        grd.Children.Add(GetOptionsCheckbox(grd, "Cheerleaders", "Cheer", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Referee Signals", "Ref", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Stat Landmark Displays", "ShowPopups", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Show Formations on Field", "Animation", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Show Penalty Flags on Field", "FlagOnField", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Show Weather Effects on Field", "FieldWeather", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Use Auto-Created Custom Fields", "FieldCustom", 1, False, ""))
        grd.Children.Add(GetOptionsSlider(grd, "Landmark Delay (sec)", " 0 ", " 10", "PopupDelay", 1, 0, 10))
        grd.Children.Add(GetOptionsCheckbox(grd, "Default Internet Delay Settings", "InternetSpeed", 1, False, ""))

        grd = AddGridStructureOption("Sound Options", glSeasonW.stk_options1, glSeasonW)
        grd.Children.Add(GetOptionsCheckbox(grd, "Play Game Intro", "GameIntroSound", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Background Crowd Sound", "SATGame_Loop", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Scrimmage Sounds", "SoundScrimmage", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Team Specific Sounds", "SoundTeam", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Referee Sounds", "SoundRef", 1, False, ""))

        grd = AddGridStructureOption("General Options", glSeasonW.stk_options2, glSeasonW)
        grd.Children.Add(GetOptionsCheckbox(grd, "Open Game Engine", "ShowDice", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Dice Rolls During PBP", "DRComm", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "One-Click Playcalling", "OneClick", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Autoplay Warning", "APWarning", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "FG/Punt warning if not 4th Down", "D4Warning", 1, False, ""))

        grd = AddGridStructureOption("Game Simulcast Options", glSeasonW.stk_options2, glSeasonW)
        grd.Children.Add(GetOptionsCheckbox(grd, "Display Score Updates", "RTSScore", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Display Red Zone Entry", "RTSRZ", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Display Highlights", "RTSHigh", 1, False, ""))
        grd.Children.Add(GetOptionsSlider(grd, "Delay Between Games", " 0 Sec ", " 3 Sec", "RTSDelayG", 1, 0, 3))
        grd.Children.Add(GetOptionsSlider(grd, "Delay at End", " 0 Sec ", " 5 Sec", "RTSSpeed", 1, 0, 5))
        grd.Children.Add(GetOptionsCheckbox(grd, "Click to Continue", "RTSClick", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "RTS Alert Sound", "SoundRTS", 1, False, ""))

        ' The speech group exists only in test mode. Its SpeechVolume and SpeechRate keys match
        ' the glUserOpt fields that TestSpeech reads, and the voice list writes glUserOpt.Voice
        ' through VoiceChange.
        If glGlobal.Test = True Then
            grd = AddGridStructureOption("Text To Speech Options (Experimental)", glSeasonW.stk_options2, glSeasonW)
            grd.Children.Add(GetOptionsCheckbox(grd, "Enable TTS", "Speech", 1, False, ""))
            Dim cmb As ComboBox = GetNewComboBox()
            With cmb
                .Background = New SolidColorBrush(glSkin.Back_L)
                .Margin = New Thickness(2)
                .FontSize = GetFontSize(12 + 2, False)
                .Foreground = Brushes.Black
                .HorizontalAlignment = Windows.HorizontalAlignment.Left
            End With

            Dim cbi As New ComboBoxItem
            Dim i As Integer

            cmb.MinWidth = glSeasonW.ActualWidth / 4
            Dim iVoice As Integer = 0
            With cbi
                .FontSize = GetFontSize(12 + 2, False)
                .Margin = New Thickness(2, 2, 5, 2)
                .Foreground = Brushes.Black
                .Background = New SolidColorBrush(glSkin.Back_L)
            End With

            i = 0
            ' SAPI's SpVoice COM object is created late-bound, so every member call below is
            ' resolved at run time. A missing or failing member raises an exception rather than a
            ' compile error.
            Dim oSpeechVoice As Object = CreateObject("SAPI.spvoice")
            ' One entry is added per installed voice, in the order GetVoices returns them. The
            ' loop index i is the same number later stored in glUserOpt.Voice.
            For i = 0 To oSpeechVoice.getvoices.count - 1
                ' Any voice that cannot be assigned or described gets a plain numbered entry without
                ' a message, so list positions stay equal to voice indexes.
                Try
                    ' The voice is assigned to this temporary object only to read its description.
                    ' No other voice object is affected.
                    oSpeechVoice.voice = oSpeechVoice.getvoices.item(i)
                    cbi = New ComboBoxItem
                    With cbi
                        .FontSize = GetFontSize(12 + 2, False)
                        .Margin = New Thickness(2, 2, 5, 2)
                        .Foreground = Brushes.Black
                        .Background = New SolidColorBrush(glSkin.Back_L)
                        .Content = oSpeechVoice.voice.getdescription
                    End With
                    ' iVoice stays 0 unless some index equals the saved voice. A saved index that
                    ' no longer exists, say 5 with three voices installed, therefore selects the
                    ' first entry.
                    If i = glUserOpt.Voice Then iVoice = i
                    cmb.Items.Add(cbi)
                Catch ex As Exception
                    If i = glUserOpt.Voice Then iVoice = i
                    cmb.Items.Add(New ComboBoxItem With {.Content = "Voice " & Format(i)})
                End Try
            Next
            ' The selection is set before the handler is attached, so filling the list does not
            ' fire VoiceChange and rewrite the saved value.
            cmb.SelectedIndex = iVoice
            AddHandler cmb.SelectionChanged, AddressOf VoiceChange

            grd.RowDefinitions.Add(New RowDefinition())
            ' The combo box takes a new last row and spans both grid columns.
            Grid.SetRow(cmb, grd.RowDefinitions.Count - 1) : Grid.SetColumnSpan(cmb, 2)
            grd.Children.Add(cmb)

            grd.Children.Add(GetOptionsSlider(grd, "Volume", " 0% ", " 100%", "SpeechVolume", 1, 0, 100))
            grd.Children.Add(GetOptionsSlider(grd, "Speed", " -10 ", " +10", "SpeechRate", 1, -10, 10))

            grd.RowDefinitions.Add(New RowDefinition())
            grd.Children.Add(AddButton("Test", "", 300, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))
        End If
    End Sub
    ''' <summary>
    ''' Speaks a fixed sample sentence on a new SpVoice each call, using the saved voice index, rate
    ''' and volume. SAPI accepts rate -10 to 10 and volume 0 to 100, the same ranges the sliders
    ''' offer. Any failure, such as no speech engine or a voice index past the installed count, is
    ''' swallowed by the empty Catch and nothing is spoken.
    ''' </summary>
    Public Sub TestSpeech()
        Try
            Dim oSpeechVoice As Object = CreateObject("SAPI.spvoice")
            oSpeechVoice.Voice = oSpeechVoice.GetVoices().Item(glUserOpt.Voice)
            oSpeechVoice.rate = glUserOpt.SpeechRate : oSpeechVoice.volume = glUserOpt.SpeechVolume
            oSpeechVoice.speak("What Tom Brady just did, gives me goosebumps")
        Catch : End Try
    End Sub
    ''' <summary>
    ''' Saves the chosen list position as the voice index. This works because ShowInGameOptions adds
    ''' exactly one item per voice, placeholders included, so positions and SAPI indexes agree.
    ''' sender is read late-bound.
    ''' </summary>
    Public Sub VoiceChange(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        e.Handled = True
        glUserOpt.Voice = sender.selectedindex
    End Sub

    ''' <summary>
    ''' Builds entry 1: general display and sound settings, main-screen intro and slideshow, and
    ''' save blocking, all in the first panel.
    ''' </summary>
    Public Sub ShowGeneralOptions()
        Dim grd As Grid

        'MAIN
        glSeasonW.stk_options1.Children.Clear() : glSeasonW.stk_options2.Children.Clear() : glSeasonW.stk_options3.Children.Clear()
        grd = AddGridStructureOption("General Options", glSeasonW.stk_options1, glSeasonW)
        grd.Children.Add(GetOptionsSlider(grd, "Volume", " 0% ", " 100%", "Volume", 1, 0, 100))
        grd.Children.Add(GetOptionsCheckbox(grd, "Sounds", "Sound", 1, False, ""))
        grd.Children.Add(GetOptionsSlider(grd, "Font Size", " Small ", " Large", "FontAdd", 1, -5, 5))
        grd.Children.Add(GetOptionsCheckbox(grd, "Display Helmets instead of Logos (Pro)", "PreferHelmetsP", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Display Helmets instead of Logos (College)", "PreferHelmetsC", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Original Helmet Graphics Facing Right (Pro)", "HelmetsRightP", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Original Helmet Graphics Facing Right (College)", "HelmetsRightC", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Force Helmets on Scoreboard", "HelmetsOnScoreboard", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Helmets Face Each Other on Scoreboard", "ReverseHomeHelmet", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Simulcast Week instead of Day", "SimulcastWeek", 1, False, ""))

        grd = AddGridStructureOption("Main Screen", glSeasonW.stk_options1, glSeasonW)
        grd.Children.Add(GetOptionsCheckbox(grd, "Play Program Intro Sound", "SATIntroSound", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Loop Program Intro Sound", "SATIntroLoop", 1, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Slideshow", "SlideShow", 1, False, ""))
        ' Slideshow speed runs 1 to 10 to match its 1 Sec and 10 Secs captions, so unlike most
        ' sliders here its lower bound is 1.
        grd.Children.Add(GetOptionsSlider(grd, "Slideshow Speed", " 1 Sec ", " 10 Secs", "SlideShowSpeed", 1, 1, 10))

        grd = AddGridStructureOption("Game Saving", glSeasonW.stk_options1, glSeasonW)
        grd.Children.Add(GetOptionsCheckbox(grd, "Prevent game save prior to snap", "BlockSave", 1, False, ""))


        ' The global season group goes into the second panel except in menu mode 2, the mode in
        ' which ShowOptionsScreen also hides the rules and season entries.
        If glGlobal.Menu <> 2 Then ShowGlobalOptions()
    End Sub

    ''' <summary>
    ''' Reloads options for the base year through OptionsFromYearSet, then rebuilds the rules view
    ''' so every control shows the values just loaded. Reversing the two calls would draw the old
    ''' values.
    ''' </summary>
    Public Sub BaseOptions_Click()
        OptionsFromYearSet()
        ShowSeasonRules()
    End Sub
    ''' <summary>
    ''' Builds entry 2. Several rows are added or left out by glUserOpt.College, so pro and college
    ''' play show different rule sets. The numeric argument is 2 on every checkbox and slider in
    ''' this view.
    ''' </summary>
    Public Sub ShowSeasonRules()
        Dim grd As Grid

        glSeasonW.stk_options1.Children.Clear() : glSeasonW.stk_options2.Children.Clear() : glSeasonW.stk_options3.Children.Clear()

        ' A text box and the Update button share one horizontal panel inside the base-year group.
        grd = AddGridStructureOption("Base Year for Options", glSeasonW.stk_options1, glSeasonW)
        Dim stk As New StackPanel()
        grd.RowDefinitions.Add(New RowDefinition())
        Grid.SetRow(stk, grd.RowDefinitions.Count)
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
        stk.Orientation = Orientation.Horizontal
        stk.Children.Add(GetOptionsTextBox("BaseYear", 2, glSeasonW.ActualWidth / 35, False, 0, ""))
        stk.Children.Add(AddButton("Update", "", 2, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 18, 1, False, False, False, False, 1, ""))
        grd.Children.Add(stk)

        'PENALTIES
        grd = AddGridStructureOption("Penalties", glSeasonW.stk_options1, glSeasonW)
        grd.Children.Add(GetOptionsCheckbox(grd, "Offensive Holding 10 yards", "Holding10", 2, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Offensive Holding spot behind LOS spotted at LOS", "HoldingLOS", 2, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "All Facemask penalties 15 yards", "Facemask15", 2, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Max Def PI penalty = 15 yards", "PI15", 2, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "5 yard Facemask = 1st down", "Facemask1", 2, False, ""))
        If Not glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "Running into Kicker = 1st down", "RunningK1", 2, False, ""))
        If Not glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "Roughing the Passer = 1st down", "RoughingD1", 2, False, ""))
        If glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "Intentional Grounding - Additional yardage penalty", "IG5Yards", 2, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Option to assess penalties on punt return", "KOPen", 2, False, ""))
        If Not glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "Def penalties on successful XP enforced on Kickoff", "XPKO", 2, False, ""))
        ' PenCheck runs from 0 to 9 between the Least and Most captions.
        grd.Children.Add(GetOptionsSlider(grd, "Season Penalty Rating", " Least ", " Most", "PenCheck", 2, 0, 9))

        'TIMING
        grd = AddGridStructureOption("Timing", glSeasonW.stk_options2, glSeasonW)
        grd.Children.Add(GetOptionsCheckbox(grd, "Clock restarted if >2 mins in half/>5 mins in game", "TimeStopNo", 2, False, ""))
        If glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "Clock restarted if >2 mins in half (08 College)", "TimeStopNoC", 2, False, ""))
        If glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "Clock stops on 1st down", "ClockD1", 2, False, ""))
        If glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "Clock stops on 1st down if <2 mins in half", "ClockD1M2", 2, False, ""))
        If glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "Clock stops on penalty", "ClockPen", 2, False, ""))
        If glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "+10 seconds in last min of half on False Start penalty", "FS10", 2, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Overtime", "OT", 2, False, ""))
        If Not glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "2010 overtime rules (Pro)", "OT2010", 2, False, ""))
        If Not glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "2022 overtime rules (Pro Postseason)", "OT2022", 2, False, ""))
        If Not glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "10 Minute Overtime", "OT10", 2, False, ""))
        If Not glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "NFL Europe timing adjustments", "NFLE", 2, False, ""))
        If glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "2006 timing rules (College)", "Time06", 2, False, ""))
        If glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "2019 overtime rules (College)", "OTC2019", 2, False, ""))
        If glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "2021 overtime rules (College)", "OTC2021", 2, False, ""))
        ' SlowTime runs from 0 to 8 between the Least and Most captions.
        grd.Children.Add(GetOptionsSlider(grd, "Timing Factor", " Least ", " Most", "SlowTime", 2, 0, 8))

        'MISSED FG
        grd = AddGridStructureOption("Missed Field Goal", glSeasonW.stk_options3, glSeasonW)
        Dim stkTemp As StackPanel
        ' Radio groups are built from a 1-to-3 loop. The caption is picked by i, the Tag holds i
        ' as text, and the button starts checked when the stored rule equals i. GroupName keeps
        ' the three mutually exclusive, and the handler is attached after IsChecked is set so
        ' building the view does not write the rule back. If the stored value is outside 1 to 3,
        ' none starts checked.
        For i = 1 To 3
            stkTemp = GetOptionsStackPanel(grd)
            Dim s As String = ""
            Select Case i
                Case 1 : s = "Restart from 20"
                Case 2 : s = "Restart from LOS"
                Case 3 : s = "Restart from spot of kick"
            End Select
            Dim rb As RadioButton = GetOptionsRadioButton(s)
            With rb
                .Tag = Format(i) : .GroupName = "FGRestart" : .IsChecked = (glSeasonRules.FGYL = i)
            End With
            ' FGYL_Checked converts the Tag back with Val; for example, choosing Restart from LOS
            ' stores 2.
            AddHandler rb.Checked, AddressOf FGYL_Checked
            stkTemp.Children.Add(rb)
        Next

        'POINT AFTER
        grd = AddGridStructureOption("Point After", glSeasonW.stk_options3, glSeasonW)
        If glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "Can return PAT", "XPTD", 2, False, ""))
        If Not glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "2015 XP Rules", "Pat2015", 2, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Two point conversions", "PT2", 2, False, ""))

        'KICKOFF YL
        grd = AddGridStructureOption("Kickoff Yard Line", glSeasonW.stk_options3, glSeasonW)
        ' Same pattern as the field goal group: the 40, 35 and 30 yard captions store KOYL values
        ' 1, 2 and 3 through KOYL_Checked.
        For i = 1 To 3
            stkTemp = GetOptionsStackPanel(grd)
            Dim s As String = ""
            Select Case i
                Case 1 : s = "40 Yardline"
                Case 2 : s = "35 Yardline"
                Case 3 : s = "30 Yardline"
            End Select
            Dim rb As RadioButton = GetOptionsRadioButton(s)
            With rb
                .Tag = Format(i) : .GroupName = "KOYL" : .IsChecked = (glSeasonRules.KOYL = i)
            End With
            AddHandler rb.Checked, AddressOf KOYL_Checked
            stkTemp.Children.Add(rb)
        Next

        'TOUCHBACK
        grd.Children.Add(GetOptionsCheckbox(grd, "Touchback to 25 yard line", "TB25", 2, False, ""))
        ' grd still points at the Kickoff Yard Line group, so the touchback checkboxes and the
        ' college-only FCKO option appear inside that group below its radio buttons.
        grd.Children.Add(GetOptionsCheckbox(grd, "Touchback to 35 yard line", "TB35", 2, False, ""))
        If glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "FC on kickoffs", "FCKO", 2, False, ""))

        'KICKOFF OB
        grd = AddGridStructureOption("Kickoff OB", glSeasonW.stk_options3, glSeasonW)
        ' KOOB_Checked stores 1 or 2 for the two downfield spots and 3 for the penalty and rekick.
        For i = 1 To 3
            stkTemp = GetOptionsStackPanel(grd)
            Dim s As String = ""
            Select Case i
                Case 1 : s = "Spotted 30 yards downfield"
                Case 2 : s = "Spotted 35 yards downfield"
                Case 3 : s = "5 yard penalty + rekick"
            End Select
            Dim rb As RadioButton = GetOptionsRadioButton(s)
            With rb
                .Tag = Format(i) : .GroupName = "KOOB" : .IsChecked = (glSeasonRules.KOOBRule = i)
            End With
            AddHandler rb.Checked, AddressOf KOOB_Checked
            stkTemp.Children.Add(rb)
        Next

        'ONSIDE KICKS
        grd = AddGridStructureOption("Onside Kick", glSeasonW.stk_options3, glSeasonW)
        grd.Children.Add(GetOptionsCheckbox(grd, "2018 Kick Rules", "OSK2018", 2, False, ""))

        'KICKOFF RULES
        grd = AddGridStructureOption("Kickoff Rules", glSeasonW.stk_options3, glSeasonW)
        grd.Children.Add(GetOptionsCheckbox(grd, "2024 Kickoff Rules", "KO2024", 2, False, ""))

        'FUMBLE RECOVERY ADV
        grd = AddGridStructureOption("Fumble Advancement", glSeasonW.stk_options1, glSeasonW)
        ' Fumble choices store 1 for no advancement, 2 for beyond the neutral zone and 3 for all,
        ' via Fumble_Checked. This group goes to the first panel, below the base year and
        ' penalties, and the college lateral option that follows joins it.
        For i = 1 To 3
            stkTemp = GetOptionsStackPanel(grd)
            Dim s As String = ""
            Select Case i
                Case 1 : s = "No advancement of defensive fumbles"
                Case 2 : s = "Advancement beyond neutral zone"
                Case 3 : s = "Advancement of all"
            End Select
            Dim rb As RadioButton = GetOptionsRadioButton(s)
            With rb
                .Tag = Format(i) : .GroupName = "Fumble" : .IsChecked = (glSeasonRules.FumbleRet = i)
            End With
            AddHandler rb.Checked, AddressOf Fumble_Checked
            stkTemp.Children.Add(rb)
        Next

        'MISC COLLEGE
        If glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "Defensive advancement on lateral pass", "LateralRet", 2, False, ""))

        'MISC
        grd = AddGridStructureOption("General Options", glSeasonW.stk_options2, glSeasonW)
        grd.Children.Add(GetOptionsCheckbox(grd, "Spike available", "Spike", 2, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Kneel available", "Kneel", 2, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Goal Posts at back of end zone", "GPBack", 2, False, ""))
        ' IncTo20 is offered only for pro play; the other checkboxes in this group appear for
        ' both.
        If Not glUserOpt.College Then grd.Children.Add(GetOptionsCheckbox(grd, "4th down EZ incompletion to 20 yardline", "IncTo20", 2, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Can defer kickoff choice", "Defer", 2, False, ""))
    End Sub

    ''' <summary>
    ''' Appends the global season group to the second panel without clearing it. It is called from
    ''' ShowGeneralOptions after the panels were cleared.
    ''' </summary>
    Public Sub ShowGlobalOptions()
        Dim grd As Grid
        grd = AddGridStructureOption("Global Season Options", glSeasonW.stk_options2, glSeasonW)
        Dim stk As New StackPanel()
        grd.RowDefinitions.Add(New RowDefinition())
        Grid.SetRow(stk, grd.RowDefinitions.Count)
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Left
        stk.Orientation = Orientation.Horizontal
        ' The SATLineGames text box and its caption share one horizontal row, with the box a
        ' fortieth of the window wide.
        stk.Children.Add(GetOptionsTextBox("SATLineGames", 3, glSeasonW.ActualWidth / 40, False, 0, ""))
        AddStkTB(stk, "SAT Line #Games", 0, "L", "")
        grd.RowDefinitions.Add(New RowDefinition())
        grd.Children.Add(stk)
        grd.Children.Add(GetOptionsCheckbox(grd, "Home Field Advantage", "HFA", 3, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Close Game Factor", "CGF", 3, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Injuries", "Injury", 3, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Adjust Ratings in Cross Season Games", "RecalcDef", 3, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Keep Weather", "KeepWeather", 3, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Inside/Outside Runs", "OutRun", 3, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Adjust RB In/Out Ratings", "AdjustIORatings", 3, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Individual Fumble Ratings", "IndFumble", 3, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Use * / ** CB Coverage Rules", "SDCB", 3, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Boost RPG/CPG if all players over their allocation", "AddRPG", 3, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Rest Players", "Rest", 3, False, ""))
        ' Rest_Base is stored in steps from 1 to 6, while its end captions read 35 and 60.
        grd.Children.Add(GetOptionsSlider(grd, "Rest Player Number Trigger", " 35 ", " 60", "Rest_Base", 3, 1, 6))
        grd.Children.Add(GetOptionsCheckbox(grd, "Automatic Return TD", "AutoRetTD", 3, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Use Pace Option", "Pace", 3, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Hurry/Slowdown Available in 3rd Quarter", "Hurry3", 3, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Auto-Save Half-Time HTML Report", "HalfTime", 3, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Confirm AI Decisions for Penalties and 4th Down", "AIOverRide", 3, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Keep FA on Edit", "KeepFA", 1, False, ""))
    End Sub

    ''' <summary>
    ''' Builds entry 3. The first panel holds four single text-box groups, the second season and
    ''' override checkboxes, and the third formation checkboxes and action buttons. The numeric
    ''' argument is 4 throughout.
    ''' </summary>
    Public Sub ShowSeasonOptions()
        Dim grd As Grid

        glSeasonW.stk_options1.Children.Clear() : glSeasonW.stk_options2.Children.Clear() : glSeasonW.stk_options3.Children.Clear()

        Dim stk As New StackPanel
        grd = AddGridStructureOption("Games PV Based On", glSeasonW.stk_options1, glSeasonW)
        ' Each text-box group gets its own new StackPanel. Reusing one panel would add the same
        ' element to two grids, which WPF rejects because an element can have only one parent.
        stk = New StackPanel
        grd.RowDefinitions.Add(New RowDefinition())
        Grid.SetRow(stk, grd.RowDefinitions.Count)
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
        stk.Orientation = Orientation.Horizontal
        stk.Children.Add(GetOptionsTextBox("PVGames", 4, glSeasonW.ActualWidth / 40, False, 0, ""))
        grd.Children.Add(stk)

        grd = AddGridStructureOption("Default e-mail Address", glSeasonW.stk_options1, glSeasonW)
        stk = New StackPanel
        grd.RowDefinitions.Add(New RowDefinition())
        Grid.SetRow(stk, grd.RowDefinitions.Count)
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
        stk.Orientation = Orientation.Horizontal
        ' The e-mail and website boxes are a fifth of the window wide and pass True where the
        ' numeric boxes pass False.
        stk.Children.Add(GetOptionsTextBox("EMail", 4, glSeasonW.ActualWidth / 5, True, 0, ""))
        grd.Children.Add(stk)

        grd = AddGridStructureOption("League Website", glSeasonW.stk_options1, glSeasonW)
        stk = New StackPanel
        grd.RowDefinitions.Add(New RowDefinition())
        Grid.SetRow(stk, grd.RowDefinitions.Count)
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
        stk.Orientation = Orientation.Horizontal
        stk.Children.Add(GetOptionsTextBox("WebSite", 4, glSeasonW.ActualWidth / 5, True, 0, ""))
        grd.Children.Add(stk)

        grd = AddGridStructureOption("Draft Options", glSeasonW.stk_options1, glSeasonW)
        stk = New StackPanel
        grd.RowDefinitions.Add(New RowDefinition())
        Grid.SetRow(stk, grd.RowDefinitions.Count)
        stk.HorizontalAlignment = Windows.HorizontalAlignment.Center
        stk.Orientation = Orientation.Horizontal
        stk.Children.Add(GetOptionsTextBox("Fumb_Base", 4, glSeasonW.ActualWidth / 40, False, 0, ""))
        AddStkTB(stk, "Base Fumble", 0, "L", "")
        grd.Children.Add(stk)

        'SEASON OPTIONS
        grd = AddGridStructureOption("Season Options", glSeasonW.stk_options2, glSeasonW)
        grd.Children.Add(GetOptionsCheckbox(grd, "Edit Completed Games", "EditArchive", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Weather", "Weather", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Strength of Schedule", "SOS", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Use College Poll", "CollegePoll", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Option Play", "OptionPlay", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Start QB with Most Attempts", "QBBest", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Keep QB Starts", "KeepQBStarts", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Keep Manual Injuries", "KeepInj", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Store Game Review", "GameFilm", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Live Internet Update", "InternetUpdate", 4, False, ""))

        grd.Children.Add(GetOptionsCheckbox(grd, "2020's AI Go For It Logic", "GFI2020", 4, False, ""))
        If glGlobal.Test Then grd.Children.Add(GetOptionsCheckbox(grd, "Adjust Passing YPP", "YPPAdj", 4, False, ""))
        ' TBAdj runs 0 to 6. The note added below describes each step as roughly three percent of
        ' the season touchback rate.
        grd.Children.Add(GetOptionsSlider(grd, "Touchbacks", " Less ", " More", "TBAdj", 4, 0, 6))
        grd.RowDefinitions.Add(New RowDefinition())
        AddGridTB(grd, "Adjusts the season TB% by approx 3% per box.", New SolidColorBrush(glSkin.Fore), grd.RowDefinitions.Count - 1, 0, "LWM", 16, 1, 1, "", "", 0, 0, 0)

        'SEASON OVERRIDE
        grd = AddGridStructureOption("Season Override Options", glSeasonW.stk_options2, glSeasonW)
        ' Override settings come as separate ON and OFF checkboxes for injuries, home field
        ' advantage and the CB coverage rules.
        grd.Children.Add(GetOptionsCheckbox(grd, "Injuries ON", "OverRideINJ_ON", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Injuries OFF", "OverRideINJ_OFF", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Home Field Advantage ON", "OverRideHFA_ON", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Home Field Advantage OFF", "OverRideHFA_OFF", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Use * / ** CB Coverage Rules ON", "OverRideSDCB_ON", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Use * / ** CB Coverage Rules OFF", "OverRideSDCB_OFF", 4, False, ""))

        'FORMATION OPTIONS
        grd = AddGridStructureOption("Formation Options", glSeasonW.stk_options3, glSeasonW)
        grd.Children.Add(GetOptionsCheckbox(grd, "Blocking Backs", "BB", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Require Fullbacks in 2+ RB Sets", "FBNeeded", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Limited Extra DBs", "ReducedxDB", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "No Extra DBs", "NoDB", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Allow Wildcat Formation", "Wildcat", 4, False, ""))
        grd.Children.Add(GetOptionsCheckbox(grd, "Allow 3 TE Formation", "TE3", 4, False, ""))

        'OTHER OPTIONS
        grd = AddGridStructureOption("Other Options", glSeasonW.stk_options3, glSeasonW)
        ' The action buttons all pass 121 and carry tags 1 to 6 that match the branches of
        ' Season_Button_Clicked. A spacer row, a hundredth of the window height, separates the
        ' buttons in the first four.
        grd.RowDefinitions.Add(New RowDefinition())
        grd.Children.Add(AddButton("Optimize Season", "1", 121, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, False, False, 1, ""))
        grd.RowDefinitions.Add(New RowDefinition()) : grd.RowDefinitions(grd.RowDefinitions.Count - 1).Height = New GridLength(glSeasonW.ActualHeight / 100)
        grd.RowDefinitions.Add(New RowDefinition())
        grd.Children.Add(AddButton("All Star Season", "2", 121, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, False, False, 1, ""))
        grd.RowDefinitions.Add(New RowDefinition()) : grd.RowDefinitions(grd.RowDefinitions.Count - 1).Height = New GridLength(glSeasonW.ActualHeight / 100)
        grd.RowDefinitions.Add(New RowDefinition())
        grd.Children.Add(AddButton("Change Season Start Date", "4", 121, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, False, False, 1, ""))
        grd.RowDefinitions.Add(New RowDefinition()) : grd.RowDefinitions(grd.RowDefinitions.Count - 1).Height = New GridLength(glSeasonW.ActualHeight / 100)
        grd.RowDefinitions.Add(New RowDefinition())
        grd.Children.Add(AddButton("Reset Player IDs", "5", 121, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, False, False, 1, ""))
        grd.RowDefinitions.Add(New RowDefinition())
        ' The warning text goes in its own row directly below Reset Player IDs.
        AddGridTB(grd, "Only use if directed by support", Brushes.White, grd.RowDefinitions.Count - 1, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)

        ' Export All Teams (tag 3) and Set-up Future PV (tag 6) appear only in test mode.
        If glGlobal.Test Then
            grd.RowDefinitions.Add(New RowDefinition())
            grd.Children.Add(AddButton("Export All Teams", "3", 121, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, False, False, 1, ""))
            grd.RowDefinitions.Add(New RowDefinition())
            grd.Children.Add(AddButton("Set-up Future PV", "6", 121, grd.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 10, 1, False, False, False, False, 1, ""))
        End If

    End Sub
    ''' <summary>
    ''' Dispatches on the Tag number of the clicked button. Val returns a Double, and a tag outside
    ''' 1 to 6 does nothing.
    ''' </summary>
    Public Sub Season_Button_Clicked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        e.Handled = True
        Dim iButton As Double = Val(CType(sender, FrameworkElement).Tag)

        If iButton = 1 Then
            DisplayOptimize()
        ElseIf iButton = 2 Then
            DisplayAllStar()
        ElseIf iButton = 3 Then
            ExportALL()
        ElseIf iButton = 4 Then
            DisplayChangeDate()
        ElseIf iButton = 5 Then
            ' IDs are reset, then redisplayed, and only then is the user told, so the message
            ' appears after both steps finish.
            ResetUIDFull()
            DisplayUID()
            RooMessage("ID RESET", "All IDs have been reset", "", 1, True)
        ElseIf iButton = 6 Then
            ' The wait cursor covers only the FuturePV call. glSeasonOpt.FuturePV is set only
            ' after the call returns and the message has been shown.
            Mouse.OverrideCursor = Cursors.Wait
            FuturePV(True)
            Mouse.OverrideCursor = Nothing
            RooMessage("Future PV", "Future PVs have been loaded", "", 1, True)
            glSeasonOpt.FuturePV = True
        End If
    End Sub
    ''' <summary>
    ''' Exports every team by setting glGlobal.Team to it and then calling Team_Export. Index 0 is
    ''' skipped, as in every glTeamDB loop here, and glGlobal.Team is left at the last team
    ''' afterwards.
    ''' </summary>
    Public Sub ExportALL()
        For i = 1 To glTeamDB.Count - 1
            glGlobal.Team = i
            Team_Export()
        Next
    End Sub

    ''' <summary>
    ''' Writes the global options to GlobalOptions.dat in the data folder under glUserPath, which
    ''' therefore has to end with a path separator. The object travels through the Object variable
    ''' objT and is assigned back to glGlobalOpt, so whatever objT holds after the call becomes the
    ''' global value.
    ''' </summary>
    Public Sub Global_Store(ByVal sender As Object, ByVal e As RoutedEventArgs)
        e.Handled = True
        Dim objT As Object

        objT = glGlobalOpt
        SerializeBinary(objT, glUserPath & "data\GlobalOptions.dat")
        glGlobalOpt = objT
    End Sub

    Public Sub Fumble_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Radio handlers read the Tag from e.Source, the button whose Checked event fired. Val
        ' turns its text "1" to "3" into the stored rule number.
        Dim StrRadio As Object = CType(e.Source, FrameworkElement).Tag
        glSeasonRules.FumbleRet = Val(StrRadio)
    End Sub
    Public Sub KO2024_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim StrRadio As Object = CType(e.Source, FrameworkElement).Tag
        ' Unlike the radio handlers, this one ignores the Tag and flips KO2024, so each call
        ' inverts the current value.
        glSeasonRules.KO2024 = Not glSeasonRules.KO2024
    End Sub
    Public Sub OSK_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim StrRadio As Object = CType(e.Source, FrameworkElement).Tag
        ' This handler also ignores the Tag and flips OSK2018 on every call.
        glSeasonRules.OSK2018 = Not glSeasonRules.OSK2018
    End Sub
    Public Sub KOOB_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim StrRadio As Object = CType(e.Source, FrameworkElement).Tag
        glSeasonRules.KOOBRule = Val(StrRadio)
    End Sub
    Public Sub KOYL_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim StrRadio As Object = CType(e.Source, FrameworkElement).Tag
        glSeasonRules.KOYL = Val(StrRadio)
    End Sub
    Public Sub FGYL_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim StrRadio As Object = CType(e.Source, FrameworkElement).Tag
        glSeasonRules.FGYL = Val(StrRadio)
    End Sub

    ''' <summary>
    ''' Applies the blocking-back setting only when it differs from the value last applied. OldBB is
    ''' updated before the roster change, so a second call with no new change does nothing. Turning
    ''' BB on runs SetBBs and turning it off runs ClearBBs.
    ''' </summary>
    Public Sub FinishOptions()
        If glSeasonOpt.OldBB <> glSeasonOpt.BB Then
            glSeasonOpt.OldBB = glSeasonOpt.BB
            If glSeasonOpt.BB Then
                SetBBs()
            Else
                ClearBBs()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Decides team by team whether every position 2 running back with an RPGS of zero is a light
    ''' runner. A team qualifies unless one such player's adjusted RPG exceeds 3, and in a
    ''' qualifying team all position 2 backs move to position 1. Teams flagged SingleWing or Draft
    ''' are never changed.
    ''' </summary>
    Public Sub SetBBs()
        Dim iYPP As Integer
        Dim bBB As Boolean

        'Check if any BB teams
        For iTeam = 1 To glTeamDB.Count - 1
            ' bBB starts True for each team and is cleared by the first player that disqualifies
            ' it.
            bBB = True
            If Not glTeamDB(iTeam).SingleWing And Not glTeamDB(iTeam).Draft Then
                For iPlayer = 1 To glPlayersDB.Count - 1
                    With glPlayersDB(iPlayer)
                        If .Team = iTeam Then
                            If .RB.Pos = 2 Then
                                If .RB.RPGS = 0 Then
                                    iYPP = .RB.RPG
                                    ' RPG is scaled up when the injury rating leaves fewer active
                                    ' games. RPG 2 over 14 games with InjRat 7 gives 2 * 14 / 7 =
                                    ' 4, above 3, so the team is skipped. RPG 3 with 16 games and
                                    ' InjRat 2 gives 48 / 14, about 3.43, which CInt rounds to 3,
                                    ' so that player does not disqualify the team. When Games -
                                    ' InjRat is zero or less, the raw RPG is used.
                                    If .Games - .InjRat > 0 Then iYPP = CInt((iYPP * .Games) / (.Games - .InjRat))
                                    ' Exit For leaves only the player loop; the team loop carries
                                    ' on with the next team.
                                    If iYPP > 3 Then bBB = False : Exit For
                                End If
                            End If
                        End If
                    End With
                Next

                'Team of originals
                If bBB Then
                    ' A second pass is needed because the first may stop early; positions change
                    ' only after the whole roster has passed the check.
                    For iPlayer = 1 To glPlayersDB.Count - 1
                        With glPlayersDB(iPlayer)
                            If .Team = iTeam Then
                                If .RB.Pos = 2 Then .RB.Pos = 1
                            End If
                        End With
                    Next
                End If
            End If
        Next


    End Sub
    ''' <summary>
    ''' Reverse of SetBBs: every position 1 back on a team that is not SingleWing or Draft becomes
    ''' position 2.
    ''' </summary>
    Public Sub ClearBBs()
        Dim bBB As Boolean
        For iPlayer = 1 To glPlayersDB.Count - 1
            With glPlayersDB(iPlayer)
                bBB = False
                ' Players whose Team is 0 or less are skipped before glTeamDB is indexed.
                If .Team > 0 Then
                    If Not glTeamDB(.Team).SingleWing And Not glTeamDB(.Team).Draft Then bBB = True
                End If

                If bBB Then
                    If .RB.Pos = 1 Then .RB.Pos = 2
                End If
            End With
        Next

    End Sub

End Module
