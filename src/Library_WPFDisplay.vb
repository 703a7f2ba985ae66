' Builds the WPF pieces that the program's screens are assembled from: tab-style menu borders,
' formatted text cells, framing and background borders, text boxes and divider lines placed into
' Grid rows and columns. Sizes pass through GetThickness and GetFontSize, and colours come from
' glSkin, so screens follow the current scale and skin. Text cells take a string of one-character
' flags for formatting, plus an integer Link that picks which click handler in another module is
' wired to the text. SetGrid clears a grid and lays out its rows and columns, so it runs before
' the Add helpers. Later children draw over earlier ones, so background borders go in before the
' text meant to sit on them.
Imports System.Windows

Module Library_WPFDisplay

    ''' <summary>
    ''' Returns a border with only its top edge drawn and its top corners rounded, holding a centred
    ''' label. iTeam is only tested for being above zero, and the colours then always come from
    ''' glGlobal.Team, so iTeam 3 and iTeam 7 give the same result. bHigh swaps the fill and edge
    ''' colours. Note is matched exactly against fixed keywords to pick the MouseDown handler; any
    ''' other Note, including the empty default, leaves the border without a click handler.
    ''' </summary>
    Public Function MenuBorder(ByVal tag As String, ByVal Text As String, ByVal bHigh As Boolean, Optional ByVal Note As String = "", Optional ByVal iWidth As Integer = 0, Optional ByVal iTeam As Integer = 0, Optional ByVal bSmall As Boolean = False) As Controls.Border
        Dim iTeamColour As Media.Brush
        Dim border As New Controls.Border
        With border
            .Padding = New Thickness(GetThickness(3), 0, GetThickness(3), 0)
            .BorderThickness = New Thickness(0, GetThickness(2), 0, 0)
            .CornerRadius = New CornerRadius(GetThickness(6), GetThickness(6), 0, 0)
            .Margin = New Thickness(GetThickness(3), 0, GetThickness(3), 0)
            .Tag = tag

            ' An iWidth of 0 or less leaves Width unset, so the border sizes itself to its label.
            If iWidth > 0 Then .Width = iWidth

            ' In team mode, highlighted gives a team-coloured fill with a white edge, and plain
            ' gives a white fill with a team-coloured edge.
            If iTeam > 0 Then
                iTeamColour = GetTeamBrushB(glGlobal.Team, 1)
                If bHigh = True Then
                    .Background = iTeamColour
                    .BorderBrush = New Media.SolidColorBrush(Media.Colors.White)
                Else
                    .Background = New Media.SolidColorBrush(Media.Colors.White)
                    .BorderBrush = iTeamColour
                End If
            Else
                ' Skin mode uses the same swap, with the dark and light background colours.
                If bHigh = True Then
                    .Background = New Media.SolidColorBrush(glSkin.Back_D)
                    .BorderBrush = New Media.SolidColorBrush(glSkin.Back_L)
                Else
                    .Background = New Media.SolidColorBrush(glSkin.Back_L)
                    .BorderBrush = New Media.SolidColorBrush(glSkin.Back_D)
                End If

            End If

            ' Each test is independent and the keywords are distinct, so at most one handler is
            ' attached. It sits on the border itself, so clicks on its padding count as well as
            ' clicks on the text.
            If Note = "STAND" Then AddHandler .MouseDown, AddressOf Display_Standings.StandingsMenu_Click
            If Note = "ENCSTAND" Then AddHandler .MouseDown, AddressOf Display_Enc_Standings.EncStandingsMenu_Click
            If Note = "ENCCOACH" Then AddHandler .MouseDown, AddressOf Display_Enc_Coaches.EncCoachesMenu_Click
            If Note = "ENCTEAM" Then AddHandler .MouseDown, AddressOf Display_Enc_Team.EncTeamMenu_Click
            If Note = "ENCCOACHSCREEN" Then AddHandler .MouseDown, AddressOf Display_Enc_CoachScreen.EncCoachScreenMenu_Click
            If Note = "ENCSUMMARY" Then AddHandler .MouseDown, AddressOf Display_Enc_Summary.EncSummaryMenu_Click
            If Note = "ENCSTATS" Then AddHandler .MouseDown, AddressOf Display_Enc_Stats.EncStatsMenu_Click
            If Note = "OPTIONS" Then AddHandler .MouseDown, AddressOf Display_Options.OptionsMenu_Click
            If Note = "BOXOPT" Then AddHandler .MouseDown, AddressOf Display_BoxScore.BoxOptions_Click
            If Note = "BOXSTATS" Then AddHandler .MouseDown, AddressOf Display_BoxScore.BoxStats_Click
            If Note = "ENC" Then AddHandler .MouseDown, AddressOf Display_Enc.EncMenu_Click
            If Note = "TEAMAV" Then AddHandler .MouseDown, AddressOf Display_TeamAV.TeamAV_Click
            If Note = "SCHEDULE" Then AddHandler .MouseDown, AddressOf Display_Schedule.ScheduleOptions_Click
            If Note = "SEASON" Then AddHandler .MouseDown, AddressOf Display_Menu_New.SeasonMenu_Click
            If Note = "HELP" Then AddHandler .MouseDown, AddressOf Help_Show.HelpMenu_Click
            If Note = "TEAM" Then AddHandler .MouseDown, AddressOf Display_Team.TeamMenu_Click
            If Note = "PLAYER" Then AddHandler .MouseDown, AddressOf Display_Player_Screen.PlayerMenu_Click
            If Note = "ENCPLAYER" Then AddHandler .MouseDown, AddressOf Display_EncPlayers.EncPlayerMenu_Click
            If Note = "ROSTER" Then AddHandler .MouseDown, AddressOf Display_TeamRoster.TeamRoster_Click
            If Note = "TEAMSTATS" Then AddHandler .MouseDown, AddressOf Display_TeamStats.TeamStats_Click

            Dim tBL As New Controls.Label
            With tBL
                .Content = Text
                .Margin = New Thickness(2)
                .Padding = New Thickness(0)
                .FontSize = GetFontSize(15, False)
                ' bSmall overrides the size of 15 just set, so the label ends at a base of 13
                ' before scaling.
                If bSmall = True Then .FontSize = GetFontSize(13, False)
                .FontWeight = FontWeights.Normal
                .Background = Media.Brushes.Transparent
                .HorizontalAlignment = HorizontalAlignment.Center
                .VerticalAlignment = VerticalAlignment.Top
                ' The text colour has to contrast with the fill chosen above: white on the team
                ' fill when highlighted, otherwise team colour entry 1 on the white fill.
                If iTeam > 0 Then
                    Dim lngColor As Long = glTeamDB(glGlobal.Team).BColour(1)
                    ' The stored long colour value is split by the fRGB helpers into red, green
                    ' and blue parts to build an opaque colour.
                    Dim clr As Media.Color = Media.Color.FromRgb(fRGB_R(lngColor), fRGB_G(lngColor), fRGB_B(lngColor))
                    If bHigh = True Then
                        .Foreground = New Media.SolidColorBrush(Media.Colors.White)
                    Else
                        .Foreground = New Media.SolidColorBrush(clr)
                    End If
                Else
                    ' Skin mode uses the skin foreground whether or not the border is highlighted.
                    .Foreground = New Media.SolidColorBrush(glSkin.Fore)
                End If
            End With
            .Child = tBL
        End With
        Return border

    End Function

    ''' <summary>
    ''' Appends one row at the end of the grid. A positive iHeight sets only MinHeight, so the row
    ''' keeps its default star height and can still grow; 0 or less adds the row with no minimum.
    ''' </summary>
    Public Sub AddGridRow(ByVal g As Controls.Grid, Optional ByVal iHeight As Integer = 0)

        g.RowDefinitions.Add(New Controls.RowDefinition)
        If iHeight > 0 Then
            g.RowDefinitions(g.RowDefinitions.Count - 1).MinHeight = iHeight
        End If
    End Sub

    ''' <summary>
    ''' Fills an existing border with a single-line text block, replacing any child it had. The note
    ''' string is read one character at a time with the same meanings as in AddGridTB, but there are
    ''' no "0", "!", "-", "^" or "%" flags, and no wrapper or click handler is added. Unknown
    ''' characters are ignored.
    ''' </summary>
    Public Sub AddBorderTB(ByVal b As Controls.Border, ByVal Text As String, ByVal brush As Media.Brush, Optional ByVal note As String = "", Optional ByVal size As Integer = 16, Optional ByVal Tag As String = "", Optional ByVal Tip As String = "", Optional ByVal Link As Integer = 0, Optional ByVal RowH As Single = 0, Optional ByVal iMinW As Integer = 0)
        Dim tb As New Controls.TextBlock
        ' An iMinW of 0 or less leaves the minimum width at its default.
        If iMinW > 0 Then
            tb.MinWidth = iMinW
        End If
        tb.Foreground = brush
        tb.Background = Media.Brushes.Transparent
        tb.FontSize = GetFontSize(size, False)
        tb.Text = Text
        tb.TextWrapping = TextWrapping.NoWrap
        tb.TextTrimming = TextTrimming.None
        tb.VerticalAlignment = VerticalAlignment.Center
        tb.Tag = Tag
        ' Flags apply in order, so when two set the same property the later one wins: "LR" ends
        ' right-aligned, and a "v" before "|" is set back to centred.
        For X = 1 To Len(note)
            Select Case Mid(note, X, 1)
                Case "v"
                    tb.VerticalAlignment = Windows.VerticalAlignment.Bottom
                Case "L"
                    tb.TextAlignment = Windows.TextAlignment.Left
                Case "R"
                    tb.TextAlignment = Windows.TextAlignment.Right
                Case "C"
                    tb.TextAlignment = Windows.TextAlignment.Center
                Case "B"
                    tb.FontWeight = FontWeights.Bold
                Case "I"
                    tb.FontStyle = FontStyles.Italic
                Case "W"
                    tb.TextWrapping = TextWrapping.Wrap
                Case "U"
                    tb.TextDecorations = TextDecorations.Underline
                Case "M"
                    tb.Margin = New Thickness(GetThickness(5))
                Case "O" ' OPACITY
                    tb.Opacity = 0.65
                Case "|"
                    ' Measures the text against room sized from the Verdana width of Text and the
                    ' height of "A". It then pads the top by half the spare row height, so the
                    ' text sits centred in a block exactly RowH tall. Example: RowH 30 and a
                    ' measured height of 19 give (30-19)/2 = 5.5, which the Integer conversion
                    ' rounds to 6. When the text is taller than RowH, the pad clamps to 0.
                    tb.Measure(New Size(GetFontWidth(GetFontSize(size, False), Text), GetFontHeight(GetFontSize(size, False))))
                    Dim iHigh As Integer = tb.DesiredSize.Height
                    Dim iPad As Integer = ((RowH - iHigh) / 2)
                    If iPad < 0 Then iPad = 0
                    tb.Padding = New Thickness(0, iPad, 0, 0)
                    tb.Height = RowH
                    tb.HorizontalAlignment = HorizontalAlignment.Stretch
                    tb.VerticalAlignment = VerticalAlignment.Center
            End Select
        Next
        b.Child = tb

    End Sub

    ''' <summary>
    ''' Adds a border that fills the given cell span. It is either a solid background in brush or,
    ''' with Outline, a 2-unit rounded frame in brush with a transparent inside. Anything added to
    ''' the same cell afterwards draws on top of it, so call this before adding the text it should
    ''' sit behind.
    ''' </summary>
    Public Sub AddGridBorder(ByVal g As Controls.Grid, ByVal brush As Media.Brush, ByVal row As Integer, ByVal col As Integer, Optional ByVal RowSpan As Integer = 1, Optional ByVal ColSpan As Integer = 1, Optional ByVal Outline As Boolean = False)

        Dim border As New Controls.Border

        border.Background = brush
        If Outline = True Then
            border.Background = Media.Brushes.Transparent
            border.BorderBrush = brush
            border.BorderThickness = New Thickness(2)
            border.CornerRadius = New CornerRadius(GetThickness(2))
        End If
        Controls.Grid.SetColumnSpan(border, ColSpan)
        Controls.Grid.SetColumn(border, col)
        Controls.Grid.SetRowSpan(border, RowSpan)
        Controls.Grid.SetRow(border, row)
        border.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
        border.VerticalAlignment = Windows.VerticalAlignment.Stretch
        g.Children.Add(border)

    End Sub

    ''' <summary>
    ''' Creates a text block in the given cell and applies the note flags. It then either adds the
    ''' block straight to the grid or wraps it in a border chosen by the note, and finally wires a
    ''' click handler chosen by Link and an optional tooltip. Size is a base value passed through
    ''' GetFontSize, and the row and column spans default to one cell.
    ''' </summary>
    Public Sub AddGridTB(ByVal g As Controls.Grid, ByVal Text As String, ByVal brush As Media.Brush, ByVal row As Integer, Optional ByVal col As Integer = 0, Optional ByVal note As String = "", Optional ByVal size As Integer = 16, Optional ByVal RowSpan As Integer = 1, Optional ByVal ColSpan As Integer = 1, Optional ByVal Tag As String = "", Optional ByVal Tip As String = "", Optional ByVal Link As Integer = 0, Optional ByVal RowH As Single = 0, Optional ByVal Width As Single = 0)

        Dim iSymbol(4) As Integer

        Dim tb As New Controls.TextBlock
        tb.Foreground = brush
        tb.Background = Media.Brushes.Transparent
        tb.FontSize = GetFontSize(size, False)
        tb.Text = Text
        tb.TextWrapping = TextWrapping.NoWrap
        tb.TextTrimming = TextTrimming.None
        tb.VerticalAlignment = VerticalAlignment.Center
        tb.Tag = Tag
        ' A positive Width is only a minimum, so longer text still widens the block.
        If Width > 0 Then tb.MinWidth = Width
        ' These attached grid positions take effect only when the text block is added directly;
        ' when it is wrapped below, the wrapper is given its own copy of the same positions.
        Controls.Grid.SetColumnSpan(tb, ColSpan)
        Controls.Grid.SetColumn(tb, col)
        Controls.Grid.SetRowSpan(tb, RowSpan)
        Controls.Grid.SetRow(tb, row)
        ' Flags apply left to right, and later ones win on a shared property, so "LC" centres and
        ' "^v" aligns to the bottom. An empty note leaves the defaults set above.
        For X = 1 To Len(note)
            Select Case Mid(note, X, 1)
                ' Only text exactly equal to "0" becomes "-", so "10" and "0.0" are left alone.
                ' The "|" flag still measures the original Text argument, not the dash.
                Case "0"
                    If tb.Text = "0" Then
                        tb.Text = "-"
                    End If
                Case "!"
                    tb.Opacity = 0.8
                ' "-" fixes the size at a base of 14 whatever size was passed, but "|" below still
                ' measures with the size argument.
                Case "-"
                    tb.FontSize = GetFontSize(14, False)
                Case "^"
                    tb.VerticalAlignment = Windows.VerticalAlignment.Top
                Case "v"
                    tb.VerticalAlignment = Windows.VerticalAlignment.Bottom
                Case "L"
                    tb.TextAlignment = Windows.TextAlignment.Left
                Case "R"
                    tb.TextAlignment = Windows.TextAlignment.Right
                Case "C"
                    tb.TextAlignment = Windows.TextAlignment.Center
                Case "B"
                    tb.FontWeight = FontWeights.Bold
                Case "I"
                    tb.FontStyle = FontStyles.Italic
                Case "W"
                    tb.TextWrapping = TextWrapping.Wrap
                Case "U"
                    tb.TextDecorations = TextDecorations.Underline
                Case "M"
                    tb.Margin = New Thickness(GetThickness(5))
                ' "%" leaves a gap on the right side only, which keeps right-aligned numbers off
                ' the cell edge.
                Case "%"
                    tb.Margin = New Thickness(0, 0, GetThickness(10), 0)
                Case "|"

                    ' MUST BE LAST ONE --- WILL BLANK REST OF PARAMETERS

                    ' MUST HAVE A DEFINED HEIGHT IN ORDER TO WORK

                    tb.Measure(New Size(GetFontWidth(GetFontSize(size, False), Text), GetFontHeight(GetFontSize(size, False))))
                    ' Half of the spare height goes above the text. Example: RowH 24 and a
                    ' measured height of 17 give (24-17)/2 = 3.5, which rounds to 4. With RowH
                    ' left at its default of 0, the pad clamps to 0 and the block's height becomes
                    ' 0.
                    Dim iHigh As Integer = tb.DesiredSize.Height
                    Dim iPad As Integer = ((RowH - iHigh) / 2)
                    If iPad < 0 Then iPad = 0
                    tb.Padding = New Thickness(0, iPad, 0, 0)
                    tb.Height = RowH
                    tb.HorizontalAlignment = HorizontalAlignment.Stretch
                    tb.VerticalAlignment = VerticalAlignment.Center
            End Select
        Next

        ' Only one wrapper is used even if the note holds several of these characters: "," wins
        ' over "=", which wins over "*". The wrapper, not the text block, becomes the grid child.
        If InStr(note, ",") > 0 Then
            ' "," frames the cell span with a 2-unit dark red outline with rounded corners,
            ' stretched over the span.
            Dim border As New Controls.Border
            border.Background = Media.Brushes.Transparent
            border.BorderBrush = Media.Brushes.DarkRed
            border.BorderThickness = New Thickness(2)
            border.CornerRadius = New CornerRadius(10)
            border.VerticalAlignment = Windows.VerticalAlignment.Stretch
            border.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
            Controls.Grid.SetColumnSpan(border, ColSpan)
            Controls.Grid.SetColumn(border, col)
            Controls.Grid.SetRowSpan(border, RowSpan)
            Controls.Grid.SetRow(border, row)
            border.Child = tb
            border.Margin = New Thickness(2, 0, 2, 0)
            g.Children.Add(border)
        ElseIf InStr(note, "=") > 0 Then
            ' "=" gives a thin black, left-aligned box one eighth as wide as glSeasonW's current
            ' ActualWidth, so 800 gives 100. Before glSeasonW has been laid out its ActualWidth is
            ' 0, and the box gets width 0.
            Dim border As New Controls.Border
            border.Background = Media.Brushes.Transparent
            border.BorderBrush = Media.Brushes.Black
            border.BorderThickness = New Thickness(1)
            border.CornerRadius = New CornerRadius(2)
            border.VerticalAlignment = Windows.VerticalAlignment.Stretch
            border.HorizontalAlignment = Windows.HorizontalAlignment.Left
            border.SnapsToDevicePixels = True
            border.Width = glSeasonW.ActualWidth / 8
            Controls.Grid.SetColumnSpan(border, ColSpan)
            Controls.Grid.SetColumn(border, col)
            Controls.Grid.SetRowSpan(border, RowSpan)
            Controls.Grid.SetRow(border, row)
            border.Child = tb
            border.Margin = New Thickness(2, 1, 2, 0)
            g.Children.Add(border)
        ElseIf InStr(note, "*") > 0 Then
            Dim border As New Controls.Border
            border.Background = Media.Brushes.Transparent
            border.BorderBrush = glGlobal.fBrush
            border.BorderThickness = New Thickness(1)
            border.CornerRadius = New CornerRadius(2)
            border.VerticalAlignment = Windows.VerticalAlignment.Stretch
            border.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
            border.SnapsToDevicePixels = True
            Controls.Grid.SetColumnSpan(border, ColSpan)
            Controls.Grid.SetColumn(border, col)
            Controls.Grid.SetRowSpan(border, RowSpan)
            Controls.Grid.SetRow(border, row)
            border.Child = tb
            border.Margin = New Thickness(GetThickness(1))
            g.Children.Add(border)
        Else
            g.Children.Add(tb)
        End If

        ' Handlers attach to the text block itself even when it sits inside a wrapper, so a
        ' wrapper's frame and margin do not trigger them. Every case that wires a handler also
        ' shows the hand cursor. Link 0, Link 18 and any value without a case add neither. Select
        ' Case matches by value, so 123 listed after 999 still matches.
        Select Case Link
            Case -5
                AddHandler tb.MouseDown, AddressOf Display_Team_Comparison.OnTeamEdit_Click
                tb.Cursor = Input.Cursors.Hand
            Case -4
                AddHandler tb.MouseDown, AddressOf Display_About.OnPadres_Click
                tb.Cursor = Input.Cursors.Hand
            Case -3
                AddHandler tb.MouseDown, AddressOf Display_About.OnDraranix_Click
                tb.Cursor = Input.Cursors.Hand
            Case -2
                AddHandler tb.MouseDown, AddressOf Display_About.OnDataDir_Click
                tb.Cursor = Input.Cursors.Hand
            Case -1
                AddHandler tb.MouseDown, AddressOf Display_About.OnProgramDir_Click
                tb.Cursor = Input.Cursors.Hand
            Case 0
            Case 1
                ' Links 1 and 100 stay plain text while glGlobal.TeamFromGame is True: no handler
                ' and no hand cursor.
                If glGlobal.TeamFromGame = False Then
                    AddHandler tb.MouseDown, AddressOf Display_Team.Team_Click
                    ' When the tag contains a colon anywhere, its first two characters are
                    ' dropped, so a tag such as "2:15" becomes "15" before the handler reads it.
                    If InStr(tb.Tag, ":") <> 0 Then tb.Tag = Right(tb.Tag, Len(tb.Tag) - 2)
                    tb.Cursor = Input.Cursors.Hand
                End If
            Case 2
                AddHandler tb.MouseDown, AddressOf Display_BoxScore.BoxScore_Click
                tb.Cursor = Input.Cursors.Hand
            Case 3
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.PlayerEdit_Click
                tb.Cursor = Input.Cursors.Hand
            Case 4
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.RBRPG_Click
                tb.Cursor = Input.Cursors.Hand
            Case 5
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.RBCPG_Click
                tb.Cursor = Input.Cursors.Hand
            Case 6
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.KFG_Click
                tb.Cursor = Input.Cursors.Hand
            Case 7
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.KXP_Click
                tb.Cursor = Input.Cursors.Hand
            Case 8
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.KKO_Click
                tb.Cursor = Input.Cursors.Hand
            Case 9
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.PAtt_Click
                tb.Cursor = Input.Cursors.Hand
            Case 10
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.KRAtt_Click
                tb.Cursor = Input.Cursors.Hand
            Case 11
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.PRAtt_Click
                tb.Cursor = Input.Cursors.Hand
            Case 12
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.RBI_Click
                tb.Cursor = Input.Cursors.Hand
            Case 13
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.RBO_Click
                tb.Cursor = Input.Cursors.Hand
            Case 14
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.RBFumble_Click
                tb.Cursor = Input.Cursors.Hand
            Case 15
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.OffPos_Click
                tb.Cursor = Input.Cursors.Hand
            Case 16
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.OffStarter_Click
                tb.Cursor = Input.Cursors.Hand
            Case 17
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.OffStar_Click
                tb.Cursor = Input.Cursors.Hand
            Case 18
            Case 19
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.DefStarter_Click
                tb.Cursor = Input.Cursors.Hand
            Case 20
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.DefStar_Click
                tb.Cursor = Input.Cursors.Hand
            Case 21
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.DefRunDef_Click
                tb.Cursor = Input.Cursors.Hand
            Case 22
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.DefPCDef_Click
                tb.Cursor = Input.Cursors.Hand
            Case 23
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.DefLPCDef_Click
                tb.Cursor = Input.Cursors.Hand
            Case 24
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.DefIntDef_Click
                tb.Cursor = Input.Cursors.Hand
            Case 25
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.DefSackDef_Click
                tb.Cursor = Input.Cursors.Hand
            Case 26
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.OffRunDef_Click
                tb.Cursor = Input.Cursors.Hand
            Case 27
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.OffPRDef_Click
                tb.Cursor = Input.Cursors.Hand
            Case 28
                AddHandler tb.MouseDown, AddressOf Display_Team_FullEdit.TeStadium_Click
                tb.Cursor = Input.Cursors.Hand
            Case 29
                AddHandler tb.MouseDown, AddressOf Display_Team_Comparison.TeamComp_Click
                tb.Cursor = Input.Cursors.Hand
            Case 30
                AddHandler tb.MouseDown, AddressOf Display_Trades.Trade_Click
                tb.Cursor = Input.Cursors.Hand
            Case 31
                AddHandler tb.MouseDown, AddressOf Display_Enc_Team_ByOpp.EncByOpp_Click
                tb.Cursor = Input.Cursors.Hand
            Case 32
                AddHandler tb.MouseDown, AddressOf Display_Enc_Coach_ByOpp.EncCoachByOpp_Click
                tb.Cursor = Input.Cursors.Hand
            Case 77
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.QBATT_Click
                tb.Cursor = Input.Cursors.Hand
            Case 99
                tb.Cursor = Input.Cursors.Hand
                AddHandler tb.MouseDown, AddressOf Engine_Playcall.PlayCall_Click
            Case 100
                If glGlobal.TeamFromGame = False Then
                    ' Player_Click in this module reads the player id from this block's Tag.
                    AddHandler tb.MouseDown, AddressOf Player_Click
                    tb.Cursor = Input.Cursors.Hand
                End If
            Case 101
                AddHandler tb.MouseDown, AddressOf Engine_Playcall.Formation_QB
                tb.Cursor = Input.Cursors.Hand
            Case 102
                AddHandler tb.MouseDown, AddressOf Engine_Playcall.Formation_Punter
                tb.Cursor = Input.Cursors.Hand
            Case 103
                AddHandler tb.MouseDown, AddressOf Engine_Playcall.Formation_Kicker
                tb.Cursor = Input.Cursors.Hand
            Case 104
                AddHandler tb.MouseDown, AddressOf Engine_Playcall.Formation_XPKicker
                tb.Cursor = Input.Cursors.Hand
            Case 105
                AddHandler tb.MouseDown, AddressOf Display_Enc_Summary_Leaders.EncPlayer_Click
                tb.Cursor = Input.Cursors.Hand
            Case 106
                AddHandler tb.MouseDown, AddressOf Display_Enc_Summary_Leaders.EncCoach_Click
                tb.Cursor = Input.Cursors.Hand
            Case 107
                AddHandler tb.MouseDown, AddressOf Display_Enc_Summary_Leaders.EncTeam_Click
                tb.Cursor = Input.Cursors.Hand
            Case 666
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.InjSkill_Click
                tb.Cursor = Input.Cursors.Hand
            Case 667
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.InjNonSkill_Click
                tb.Cursor = Input.Cursors.Hand
            Case 999
                tb.Cursor = Input.Cursors.Hand
                AddHandler tb.MouseDown, AddressOf Display_TeamRoster.Draft_Trade_Click
            Case 123
                AddHandler tb.MouseDown, AddressOf Display_EncPlayers.EncPlog_Click
                tb.Cursor = Input.Cursors.Hand
        End Select

        ' A tooltip is built only when a tip is given and the user's tooltip option is on;
        ' otherwise the block has none.
        If Tip <> "" Then
            If glUserOpt.ToolTips = True Then tb.ToolTip = GetToolTipNew(Tip)
        End If
    End Sub

    ''' <summary>
    ''' Adds an editable bold text box at the bottom left of a grid cell, in skin colours. Width is
    ''' only the minimum width, while a positive ActWidth fixes the width outright. bLeft picks left
    ''' or right alignment of the text inside the box.
    ''' </summary>
    Public Sub AddGridTextBox(ByVal g As Controls.Grid, ByVal Text As String, ByVal Width As Integer, ByVal bLeft As Boolean, ByVal iRow As Integer, ByVal iCol As Integer, Optional ByVal ActWidth As Integer = 0, Optional ByVal Note As String = "", Optional ByVal Tag As String = "")
        Dim TB As New Controls.TextBox
        TB.Background = New Media.SolidColorBrush(glSkin.Back_VD)
        TB.Foreground = New Media.SolidColorBrush(glSkin.Fore)
        TB.VerticalAlignment = VerticalAlignment.Bottom
        TB.HorizontalAlignment = HorizontalAlignment.Left
        Controls.Grid.SetRow(TB, iRow)
        Controls.Grid.SetColumn(TB, iCol)
        TB.FontSize = GetFontSize(16, False)
        TB.Tag = Tag
        If bLeft Then
            TB.HorizontalContentAlignment = HorizontalAlignment.Left
        Else
            TB.HorizontalContentAlignment = HorizontalAlignment.Right
        End If
        ' The scaled 5-unit margin on every side keeps the box off neighbouring cells.
        TB.Margin = New Thickness(GetThickness(5))
        If ActWidth > 0 Then TB.Width = ActWidth
        TB.Text = Text
        TB.MinWidth = Width
        TB.FontWeight = FontWeights.Bold
        g.Children.Add(TB)

    End Sub

    ''' <summary>
    ''' Returns the pixel height, rounded up, of the letter "A" in Verdana at Size. The "|" layouts
    ''' in AddBorderTB and AddGridTB use it as the height to measure against. The fixed en-US
    ''' culture and left-to-right direction give the same result whatever the user's locale.
    ''' </summary>
    Public Function GetFontHeight(ByVal Size As Integer) As Integer

        Dim lFT As Media.FormattedText
        lFT = New Media.FormattedText _
                      ("A", _
                      Globalization.CultureInfo.GetCultureInfo("en-us"), _
                      Windows.FlowDirection.LeftToRight, _
                      New Media.Typeface("Verdana"), _
                      Size, _
                      Media.Brushes.Black)
        Return Math.Ceiling(lFT.Height)

    End Function

    ''' <summary>
    ''' Returns the pixel width of s in Verdana at Size, rounded up, so 57.2 becomes 58. Without s
    ''' it measures the eight-character sample "888888.0"; the "|" layouts pass their own text
    ''' instead.
    ''' </summary>
    Public Function GetFontWidth(ByVal Size As Integer, Optional ByVal s As String = "888888.0") As Integer

        Dim lFT As Media.FormattedText
        lFT = New Media.FormattedText _
                      (s, _
                      Globalization.CultureInfo.GetCultureInfo("en-us"), _
                      Windows.FlowDirection.LeftToRight, _
                      New Media.Typeface("Verdana"), _
                      Size, _
                      Media.Brushes.Black)
        Return Math.Ceiling(lFT.Width)

    End Function

    ''' <summary>
    ''' Appends a row, then draws a horizontal line in the row that was last before the call, on its
    ''' bottom edge or, with bTop, its top edge. Example: with 3 rows, a fourth is added and the
    ''' line goes in row index 1 less than the new count, 2, the old last row. The grid must already
    ''' have at least one row.
    ''' </summary>
    Public Sub AddGridLine(ByVal g As Controls.Grid, Optional ByVal bTop As Boolean = False)
        AddGridRow(g, 0)
        Dim l As New Shapes.Line
        g.Children.Add(l)
        Controls.Grid.SetRow(l, g.RowDefinitions.Count - 2)
        l.Margin = New Thickness(GetThickness(10), GetThickness(2), GetThickness(2), GetThickness(10))
        l.HorizontalAlignment = HorizontalAlignment.Stretch
        ' The grid clamps a span of 100 to the columns that exist, so the line crosses the full
        ' width whatever the column count.
        Controls.Grid.SetColumnSpan(l, 100)
        l.Stroke = New Media.SolidColorBrush(glSkin.Back_L)
        l.StrokeThickness = GetThickness(1)
        ' With Stretch set to Fill, the segment from X1 0 to X2 1 is scaled to the line's laid-out
        ' width, so the 1 gives only the direction, not a length.
        l.Stretch = Media.Stretch.Fill
        l.X2 = 1
        l.VerticalAlignment = VerticalAlignment.Bottom
        If bTop Then l.VerticalAlignment = VerticalAlignment.Top
    End Sub

    ''' <summary>
    ''' Wipes the grid's rows, columns and children, then builds iRow rows and iCol columns. A
    ''' positive Height gives each row that fixed pixel height; otherwise rows keep the default
    ''' equal star share. Anything added earlier is gone, so this must run before the Add helpers
    ''' for the same grid.
    ''' </summary>
    Public Sub SetGrid(ByVal g As Controls.Grid, ByVal iRow As Integer, ByVal iCol As Integer, Optional ByVal Height As Single = 0, Optional ByVal sWidth As String = "")
        Dim I As Integer
        Dim nRow As Controls.RowDefinition
        Dim nCol As Controls.ColumnDefinition
        g.RowDefinitions.Clear()
        g.ColumnDefinitions.Clear()
        g.Children.Clear()

        For I = 1 To iRow
            nRow = New Controls.RowDefinition
            If Height > 0 Then nRow.Height = New Windows.GridLength(Height)
            g.RowDefinitions.Add(nRow)
        Next

        For I = 1 To iCol
            nCol = New Controls.ColumnDefinition
            ' Each column takes one character of sWidth as its star weight, so "2113" gives 2*,
            ' 1*, 1*, 3*. Only single digits work. A missing or non-digit character gives Val 0,
            ' which means a zero-width column. Leaving sWidth out gives every column 1*.
            If sWidth = "" And iCol > 0 Then sWidth = StrDup(iCol, "1")
            nCol.Width = New Windows.GridLength(Val(Mid(sWidth, I, 1)), Windows.GridUnitType.Star)
            g.ColumnDefinitions.Add(nCol)
        Next

    End Sub

    ''' <summary>
    ''' Returns a bold, centred label with no margin or padding. When bHigh is True, the text takes
    ''' the skin's dark background colour instead of the normal foreground.
    ''' </summary>
    Public Function AddBorderLabel(ByVal Text As String, ByVal bHigh As Boolean, ByVal Size As Integer) As Controls.Label

        Dim tBL As New Controls.Label
        With tBL
            .Content = Text
            .Margin = New Thickness(0)
            .Padding = New Thickness(0)
            .FontSize = GetFontSize(Size, False)
            .FontWeight = FontWeights.Bold
            .Background = Media.Brushes.Transparent
            .HorizontalAlignment = Windows.HorizontalAlignment.Center
            .VerticalAlignment = Windows.VerticalAlignment.Top
            If bHigh Then
                .Foreground = New Media.SolidColorBrush(glSkin.Back_D)
            Else
                .Foreground = New Media.SolidColorBrush(glSkin.Fore)
            End If
        End With

        Return tBL
    End Function

    ''' <summary>
    ''' Applies skin colour, scaled size and weight to an existing run. bHigh picks the highlight
    ''' colour. The letters "B" and "I" anywhere in Note add bold and italic, so "IB" and "BI" act
    ''' the same. Tag is copied onto the run.
    ''' </summary>
    Public Sub SetRunFormat(ByRef Run As Documents.Run, Optional ByVal Note As String = "", Optional ByVal bHigh As Boolean = False, Optional ByVal iClick As Integer = 0, Optional ByVal Tag As String = "", Optional ByVal iSize As Integer = 16)
        With Run
            If bHigh Then
                .Foreground = New Media.SolidColorBrush(glSkin.High)
            Else
                .Foreground = New Media.SolidColorBrush(glSkin.Fore)
            End If
            If InStr(Note, "B") > 0 Then .FontWeight = FontWeights.Bold
            If InStr(Note, "I") > 0 Then .FontStyle = FontStyles.Italic
            .FontSize = GetFontSize(iSize, False)
            .Tag = Tag

        End With
    End Sub

    ''' <summary>
    ''' Handles clicks on Link 100 text blocks. It marks the event handled so that MouseDown
    ''' handlers on parent elements do not also run, then stores the player id from the sender's Tag
    ''' and shows the player screen. The id has to be set before DisplayPlayer runs. Val turns a
    ''' non-numeric tag into 0.
    ''' </summary>
    Sub Player_Click(ByVal sender As Object, ByVal e As Input.MouseButtonEventArgs)
        e.Handled = True
        glGlobal.pUID = Val(sender.Tag)
        DisplayPlayer(1)
        HideShow(20)

    End Sub

    ''' <summary>
    ''' Hover effect for runs, paired with Run_Leave, which undoes it. The sender must be a Run, or
    ''' the assignment throws.
    ''' </summary>
    Public Sub Run_Enter(ByVal sender As Object, ByVal e As Input.MouseEventArgs)
        e.Handled = True
        Dim QB As Documents.Run = sender
        QB.TextDecorations = TextDecorations.Underline
        QB.FontStyle = FontStyles.Italic

    End Sub

    ''' <summary>
    ''' Resets to no decoration and normal style rather than to the earlier state, so a run made
    ''' italic by SetRunFormat loses its italic once the pointer leaves.
    ''' </summary>
    Public Sub Run_Leave(ByVal sender As Object, ByVal e As Input.MouseEventArgs)
        e.Handled = True
        Dim QB As Documents.Run = sender
        QB.TextDecorations = Nothing
        QB.FontStyle = FontStyles.Normal

    End Sub

    ''' <summary>
    ''' Draws a divider as a border 2 units high whose only visible edge is its 1-pixel top. Aligned
    ''' to the bottom of the cell, the line sits just above the cell's bottom edge across iColSpan
    ''' columns. Margin is only tested for being positive: any positive value gives the same scaled
    ''' 10-unit side insets, and 0 or less gives none.
    ''' </summary>
    Public Sub AddGridBorderLine(ByVal g As Controls.Grid, ByVal iRow As Integer, ByVal iCol As Integer, ByVal iColSpan As Integer, Optional ByVal Margin As Integer = 10)
        Dim bL As New Controls.Border
        bL.BorderBrush = New Media.SolidColorBrush(glSkin.Back_L)
        bL.BorderThickness = New Thickness(0, 1, 0, 0)
        bL.Height = 2
        bL.VerticalAlignment = Windows.VerticalAlignment.Bottom
        bL.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
        If Margin > 0 Then
            bL.Margin = New Thickness(GetThickness(10), 0, GetThickness(10), 0)
        End If
        g.Children.Add(bL)
        Controls.Grid.SetRow(bL, iRow)
        Controls.Grid.SetColumn(bL, iCol)
        Controls.Grid.SetColumnSpan(bL, iColSpan)
    End Sub

    ''' <summary>
    ''' Frames one cell span with a thick scaled outline and a transparent inside, so the content
    ''' stays visible. It is added when called, so it draws over any children already in that cell.
    ''' </summary>
    Public Sub HighlightBorder(ByVal g As Controls.Grid, ByVal iRow As Integer, ByVal iCol As Integer, ByVal brush As Media.Brush, Optional ByVal ColSpan As Integer = 1)
        Dim bL As New Controls.Border
        bL.BorderBrush = brush
        bL.Background = Media.Brushes.Transparent
        bL.BorderThickness = New Thickness(GetThickness(3))
        bL.VerticalAlignment = Windows.VerticalAlignment.Stretch
        bL.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
        bL.Margin = New Thickness(GetThickness(1))
        g.Children.Add(bL)
        Controls.Grid.SetColumnSpan(bL, ColSpan)
        Controls.Grid.SetRow(bL, iRow)
        Controls.Grid.SetColumn(bL, iCol)
    End Sub

End Module
