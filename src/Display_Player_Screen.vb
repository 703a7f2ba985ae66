' Builds the player detail screen in the season window: a header tinted with the team colour,
' showing the picture, team logo, name and ranked stat boxes, plus a three-item menu, and a body
' that shows either a per-team summary or game-by-game logs. Everything is keyed on the shared
' selection glGlobal.pUID. GetPlayerTeam resolves glGlobal.pTeam from it before the header reads
' team colours, and glGlobal.PlayerMenu (1 summary, 2 and 3 logs) chooses the body. A menu click
' sets PlayerMenu, then redraws the header, the menu and the body in that order. Figures come from
' season records in glPStats, real stats summed from the player and defence tables, and per-game
' rows that fLoad_GA makes available in glGA(0).
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Module Display_Player_Screen
    Dim mStatsP() As Single                 'Stats array
    Dim mScreenFrom As Integer              'Screen I dont know
    ''' <summary>
    ''' Rebuilds the menu strip from nothing on every call. The item whose zero-based index equals
    ''' glGlobal.PlayerMenu - 1 is drawn as selected, so PlayerMenu must already hold the new
    ''' choice. Each item is passed i + 1 as text, and the Close button is appended after the three
    ''' items.
    ''' </summary>
    Public Sub DisplayPlayerMenu()

        Dim strP() As String
        ' Splitting on "*" yields three labels, so UBound is 2 and the texts passed are "1", "2"
        ' and "3", which match the cases in ShowPlayerMenu.
        strP = Split("Summary*Game Logs Off/Def*Game Logs ST", "*")
        glSeasonW.stk_PlayerMenu.Children.Clear()
        For i = 0 To UBound(strP)
            glSeasonW.stk_PlayerMenu.Children.Add(MenuBorder(Format(i + 1, ""), strP(i), i = glGlobal.PlayerMenu - 1, "PLAYER", glSeasonW.ActualWidth / 10, 0, False))
        Next
        glSeasonW.stk_PlayerMenu.Children.Add(AddButton(" Close ", "1", 2000, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))

    End Sub
    ''' <summary>
    ''' Returns to whichever screen was stored in glGlobal.LastScreenHold before this one opened.
    ''' </summary>
    Public Sub Player_Close()
        'close the screen
        Call HideShow(glGlobal.LastScreenHold)
    End Sub
    ''' <summary>
    ''' Marking the event handled stops the routed mouse event from bubbling to parent elements, so
    ''' a click is processed once.
    ''' </summary>
    Public Sub PlayerMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        'the user has clicked on the players Screen Menu
        e.Handled = True

        Dim TheID As Integer
        ' Val turns the element's Tag into the menu id. A non-numeric Tag gives 0, which matches
        ' no case in ShowPlayerMenu, so only the header and menu get redrawn.
        TheID = Val(CType(sender, FrameworkElement).Tag)
        DisplayPlayer(TheID)
    End Sub
    ''' <summary>
    ''' Stores the menu choice first, because both the menu highlight and the body selection read
    ''' glGlobal.PlayerMenu. The header is rebuilt every time, and this also refreshes
    ''' glGlobal.pTeam.
    ''' </summary>
    Public Sub DisplayPlayer(ByVal ID As Integer)
        'Display the players details
        glGlobal.PlayerMenu = ID
        Call DisplayPlayerHeader()
        Call ShowPlayerMenu()

    End Sub
    ''' <summary>
    ''' Shows the wait cursor while the menu and body are rebuilt, then restores the default cursor.
    ''' </summary>
    Public Sub ShowPlayerMenu()
        ' show the correct menu set on the screen

        Mouse.OverrideCursor = Cursors.Wait

        'sets up the player menu
        Call DisplayPlayerMenu()

        Select Case glGlobal.PlayerMenu
            Case 1
                'show player Summary
                Call ShowPlayerSummary()
            ' Menu 2 passes 1 to ShowPlayerLog for the offence/defence columns, and menu 3 passes
            ' 2 for the special-teams columns.
            Case 2, 3
                'showing the players game logs
                Call ShowPlayerLog(glGlobal.PlayerMenu - 1)
        End Select


        Mouse.OverrideCursor = Nothing
        Exit Sub

    End Sub
    ''' <summary>
    ''' Rebuilds the whole header panel. It resolves the team, paints a gradient from the team
    ''' colour, adds the picture and name column on the left and the logo on the right, then appends
    ''' up to ten stat boxes. Each box shows a label, the player's value and a rank against the
    ''' other glPStats entries.
    ''' </summary>
    Public Sub DisplayPlayerHeader()
        'Show the current players image head display
        'pic, name,position, rank,
        Dim ii As Integer = 0

        ' UDB supplies only the first and last name shown in P0.
        Dim UDB As c_UIDDB = glUIDDB(glGlobal.pUID)

        ' Must run before the colour lookup below, which indexes glTeamDB with glGlobal.pTeam. If
        ' no team is found, pTeam is 0 and entry 0 is read.
        GetPlayerTeam()
        Dim Col As Long = glTeamDB(glGlobal.pTeam).BColour(1)

        ' The fRGB helpers split the single Long colour into the three byte channels that
        ' Color.FromRgb needs.
        Dim StartColor As Color = Color.FromRgb(fRGB_R(Col), fRGB_G(Col), fRGB_B(Col))
        ' The brush uses relative coordinates, so (0,0) to (1,0) runs the gradient left to right
        ' across the header, fading from the team colour to transparent.
        Dim pStart As System.Windows.Point
        pStart.X = 0.0
        pStart.Y = 0.0
        Dim pEnd As System.Windows.Point
        pEnd.X = 1
        pEnd.Y = 0.0

        glSeasonW.g_Player_Header.Background = New LinearGradientBrush(StartColor, Colors.Transparent, pStart, pEnd)

        ' The header is refilled on every menu click, so old children must be removed or the
        ' pictures and boxes would pile up.
        glSeasonW.g_Player_Header.Children.Clear()


        ' The main border takes the same team colour at 25% opacity as a light tint.
        glSeasonW.bdr_Main.Background = New SolidColorBrush(StartColor)
        glSeasonW.bdr_Main.Background.Opacity = 0.25

        ' P2 holds, left to right in the order added: the picture, the name column P0, and then
        ' each stat box.
        Dim P2 As New StackPanel
        P2.Orientation = Orientation.Horizontal
        Grid.SetRowSpan(P2, 4)
        glSeasonW.g_Player_Header.Children.Add(P2)

        Dim TheUri As String
        TheUri = fGetPPic(glGlobal.pUID, glGlobal.pTeam)
        ' An empty path means no picture. Any failure while building the URI or image shows a
        ' message, and the rest of the header is still built.
        If TheUri <> "" Then
            Try
                Dim Img As New Image
                Dim source As New BitmapImage(New Uri(TheUri))

                With Img
                    .Source = source
                    .HorizontalAlignment = Windows.HorizontalAlignment.Left
                    .VerticalAlignment = Windows.VerticalAlignment.Stretch
                    .Margin = New Thickness(5, 2, 10, 2)
                    P2.Children.Add(Img)
                End With
            Catch
                MsgBox("Error with picture " & TheUri)
            End Try
        End If


        ' P1 is right-aligned in column 3 of the header grid and holds only the team logo.
        Dim P1 As New StackPanel
        Grid.SetRowSpan(P1, 4)
        Grid.SetColumn(P1, 3)
        glSeasonW.g_Player_Header.Children.Add(P1)
        P1.Orientation = Orientation.Horizontal
        P1.HorizontalAlignment = Windows.HorizontalAlignment.Right

        ' P0 gets a minimum width of one seventh of the window, so the name column keeps its
        ' space. It is added to P2 after the picture so the text sits to the picture's right.
        Dim P0 As New StackPanel
        P0.Orientation = Orientation.Vertical
        P0.MinWidth = glSeasonW.ActualWidth / 7
        Grid.SetColumn(P0, 1)
        Grid.SetRowSpan(P0, 4)
        P2.Children.Add(P0)

        ' An empty path skips the logo.
        TheUri = fGetTeamLogo(glGlobal.pTeam, False)
        If TheUri <> "" Then

            Dim source As New BitmapImage(New Uri(TheUri))
            Dim Img As New Image
            With Img
                .Source = source
                .HorizontalAlignment = Windows.HorizontalAlignment.Right
                .VerticalAlignment = Windows.VerticalAlignment.Stretch
                .Margin = New Thickness(5, 2, 10, 2)
                Grid.SetRowSpan(Img, 4)
                Grid.SetColumn(Img, 4)
                P1.Children.Add(Img)
            End With
        End If


        ' The first line is the trimmed first and last name, the second the team/year text. The
        ' style codes are passed through to AddStkTB.
        Call AddStkTB(P0, Trim(UDB.cName) & " " & Trim(UDB.sName), 0, "LBIA", "")
        Call AddStkTB(P0, Trim(fGetYearTeam(glGlobal.pTeam, False, False)), 0, "L", "")

        ' strP is read two digits at a time to give ten glPStats column indexes, one per box. Pair
        ' i covers characters 2i-1 and 2i, so i = 3 reads characters 5 and 6. A pair that reads as
        ' 0 selects the combined value built below.
        Dim strP As String = "04117900696064332024"
        For i = 1 To 10


            Dim Q As Integer = Val(Mid(strP, 1 + 2 * (i - 1), 2))
            Dim B As New Border
            Dim q1 As Integer = 0
            With B
                .BorderBrush = Brushes.Black
                .BorderThickness = New Thickness(1)
                .Margin = New Thickness(5, 2, 10, 2)
                ' Each box is one twentieth of the window width wide.
                .Width = glSeasonW.ActualWidth / 20

                Dim G As New Grid

                G.RowDefinitions.Add(New RowDefinition)
                G.RowDefinitions.Add(New RowDefinition)
                G.RowDefinitions.Add(New RowDefinition)
                .Child = G

                Dim Str As String = ""

                Dim V As Integer = 0
                Dim C As Integer = -1
                ' Boxes are built only for players with a season stat record. StatID 0 means none,
                ' and then the header ends after the name lines.
                If glUIDDB(glGlobal.pUID).StatID > 0 Then

                    ' When Q is 0 the value is Data(37) * 3 + Data(49), the same combination the
                    ' special-teams log shows under PTS. For example, 4 and 10 give 22.
                    If Q = 0 Then
                        V = glPStats(glUIDDB(glGlobal.pUID).StatID).Data(37) * 3 + glPStats(glUIDDB(glGlobal.pUID).StatID).Data(49)
                    Else
                        V = glPStats(glUIDDB(glGlobal.pUID).StatID).Data(Q)
                    End If
                    ' A box is added to P2 only when the value is positive, so categories where
                    ' the player has nothing do not appear.
                    If V > 0 Then

                        P2.Children.Add(B)
                        ' The label string is split into fixed 4-character slices. i = 1 takes
                        ' characters 1 to 4, giving "PASS", and i = 8 takes characters 29 to 32,
                        ' giving "TKL " trimmed to "TKL".
                        AddGridTB(G, Trim(Mid("PASSRUSHREC KICKPUNTKR  PR  TKL INT SACK", 1 + (i - 1) * 4, 4)), Brushes.White, 0, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
                        Str = Format(V, "")
                        AddGridTB(G, Str, Brushes.White, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
                        Str = ""
                        ' Ranks the value over every glPStats entry from index 1 whose Data(1) is
                        ' 0. q1 counts entries at or above V, and C counts entries equal to V. C
                        ' starts at -1, so the player's own equal entry is not counted as a tie
                        ' when it is among those scanned.
                        For p = 1 To glPStats.Count - 1
                            If glPStats(p).Data(1) = 0 Then
                                If Q = 0 Then
                                    If glPStats(p).Data(37) * 3 + glPStats(p).Data(49) >= V Then
                                        q1 += 1
                                        If glPStats(p).Data(37) * 3 + glPStats(p).Data(49) = V Then
                                            C += 1
                                        End If
                                    End If
                                Else
                                    If glPStats(p).Data(Q) >= V Then
                                        q1 += 1
                                        If glPStats(p).Data(Q) = V Then
                                            C += 1
                                        End If
                                    End If
                                End If
                            End If
                        Next


                        ' A positive C means other entries share the value, and the rank is
                        ' prefixed with "t ".
                        If C > 0 Then
                            Str = "t "
                        End If

                        ' Example: 4 entries are at or above V and 3 of them equal V, including
                        ' the player. Then q1 = 4 and C = 2, giving rank 2 shown as "t " plus
                        ' fGetTH(2). With 2 entries above and no other equal entry, q1 = 3 and C =
                        ' 0, giving 3 with no prefix.
                        Str = Str & fGetTH(Math.Abs(q1 - C))
                        AddGridTB(G, Str, Brushes.White, 2, 0, "CBI", 16, 1, 1, "", "", 0, 0, 0)

                    End If
                End If
            End With
        Next


    End Sub
    ''' <summary>
    ''' Resolves glGlobal.pTeam by falling back through sources until one gives a non-zero team. The
    ''' order is: the stat team slots, an offence row with GIn 0, a defence row with GIn 0, then any
    ''' offence row, then any defence row. If none matches, pTeam stays 0.
    ''' </summary>
    Public Sub GetPlayerTeam()
        'Gets the PLayers Team Id 
        glGlobal.pTeam = 0

        ' The loop never exits early, so the last non-zero slot of the six wins. StatTeam = (12,
        ' 30, 0, 0, 0, 0) gives 30.
        For i = 0 To 5
            With glUIDDB(glGlobal.pUID)
                If .StatTeam(i) > 0 Then
                    glGlobal.pTeam = .StatTeam(i)
                End If
            End With
        Next

        ' Takes the first offence row for this player whose GIn is 0.
        If glGlobal.pTeam = 0 Then
            'player if person is not playing or has no stats.
            For i = 1 To glPlayersDB.Count - 1
                If glPlayersDB(i).UID = glGlobal.pUID Then
                    If glPlayersDB(i).GIn = 0 Then
                        glGlobal.pTeam = glPlayersDB(i).Team
                        Exit For
                    End If
                End If
            Next
        End If

        ' Same search in the defence table, tried only when the offence table gave nothing.
        If glGlobal.pTeam = 0 Then
            'Defense
            For i = 1 To glDefDB.Count - 1
                If glDefDB(i).UID = glGlobal.pUID Then
                    If glDefDB(i).GIn = 0 Then
                        glGlobal.pTeam = glDefDB(i).Team
                        Exit For
                    End If
                End If
            Next
        End If

        ' Accepts any offence row regardless of GIn. With no Exit For, the last matching row wins.
        If glGlobal.pTeam = 0 Then
            'player if person is not playing or has no stats.
            For i = 1 To glPlayersDB.Count - 1
                If glPlayersDB(i).UID = glGlobal.pUID Then
                    glGlobal.pTeam = glPlayersDB(i).Team
                End If
            Next
        End If


        ' Accepts any defence row. The first match wins here because of the Exit For.
        If glGlobal.pTeam = 0 Then
            'Defense
            For i = 1 To glDefDB.Count - 1
                If glDefDB(i).UID = glGlobal.pUID Then
                    glGlobal.pTeam = glDefDB(i).Team
                    Exit For
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Fills the body with a left column of stat blocks and a right column of highlights. Each
    ''' block is shown only when the player's season record has a non-zero total for that group.
    ''' </summary>
    Public Sub ShowPlayerSummary()
        'Show the players Summary
        glSeasonW.g_Playerstats.Children.Clear()
        SetGrid(glSeasonW.g_Playerstats, 1, 2, 0.0, "32")
        glSeasonW.g_Playerstats.VerticalAlignment = Windows.VerticalAlignment.Top

        Dim p0 As New StackPanel
        Grid.SetColumn(p0, 0)
        Grid.SetRowSpan(p0, 200)
        Grid.SetRow(p0, 0)
        glSeasonW.g_Playerstats.Children.Add(p0)

        ' The empty left column is already in place. Returning here also skips the highlights,
        ' since ShowPlayerHighlights is called only at the end.
        If glUIDDB(glGlobal.pUID).StatID = 0 Then Exit Sub

        With glPStats(glUIDDB(glGlobal.pUID).StatID)

            ' The second argument picks the report layout in glRepReal, and the third is the
            ' divisor ShowPlayerStatLine applies to the header count.
            If .Data(2) > 0 Then
                Call ShowPlayerStatLine(p0, 0, 2)
            End If
            If .Data(10) > 0 Then
                Call ShowPlayerStatLine(p0, 1, 2)
            End If
            If .Data(78) > 0 Then
                Call ShowPlayerStatLine(p0, 2, 2)
            End If

            ' Combined totals such as Data(36) + Data(48) show a block when either part is
            ' non-zero.
            If .Data(36) + .Data(48) > 0 Then
                Call ShowPlayerStatLine(p0, 4, 2)
            End If
            If .Data(53) > 0 Then
                Call ShowPlayerStatLine(p0, 10, 1)
            End If

            If .Data(68) > 0 Then
                Call ShowPlayerStatLine(p0, 5, 2)
            End If

            If .Data(59) > 0 Then
                Call ShowPlayerStatLine(p0, 6, 2)
            End If

            If .Data(63) + .Data(67) > 0 Then
                Call ShowPlayerStatLine(p0, 7, 2)
            End If

            If .Data(15) + .Data(17) > 0 Then
                Call ShowPlayerStatLine(p0, 8, 1)
            End If

            If .Data(112) > 0 Then
                Call ShowPlayerStatLine(p0, 9, 2)
            End If

            If .Data(33) + .Data(20) + .Data(24) > 0 Then
                ' Report 3 is drawn with divisor 1 and iReal 2, which turns on the special column
                ' offsets for codes -48 and -46 in ShowPlayerStatLine.
                Call ShowPlayerStatLine(p0, 3, 1, 2)
            End If


        End With

        Call ShowPlayerHighlights()

    End Sub
    ''' <summary>
    ''' Adds a right-hand column to g_Playerstats, which ShowPlayerSummary has already cleared and
    ''' laid out. It scans best-game categories 6 to 23, ten slots each, and calls AddHighlight for
    ''' every entry held by this player whose game loads.
    ''' </summary>
    Public Sub ShowPlayerHighlights()
        'Show the highlights for the player.

        Dim p1 As New StackPanel
        Grid.SetColumn(p1, 1)
        Grid.SetRowSpan(p1, 200)
        Grid.SetRow(p1, 0)
        p1.VerticalAlignment = Windows.VerticalAlignment.Top
        glSeasonW.g_Playerstats.Children.Add(p1)
        Dim tX As Integer
        For g = 6 To 23
            For tX = 1 To 10
                With glBestGames(tX, g)
                    If .Game > 0 And .id = glGlobal.pUID Then
                        ' Entries whose game fails to load through fLoad_GA are skipped without a
                        ' message.
                        If .Game > 0 And fLoad_GA(.Game, True, 0) Then


                            Call AddHighlight(g, tX, p1, False)

                        End If
                    End If
                End With
            Next
        Next


    End Sub
    ''' <summary>
    ''' Appends one bordered block to stk, with a header row, one or two rows per team slot that has
    ''' stats, and a totals section when more than one team has stats. Column codes come from
    ''' glRepReal(iRep). A positive code reads the season record in glPStats. A zero or negative
    ''' code reads the real stats that GetRealPlayerStatsPlayer sums into aStats.
    ''' </summary>
    Public Sub ShowPlayerStatLine(ByVal stk As StackPanel, ByVal iRep As Integer, Optional ByVal iDiv As Integer = 2, Optional ByVal iReal As Integer = 0)
        'Show the Summary lines for the player
        Dim q As Integer = glSeasonW.ActualHeight / 40
        Dim aStats(70) As Single
        Dim b As New Border
        b.Padding = New Thickness(GetThickness(3))
        b.BorderThickness = New Thickness(GetThickness(4))
        b.CornerRadius = New CornerRadius(GetThickness(2))
        b.Margin = New Thickness(GetThickness(5))
        b.VerticalAlignment = Windows.VerticalAlignment.Top
        b.Background = GetSkinBrushTB()
        b.BorderBrush = New SolidColorBrush(glSkin.Back_VD)
        b.Background.Opacity = 0.5

        stk.Children.Add(b)

        Dim q1 As New Grid
        q1.VerticalAlignment = Windows.VerticalAlignment.Top
        SetGrid(q1, 1, 12, q, "3111111111111")
        b.Child = q1


        Dim Cnt As Integer = 0
        Dim firstGo As Boolean = False
        Dim aY As Integer = 0

        Dim i As Integer = 0
        Dim t, tID As Integer

        ' Walks the same six team slots that GetPlayerTeam reads.
        While i <= 5

            If glUIDDB(glGlobal.pUID).StatTeam(i) > 0 Then

                ' aStats is refilled with the real stats for this slot's team. tID, taken from
                ' StatTeamID, selects the glPStats record for the same team.
                GetRealPlayerStatsPlayer(aStats, (glUIDDB(glGlobal.pUID).StatTeam(i)))
                Cnt += 1
                'Add the Team
                'Add the initial
                t = 0
                tID = glUIDDB(glGlobal.pUID).StatTeamID(i)
                Dim aRep As New c_Rep
                aRep = glRepReal(iRep)

                ' The title and column headings are written once, on the row above the first team.
                If firstGo = False Then
                    firstGo = True
                    Dim asSplit() As String
                    asSplit = Split(aRep.Header(1), "*")
                    AddGridTB(q1, aRep.Title, glGlobal.hbrush, aY, 0, "LB", 16, 1, 1, "", "", 0, 0, 0)

                    ' The heading count is UBound / iDiv - iReal. A header of 9 items (UBound 8)
                    ' with iDiv 2 and iReal 0 gives indexes 0 to 4, so five headings go in columns
                    ' 1 to 5. With iDiv 1 and iReal 2 it gives 0 to 6.
                    For ass As Integer = 0 To UBound(asSplit) / iDiv - iReal
                        AddGridTB(q1, asSplit(ass), glGlobal.hbrush, aY, ass + 1, "RB", 16, 1, 1, "", "", 0, 0, 0)
                    Next

                End If

                ' Each team starts a new grid row labelled with fGetYearTeam for that slot.
                aY = aY + 1
                AddGridRow(q1, q)
                AddGridTB(q1, fGetYearTeam(glUIDDB(glGlobal.pUID).StatTeam(i), False, False), glGlobal.fBrush, aY, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
                ' aRep.Stats holds signed 3-character codes, so its length divided by 3 is the
                ' column count. Val handles the sign: "002-05" gives code 2 for j = 1, which reads
                ' Data(2), and code -5 for j = 2, which reads aStats(5).
                For j As Integer = 1 To Len(aRep.Stats) / 3
                    Dim zz As Integer = Val(Mid(aRep.Stats, 1 + (j - 1) * 3, 3))
                    ' aRep.DP holds one format digit per column, matched by position j.
                    Dim DP As Integer = Val(Mid(aRep.DP, j, 1))
                    Dim V As Single = 0

                    If zz > 0 Then
                        V = glPStats(tID).Data(zz)
                    Else

                        ' The first zero or negative code opens a second row for the same team. t
                        ' becomes half the code count, so those columns restart at the left. With
                        ' 16 codes (length 48), t is 8 and j = 9 lands in column 1.
                        If t = 0 Then
                            t = Len(aRep.Stats) / 6
                            aY = aY + 1
                            AddGridRow(q1, q)
                        End If

                        ' In iReal mode 2, meeting code -48 or -46 changes the offset to 8 or 6.
                        ' The later columns then shift to j - 8 or j - 6.
                        If iReal = 2 And zz = -48 Then
                            t = 8
                        End If
                        If iReal = 2 And zz = -46 Then
                            t = 6
                        End If
                        V = aStats(-zz)
                    End If

                    Dim ss As String = Format(V, "#,###,##0")

                    ' Format digit 0 or missing gives a grouped whole number, 1 gives one decimal,
                    ' and 2 scales by 100 with one decimal (0.456 shows as "45.6"). 3, 4 and 9
                    ' join the value with a second stat at code+1, code-5 or code-1 as "a-b". For
                    ' negative codes the second index is -zz+1, -zz-5 or -zz-1.
                    Select Case DP
                        Case 1
                            ss = Format(V, "#,##0.0")
                        Case 2
                            ss = Format(V * 100, "#,##0.0")
                        Case 3
                            If zz > 0 Then
                                ss = Format(V, "") & "-" & Format(glPStats(tID).Data(zz + 1), "")
                            Else
                                ss = Format(V, "") & "-" & Format(aStats(-zz + 1), "")
                            End If
                        Case 4
                            If zz > 0 Then
                                ss = Format(V, "") & "-" & Format(glPStats(tID).Data(zz - 5), "")
                            Else
                                ss = Format(V, "") & "-" & Format(aStats(-zz - 5), "")
                            End If
                        Case 9
                            If zz > 0 Then
                                ss = Format(V, "") & "-" & Format(glPStats(tID).Data(zz - 1), "")
                            Else
                                ss = Format(V, "") & "-" & Format(aStats(-zz - 1), "")
                            End If
                    End Select

                    If zz = -11 And glUserOpt.College = True Then

                    End If
                    ' A zero result in any of these formats is shown as a dash.
                    If ss = "0" Then ss = "-"
                    If ss = "0-0" Then ss = "-"
                    If ss = "0.0" Then ss = "-"
                    If ss = "0.00" Then ss = "-"

                    Dim pp As String = ""

                    ' Values from real stats get the "I" style added to right alignment.
                    If zz < 0 Then
                        pp = "I"
                    End If

                    AddGridTB(q1, ss, glGlobal.fBrush, aY, j - t, "R" & pp, 16, 1, 1, "", "", 0, 0, 0)
                Next

            End If
            i += 1
        End While


        ' The totals section appears only when at least two team slots had stats. Its header
        ' branch runs only when no team row has written one yet.
        If Cnt > 1 Then

            'totals
            aY = aY + 1
            AddGridRow(q1, q)

            ' Passing team 0 makes GetRealPlayerStatsPlayer sum the real stats across every team
            ' row for the player.
            GetRealPlayerStatsPlayer(aStats, 0)
            Cnt += 1
            'Add the Team
            'Add the initial
            Dim p As Integer = 0
            ' Totals read the player's own StatID record, not a per-team StatTeamID record.
            Dim sID As Integer = glUIDDB(glGlobal.pUID).StatID
            Dim aRep As New c_Rep
            aRep = glRepReal(iRep)

            If firstGo = False Then
                firstGo = True
                aY = aY + 1
                AddGridRow(q1, q)
                Dim asSplit() As String
                asSplit = Split(aRep.Header(1), "*")
                AddGridTB(q1, aRep.Title, glGlobal.hbrush, aY, 0, "LB", 16, 1, 1, "", "", 0, 0, 0)

                For ass As Integer = 0 To UBound(asSplit) / iDiv - iReal
                    AddGridTB(q1, asSplit(ass), glGlobal.hbrush, aY, ass + 1, "RB", 16, 1, 1, "", "", 0, 0, 0)
                Next

            End If
            AddGridTB(q1, "Totals", glGlobal.fBrush, aY, 0, "L", 16, 1, 1, "", "", 0, 0, 0)

            For j As Integer = 1 To Len(aRep.Stats) / 3
                Dim zz As Integer = Val(Mid(aRep.Stats, 1 + (j - 1) * 3, 3))
                Dim DP As Integer = Val(Mid(aRep.DP, j, 1))
                Dim V As Single = 0

                If zz > 0 Then
                    V = glPStats(sID).Data(zz)
                Else

                    ' p plays the same role as t above, starting the real-stat values on a new row
                    ' with the same column offsets.
                    If p = 0 Then
                        p = Len(aRep.Stats) / 6
                        aY = aY + 1
                        AddGridRow(q1, q)
                    End If

                    If iReal = 2 And zz = -48 Then
                        p = 8
                    End If
                    If iReal = 2 And zz = -46 Then
                        p = 6
                    End If
                    V = aStats(-zz)
                End If

                Dim ss As String = Format(V, "#,###,##0")

                Select Case DP
                    Case 1
                        ss = Format(V, "#,##0.0")
                    Case 2
                        ss = Format(V * 100, "#,##0.0")
                    Case 3
                        If zz > 0 Then
                            ss = Format(V, "") & "-" & Format(glPStats(sID).Data(zz + 1), "")
                        Else
                            ss = Format(V, "") & "-" & Format(aStats(-zz + 1), "")
                        End If
                    Case 4
                        If zz > 0 Then
                            ss = Format(V, "") & "-" & Format(glPStats(sID).Data(zz - 5), "")
                        Else
                            ss = Format(V, "") & "-" & Format(aStats(-zz - 5), "")
                        End If
                    Case 9
                        If zz > 0 Then
                            ss = Format(V, "") & "-" & Format(glPStats(sID).Data(zz - 1), "")
                        Else
                            ss = Format(V, "") & "-" & Format(aStats(-zz - 1), "")
                        End If
                End Select

                If zz = -11 And glUserOpt.College = True Then

                End If

                Dim pp As String = ""

                If ss = "0" Then ss = "-"
                If ss = "0-0" Then ss = "-"
                If ss = "0.0" Then ss = "-"
                If ss = "0.00" Then ss = "-"


                If zz < 0 Then
                    pp = "I"
                End If

                ' Totals are drawn with the header brush, which sets them apart from the team
                ' rows.
                AddGridTB(q1, ss, glGlobal.hbrush, aY, j - p, "R" & pp, 16, 1, 1, "", "", 0, 0, 0)
            Next

        End If

    End Sub
    ''' <summary>
    ''' Fills Stats with the player's real stats for team iT, or summed over all teams when iT is 0.
    ''' It then derives ratio fields in place. Offence rows are used when any match, and defence
    ''' rows only otherwise.
    ''' </summary>
    Public Sub GetRealPlayerStatsPlayer(ByRef Stats() As Single, ByVal iT As Integer)
        'Gets the Real Stats for the Player
        ReDim Stats(70)

        Dim DidIt As Boolean = False

        For iTemp1 = 1 To glPlayersDB.Count - 1
            If glPlayersDB(iTemp1).UID = glGlobal.pUID Then
                ' With a specific team, the first matching row is added and the loop stops. With
                ' team 0, every row for the player is added.
                If glPlayersDB(iTemp1).Team = iT Or iT = 0 Then
                    DidIt = True
                    For i = 0 To 70
                        Stats(i) += glPlayersDB(iTemp1).RealStatsT(i)
                    Next
                    If iT <> 0 Then Exit For
                End If
            End If
        Next

        ' The defence table is consulted only when no offence row matched.
        If DidIt = False Then

            For iTemp1 = 1 To glDefDB.Count - 1
                If glDefDB(iTemp1).UID = glGlobal.pUID Then
                    If glDefDB(iTemp1).Team = iT Or iT = 0 Then
                        For i = 0 To 70
                            Stats(i) += glDefDB(iTemp1).RealStatsT(i)
                        Next
                        If iT <> 0 Then Exit For
                    End If
                End If
            Next
        End If

        ' All derived values below are computed only when their denominator is positive, so an
        ' empty record keeps zeros instead of dividing by zero.
        If Stats(2) > 0 Then
            Stats(4) = Stats(3) / Stats(2)
            Stats(6) = Stats(5) / Stats(2)

            Dim aSS(4) As Single
            If glUserOpt.College Then
                aSS(1) = Stats(3) / Stats(2) * 100
                aSS(4) = Stats(5) / Stats(2)
                aSS(2) = Stats(7) / Stats(2) * 100
                aSS(3) = Stats(8) * 100 / Stats(2)
                ' Example with Stats(2) = 20, Stats(3) = 13, Stats(5) = 200, Stats(7) = 2 and
                ' Stats(8) = 1: 65 + 10 * 3.3 - 2 * 5 + 8.4 * 10 = 172.0.
                Stats(11) = CSng(Math.Round(aSS(1) + aSS(2) * 3.3 - 2 * aSS(3) + 8.4 * aSS(4), 1))

            Else
                ' Each of the four parts is clamped to the range 0 to 2.375 before summing.
                aSS(1) = CSng((Stats(3) / Stats(2) * 100 - 30) * 0.05)
                If aSS(1) < 0 Then aSS(1) = 0
                If aSS(1) > 2.375 Then aSS(1) = 2.375

                aSS(2) = CSng((Stats(5) / Stats(2) - 3) * 0.25)
                If aSS(2) < 0 Then aSS(2) = 0
                If aSS(2) > 2.375 Then aSS(2) = 2.375

                aSS(3) = CSng(Stats(7) / Stats(2) * 100 * 0.2)
                If aSS(3) < 0 Then aSS(3) = 0
                If aSS(3) > 2.375 Then aSS(3) = 2.375

                aSS(4) = CSng(2.375 - Stats(8) * 100 / Stats(2) * 0.25)
                If aSS(4) < 0 Then aSS(4) = 0
                If aSS(4) > 2.375 Then aSS(4) = 2.375
                ' Same inputs as the example above: 1.75 + 1.75 + 2.0 + 1.125 = 6.625, and 6.625 /
                ' 6 * 100 rounds to 110.4.
                Stats(11) = CSng(Math.Round((aSS(1) + aSS(2) + aSS(3) + aSS(4)) / 6 * 100, 1))
            End If

        End If

        If Stats(12) > 0 Then
            Stats(14) = Stats(13) / Stats(12)
        End If

        If Stats(17) > 0 Then
            Stats(19) = Stats(18) / Stats(17)
        End If

        If Stats(22) > 0 Then
            Stats(24) = Stats(23) / Stats(22)
        End If

        If Stats(28) > 0 Then
            Stats(30) = Stats(29) / Stats(28)
        End If

        If Stats(33) > 0 Then
            ' Stats(39) subtracts Stats(57) from Stats(34) before dividing, while Stats(40)
            ' divides Stats(34) unchanged.
            Stats(39) = (Stats(34) - Stats(57)) / Stats(33)
            Stats(40) = Stats(34) / Stats(33)
        End If

        If Stats(43) > 0 Then
            Stats(55) = Stats(42) / Stats(43)
        End If

        If Stats(45) > 0 Then
            Stats(56) = Stats(44) / Stats(45)
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds the body as a game log. iW 1 shows the offence/defence columns and iW 2 the
    ''' special-teams columns. For each team slot, it scans the whole schedule, loads each game
    ''' involving that team, and writes a row for every game where the player has a stat line on
    ''' that team's side.
    ''' </summary>
    Public Sub ShowPlayerLog(ByVal iW As Integer)

        Dim q As Integer
        ' Log rows are one thirtieth of the window height.
        q = glSeasonW.ActualHeight / 30

        ' Rows and columns are cleared too, because the summary's SetGrid layout would otherwise
        ' stay on g_Playerstats.
        glSeasonW.g_Playerstats.RowDefinitions.Clear()
        glSeasonW.g_Playerstats.ColumnDefinitions.Clear()
        glSeasonW.g_Playerstats.Children.Clear()
        glSeasonW.g_Playerstats.HorizontalAlignment = Windows.HorizontalAlignment.Stretch


        Dim b As New Border
        b.Padding = New Thickness(GetThickness(3))
        b.BorderThickness = New Thickness(GetThickness(4))
        b.CornerRadius = New CornerRadius(GetThickness(2))
        b.Margin = New Thickness(GetThickness(5))
        b.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
        b.VerticalAlignment = Windows.VerticalAlignment.Top
        b.Background = GetSkinBrushTB()
        b.BorderBrush = New SolidColorBrush(glSkin.Back_VD)
        b.Background.Opacity = 0.5

        glSeasonW.g_Playerstats.Children.Add(b)


        Dim g As New Grid

        b.Child = g
        g.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
        ' The grid has 24 columns: name, box link, and up to 22 stat columns.
        SetGrid(g, 1, 24, q, "222222222222222222222222222")


        g.VerticalAlignment = Windows.VerticalAlignment.Top

        Dim H As Integer
        Dim tXX As Integer

        ' Without a season record the bordered box stays empty.
        If glUIDDB(glGlobal.pUID).StatID = 0 Then Exit Sub

        ' The same six team slots as elsewhere. Made tracks whether this team's section heading
        ' has been written.
        For H = 0 To 5

            Dim Made As Boolean = False
            tXX = glUIDDB(glGlobal.pUID).StatTeam(H)
            Dim stGame As Integer = 0

            If tXX > 0 Then
                For w = 1 To glScheduleDB.Count - 1
                    Dim X As Integer = 0
                    Dim sV As String = "  @"

                    With glScheduleDB(w)
                        ' X is the player's side in the game, 0 or 1. Side 1 uses the "vs" prefix
                        ' and side 0 uses "@".
                        If .t(0) = tXX Or .t(1) = tXX Then

                            If .t(1) = tXX Then
                                X = 1
                                sV = "  vs"
                            End If

                            Dim iC As Integer = 0
                            ' After a successful load, the game's rows are read from glGA(0). The
                            ' search starts at index 2 and needs both the player id in Data(0) and
                            ' the side in Data(1), so the row picked is the one for the team being
                            ' listed.
                            If fLoad_GA(w, True, 0) Then
                                For p = 2 To glGA(0).GAStats.Count - 1
                                    With glGA(0).GAStats(p)
                                        If .Data(0) = glGlobal.pUID Then
                                            If .Data(1) = X Then
                                                iC = p
                                                Exit For
                                            End If
                                        End If
                                    End With
                                Next

                                If iC > 0 Then

                                    ' The first game found for a team writes its section heading.
                                    ' The first section reuses the grid's initial row, and later
                                    ' sections add a spacer row first.
                                    If Made = False Then
                                        If g.RowDefinitions.Count = 1 Then


                                        Else
                                            AddGridRow(g, q)

                                            AddGridRow(g, q)
                                        End If

                                        ' The team title spans 20 columns from column 0.
                                        AddGridTB(g, "  For " & fGetYearTeam(tXX, False, False), glGlobal.hbrush, g.RowDefinitions.Count - 1, 0, "LB", 16, 1, 20, "", "", 0, 0, 0)
                                        '1stRow HDR

                                        Made = True
                                        AddGridRow(g, q)
                                        Dim Y As Integer = g.RowDefinitions.Count - 1
                                        ' Group headings span the columns their labels cover in
                                        ' the next row. For example, PASSING spans the six columns
                                        ' 2 to 7.
                                        If iW = 1 Then
                                            AddGridTB(g, "PASSING", glGlobal.hbrush, Y, 2, "CB*", 16, 1, 6, "", "", 0, 0, 0)
                                            AddGridTB(g, "RUSHING", glGlobal.hbrush, Y, 8, "CB*", 16, 1, 4, "", "", 0, 0, 0)
                                            AddGridTB(g, "RECEIVING", glGlobal.hbrush, Y, 12, "CB*", 16, 1, 4, "", "", 0, 0, 0)
                                            AddGridTB(g, "INTS", glGlobal.hbrush, Y, 16, "CB*", 16, 1, 4, "", "", 0, 0, 0)
                                            AddGridTB(g, "TACKLES", glGlobal.hbrush, Y, 20, "CB*", 16, 1, 2, "", "", 0, 0, 0)
                                        Else
                                            AddGridTB(g, "KICK RETURNS", glGlobal.hbrush, Y, 2, "CB*", 16, 1, 4, "", "", 0, 0, 0)
                                            AddGridTB(g, "PUNT RETURNS", glGlobal.hbrush, Y, 6, "CB*", 16, 1, 5, "", "", 0, 0, 0)
                                            AddGridTB(g, "KICKOFFS", glGlobal.hbrush, Y, 11, "CB*", 16, 1, 3, "", "", 0, 0, 0)
                                            AddGridTB(g, "KICKING", glGlobal.hbrush, Y, 14, "CB*", 16, 1, 6, "", "", 0, 0, 0)
                                            AddGridTB(g, "PUNTING", glGlobal.hbrush, Y, 20, "CB*", 16, 1, 4, "", "", 0, 0, 0)

                                        End If
                                        '2ndRow HDR
                                        AddGridRow(g, q)
                                        Y = g.RowDefinitions.Count - 1
                                        Dim sSplit() As String

                                        ' Labels go in columns 2 onward: 21 labels (columns 2 to
                                        ' 22) for iW 1 and 22 labels (columns 2 to 23) for iW 2.
                                        sSplit = Split("CMP*ATT*YDS*TD*INT*SACK*ATT*YDS*TD*LG*REC*YDS*TD*LG*NO*YDS*LG*TD*TKL*AST*SACK", "*")

                                        If iW = 2 Then
                                            sSplit = Split("NO*YDS*TD*LG*NO*FC*YDS*LG*TD*NO*AVG*TB*FGM*FGA*LG*XPM*XPA*PTS*NO*AVG*IN20*LG", "*")
                                        End If
                                        For zz = 0 To UBound(sSplit)
                                            AddGridTB(g, sSplit(zz), glGlobal.hbrush, Y, zz + 2, "RB", 16, 1, 1, "", "", 0, 0, 0)
                                        Next

                                    End If


                                    AddGridRow(g, q)
                                    ' stGame counts games within the current team section.
                                    stGame = stGame + 1
                                    Dim arow As Integer = g.RowDefinitions.Count - 1


                                    ' Odd-numbered games get a shaded border across the row. It is
                                    ' added before that row's text, so it renders behind the text.
                                    If stGame Mod 2 = 1 Then
                                        Dim c As New Border
                                        With c
                                            .HorizontalAlignment = Windows.HorizontalAlignment.Stretch
                                            .VerticalAlignment = Windows.VerticalAlignment.Stretch
                                            .Background = GetSkinBrushTB()
                                            .BorderBrush = New SolidColorBrush(glSkin.Back_VD)
                                            .Background.Opacity = 0.8
                                            Grid.SetRow(c, arow)
                                            Grid.SetColumnSpan(c, 99)
                                            g.Children.Add(c)

                                        End With
                                    End If

                                    'game to game
                                    AddGridTB(g, sV & " " & fGetYearNameS(glScheduleDB(w).t(1 - X)), glGlobal.fBrush, arow, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
                                    ' The Box cell is given the schedule index in the form "0:"
                                    ' plus w, for example "0:57".
                                    AddGridTB(g, "Box", glGlobal.hbrush, arow, 1, "CIU", 14, 1, 1, "0:" & Format(w, ""), "", 2, 0, 0)
                                    'lastgame
                                    With glGA(0).GAStats(iC)
                                        ' Each stat group is written only when its key totals are
                                        ' non-zero, so unused groups stay blank for that game.
                                        If iW = 2 Then
                                            If .Data(59) > 0 Then
                                                AddGridTB(g, Format(.Data(59), ""), glGlobal.fBrush, arow, 2, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(60), ""), glGlobal.fBrush, arow, 3, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(61), ""), glGlobal.fBrush, arow, 4, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(62), ""), glGlobal.fBrush, arow, 5, "R0", 16, 1, 1, "", "", 0, 0, 0)

                                            End If
                                            If .Data(63) + .Data(67) > 0 Then

                                                AddGridTB(g, Format(.Data(63), ""), glGlobal.fBrush, arow, 6, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(67), ""), glGlobal.fBrush, arow, 7, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(64), ""), glGlobal.fBrush, arow, 8, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(66), ""), glGlobal.fBrush, arow, 9, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(65), ""), glGlobal.fBrush, arow, 10, "R0", 16, 1, 1, "", "", 0, 0, 0)

                                            End If

                                            If .Data(53) > 0 Then
                                                AddGridTB(g, Format(.Data(53), ""), glGlobal.fBrush, arow, 11, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                ' The average is guarded by Data(53) > 0. For
                                                ' example, 245 / 5 formats as "49.0".
                                                AddGridTB(g, Format(.Data(54) / .Data(53), "###.0"), glGlobal.fBrush, arow, 12, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(51), ""), glGlobal.fBrush, arow, 13, "R0", 16, 1, 1, "", "", 0, 0, 0)

                                            End If

                                            If .Data(36) + .Data(48) > 0 Then

                                                AddGridTB(g, Format(.Data(37), ""), glGlobal.fBrush, arow, 14, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(36), ""), glGlobal.fBrush, arow, 15, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(50), ""), glGlobal.fBrush, arow, 16, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(49), ""), glGlobal.fBrush, arow, 17, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(48), ""), glGlobal.fBrush, arow, 18, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                ' The PTS column uses the same Data(37) * 3 +
                                                ' Data(49) combination as the header's combined box.
                                                AddGridTB(g, Format(.Data(37) * 3 + .Data(49), ""), glGlobal.fBrush, arow, 19, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                            End If

                                            If .Data(68) > 0 Then

                                                AddGridTB(g, Format(.Data(68), ""), glGlobal.fBrush, arow, 20, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                ' Guarded by Data(68) > 0, so the division is safe.
                                                AddGridTB(g, Format(.Data(69) / .Data(68), "###.0"), glGlobal.fBrush, arow, 21, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(75), ""), glGlobal.fBrush, arow, 22, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(71), ""), glGlobal.fBrush, arow, 23, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                            End If

                                        Else
                                            If .Data(2) + .Data(8) > 0 Then
                                                AddGridTB(g, Format(.Data(3), ""), glGlobal.fBrush, arow, 2, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(2), ""), glGlobal.fBrush, arow, 3, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                ' Values at or above a threshold (300 here, 100 in
                                                ' the two checks below) are drawn bold in the header
                                                ' brush.
                                                If .Data(4) >= 300 Then
                                                    AddGridTB(g, Format(.Data(4), ""), glGlobal.hbrush, arow, 4, "RB0", 16, 1, 1, "", "", 0, 0, 0)
                                                Else
                                                    AddGridTB(g, Format(.Data(4), ""), glGlobal.fBrush, arow, 4, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                End If

                                                AddGridTB(g, Format(.Data(6), ""), glGlobal.fBrush, arow, 5, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(7), ""), glGlobal.fBrush, arow, 6, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(8), ""), glGlobal.fBrush, arow, 7, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                            End If

                                            If .Data(10) > 0 Then
                                                AddGridTB(g, Format(.Data(10), ""), glGlobal.fBrush, arow, 8, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                If .Data(11) >= 100 Then
                                                    AddGridTB(g, Format(.Data(11), ""), glGlobal.hbrush, arow, 9, "RB0", 16, 1, 1, "", "", 0, 0, 0)
                                                Else
                                                    AddGridTB(g, Format(.Data(11), ""), glGlobal.fBrush, arow, 9, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                End If
                                                AddGridTB(g, Format(.Data(13), ""), glGlobal.fBrush, arow, 10, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(12), ""), glGlobal.fBrush, arow, 11, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                            End If

                                            If .Data(78) > 0 Then
                                                AddGridTB(g, Format(.Data(78), ""), glGlobal.fBrush, arow, 12, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                If .Data(79) >= 100 Then
                                                    AddGridTB(g, Format(.Data(79), ""), glGlobal.hbrush, arow, 13, "RB0", 16, 1, 1, "", "", 0, 0, 0)
                                                Else
                                                    AddGridTB(g, Format(.Data(79), ""), glGlobal.fBrush, arow, 13, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                End If
                                                AddGridTB(g, Format(.Data(81), ""), glGlobal.fBrush, arow, 14, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(80), ""), glGlobal.fBrush, arow, 15, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                            End If

                                            ' The interception and tackle columns are shown when
                                            ' any of the four totals is non-zero.
                                            If .Data(20) + .Data(33) + .Data(32) + .Data(24) > 0 Then
                                                AddGridTB(g, Format(.Data(20), ""), glGlobal.fBrush, arow, 16, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(21), ""), glGlobal.fBrush, arow, 17, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(23), ""), glGlobal.fBrush, arow, 18, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(22), ""), glGlobal.fBrush, arow, 19, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(33), ""), glGlobal.fBrush, arow, 20, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(32), ""), glGlobal.fBrush, arow, 21, "R0", 16, 1, 1, "", "", 0, 0, 0)
                                                AddGridTB(g, Format(.Data(24), ""), glGlobal.fBrush, arow, 22, "R0", 16, 1, 1, "", "", 0, 0, 0)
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
    Public Sub Player_HTML()

    End Sub
    Public Sub Player_Print()
    End Sub
End Module
