' Builds the season schedule screen in the main season window: a row of week buttons across the
' top and, for the selected week, one card per scheduled game placed into pre-named borders.
' ShowSchedule is the entry point. It scans games in glScheduleNos order to find the next
' incomplete game, collects the chosen week's games into mSchedule, and hands each one to
' AddPlayedGame, AddInProgressGame or AddUnPlayedGame according to its state. SetNavHeader has to
' run before ShowScheduleNav, because the second fills the empty borders that the first stored in
' glScheduleNav. Card links either store their game number in glSeasonOpt.NextGame or pass it to
' the edit and import routines, and then start, preview, edit or import that game.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Module Display_Schedule

#Region "Data"
    ''' <summary>
    ''' Game numbers shown on the current card view, indexed by card slot starting at 1.
    ''' ShowSchedule resets the array to a single element before each fill, so slot 0 is never given
    ''' a game.
    ''' </summary>
    Private mSchedule As Integer()
    ''' <summary>
    ''' ShowSchedule assigns this only when it finds a match, so if every game is archived or in
    ''' progress the value from the previous call is kept.
    ''' </summary>
    Private mNG As Integer 'next incomplete game = top of schedule
    ''' <summary>
    ''' Recomputed from False on every ShowSchedule call. It becomes True when any game met in
    ''' schedule order before the next incomplete game is still in progress.
    ''' </summary>
    Private mIP As Boolean
#End Region

#Region "Options Dropdown"
    ''' <summary>
    ''' Redraws with the default arguments: the week buttons are not rebuilt and AddAPButtons runs.
    ''' </summary>
    Public Sub ShowScheduleType(Optional ByVal bResized As Boolean = False, Optional ByVal NoShowAP As Boolean = False)
        ShowSchedule(bResized, NoShowAP)
    End Sub

    Public Sub ScheduleOptions_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Marks the routed mouse event as handled so it does not bubble up and trigger handlers on
        ' parent elements.
        e.Handled = True
        ' A Tag of 0 selects the weekly view and any other number selects the per-week card view.
        ' A Tag that Val cannot read as a number also yields 0, so it selects weekly.
        glGlobal.Weekly = Val(CType(sender, FrameworkElement).Tag) = 0
        ShowScheduleType()
    End Sub

    ''' <summary>
    ''' Forwards straight to PopulateAutoPlayoff without any checks.
    ''' </summary>
    Public Sub AutoPlayoff_Click()
        PopulateAutoPlayoff()
    End Sub
#End Region

#Region "Display Schedule"

    Public Sub AddGame_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Passes True only when the sender's Tag equals "NW". Any other Tag passes False.
        DisplayAddSchedule(CType(sender, FrameworkElement).Tag = "NW")
    End Sub

    ''' <summary>
    ''' bResized rebuilds the week buttons first, so the ShowScheduleNav call at the end finds fresh
    ''' borders. NoShowAP skips AddAPButtons, which the import path uses when it redraws. After the
    ''' header is drawn, the mNG/mIP scan runs, then either ShowWeekly or the card builder.
    ''' </summary>
    Public Sub ShowSchedule(ByVal bResized As Boolean, ByVal NoShowAP As Boolean)
        Dim iCount As Integer

        If bResized Then SetNavHeader()

        If Not NoShowAP Then AddAPButtons()

        DisplayScheduleHeader()

        ' Walks games from index 1 in glScheduleNos order and stops at the first game that is
        ' neither in progress nor archived. Example: order 7 (archived), 3 (in progress), 9
        ' (unplayed) gives mIP = True and mNG = 9.
        mIP = False 'check if next incomplete game has been started
        For n = 1 To glScheduleDB.Count - 1
            Dim g As Integer = glScheduleNos(n)
            If glScheduleDB(g).InProgress Then mIP = True
            If Not glScheduleDB(g).InProgress And Not glScheduleDB(g).Archived Then
                mNG = g
                Exit For
            End If
        Next
        ' ReDim without Preserve drops the previous week's entries, so card numbering restarts at
        ' 1.
        ReDim mSchedule(0)

        With glSeasonW
            If glGlobal.Weekly Then
                ShowWeekly()
            Else
                ' Card view: the weekly scroller is hidden, and the card scroller and autoplay
                ' panel are shown.
                .sv_Weekly.Visibility = Windows.Visibility.Collapsed
                .sv_schedule.Visibility = Windows.Visibility.Visible
                .stk_autoplay.Visibility = Windows.Visibility.Visible

                ' The Exit For below expects glScheduleNos to list games in week order. The first
                ' game of a later week ends the scan.
                For n = 1 To glScheduleDB.Count - 1
                    Dim gn As Integer = glScheduleNos(n)
                    If glScheduleDB(gn).Week = glSeasonOpt.CurrentWeek Then
                        ' A game gets a card only if t(0) or t(1) is positive. A game with both at
                        ' zero uses no slot.
                        If (glScheduleDB(gn).t(0) > 0) Or (glScheduleDB(gn).t(1) > 0) Then
                            iCount += 1
                            ' iCount is the card slot. For example, the third qualifying game
                            ' fills mSchedule(3) and the border named bdr_game_03.
                            ReDim Preserve mSchedule(iCount)
                            mSchedule(iCount) = gn
                            ' Archived is tested before InProgress, so a game flagged both ways is
                            ' drawn as played.
                            If glScheduleDB(gn).Archived Then
                                AddPlayedGame(iCount, gn)
                            ElseIf glScheduleDB(gn).InProgress Then
                                AddInProgressGame(iCount, gn)
                            Else
                                AddUnPlayedGame(iCount, gn)
                            End If
                        End If
                    End If
                    If glScheduleDB(gn).Week > glSeasonOpt.CurrentWeek Then Exit For
                Next
                ' Collapses every card border after the last one used, so cards left from a week
                ' with more games do not stay visible. With six games, slots 07 onward are hidden.
                For n = iCount + 1 To 100
                    .FindName("bdr_game_" & Right("00" & Format(n, ""), 2)).visibility = Windows.Visibility.Collapsed
                Next
            End If
        End With
        ' Runs last so the button for glSeasonOpt.CurrentWeek is highlighted after any week
        ' change.
        ShowScheduleNav()
    End Sub

    ''' <summary>
    ''' Paints the title bar through SetHeader with the help icon enabled. It then gives the icon a
    ''' fixed Tag string and a hand cursor, and builds the title from the trimmed year.
    ''' </summary>
    Public Sub DisplayScheduleHeader()
        With glSeasonW
            SetHeader(glSeasonW.bdrschedule, True, glSeasonW.imgScheduleLogo)
            glSeasonW.imgScheduleLogo.Tag = "030204"
            glSeasonW.imgScheduleLogo.Cursor = Cursors.Hand
            .lblScheduleName.FontSize = GetFontSize(20)
            .lblScheduleName.Content = Trim(glGlobal.Year) & " Season Schedule"
        End With
    End Sub

    ''' <summary>
    ''' Fills the border with a horizontal gradient from the very dark to the light skin color. The
    ''' points -0.1 and 1.2 are in relative units, so the ramp runs past both edges: the left edge
    ''' sits about 8% into it (0.1/1.3) and the right edge about 85% (1.1/1.3). Neither pure end
    ''' color is visible.
    ''' </summary>
    Public Sub SetHeader(ByRef bdr As Border, Optional ByVal bHelp As Boolean = False, Optional ByRef image As Image = Nothing)
        Dim startPoint As New Point(-0.1, 0.0)
        Dim endPoint As New Point(1.2, 0.0)
        Dim myLGB As New LinearGradientBrush(glSkin.Back_VD, glSkin.Back_L, startPoint, endPoint)
        bdr.Background = myLGB
        ' With bHelp True an image must be supplied, because the code below sets its properties
        ' directly.
        If bHelp Then
            Dim bitImage As New BitmapImage()
            bitImage.BeginInit()
            bitImage.UriSource = New Uri(glPath & "pictures\help.png")
            ' OnLoad reads the whole bitmap during EndInit, so the file is not kept open after
            ' loading.
            bitImage.CacheOption = BitmapCacheOption.OnLoad
            bitImage.EndInit()
            ' Caps the icon at 1/25 of the window's current height, for example 30 pixels in a
            ' 750-pixel window.
            image.MaxHeight = glSeasonW.ActualHeight / 25
            image.Source = bitImage
            image.Stretch = Stretch.Uniform
            ' Removing before adding keeps repeated header draws from attaching the click handler
            ' more than once. RemoveHandler does nothing if the handler is not attached.
            RemoveHandler image.MouseDown, AddressOf Help_Show.MainHelp_Click
            AddHandler image.MouseDown, AddressOf Help_Show.MainHelp_Click

        End If
    End Sub

    ''' <summary>
    ''' Fills card slot iGameNO with the result of game iThisGame. The card has a date row, an
    ''' optional title row, two 3-row side grids with logo, name, record or seed and per-period
    ''' scores, and an optional stadium row. Two rows appended at the end hold the MVP line and the
    ''' Boxscore/Edit links. Assigning bdr.Child replaces whatever the slot held before.
    ''' </summary>
    Public Sub AddPlayedGame(ByVal iGameNO As Integer, ByVal iThisGame As Integer, Optional ByVal bUpdate As Boolean = False)
        With glSeasonW
            Dim bdr As Border = .FindName("bdr_game_" & Right("00" & Format(iGameNO, ""), 2))
            Dim sDB As c_ScheduleDB = glScheduleDB(iThisGame)

            ' Row height is 1/40 of the window height, converted to Integer. For example, 800
            ' gives 20.
            Dim rowheight As Integer = .ActualHeight / 40
            Dim dt As Date = fGetScheduleDate(iThisGame)

            Dim fontsize As Integer = GetFontSize(12)
            Dim bbr As Brush = New SolidColorBrush(glSkin.Back_VD)

            bdr.Visibility = Windows.Visibility.Visible
            bdr.Background = GetSkinBrushTBD()
            bdr.VerticalAlignment = Windows.VerticalAlignment.Top
            Dim m As Grid = New Grid()
            Dim fbr As Brush = New SolidColorBrush(glSkin.Fore)

            m.Background = Brushes.Transparent
            bdr.Child = m

            ' Seven fixed rows: 0 date and weather, 1 title, 2–5 the two side grids (two rows
            ' each), 6 stadium. Rows appended later follow these.
            SetGrid(m, 7, 1, rowheight, "1")

            ' Date text is the short day name, short month name and day number, followed by " (N)"
            ' when Night is set.
            Dim sTemp As String = fGetDayNameShort(dt.DayOfWeek) & ", " & fGetMonthNameShort(dt.Month) & " " & Format(dt.Day, "")
            If glScheduleDB(iThisGame).Night Then sTemp &= " (N)"
            AddGridTB(m, "  " & sTemp, fbr, 0, 0, "L", 15, 1, 1)

            If glSeasonOpt.Weather Then
                sTemp = fGetWeather(iThisGame)
                ' Weather goes into the same row-0 cell as the date, right-aligned so the two do
                ' not overlap.
                AddGridTB(m, sTemp & "  ", fbr, 0, 0, "R", 15, 1, 1)
            End If

            Dim irow As Integer = 1
            ' Title source: the game's own Name if set. Otherwise, in playoffs, fGetRound(Week)
            ' when Tourney is on or Playoff_Round(Week) when it is off. Regular-season games
            ' without a Name get no title.
            sTemp = sDB.Name
            If sTemp = "" Then
                If glSeasonOpt.Playoff Then
                    If glSeasonOpt.Tourney Then sTemp = fGetRound(sDB.Week) Else sTemp = glSeasonOpt.Playoff_Round(sDB.Week)
                End If
            End If
            If sTemp <> "" Then
                AddGridTB(m, sTemp & "  ", glGlobal.hbrush, 1, 0, "CI", 15, 1, 10)
            Else
                ' The row is collapsed to zero height instead of removed, so the fixed row indexes
                ' used below stay valid.
                m.RowDefinitions(1).Height = New GridLength(0)
            End If

            For n = 0 To 1

                Dim g As New Grid()
                ' Each side gets its own 3-row, 8-column grid. The eight-digit string has one
                ' digit per column.
                SetGrid(g, 3, 8, 0, "37111113")
                ' irow is 1, so the two side grids start at rows 2 and 4 and each spans two rows.
                ' This matches the 2 + n*2 used by the other two card builders.
                Grid.SetRow(g, 1 + (n * 2) + irow)
                Grid.SetRowSpan(g, 2)
                m.Children.Add(g)
                Dim s As String
                s = fGetTeamLogo(sDB.t(n))
                If s <> "" Then AddGridImage(g, s, 0, 0, 3, 1, .ActualHeight / 20)

                ' Outside playoffs the stored WLT text is shown if present. Otherwise the record
                ' is built from glStandingsDB, with the tie count added only when positive: W 5, L
                ' 3, t 0 shows "(5-3)", and t 1 shows "(5-3-1)".
                If Not glSeasonOpt.Playoff Then 'pre season or playoff birds eye view
                    s = sDB.WLT(n)
                    If s = "" Then
                        s = Format(glStandingsDB(sDB.t(n)).W, "") & "-" & Format(glStandingsDB(sDB.t(n)).L, "")
                        If glStandingsDB(sDB.t(n)).t > 0 Then s &= "-" & Format(glStandingsDB(sDB.t(n)).t, "")
                    End If
                    AddGridTB(g, "(" & s & ")", fbr, 2, 1, "L", 14, 1, 1, "1:" & Format(sDB.t(n), ""))
                Else
                    ' In playoffs a seed of 0 shows nothing. Any other seed shows as "(#n)".
                    Dim ss = Format(glTeamDB(sDB.t(n)).Seed, "")
                    If ss <> "0" Then
                        ss = "#" & ss
                        AddGridTB(g, "(" & ss & ")", fbr, 2, 1, "L", 14, 1, 1, "1:" & Format(sDB.t(n), ""))
                    End If
                    ' With Tourney on and Draw below 3, "(#" plus the t(n) value itself is also
                    ' written to row 2, column 1, the same cell the seed uses.
                    If glSeasonOpt.Tourney Then
                        If glSeasonOpt.Draw < 3 Then
                            ss = "#" & Format(sDB.t(n), "")
                            AddGridTB(g, "(" & ss & ")", fbr, 2, 1, "L", 14, 1, 1, "1:" & Format(sDB.t(n), ""))
                        End If
                    End If
                End If

                AddGridTB(g, fGetYearName(sDB.t(n)), fbr, 0, 1, "LB", 17, 2, 1, "1:" & Format(sDB.t(n), ""))

                ' Four period columns are shown, or five when OT is True, taken from
                ' SBQ(1..icount, n) into columns 2 onward. SBQ(0, n) goes to column 7 in larger
                ' bold type and the highlight color.
                Dim icount As Integer = 4
                If sDB.OT = True Then icount = 5
                For m1 As Integer = 1 To icount
                    AddGridTB(g, Format(sDB.SBQ(m1, n), ""), fbr, 0, 1 + m1, "C", 14, 3, 1)
                Next

                AddGridTB(g, Format(sDB.SBQ(0, n), ""), New SolidColorBrush(glskin.high), 0, 7, "CB", 24, 3, 1)

            Next

            ' The MVP name followed by ". " is kept here for the MVP row built below.
            sTemp = fGetPlayerNameY(sDB.MVP) & ". "

            ' The stadium row appears only when the game's Stadium differs from the one stored for
            ' t(1) in glTeamDB. The name comes from the college or pro stadium table, chosen by
            ' glUserOpt.College.
            If sDB.Stadium <> glTeamDB(sdb.t(1)).Stadium Then
                Dim ss As New c_StadiumDB
                If glUserOpt.College Then ss = glStadiumsCDB(sDB.Stadium) Else ss = glStadiumsPDB(sDB.Stadium)

                AddGridTB(m, ss.Name, fbr, 6, 0, "CI", 15, 1, 10)
            Else
                m.RowDefinitions(6).Height = New GridLength(0)
            End If


            ' bdr is reused for a new border placed in an appended row. Count - 1 is read after
            ' the add, so this becomes row 7, after the seven fixed rows.
            bdr = New Border
            m.RowDefinitions.Add(New RowDefinition)
            With bdr
                .HorizontalAlignment = Windows.HorizontalAlignment.Stretch
                Grid.SetRow(bdr, m.RowDefinitions.Count - 1)
                .Margin = New Thickness(0, GetThickness(2), 0, GetThickness(2))
                .Padding = New Thickness(0)
                .BorderThickness = New Thickness(0, GetThickness(2), 0, 0)
                .BorderBrush = New SolidColorBrush(GlSkin.Back_L)
                ' The MVP line is built from Runs: a bold "MVP: ", the name, the stat text from
                ' fGetMVPString, and the winning-score text. ". " is put in front of the
                ' winning-score text only when that text is not empty.
                Dim sp As New TextBlock
                sp.FontSize = GetFontSize(15)
                Dim run As New Run
                run = New Run("MVP: ")
                SetRunFormat(run, , True, , , 15)
                sp.Inlines.Add(run)
                run = New Run(sTemp)
                SetRunFormat(run, , , , , 15)
                sp.Inlines.Add(run)
                run = New Run(fGetMVPString(iThisGame))
                SetRunFormat(run, , , , , 15)
                sp.Inlines.Add(run)
                Dim s As String = fGetGAScore(iThisGame)
                If s <> "" Then s = ". " & s
                run = New Run(s)
                SetRunFormat(run, , , , , 15)
                sp.Inlines.Add(run)
                sp.TextWrapping = TextWrapping.Wrap
                sp.Margin = New Thickness(8, 2, 0, 2)
                sp.Foreground = fbr
                bdr.Child = sp
                m.Children.Add(bdr)
            End With

            ' A second appended row, row 8, holds the link buttons centered in a horizontal panel.
            bdr = New Border
            m.RowDefinitions.Add(New RowDefinition)
            With bdr
                .HorizontalAlignment = Windows.HorizontalAlignment.Stretch
                Grid.SetRow(bdr, m.RowDefinitions.Count - 1)
                .Margin = New Thickness(0, GetThickness(2), 0, GetThickness(2))
                .Padding = New Thickness(0)
                .BorderThickness = New Thickness(0, GetThickness(2), 0, 0)
                .BorderBrush = New SolidColorBrush(GlSkin.Back_L)
                Dim sp As New StackPanel
                sp.Orientation = Orientation.Horizontal
                sp.HorizontalAlignment = HorizontalAlignment.Center
                bdr.Child = sp
                Dim ss As New TextBlock
                ss.FontSize = GetFontSize(15)
                ss.Cursor = Cursors.Hand
                ss.Text = "Boxscore"
                ' The Boxscore Tag carries a "1:" prefix, while the Edit Tag below holds only the
                ' game number. This matters because ScheduleEditClick applies Val, and Val("1:12")
                ' would return 1.
                ss.Tag = "1:" & Format(iThisGame, "")
                ss.TextDecorations = TextDecorations.Underline
                ss.FontStyle = FontStyles.Italic
                ss.HorizontalAlignment = Windows.HorizontalAlignment.Center
                ss.TextAlignment = TextAlignment.Center
                AddHandler ss.MouseDown, AddressOf Display_BoxScore.BoxScore_Click
                ss.TextWrapping = TextWrapping.Wrap
                ss.Margin = New Thickness(8, 2, 0, 2)
                ss.Foreground = New SolidColorBrush(glSkin.High)
                sp.Children.Add(ss)

                ' Played games offer an Edit link only when the EditArchive option is set.
                If glSeasonOpt.EditArchive Then
                    ss = New TextBlock
                    ss.FontSize = GetFontSize(15)
                    ss.Text = "Edit"
                    ss.Cursor = Cursors.Hand
                    ss.Tag = Format(iThisGame, "")
                    ss.TextDecorations = TextDecorations.Underline
                    ss.FontStyle = FontStyles.Italic
                    ss.HorizontalAlignment = Windows.HorizontalAlignment.Center
                    ss.TextAlignment = TextAlignment.Center
                    AddHandler ss.MouseDown, AddressOf ScheduleEditClick
                    ss.TextWrapping = TextWrapping.Wrap
                    ss.Margin = New Thickness(8, 2, 0, 2)
                    ss.Foreground = New SolidColorBrush(glSkin.High)
                    sp.Children.Add(ss)
                End If
                m.Children.Add(bdr)
            End With

            sDB = Nothing
        End With
    End Sub

    ''' <summary>
    ''' Builds the MVP's stat line from MVPStats, adding each entry only when it is positive. Group
    ''' labels such as "Passing: " are written with the group's first stat. ", " goes before each
    ''' part unless the text is empty or ends in ": ". Example: entries 1, 2 and 3 of 250, 3 and
    ''' 110.4 give "Passing: 250 Yds, 3 TD, 110 Rating". Passing TDs with zero passing yards appear
    ''' without the label.
    ''' </summary>
    Public Function fGetMVPString(ByVal sID As Integer) As String
        Dim sTemp1 As String = ""

        Dim gsDB As c_ScheduleDB = glScheduleDB(sID)

        If gsDB.MVPStats(1) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= "Passing: "
            sTemp1 &= Format(gsDB.MVPStats(1), "") & " Yds"
        End If
        If gsDB.MVPStats(2) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= Format(gsDB.MVPStats(2), "") & " TD"
        End If
        If gsDB.MVPStats(3) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            ' Math.Round with zero digits uses banker's rounding, so 110.5 shows as 110 and 111.5
            ' shows as 112.
            sTemp1 &= Format(Math.Round(gsDB.MVPStats(3), 0), "") & " Rating"
        End If
        If gsDB.MVPStats(4) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= "Rushing: "
            sTemp1 &= Format(gsDB.MVPStats(4), "") & " Yds"
        End If
        If gsDB.MVPStats(5) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= Format(gsDB.MVPStats(5), "") & " TD"
        End If
        If gsDB.MVPStats(6) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= "Receiving: "
            ' The singular form is used only for exactly one catch. The same rule applies to field
            ' goals below.
            If gsDB.MVPStats(6) = 1 Then
                sTemp1 &= Format(gsDB.MVPStats(6), "") & " Catch"
            Else
                sTemp1 &= Format(gsDB.MVPStats(6), "") & " Catches"
            End If
        End If
        If gsDB.MVPStats(7) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= Format(gsDB.MVPStats(7), "") & " Yds"
        End If
        If gsDB.MVPStats(8) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= Format(gsDB.MVPStats(8), "") & " TD"
        End If
        ' The Defense label is written once, before the individual defensive checks, whenever the
        ' sum of its eight entries is positive. The label therefore always comes before those
        ' stats.
        If gsDB.MVPStats(9) + gsDB.MVPStats(10) + gsDB.MVPStats(18) + gsDB.MVPStats(19) + gsDB.MVPStats(13) + gsDB.MVPStats(14) + gsDB.MVPStats(20) + gsDB.MVPStats(21) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= "Defense: "
        End If
        If gsDB.MVPStats(18) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= Format(gsDB.MVPStats(18), "") & " Tkl"
        End If
        If gsDB.MVPStats(19) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= Format(gsDB.MVPStats(19), "") & " Stf"
        End If
        If gsDB.MVPStats(9) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= Format(gsDB.MVPStats(9), "") & " Int"
        End If
        If gsDB.MVPStats(10) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= Format(gsDB.MVPStats(10), "") & " Sack"
        End If
        If gsDB.MVPStats(13) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= Format(gsDB.MVPStats(13), "") & " TD"
        End If
        If gsDB.MVPStats(14) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= Format(gsDB.MVPStats(14), "") & " Saf"
        End If
        If gsDB.MVPStats(20) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= Format(gsDB.MVPStats(20), "") & " PD"
        End If
        If gsDB.MVPStats(21) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= Format(gsDB.MVPStats(21), "") & " Hur"
        End If
        ' The Fumbles label and the FF count are written together whenever entry 22 or entry 11 is
        ' positive. Entry 22 = 0 with entry 11 = 1 gives "Fumbles: 0 FF, 1 Rec".
        If gsDB.MVPStats(22) + gsDB.MVPStats(11) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= "Fumbles: "
            sTemp1 &= Format(gsDB.MVPStats(22), "") & " FF"
        End If
        If gsDB.MVPStats(11) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= Format(gsDB.MVPStats(11), "") & " Rec"
        End If
        If gsDB.MVPStats(12) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= Format(gsDB.MVPStats(12), "") & " TD"
        End If
        If gsDB.MVPStats(15) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= "Returns: "
            sTemp1 &= Format(gsDB.MVPStats(15), "") & " Yds"
        End If
        If gsDB.MVPStats(16) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= Format(gsDB.MVPStats(16), "") & " TD"
        End If

        If gsDB.MVPStats(17) > 0 Then
            If sTemp1 <> "" And Right(sTemp1, 2) <> ": " Then sTemp1 &= ", "
            sTemp1 &= "Kicking: "
            If gsDB.MVPStats(17) = 1 Then
                sTemp1 &= Format(gsDB.MVPStats(17), "") & " FG"
            Else
                sTemp1 &= Format(gsDB.MVPStats(17), "") & " FGs"
            End If
        End If


        ' Returns an empty string when no entry is positive.
        fGetMVPString = sTemp1

        gsDB = Nothing

    End Function

    ''' <summary>
    ''' Describes the winning score, but only when the game's MVP matches one of the player fields
    ''' in GAS. The checks run in order and each match overwrites the text, so the last matching
    ''' check decides the result, with the Safety check last of all.
    ''' </summary>
    Public Function fGetGAScore(ByVal sID As Integer) As String
        fGetGAScore = ""
        Dim sTemp1 As String = ""

        Dim gsDB As c_ScheduleDB = glScheduleDB(sID)

        ' Scores recorded in periods 1 and 2 never produce text.
        If gsDB.GAS.Qtr < 3 Then Exit Function

        ' The distance shown in each branch comes from MVPStats(25).
        If gsDB.GAS.fg = gsDB.MVP Then sTemp1 = "Winning " & Format(gsDB.MVPStats(25), "") & " yd Field Goal"
        ' When the MVP matches GAS.TD, the name of GAS.QB is appended after " pass from " only if
        ' GAS.QB is positive.
        If gsDB.GAS.TD = gsDB.MVP Then
            sTemp1 = "Winning " & Format(gsDB.MVPStats(25), "") & " yd Touchdown"
            If gsDB.GAS.QB > 0 Then
                sTemp1 &= " pass from "
                sTemp1 &= glUIDDB(gsDB.GAS.QB).dName & fGetPYear(gsDB.GAS.QB)
            End If
        End If

        ' When the MVP matches GAS.QB instead, the text names GAS.TD after " pass to ".
        If gsDB.GAS.QB = gsDB.MVP Then
            sTemp1 = "Winning " & Format(gsDB.MVPStats(25), "") & " yd Touchdown"
            sTemp1 &= " pass to "
            sTemp1 &= glUIDDB(gsDB.GAS.TD).dName & fGetPYear(gsDB.GAS.TD)
        End If

        If gsDB.GAS.Safety = gsDB.MVP Then sTemp1 = "Winning Safety"

        If sTemp1 <> "" Then
            ' For college games past period 4 the suffix is ".Overtime:" with no clock. Otherwise
            ' it is ". " plus the time from Sec, then " OT" past period 4 or the fGetTH text for
            ' the period.
            If glUserOpt.College And gsDB.GAS.Qtr > 4 Then sTemp1 &= ".Overtime:" Else sTemp1 &= ". " & fGetThisTime(gsDB.GAS.Sec) & If(gsDB.GAS.Qtr > 4, " OT", " " & fGetTH(gsDB.GAS.Qtr))
        End If

        fGetGAScore = sTemp1

        gsDB = Nothing

    End Function

    ''' <summary>
    ''' Same card layout as AddPlayedGame, but the background is at 60% opacity, there are no scores
    ''' and no MVP row, and a single appended row holds either a Resume link or plain "In Progress"
    ''' text.
    ''' </summary>
    Public Sub AddInProgressGame(ByVal iGameNO As Integer, ByVal iThisGame As Integer)
        With glSeasonW
            Dim bdr As Border = .FindName("bdr_game_" & Right("00" & Format(iGameNO, ""), 2))
            Dim sDB As c_ScheduleDB = glScheduleDB(iThisGame)

            Dim rowheight As Integer = .ActualHeight / 40
            Dim dt As Date = fGetScheduleDate(iThisGame)

            Dim fontsize As Integer = GetFontSize(12)
            Dim bbr As Brush = New SolidColorBrush(glSkin.Back_VD)

            bdr.Visibility = Windows.Visibility.Visible
            bdr.Background = GetSkinBrushTBD()
            bdr.VerticalAlignment = Windows.VerticalAlignment.Top
            ' Opacity is set on the brush itself after it is assigned, which dims the card
            ' background but not its text.
            bdr.Background.Opacity = 0.6
            Dim m As Grid = New Grid()
            Dim fbr As Brush = New SolidColorBrush(glSkin.Fore)

            m.Background = Brushes.Transparent
            bdr.Child = m

            SetGrid(m, 7, 1, rowheight, "1")

            Dim sTemp As String = fGetDayNameShort(dt.DayOfWeek) & ", " & fGetMonthNameShort(dt.Month) & " " & Format(dt.Day, "")
            If glScheduleDB(iThisGame).Night Then sTemp &= " (N)"
            AddGridTB(m, "  " & sTemp, fbr, 0, 0, "L", 15, 1, 1)

            If glSeasonOpt.Weather Then
                sTemp = fGetWeather(iThisGame)
                AddGridTB(m, sTemp & "  ", fbr, 0, 0, "R", 15, 1, 1)
            End If

            Dim irow As Integer = 1
            sTemp = sDB.Name
            If sTemp = "" Then
                If glSeasonOpt.Playoff Then
                    If glSeasonOpt.Tourney Then sTemp = fGetRound(sDB.Week) Else sTemp = glSeasonOpt.Playoff_Round(sDB.Week)
                End If
            End If
            If sTemp <> "" Then
                AddGridTB(m, sTemp & "  ", glGlobal.hbrush, 1, 0, "CI", 15, 1, 10)
            Else
                m.RowDefinitions(1).Height = New GridLength(0)
            End If

            For n = 0 To 1

                Dim g As New Grid()
                SetGrid(g, 3, 8, 0, "37111113")
                Grid.SetRow(g, 2 + (n * 2))
                Grid.SetRowSpan(g, 2)
                m.Children.Add(g)
                Dim s As String
                s = fGetTeamLogo(sDB.t(n))
                If s <> "" Then AddGridImage(g, s, 0, 0, 3, 1, .ActualHeight / 20)

                If Not glSeasonOpt.Playoff Then 'pre season or playoff birds eye view
                    s = sDB.WLT(n)
                    If s = "" Then
                        s = Format(glStandingsDB(sDB.t(n)).W, "") & "-" & Format(glStandingsDB(sDB.t(n)).L, "")
                        If glStandingsDB(sDB.t(n)).t > 0 Then s &= "-" & Format(glStandingsDB(sDB.t(n)).t, "")
                    End If
                    AddGridTB(g, "(" & s & ")", fbr, 2, 1, "L", 14, 1, 1, "1:" & Format(sDB.t(n), ""))
                Else
                    Dim ss = Format(glTeamDB(sDB.t(n)).Seed, "")
                    If ss <> "0" Then
                        ss = "#" & ss
                        AddGridTB(g, "(" & ss & ")", fbr, 2, 1, "L", 14, 1, 1, "1:" & Format(sDB.t(n), ""))
                    End If
                    If glSeasonOpt.Tourney Then
                        If glSeasonOpt.Draw < 3 Then
                            ss = "#" & Format(sDB.t(n), "")
                            AddGridTB(g, "(" & ss & ")", fbr, 2, 1, "L", 14, 1, 1, "1:" & Format(sDB.t(n), ""))
                        End If
                    End If
                End If
                ' Names here use font size 18, against 17 on played cards.
                AddGridTB(g, fGetYearName(sDB.t(n)), fbr, 0, 1, "LB", 18, 2, 1, "1:" & Format(sDB.t(n), ""))
            Next

            If sDB.Stadium <> glTeamDB(sdb.t(1)).Stadium Then
                Dim ss As New c_StadiumDB
                If glUserOpt.College Then ss = glStadiumsCDB(sDB.Stadium) Else ss = glStadiumsPDB(sDB.Stadium)

                AddGridTB(m, ss.Name, fbr, 6, 0, "CI", 15, 1, 10)
            Else
                m.RowDefinitions(6).Height = New GridLength(0)
            End If

            bdr = New Border
            m.RowDefinitions.Add(New RowDefinition)
            With bdr
                .HorizontalAlignment = Windows.HorizontalAlignment.Stretch
                Grid.SetRow(bdr, m.RowDefinitions.Count - 1)
                .Margin = New Thickness(0, GetThickness(2), 0, GetThickness(2))
                .Padding = New Thickness(0)
                .BorderThickness = New Thickness(0, GetThickness(2), 0, 0)
                .BorderBrush = New SolidColorBrush(GlSkin.Back_L)

                Dim sp As New TextBlock
                sp.FontSize = GetFontSize(15)
                ' Resume is offered only while glRTS.InProgress is False. Otherwise the row shows
                ' plain text in the foreground color, with no handler and no hand cursor.
                If Not glRTS.InProgress Then
                    sp.Text = "Resume"
                    sp.Foreground = New SolidColorBrush(glSkin.High)
                    AddHandler sp.MouseDown, New MouseButtonEventHandler(AddressOf ResumeClick)
                    sp.Cursor = Cursors.Hand
                    sp.TextDecorations = TextDecorations.Underline
                Else
                    sp.Text = "In Progress"
                    sp.Foreground = New SolidColorBrush(glSkin.Fore)
                End If
                ' The bare game number is stored so ResumeClick can read it with Val.
                sp.Tag = Format(iThisGame, "")
                sp.FontStyle = FontStyles.Italic
                sp.HorizontalAlignment = Windows.HorizontalAlignment.Center
                sp.TextAlignment = TextAlignment.Center
                sp.TextWrapping = TextWrapping.Wrap
                sp.Margin = New Thickness(8, 2, 0, 2)
                bdr.Child = sp
                m.Children.Add(bdr)
            End With
            sDB = Nothing
        End With
    End Sub

    ''' <summary>
    ''' Draws a not-yet-played game. Either side may be zero, which leaves that half of the card
    ''' empty. Which links appear depends on import availability, demo mode, connection state and,
    ''' in playoffs, whether earlier weeks are finished.
    ''' </summary>
    Public Sub AddUnPlayedGame(ByVal iGameNO As Integer, ByVal iThisGame As Integer)
        With glSeasonW
            Dim bdr As Border = .FindName("bdr_game_" & Right("00" & Format(iGameNO, ""), 2))
            Dim sDB As c_ScheduleDB = glScheduleDB(iThisGame)
            ' When both sides are zero the border is left exactly as it was. ShowSchedule already
            ' skips such games before calling here.
            If sdb.t(0) = 0 And sdb.t(1) = 0 Then Exit Sub

            Dim rowheight As Integer = .ActualHeight / 40
            Dim dt As Date = fGetScheduleDate(iThisGame)

            Dim fontsize As Integer = GetFontSize(12)
            Dim bbr As Brush = New SolidColorBrush(glSkin.Back_VD)

            bdr.Visibility = Windows.Visibility.Visible
            bdr.Background = GetSkinBrushTBD()
            bdr.VerticalAlignment = Windows.VerticalAlignment.Top
            bdr.Background.Opacity = 0.6
            Dim m As Grid = New Grid()
            Dim fbr As Brush = New SolidColorBrush(glSkin.Fore)

            m.Background = Brushes.Transparent
            bdr.Child = m

            SetGrid(m, 7, 1, rowheight, "1")
            Dim sTemp As String = fGetDayNameShort(dt.DayOfWeek) & ", " & fGetMonthNameShort(dt.Month) & " " & Format(dt.Day, "")
            If glScheduleDB(iThisGame).Night Then sTemp &= " (N)"
            AddGridTB(m, "  " & sTemp, fbr, 0, 0, "L", 15, 1, 1)

            ' Weather is shown only when both sides are set.
            If sdb.t(1) > 0 And sdb.t(0) > 0 Then
                If glSeasonOpt.Weather Then
                    sTemp = fGetWeather(iThisGame)
                    AddGridTB(m, sTemp & "  ", fbr, 0, 0, "R", 15, 1, 1)
                End If
            End If

            Dim irow As Integer = 1

            sTemp = sDB.Name
            If sTemp = "" Then
                If glSeasonOpt.Playoff Then
                    If glSeasonOpt.Tourney Then sTemp = fGetRound(sDB.Week) Else sTemp = glSeasonOpt.Playoff_Round(sDB.Week)
                End If
            End If
            If sTemp <> "" Then
                AddGridTB(m, sTemp & "  ", glGlobal.hbrush, 1, 0, "CI", 15, 1, 10)
            Else
                m.RowDefinitions(1).Height = New GridLength(0)
            End If


            For n = 0 To 1
                Dim g As New Grid()
                SetGrid(g, 3, 8, 0, "37111113")
                Grid.SetRow(g, 2 + (n * 2))
                Grid.SetRowSpan(g, 2)
                m.Children.Add(g)
                ' A side with zero still gets its empty grid, so the layout of the other side does
                ' not shift.
                If sDB.t(n) > 0 Then
                    Dim s As String
                    s = fGetTeamLogo(sDB.t(n))
                    If s <> "" Then AddGridImage(g, s, 0, 0, 3, 1, .ActualHeight / 20)

                    If Not glSeasonOpt.Playoff Then 'pre season or playoff birds eye view
                        s = sDB.WLT(n)
                        If s = "" Then
                            s = Format(glStandingsDB(sDB.t(n)).W, "") & "-" & Format(glStandingsDB(sDB.t(n)).L, "")
                            If glStandingsDB(sDB.t(n)).t > 0 Then s &= "-" & Format(glStandingsDB(sDB.t(n)).t, "")
                        End If
                        AddGridTB(g, "(" & s & ")", fbr, 2, 1, "L", 14, 1, 1, "1:" & Format(sDB.t(n), ""))
                    Else
                        Dim ss = Format(glTeamDB(sDB.t(n)).Seed, "")
                        If ss <> "0" Then
                            ss = "#" & ss
                            AddGridTB(g, "(" & ss & ")", fbr, 2, 1, "L", 14, 1, 1, "1:" & Format(sDB.t(n), ""))
                        End If
                        If glSeasonOpt.Tourney Then
                            If glSeasonOpt.Draw < 3 Then
                                ss = "#" & Format(sDB.t(n), "")
                                AddGridTB(g, "(" & ss & ")", fbr, 2, 1, "L", 14, 1, 1, "1:" & Format(sDB.t(n), ""))
                            End If
                        End If
                    End If
                    AddGridTB(g, fGetYearName(sDB.t(n)), fbr, 0, 1, "LB", 18, 2, 1, "1:" & Format(sDB.t(n), ""))
                End If
            Next

            If sDB.Stadium <> glTeamDB(sdb.t(1)).Stadium Then
                Dim ss As New c_StadiumDB
                If glUserOpt.College Then ss = glStadiumsCDB(sDB.Stadium) Else ss = glStadiumsPDB(sDB.Stadium)

                AddGridTB(m, ss.Name, fbr, 6, 0, "CI", 15, 1, 10)
            Else
                m.RowDefinitions(6).Height = New GridLength(0)
            End If

            ' Links appear only when both sides are set and the game is not a playoff game with
            ' unfinished games in an earlier week.
            If sDB.t(0) > 0 And sDB.t(1) > 0 And Not (glSeasonOpt.Playoff And fPrevWeekNotArchived(sDB.Week)) Then
                bdr = New Border
                m.RowDefinitions.Add(New RowDefinition)
                With bdr
                    .HorizontalAlignment = Windows.HorizontalAlignment.Stretch
                    Grid.SetRow(bdr, m.RowDefinitions.Count - 1)
                    .Margin = New Thickness(0, GetThickness(2), 0, GetThickness(2))
                    .Padding = New Thickness(0)
                    .BorderThickness = New Thickness(0, GetThickness(2), 0, 0)
                    .BorderBrush = New SolidColorBrush(GlSkin.Back_L)
                    Dim sp As New StackPanel
                    sp.Orientation = Orientation.Horizontal
                    sp.HorizontalAlignment = HorizontalAlignment.Center
                    bdr.Child = sp

                    ' This instance is used as-is in the Play branch. The Import branch and each
                    ' later link create their own.
                    Dim ss As New TextBlock
                    ' When fCanImport is True, Import is the only link shown. Otherwise Play and
                    ' Autoplay depend on further checks, Preview is always added, and Edit is
                    ' added outside demo mode, so the panel is never left empty.
                    If fCanImport(iThisGame) Then
                        ss = New TextBlock
                        ss.FontSize = GetFontSize(15)
                        ss.Text = "Import"
                        ss.Tag = Format(iThisGame, "")
                        ss.TextDecorations = TextDecorations.Underline
                        ss.FontStyle = FontStyles.Italic
                        ss.HorizontalAlignment = Windows.HorizontalAlignment.Center
                        ss.TextAlignment = TextAlignment.Center
                        AddHandler ss.MouseDown, AddressOf ScheduleImportClick
                        ss.TextWrapping = TextWrapping.Wrap
                        ss.Margin = New Thickness(8, 2, 0, 2)
                        ss.Foreground = New SolidColorBrush(glSkin.High)
                        ss.Cursor = Cursors.Hand
                        sp.Children.Add(ss)
                    Else
                        ' Play is hidden while glRTS.InProgress is set, and in demo mode for any
                        ' week after 1.
                        If Not glRTS.InProgress And Not (glRegister.Demo And glScheduleDB(iThisGame).Week > 1) Then
                            ss.FontSize = GetFontSize(15)
                            ss.Text = "Play"
                            ss.Tag = Format(iThisGame, "")
                            ss.TextDecorations = TextDecorations.Underline
                            ss.FontStyle = FontStyles.Italic
                            ss.HorizontalAlignment = Windows.HorizontalAlignment.Center
                            ss.TextAlignment = TextAlignment.Center
                            AddHandler ss.MouseDown, AddressOf PlayClick
                            ss.TextWrapping = TextWrapping.Wrap
                            ss.Margin = New Thickness(8, 2, 0, 2)
                            ss.Foreground = New SolidColorBrush(glSkin.High)
                            ss.Cursor = Cursors.Hand
                            sp.Children.Add(ss)

                            ' Autoplay appears only alongside Play, and only when
                            ' glInternet.Connected is False.
                            If Not glInternet.Connected Then
                                ss = New TextBlock
                                ss.Cursor = Cursors.Hand
                                ss.FontSize = GetFontSize(15)
                                ss.Text = "Autoplay"
                                ss.Tag = Format(iThisGame, "")
                                ss.TextDecorations = TextDecorations.Underline
                                ss.FontStyle = FontStyles.Italic
                                ss.HorizontalAlignment = Windows.HorizontalAlignment.Center
                                ss.TextAlignment = TextAlignment.Center
                                AddHandler ss.MouseDown, AddressOf AutoPlayClick
                                ss.TextWrapping = TextWrapping.Wrap
                                ss.Margin = New Thickness(8, 2, 0, 2)
                                ss.Foreground = New SolidColorBrush(glSkin.High)
                                sp.Children.Add(ss)
                            End If
                        End If

                        ss = New TextBlock
                        ss.Cursor = Cursors.Hand
                        ss.FontSize = GetFontSize(15)
                        ss.Text = "Preview"
                        ss.Tag = Format(iThisGame, "")
                        ss.TextDecorations = TextDecorations.Underline
                        ss.FontStyle = FontStyles.Italic
                        ss.HorizontalAlignment = Windows.HorizontalAlignment.Center
                        ss.TextAlignment = TextAlignment.Center
                        AddHandler ss.MouseDown, AddressOf PlayPreviewClick
                        ss.TextWrapping = TextWrapping.Wrap
                        ss.Margin = New Thickness(8, 2, 0, 2)
                        ss.Foreground = New SolidColorBrush(glSkin.High)
                        sp.Children.Add(ss)

                        ' Edit is not offered in demo mode.
                        If Not glRegister.Demo Then
                            ss = New TextBlock
                            ss.FontSize = GetFontSize(15)
                            ss.Text = "Edit"
                            ss.Cursor = Cursors.Hand
                            ss.Tag = Format(iThisGame, "")
                            ss.TextDecorations = TextDecorations.Underline
                            ss.FontStyle = FontStyles.Italic
                            ss.HorizontalAlignment = Windows.HorizontalAlignment.Center
                            ss.TextAlignment = TextAlignment.Center
                            AddHandler ss.MouseDown, AddressOf ScheduleEditClick
                            ss.TextWrapping = TextWrapping.Wrap
                            ss.Margin = New Thickness(8, 2, 0, 2)
                            ss.Foreground = New SolidColorBrush(glSkin.High)
                            sp.Children.Add(ss)
                        End If
                    End If
                    m.Children.Add(bdr)
                End With
            End If
            sDB = Nothing
        End With
    End Sub

    ''' <summary>
    ''' Scans glScheduleDB by raw index, so the result does not depend on schedule order. It returns
    ''' True as soon as it finds a game in an earlier week with both sides set that is not archived,
    ''' and False otherwise. Example: iWeek 3 with an unarchived week-2 game gives True. With iWeek
    ''' 1 there are no earlier games, so the result is False.
    ''' </summary>
    Public Function fPrevWeekNotArchived(ByVal iWeek As Integer) As Boolean
        fPrevWeekNotArchived = True
        For n = 1 To glScheduleDB.Count - 1
            With glScheduleDB(n)
                If .Week < iWeek Then
                    If .t(0) > 0 And .t(1) > 0 Then
                        fPrevWeekNotArchived = False
                        If Not .Archived Then Return True
                    End If
                End If
            End With
        Next
        Return False
    End Function

#End Region
#Region "Schedule Navigation Header"
    'Sub after season begins
    Public Sub SetNavHeader()
        ' Clears the list and the header panel first, so an early exit for exhibition play or an
        ' empty schedule leaves no stale week buttons.
        glScheduleNav.Clear()
        glSeasonW.stk_Schedule_Header.HorizontalAlignment = Windows.HorizontalAlignment.Left
        glSeasonW.stk_Schedule_Header.Children.Clear()

        If glSeasonOpt.Exhibition Then Exit Sub

        ' A count of 1 means only slot 0 exists, so there are no games to navigate.
        If glScheduleNos.Count - 1 = 0 Then Exit Sub

        Dim iStart As Integer = 1
        If glSeasonOpt.StartWeek > 0 Then iStart = glSeasonOpt.StartWeek

        ' Adds one empty border per week from iStart to the last week in glWeekDB. ShowScheduleNav
        ' fills their contents later.
        For n = iStart To glWeekDB.Count - 1
            Dim bdr As Border = New Border
            bdr.Margin = New Thickness(GetThickness(2), GetThickness(5), GetThickness(2), GetThickness(5))
            ' The Tag starts as a 1-based position; with StartWeek 18 the first border is tagged
            ' "1". ShowScheduleNav replaces it with the real week number for each week it draws,
            ' and any border it skips keeps this positional value.
            bdr.Tag = Format((n - (iStart - 1)), "")
            bdr.SnapsToDevicePixels = True

            AddHandler bdr.MouseDown, AddressOf GridDate_Click
            glSeasonW.stk_Schedule_Header.Children.Add(bdr)
            ' Buttons are sized from the window: 1/23 of its width and 1/15 of its height.
            bdr.Width = glSeasonW.ActualWidth / 23
            bdr.Height = glSeasonW.ActualHeight / 15
            glScheduleNav.Add(bdr)
        Next

    End Sub

    ''' <summary>
    ''' While glGlobal.AP is set, the click is swallowed. Otherwise the border's Tag becomes
    ''' CurrentWeek and the schedule is redrawn without rebuilding the buttons.
    ''' </summary>
    Private Sub GridDate_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim s As Object = CType(sender, FrameworkElement).Tag
        If glGlobal.AP Then
            e.Handled = True
        Else
            glSeasonOpt.CurrentWeek = Val(s)
            ShowScheduleType()
        End If
    End Sub

    ''' <summary>
    ''' Counts every game and every archived game per week, then fills each week's border with a
    ''' two-row grid showing "Week k" and "archived / total". The current week is drawn with its
    ''' colors inverted.
    ''' </summary>
    Public Sub ShowScheduleNav()
        If glSeasonOpt.Exhibition Then Exit Sub

        ' Counts are indexed directly by Week, from 0 through 20.
        Dim games(20) As Integer
        Dim gamesa(20) As Integer

        For n = 1 To glScheduleDB.Count - 1
            Dim gn As Integer = glScheduleNos(n)
            With glScheduleDB(gn)
                ' In playoffs, games of the start week with both sides at zero are left out of the
                ' counts.
                If glSeasonOpt.Playoff = True And .Week = glSeasonOpt.StartWeek And .t(0) = 0 And .t(1) = 0 Then Continue For
                games(.Week) += 1
                If .Archived Then gamesa(.Week) += 1
            End With
        Next

        Dim iStart As Integer = 1
        If glSeasonOpt.StartWeek > 0 Then iStart = glSeasonOpt.StartWeek

        For n = iStart To glWeekDB.Count - 1
            Dim iWeek As Integer = n - (iStart - 1)
            ' In playoffs, weeks with no counted games get no content. Outside playoffs every week
            ' is drawn, even one with no games.
            If games(n) > 0 Or glSeasonOpt.Playoff = False Then
                Dim g As New Grid()
                g.Margin = New Thickness(0)

                For t = 1 To 2
                    Dim r1 As New RowDefinition()
                    g.RowDefinitions.Add(r1)
                Next
                Dim col1 As New ColumnDefinition()
                g.ColumnDefinitions.Add(col1)

                Dim fBack As Brush
                Dim fFore As Brush
                Dim borderbrush As Brush
                Dim bThis As Boolean = False
                If glSeasonOpt.CurrentWeek = n Then bThis = True


                If bThis Then
                    fBack = New SolidColorBrush(glSkin.Fore)
                    fFore = New SolidColorBrush(glSkin.Back_D)
                    borderbrush = New SolidColorBrush(glSkin.Back_VD)
                Else
                    fBack = New SolidColorBrush(glSkin.Back_D)
                    fFore = New SolidColorBrush(glSkin.Fore)
                    borderbrush = New SolidColorBrush(glSkin.Back_VD)
                End If

                Dim bdr As Border = New Border
                bdr.BorderThickness = New Thickness(GetThickness(2))
                bdr.BorderBrush = borderbrush
                bdr.Background = fBack
                Grid.SetRowSpan(bdr, 2)
                bdr.CornerRadius = New CornerRadius(GetThickness(2))
                g.Children.Add(bdr)

                Dim lbl1 As New Label()
                lbl1.Margin = New Thickness(0)
                lbl1.FontSize = GetFontSize(14)
                lbl1.HorizontalContentAlignment = Windows.HorizontalAlignment.Center
                lbl1.SnapsToDevicePixels = True
                lbl1.Background = Brushes.Transparent
                lbl1.Foreground = fFore

                lbl1.Content = "Week " & Format(iWeek, "")
                Grid.SetRow(lbl1, 0)
                g.Children.Add(lbl1)

                Dim lbl2 As New Label()
                lbl2.SnapsToDevicePixels = True
                lbl2.Margin = New Thickness(0)
                lbl2.FontSize = GetFontSize(14)
                lbl2.Background = Brushes.Transparent
                lbl2.Foreground = fFore
                lbl2.HorizontalContentAlignment = Windows.HorizontalAlignment.Center

                lbl2.Content = ""
                ' Shows "done / total", for example "3 / 8". A week with one game shows "0 / 1" or
                ' "1 / 1". A week with no games leaves the second line blank.
                If games(n) > 0 Then
                    If games(n) = 1 Then
                        lbl2.Content = Format(gamesa(n), "") & " / 1"
                    Else
                        lbl2.Content = Format(gamesa(n), "") & " / " & Format(games(n), "")
                    End If
                End If

                Grid.SetRow(lbl2, 1)
                g.Children.Add(lbl2)

                ' iWeek - 1 maps week n to the border SetNavHeader created for it. With StartWeek
                ' 18, week 19 has iWeek 2 and goes to glScheduleNav(1). The Tag is reset to n, so
                ' GridDate_Click sets the real week.
                glScheduleNav(iWeek - 1).Child = g
                glScheduleNav(iWeek - 1).Tag = Format(n, "")

            End If
        Next

    End Sub
    ''' <summary>
    ''' Sets NextGame to the first game in schedule order that is neither archived nor in progress
    ''' and has both sides set. If no game qualifies, NextGame is left unchanged.
    ''' </summary>
    Public Sub SetFixtures()
        For n = 1 To glScheduleDB.Count - 1
            Dim gn As Integer = glScheduleNos(n)
            With glScheduleDB(gn)
                If Not .Archived And Not .InProgress Then
                    If .t(0) > 0 And .t(1) > 0 Then
                        glSeasonOpt.NextGame = gn
                        Exit For
                    End If
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Reads the game number from the link's Tag and calls fPlayNext with (True, False).
    ''' </summary>
    Public Sub ResumeClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim s As Object = CType(sender, FrameworkElement).Tag
        glSeasonOpt.NextGame = Val(s)
        fPlayNext(True, False)
    End Sub

    Public Sub PlayClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim s As Object = CType(sender, FrameworkElement).Tag
        ' The wait cursor is set before the game starts and is not cleared in this handler.
        Mouse.OverrideCursor = Cursors.Wait
        glSeasonOpt.NextGame = Val(s)
        fPlayNext()
    End Sub

    Public Sub AutoPlayClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim s As Object = CType(sender, FrameworkElement).Tag
        e.Handled = True
        glSeasonOpt.NextGame = Val(s)
        ' Autoplays the tagged game, then redraws the schedule with AddAPButtons enabled and no
        ' header rebuild.
        fPlayNext(False, True)
        ShowSchedule(False, False)
    End Sub

    Public Sub PlayPreviewClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim s As Object = CType(sender, FrameworkElement).Tag
        e.Handled = True
        Mouse.OverrideCursor = Cursors.Wait
        glSeasonOpt.NextGame = Val(s)
        ' PreviewGame is raised before fPlayNext runs, so that call takes the preview path.
        glGlobal.PreviewGame = True
        fPlayNext()
    End Sub

    Public Sub ScheduleEditClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim s As Object = CType(sender, FrameworkElement).Tag
        e.Handled = True
        ' The Tag holds the bare game number, so Val returns it whole.
        DisplayEditSchedule(Val(s))
    End Sub

    Public Sub ScheduleImportClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim s As Object = CType(sender, FrameworkElement).Tag
        e.Handled = True
        ImportGame(Val(s))
        ' Redraws with the week buttons rebuilt but without AddAPButtons.
        ShowSchedule(True, True)
    End Sub

    ''' <summary>
    ''' Only records the tagged game as NextGame and starts nothing itself.
    ''' </summary>
    Public Sub APClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim s As Object = CType(sender, FrameworkElement).Tag
        glSeasonOpt.NextGame = Val(s)
    End Sub
#End Region
End Module
