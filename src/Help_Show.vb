' Switches the season window between a normal screen and a help overlay, and fills that overlay
' with topic lists and RTF documents loaded from disk. ShowHelp records which screen called it,
' collapses that screen's panel, builds the seven-entry top menu and then shows the help panel.
' Help_Close_Click reads the same recorded number to make the caller's panel visible again. The
' chosen top menu and topic live in two module fields, which HelpMenu_Click, Help_Click and
' MainHelp_Click change before redrawing. Every redraw ends in DisplayHelpRTF, which maps those
' two fields to a file name and loads that file into the rich text box.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media

Module Help_Show

    ''' <summary>
    ''' Currently selected top menu, 1-based. Values 1 to 7 select a topic list in ShowSideHelp and
    ''' a document set in DisplayHelpRTF; any other value matches neither.
    ''' </summary>
    Private mMenu As Integer = 0
    ''' <summary>
    ''' Currently selected topic within mMenu, 0-based, so it can be compared directly with the loop
    ''' index in ShowSideHelp and with the inner Select cases in DisplayHelpRTF.
    ''' </summary>
    Private mSubMenu As Integer = 0

    ''' <summary>
    ''' Opens help on top of the screen numbered iW, with top menu iMenu and topic iSubMenu
    ''' preselected. The Select below and the one in Help_Close_Click must list the same screen
    ''' numbers, or a panel is hidden and never restored. A screen number with no case here hides
    ''' nothing, yet help still appears.
    ''' </summary>
    Public Sub ShowHelp(ByVal iW As Integer, ByVal iMenu As Integer, ByVal iSubMenu As Integer)

        ' Stored globally so that Help_Close_Click, which receives no arguments, knows which panel
        ' to restore.
        glGlobal.HelpScreen = iW
        mMenu = iMenu
        mSubMenu = iSubMenu

        Dim p1 As Point = New Point()
        p1.X = 0
        p1.Y = 0
        Dim p2 As Point = New Point()
        p2.X = 1
        p2.Y = 0

        glSeasonW.lblhelpName.FontSize = GetFontSize(20, False)
        glSeasonW.lblhelpName.Content = "Second and Ten V10 - Help Screen"
        SetHeader(glSeasonW.bdrhelp, False, Nothing)

        glSeasonW.g_help.Margin = New Thickness(GetThickness(3), GetThickness(10), GetThickness(3), 0)

        ' Only the calling screen's panel is collapsed. Cases 1 and 19 share the season tools
        ' panel, so both restore that same panel on close.
        Select Case glGlobal.HelpScreen

            Case 0 'main screen
                glSeasonW.dp_mainscreen.Visibility = Visibility.Collapsed
                ' The slide show stops while help covers the main screen. On close it restarts
                ' only if glUserOpt.SlideShow is set and no internet connection is active.
                StopSlideShow()

            Case 1, 19 'season tools
                glSeasonW.dp_SeasonTools.Visibility = Visibility.Collapsed

            Case 2 'options
                glSeasonW.dp_Options.Visibility = Visibility.Collapsed

            Case 3 'schedule
                glSeasonW.dp_Schedule.Visibility = Visibility.Collapsed

            Case 4 'stadium
                glSeasonW.dp_stadium.Visibility = Visibility.Collapsed

            Case 5 'season/game creation
                glSeasonW.dp_SeasonCreation.Visibility = Visibility.Collapsed

            Case 17 'team
                glSeasonW.dp_Team.Visibility = Visibility.Collapsed

                'Season Screens
            Case 6 'bracket
                glSeasonW.dp_Bracket.Visibility = Visibility.Collapsed
            Case 7 'standings
                glSeasonW.dp_Standings.Visibility = Visibility.Collapsed
            Case 8 'all pro
                glSeasonW.dp_AllPro.Visibility = Visibility.Collapsed
            Case 9 'output
                glSeasonW.dp_Output.Visibility = Visibility.Collapsed
            Case 10 'high
                glSeasonW.dp_High.Visibility = Visibility.Collapsed
            Case 11 'leaders
                glSeasonW.dp_Leaders.Visibility = Visibility.Collapsed
            Case 12 'stats
                glSeasonW.dp_stats.Visibility = Visibility.Collapsed
            Case 13 'trades
                glSeasonW.dp_Trades.Visibility = Visibility.Collapsed


                'stuff on teams
            Case 14 'draft screen
                glSeasonW.dp_Draft.Visibility = Visibility.Collapsed
            Case 15 'draftpool
                glSeasonW.dp_DraftPool.Visibility = Visibility.Collapsed
            Case 16 'draft start
                glSeasonW.dp_DraftStart.Visibility = Visibility.Collapsed
            Case 18 'draft review
                glSeasonW.dp_DraftReview.Visibility = Visibility.Collapsed

                'encyclopedia
            Case 21 'enc summary
                glSeasonW.dp_EncSummary.Visibility = Visibility.Collapsed
            Case 22 'enc standings
                glSeasonW.dp_EncStandings.Visibility = Visibility.Collapsed
            Case 23 'enc stats
                glSeasonW.dp_Encstats.Visibility = Visibility.Collapsed
            Case 24 'enc team
                glSeasonW.dp_EncTeam.Visibility = Visibility.Collapsed
            Case 25 'enc options
                glSeasonW.dp_EncOptions.Visibility = Visibility.Collapsed
            Case 26 'enc coaches
                glSeasonW.dp_EncCoaches.Visibility = Visibility.Collapsed
            Case 27 'enc coach screen
                glSeasonW.dp_EncCoachScreen.Visibility = Visibility.Collapsed
            Case 28 'enc player screen
                glSeasonW.dp_EncPlayer.Visibility = Visibility.Collapsed
            Case 29 'enc high scores
                glSeasonW.dp_EncHigh.Visibility = Visibility.Collapsed

        End Select

        ' Builds both menus and loads the current document before the help panel becomes visible,
        ' so the panel appears already filled.
        ShowHelpMenu()

        glSeasonW.dp_Help.Visibility = Visibility.Visible
        ' dp_menu is collapsed for every caller, but Help_Close_Click shows it again only for some
        ' screens. For example, screen 14 (draft) leaves it hidden, while screen 13 (trades)
        ' brings it back.
        glSeasonW.dp_menu.Visibility = Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' Rebuilds the top menu from scratch each time so the highlight follows mMenu, then refreshes
    ''' the topic list and document through DisplayHelp.
    ''' </summary>
    Sub ShowHelpMenu()

        ' The order of these names defines the menu numbers: position 0 is menu 1, up to position
        ' 6 for menu 7. This matches the cases in ShowSideHelp and DisplayHelpRTF.
        Dim sMenu() As String = Split("Introduction*Program Help*Season Creation*" & _
                                      "Drafting/Trading*Game Engine*Other Stuff*" & _
                                      "Encyclopedia", "*")

        With glSeasonW.stk_help_menu

            ' Cleared first because this runs again on every top menu click; without it, the
            ' entries and the Close button would pile up.
            .Children.Clear()

            For iNum As Integer = 0 To UBound(sMenu)
                ' The entry whose 0-based index equals mMenu - 1 is drawn as selected; for
                ' example, mMenu = 5 highlights "Game Engine". Each entry's width is one fifteenth
                ' of the window's current width.
                glSeasonW.stk_help_menu.Children.Add(MenuBorder(Format(iNum + 1), sMenu(iNum), iNum = mMenu - 1, "HELP", CInt(glSeasonW.ActualWidth / 15), 0, False))
            Next

            ' Added after the loop, so the Close button follows the seven menu entries in the
            ' stack.
            .Children.Add(AddButton(" Close ", "9", 922, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))

        End With

        DisplayHelp()

    End Sub

    ''' <summary>
    ''' Undoes ShowHelp: makes the recorded screen's panel visible again, for most screens shows the
    ''' main menu as well, then hides help.
    ''' </summary>
    Public Sub Help_Close_Click()

        'show old screen

        Select Case glGlobal.HelpScreen

            Case 0 'main screen
                glSeasonW.dp_mainscreen.Visibility = Visibility.Visible
                If glUserOpt.SlideShow = True And Not glInternet.Connected Then StartSlideShow()

            Case 1, 19 'season tools
                glSeasonW.dp_SeasonTools.Visibility = Visibility.Visible

            Case 2 'options
                glSeasonW.dp_Options.Visibility = Visibility.Visible
                ' Unlike cases 0, 1, 19, 5, 14, 15 and 16, this screen also gets the main menu
                ' back, which ShowHelp had collapsed.
                glSeasonW.dp_menu.Visibility = Visibility.Visible

            Case 3 'schedule
                glSeasonW.dp_Schedule.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible

            Case 4 'stadium
                glSeasonW.dp_stadium.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible

            Case 5 'season/game creation
                glSeasonW.dp_SeasonCreation.Visibility = Visibility.Visible

            Case 17 'team
                glSeasonW.dp_menu.Visibility = Visibility.Visible
                glSeasonW.dp_Team.Visibility = Visibility.Visible

                'Season Screens
            Case 6 'bracket
                glSeasonW.dp_Bracket.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 7 'standings
                glSeasonW.dp_Standings.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 8 'all pro
                glSeasonW.dp_AllPro.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 9 'output
                glSeasonW.dp_Output.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 10 'high
                glSeasonW.dp_High.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 11 'leaders
                glSeasonW.dp_Leaders.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 12 'stats
                glSeasonW.dp_stats.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 13 'trades
                glSeasonW.dp_Trades.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible

                'stuff on teams
            Case 14 'draft screen
                glSeasonW.dp_Draft.Visibility = Visibility.Visible
            Case 15 'draftpool
                glSeasonW.dp_DraftPool.Visibility = Visibility.Visible
            Case 16 'draft start
                glSeasonW.dp_DraftStart.Visibility = Visibility.Visible
            Case 18 'draft review
                glSeasonW.dp_menu.Visibility = Visibility.Visible
                glSeasonW.dp_DraftReview.Visibility = Visibility.Visible

                'encyclopedia
            Case 21 'enc summary
                glSeasonW.dp_EncSummary.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 22 'enc standings
                glSeasonW.dp_EncStandings.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 23 'enc stats
                glSeasonW.dp_Encstats.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 24 'enc team
                glSeasonW.dp_EncTeam.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 25 'enc options
                glSeasonW.dp_EncOptions.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 26 'enc coaches
                glSeasonW.dp_EncCoaches.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 27 'enc coach screen
                glSeasonW.dp_EncCoachScreen.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 28 'enc player screen
                glSeasonW.dp_EncPlayer.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible
            Case 29 'enc high scores
                glSeasonW.dp_EncHigh.Visibility = Visibility.Visible
                glSeasonW.dp_menu.Visibility = Visibility.Visible

        End Select

        'hide help screen
        glSeasonW.dp_Help.Visibility = Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' Handles a click on a top menu entry; the entry's Tag is read as the new 1-based mMenu.
    ''' </summary>
    Public Sub HelpMenu_Click(sender As Object, e As MouseButtonEventArgs)

        ' Marks the mouse event handled so it does not bubble up to parent elements.
        e.Handled = True

        mMenu = Val(CType(sender, FrameworkElement).Tag)
        ' A new menu always starts on its first topic. Keeping the old index could point past a
        ' shorter list; for example, topic 11 of menu 5 has no match in menu 3.
        mSubMenu = 0

        ShowHelpMenu()

    End Sub

    ''' <summary>
    ''' Refreshes both halves of the help panel in order: the topic list first, then the document
    ''' for the current selection.
    ''' </summary>
    Sub DisplayHelp()

        ShowSideHelp()
        DisplayHelpRTF()

    End Sub

    ''' <summary>
    ''' Fills the side panel with one clickable line per topic of mMenu and highlights the line at
    ''' index mSubMenu.
    ''' </summary>
    Sub ShowSideHelp()

        ' Cleared because this runs on every topic and menu click; the whole list is rebuilt
        ' rather than only recoloured.
        glSeasonW.stk_help.Children.Clear()

        glSeasonW.stk_help.Margin = New Thickness(GetThickness(2), GetThickness(2), GetThickness(2), 0)
        glSeasonW.stk_help.Background = New SolidColorBrush(glSkin.Back_VD)
        glSeasonW.stk_help.Background.Opacity = 0.7


        ' Default list, kept when mMenu matches none of the cases below.
        Dim sNames() As String = Split("", "*")

        ' Each list must keep the same order and length as the inner Select for the same menu in
        ' DisplayHelpRTF, because a line's index becomes mSubMenu. For example, menu 5 has twelve
        ' names and twelve documents, indices 0 to 11.
        Select Case mMenu

            Case 1
                sNames = Split("Welcome*Registration*Upgrading from V9*" & _
                               "Initial Checklist*Update Info*Changing User Directory Location", "*")

            Case 2
                sNames = Split("Season Tools*Draft Tools / Team Files*Options*" & _
                               "Exhibition Game*Schedule Screen*Stadium Screen*Team Screen*" & _
                               "Other Screens", "*")

            Case 3
                sNames = Split("Regular Season*Playoff*Tournament", "*")

            Case 4
                sNames = Split("Player Pool*Draft Screen*Trade Screen*" & _
                               "Rolling a Season", "*")

            Case 5
                sNames = Split("Stadium-Play Calling*Stadium-Tables*Stadium-Adjustments*" & _
                               "Offensive Playcalling*Defensive Playcalling*Clock Management*" & _
                               "Usage Restrictions*Secondary Receivers*The Game Engine*" & _
                               "Team and Player Ratings*The Offensive Line*Defensive Players", "*")

            Case 6
                sNames = Split("Customizing a Season*Sounds and Graphics*" & _
                               "Team Files*Internet Play", "*")

            Case 7
                sNames = Split("Overview*Creation*" & _
                               "Screens*Franchise File", "*")
        End Select

        Dim tb As TextBlock
        For iNum As Integer = 0 To UBound(sNames)

            'add
            tb = New TextBlock
            glSeasonW.stk_help.Children.Add(tb)

            'colors
            tb.Foreground = glGlobal.fBrush

            ' Only the line whose index equals mSubMenu gets the highlight brush; all others keep
            ' the normal foreground.
            If mSubMenu = iNum Then
                tb.Foreground = glGlobal.hbrush
            End If

            tb.Background = Brushes.Transparent

            'text and size
            tb.FontSize = GetFontSize(16, False)
            tb.Margin = New Thickness(GetThickness(3), GetThickness(5), GetThickness(3), GetThickness(5))

            tb.Text = sNames(iNum)

            'margin
            tb.TextWrapping = TextWrapping.Wrap
            tb.TextTrimming = TextTrimming.None
            tb.VerticalAlignment = VerticalAlignment.Top

            'Click and gui cursor
            tb.Tag = Format(iNum)
            Dim iDet(4) As Integer
            ' The zero-based index stored as Tag is what Help_Click converts back into mSubMenu.
            AddHandler tb.MouseDown, AddressOf Help_Click
            tb.Cursor = Cursors.Hand

        Next

    End Sub

    ''' <summary>
    ''' Opens help from elsewhere in the program using a single Tag that encodes screen, menu and
    ''' topic as three two-character fields.
    ''' </summary>
    Public Sub MainHelp_Click(sender As Object, e As MouseButtonEventArgs)

        ' handles main menu
        e.Handled = True

        'menu and submenu clicked
        Dim iW As Integer = Val(Left(CType(sender, FrameworkElement).Tag, 2))
        Dim iMe As Integer = Val(Mid(CType(sender, FrameworkElement).Tag, 3, 2))
        Dim isubMe As Integer = Val(Right(CType(sender, FrameworkElement).Tag, 2))
        ' Tag "030204" gives screen 3 from the first two characters, menu 2 from characters 3 and
        ' 4, and topic 4 from the last two. That hides the schedule panel and opens "Schedule
        ' Screen". Each field needs exactly two characters: "03204" would read the middle field as
        ' "20".
        ShowHelp(iW, iMe, isubMe)

    End Sub

    ''' <summary>
    ''' Handles a click on a topic line in the side panel; only mSubMenu changes, while mMenu stays.
    ''' </summary>
    Public Sub Help_Click(sender As Object, e As MouseButtonEventArgs)

        ' handles side menu
        e.Handled = True

        'submenu clicked

        mSubMenu = Val(CType(sender, FrameworkElement).Tag)
        ' The list is rebuilt so the highlight moves to the clicked line before the document
        ' loads.
        ShowSideHelp()

        'display RTF
        DisplayHelpRTF()

    End Sub

    ''' <summary>
    ''' Maps mMenu and mSubMenu to a document name and loads glPath &amp; "Help\" &amp; name &amp;
    ''' ".rtf" into the rich text box, replacing its whole content. For example, mMenu 5 with
    ''' mSubMenu 8 gives "Engine_Engine", so the file Help\Engine_Engine.rtf under glPath. glPath is
    ''' joined without adding a separator, so it has to end with one.
    ''' </summary>
    Sub DisplayHelpRTF()

        Dim sDoc As String = ""

        Select Case mMenu

            Case 1
                Select Case mSubMenu
                    Case 0
                        sDoc = "Welcome"
                    Case 1
                        sDoc = "Registration"
                    Case 2
                        sDoc = "V9_Convert"
                    Case 3
                        sDoc = "V10_Checklist"
                    Case 4
                        sDoc = "Update"
                    Case 5
                        sDoc = "UD"

                End Select
            Case 2
                Select Case mSubMenu
                    Case 0
                        sDoc = "Screens_SeasonTools"
                    Case 1
                        sDoc = "Screens_DraftTools"
                    Case 2
                        sDoc = "Screens_Options"
                    Case 3
                        sDoc = "Exhibition Game"
                    Case 4
                        sDoc = "Screens_Schedule"
                    Case 5
                        sDoc = "Screens_Stadium"
                    Case 6
                        sDoc = "Screens_Teams"
                    Case 7
                        sDoc = "Screens_Other"
                End Select

            Case 3
                Select Case mSubMenu
                    Case 0
                        sDoc = "SC_Regular"
                    Case 1
                        sDoc = "SC_Playoff"
                    Case 2
                        sDoc = "SC_Tourney"

                End Select
            Case 4
                Select Case mSubMenu
                    Case 0
                        sDoc = "Screens_Pool"
                    Case 1
                        sDoc = "Screens_Draft"
                    Case 2
                        sDoc = "Screens_Trade"
                    Case 3
                        sDoc = "Screens_RollSeason"

                End Select
            Case 5
                Select Case mSubMenu
                    Case 0
                        sDoc = "Stadium_PC"
                    Case 1
                        sDoc = "Stadium_Table"
                    Case 2
                        sDoc = "Stadium_Adjustment"
                    Case 3
                        sDoc = "Engine_PCO"
                    Case 4
                        sDoc = "Engine_PCD"
                    Case 5
                        sDoc = "Engine_Timing"
                    Case 6
                        sDoc = "Engine_Usage"
                    Case 7
                        sDoc = "Engine_SecRec"
                    Case 8
                        sDoc = "Engine_Engine"
                    Case 9
                        sDoc = "Engine_Ratings"
                    Case 10
                        sDoc = "Engine_OL"
                    Case 11
                        sDoc = "Engine_Def"

                End Select
            Case 6
                Select Case mSubMenu
                    Case 0
                        sDoc = "Other_Season"
                    Case 1
                        sDoc = "Other_Graphics"
                    Case 2
                        sDoc = "Other_TeamFile"
                    Case 3
                        sDoc = "Other_Internet"

                End Select

            Case 7
                Select Case mSubMenu
                    Case 0
                        sDoc = "Enc_Overview"
                    Case 1
                        sDoc = "Enc_Creation"
                    Case 2
                        sDoc = "Enc_Screens"
                    Case 3
                        sDoc = "Enc_Franchise"

                End Select
        End Select

        ' With no matching pair, the method leaves the box untouched: the previous document
        ' remains and the scroll position is not reset.
        If sDoc = "" Then Exit Sub

        glSeasonW.rtbhelpmain.Margin = New Thickness(GetThickness(2), GetThickness(2), GetThickness(6), GetThickness(2))
        glSeasonW.rtbhelpmain.VerticalScrollBarVisibility = ScrollBarVisibility.Auto

        ' A missing file is skipped silently. The box keeps its previous document but is still
        ' scrolled to the top below.
        If File.Exists(glPath & "Help\" & sDoc & ".rtf") = True Then

            ' The range spans the whole document, so Load replaces everything rather than
            ' appending.
            Dim textRange As TextRange = New TextRange(glSeasonW.rtbhelpmain.Document.ContentStart, glSeasonW.rtbhelpmain.Document.ContentEnd)
            ' Open expects the file to exist, which the Exists check above has already confirmed.
            Dim fileStream As FileStream = New FileStream(glPath & "Help\" & sDoc & ".rtf", System.IO.FileMode.Open, System.IO.FileAccess.Read)
            textRange.Load(fileStream, DataFormats.Rtf)
            fileStream.Close()

        End If

        ' Scrolls back to the start so a newly loaded document is not shown at the old scroll
        ' offset.
        glSeasonW.sv_help1.ScrollToHome()

    End Sub

End Module
