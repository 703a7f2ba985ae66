' Draws a playoff bracket of up to 31 games into the season window. DisplayBracket works backward
' from the final in glScheduleDB to find which earlier game fed each slot, then lays out five
' rounds across nine columns mirrored around the centre. Schedule indices 1-16, 17-24, 25-28,
' 29-30 and 31 are treated as rounds one to five. PostPlayoffGame and PostChampionshipGame each
' add one bordered box to a column panel in the module-level mstk array, so DisplayBracket must
' rebuild mstk before calling them. fGetGameB is the lookup that traces a team back to the game it
' came from.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Module Display_Bracket
    ''' <summary>
    ''' Nine bracket columns: 0-3 hold rounds one to four on the left, 4 holds the championship, and
    ''' 5-8 hold rounds four down to one on the right.
    ''' </summary>
    Dim mstk(8) As StackPanel
    ''' <summary>
    ''' Divisor for the window height: each box row is ActualHeight / 30 tall, so box sizes follow
    ''' the window height at the moment of drawing.
    ''' </summary>
    Dim mrowH As Integer = 30
    Public Sub DisplayBracket()
        glSeasonW.lblBracketName.Content = glGlobal.Year
        Call Display_Schedule.SetHeader(glSeasonW.bdrBracket, True, glSeasonW.imgBracketLogo)
        glSeasonW.imgBracketLogo.Tag = ("060207")
        glSeasonW.imgBracketLogo.Cursor = Cursors.Hand

        ' Fresh panels are made on each call, so boxes from an earlier display are dropped rather
        ' than appended to.
        For s = 0 To 8
            mstk(s) = New StackPanel
            mstk(s).VerticalAlignment = System.Windows.VerticalAlignment.Top
        Next

        ' matchups(slot, round) holds the schedule index shown in each slot. 0 means not traced
        ' yet. -1 means the team's earlier game was not found, so that slot and the slots feeding
        ' it are drawn empty. Row 0 and column 0 are not used.
        Dim matchups(16, 5) As Integer
        Dim firstRound As Integer = 0
        Dim isGame As Integer
        Dim isGamePos As Integer
        Dim istk As Integer
        Dim i As Integer
        Dim j As Integer
        Dim rdnum As Integer
        ' Count - 1 is the highest schedule index, so this block runs only when the final at index
        ' 31 is the last entry. Each finalist is searched for in semifinals 29-30 to decide which
        ' semifinal fills round-four slot 1 and which fills slot 2.
        If glScheduleDB.Count - 1 = 31 Then
            matchups(1, 5) = 31
            isGame = glScheduleDB(31).t(0)
            If isGame > 0 Then
                isGamePos = fGetGameB(29, 30, isGame)
                If isGamePos > 0 Then
                    matchups(1, 4) = isGamePos
                Else
                    matchups(1, 4) = -1
                End If
            End If
            isGame = glScheduleDB(31).t(1)
            If isGame > 0 Then
                isGamePos = fGetGameB(29, 30, isGame)
                If isGamePos > 0 Then
                    matchups(2, 4) = isGamePos
                Else
                    matchups(2, 4) = -1
                End If
            End If
        End If
        ' Semifinal slot 2 defaults to game 30 when the final did not place it. Its two teams are
        ' traced into quarterfinal slots 3 and 4 among games 25-28, and a -1 slot marks both of
        ' its feeder slots -1.
        If glScheduleDB.Count - 1 > 29 Then
            If matchups(2, 4) = 0 Then matchups(2, 4) = 30
            If matchups(2, 4) > 0 Then
                isGame = glScheduleDB(matchups(2, 4)).t(0)
                If isGame > 0 Then
                    isGamePos = fGetGameB(25, 28, isGame)
                    If isGamePos > 0 Then
                        matchups(3, 3) = isGamePos
                    Else
                        matchups(3, 3) = -1
                    End If
                End If
                isGame = glScheduleDB(matchups(2, 4)).t(1)
                If isGame > 0 Then
                    isGamePos = fGetGameB(25, 28, isGame)
                    If isGamePos > 0 Then
                        matchups(4, 3) = isGamePos
                    Else
                        matchups(4, 3) = -1
                    End If
                End If
            Else
                matchups(3, 3) = -1
                matchups(4, 3) = -1
            End If
        End If
        ' Same tracing for semifinal slot 1, which defaults to game 29 and feeds quarterfinal
        ' slots 1 and 2.
        If glScheduleDB.Count - 1 > 28 Then
            If matchups(1, 4) = 0 Then matchups(1, 4) = 29
            If matchups(1, 4) > 0 Then
                isGame = glScheduleDB(matchups(1, 4)).t(0)
                If isGame > 0 Then
                    isGamePos = fGetGameB(25, 28, isGame)
                    If isGamePos > 0 Then
                        matchups(1, 3) = isGamePos
                    Else
                        matchups(1, 3) = -1
                    End If
                End If
                isGame = glScheduleDB(matchups(1, 4)).t(1)
                If isGame > 0 Then
                    isGamePos = fGetGameB(25, 28, isGame)
                    If isGamePos > 0 Then
                        matchups(2, 3) = isGamePos
                    Else
                        matchups(2, 3) = -1
                    End If
                End If
            Else
                matchups(2, 3) = -1
                matchups(1, 3) = -1
            End If
        End If
        ' Round-three slot k = i - 24 feeds round-two slots 2k-1 and 2k. For example, i = 27 is
        ' slot 3, and its teams are traced into slots 5 and 6 among games 17-24. A slot left at 0
        ' falls back to schedule order.
        For i = 25 To 28
            If glScheduleDB.Count - 1 >= i Then
                If matchups((i - 24), 3) = 0 Then matchups((i - 24), 3) = i
                If matchups((i - 24), 3) > 0 Then
                    isGame = glScheduleDB(matchups((i - 24), 3)).t(0)
                    If isGame > 0 Then
                        isGamePos = fGetGameB(17, 24, isGame)
                        If isGamePos > 0 Then
                            matchups((1 + ((i - 25) * 2)), 2) = isGamePos
                        Else
                            matchups((1 + ((i - 25) * 2)), 2) = -1
                        End If
                    End If
                    isGame = glScheduleDB(matchups((i - 24), 3)).t(1)
                    If isGame > 0 Then
                        isGamePos = fGetGameB(17, 24, isGame)
                        If isGamePos > 0 Then
                            matchups((2 + ((i - 25) * 2)), 2) = isGamePos
                        Else
                            matchups((2 + ((i - 25) * 2)), 2) = -1
                        End If
                    End If
                Else
                    matchups((1 + ((i - 25) * 2)), 2) = -1
                    matchups((2 + ((i - 25) * 2)), 2) = -1
                End If
            End If
        Next

        ' Same tracing one round down: round-two slot k = i - 16 feeds round-one slots 2k-1 and
        ' 2k, searched in games 1-16.
        For i = 17 To 24
            If glScheduleDB.Count - 1 >= i Then
                If matchups((i - 16), 2) = 0 Then matchups((i - 16), 2) = i
                If matchups((i - 16), 2) > 0 Then
                    isGame = glScheduleDB(matchups((i - 16), 2)).t(0)
                    If isGame > 0 Then
                        isGamePos = fGetGameB(1, 16, isGame)
                        If isGamePos > 0 Then
                            matchups((1 + ((i - 17) * 2)), 1) = isGamePos
                        Else
                            matchups((1 + ((i - 17) * 2)), 1) = -1
                        End If
                    End If
                    isGame = glScheduleDB(matchups((i - 16), 2)).t(1)
                    If isGame > 0 Then
                        isGamePos = fGetGameB(1, 16, isGame)
                        If isGamePos > 0 Then
                            matchups((2 + ((i - 17) * 2)), 1) = isGamePos
                        Else
                            matchups((2 + ((i - 17) * 2)), 1) = -1
                        End If
                    End If
                Else
                    matchups((1 + ((i - 17) * 2)), 1) = -1
                    matchups((2 + ((i - 17) * 2)), 1) = -1
                End If
            End If
        Next

        ' Round-one slots not set by tracing keep their own schedule index, and slots marked -1
        ' stay empty.
        For i = 1 To 16
            If glScheduleDB.Count - 1 >= i Then
                If matchups(i, 1) = 0 Then matchups(i, 1) = i
            End If
        Next

        ' firstRound becomes the lowest round with any traced game. For example, if every
        ' round-one slot is -1 but round two has games, it is 2. Exit For leaves only the inner
        ' loop, and the firstRound = 0 test stops later rounds from overwriting the value.
        For j = 1 To 5
            For rdnum = 1 To 16
                If matchups(rdnum, j) > 0 And firstRound = 0 Then
                    firstRound = j
                    Exit For
                End If
            Next
        Next

        Dim gridBracket As Grid = glSeasonW.g_Bracket
        gridBracket.Background = New SolidColorBrush(Colors.Black)
        gridBracket.Background.Opacity = 0.5
        gridBracket.Margin = New Thickness(GetThickness(8 / 2), 0, GetThickness(8 / 2), 0)

        ' Clearing rows, columns and children lets the same grid be redrawn on every call.
        gridBracket.RowDefinitions.Clear()
        gridBracket.ColumnDefinitions.Clear()
        gridBracket.Children.Clear()

        SetGrid(glSeasonW.g_Bracket, 1, 9, 0, "111111111")
        ' Each column panel sits in row 1, while row 0, added next, holds the round headings.
        For s = 0 To 8
            Grid.SetRow(mstk(s), 1)
            Grid.SetColumn(mstk(s), s)
            glSeasonW.g_Bracket.Children.Add(mstk(s))
        Next
        Call AddGridRow(glSeasonW.g_Bracket, 0)

        ' Round r draws 16, 8, 4, 2 and then 1 game. Games in the second half of a round move to
        ' the mirrored right-hand column, and their position restarts at 1. For example, round-one
        ' game 11 goes to column 8 at position 3. In round four the second game moves to column 5
        ' but keeps position 2.
        For isRound = 1 To 5
            Dim bHasRound As Boolean = False
            Dim bHasRound2 As Boolean = False

            For isGame = 1 To 16
                Dim bAddGame As Boolean = False
                Select Case isRound
                    Case 1
                        bAddGame = True
                    Case 2
                        bAddGame = isGame < 9
                    Case 3
                        bAddGame = isGame < 5
                    Case 4
                        bAddGame = isGame < 3
                    Case 5
                        bAddGame = isGame = 1
                End Select
                If bAddGame = True Then
                    istk = isRound - 1
                    bHasRound = True
                    isGamePos = isGame
                    Select Case isRound
                        Case 1
                            If isGame > 8 Then
                                bHasRound2 = True
                                istk = 8
                                isGamePos = isGame - 8
                            End If
                        Case 2
                            If isGame > 4 Then
                                bHasRound2 = True
                                istk = 7
                                isGamePos = isGame - 4
                            End If
                        Case 3
                            If isGame > 2 Then
                                bHasRound2 = True
                                istk = 6
                                isGamePos = isGame - 2
                            End If
                        Case 4
                            If isGame > 1 Then
                                bHasRound2 = True
                                istk = 5
                            End If
                    End Select
                    Dim bDisabled As Boolean = False
                    ' A box is greyed when its round comes before the first traced round, or when
                    ' it is in that round but its slot is 0 or -1.
                    If isRound < firstRound Or (isRound = firstRound And matchups(isGame, isRound) < 1) Then bDisabled = True
                    If isRound < 5 Then
                        PostPlayoffGame(matchups(isGame, isRound), isRound, istk, isGamePos, bDisabled)
                    Else
                        Call PostChampionshipGame()
                    End If
                End If
            Next
            ' Headings go in row 0 over the left column and, when the round has a right half, over
            ' the mirrored column 9 - r. The championship gets only column 4.
            If bHasRound Then Call AddGridTB(glSeasonW.g_Bracket, glSeasonOpt.Playoff_Round(isRound), glGlobal.hbrush, 0, isRound - 1, "CW", 16, 1, 1, "", "", 0, 0, 0)
            If bHasRound2 Then Call AddGridTB(glSeasonW.g_Bracket, glSeasonOpt.Playoff_Round(isRound), glGlobal.hbrush, 0, 9 - isRound, "CW", 16, 1, 1, "", "", 0, 0, 0)
        Next
        gridBracket = Nothing

        HideShow(19)
    End Sub

    ''' <summary>
    ''' Adds the final's box to the centre column on a 12-row grid. Row 0 is the title, rows 2-3 the
    ''' first team's logo, row 4 its name and row 5 its score. Row 6 is the second team's score, row
    ''' 7 its name and rows 8-9 its logo. Row 10 is the stadium.
    ''' </summary>
    Public Sub PostChampionshipGame()
        Dim b As New Border
        Dim rowH As Single = glSeasonW.ActualHeight / mrowH
        b.BorderBrush = New SolidColorBrush(glSkin.High)
        b.BorderThickness = New Thickness(0)
        b.Padding = New Thickness(0)
        ' The 6.5-row top and bottom margins push the box toward the middle of the column,
        ' matching the round-four boxes.
        b.Margin = New Thickness(GetThickness(2), GetThickness(4) + (rowH * 6.5), GetThickness(2), GetThickness(4) + (rowH * 6.5))
        mstk(4).Children.Add(b)

        Dim gPart As New Grid
        SetGrid(gPart, 12, 1, rowH, "1")
        b.Child = gPart
        gPart.Margin = New Thickness(GetThickness(2), 0, GetThickness(2), 0)
        gPart.VerticalAlignment = VerticalAlignment.Center

        ' Without schedule index 31, the empty box stays as a placeholder.
        If glScheduleDB.Count - 1 < 31 Then Exit Sub
        Dim ssg As c_ScheduleDB = glScheduleDB(31)

        Dim iBold As Integer = -1
        ' Only an archived game has a winner to highlight. The higher SBQ(0, n) wins, and a tie
        ' highlights the second team.
        If ssg.Archived = True Then
            If (ssg.SBQ(0, 0) > ssg.SBQ(0, 1)) Then
                iBold = 0
            Else
                iBold = 1
            End If
        End If

        Call AddGridTB(gPart, glSeasonOpt.Playoff_Round(5), glGlobal.hbrush, 0, 0, "CBW", 16, 2, 1, "", "", 0, 0, 0)
        If ssg.Stadium > 0 Then
            Dim sStadium As String = ""
            ' College mode reads the college stadium table and otherwise the pro table. The city
            ' is appended after a comma only when it is not empty.
            If glUserOpt.College = True Then
                sStadium = glStadiumsCDB(ssg.Stadium).Name
                If glStadiumsCDB(ssg.Stadium).City <> "" Then sStadium &= ", " & glStadiumsCDB(ssg.Stadium).City
            Else
                sStadium = glStadiumsPDB(ssg.Stadium).Name
                If glStadiumsPDB(ssg.Stadium).City <> "" Then sStadium &= ", " & glStadiumsPDB(ssg.Stadium).City
            End If
            Call AddGridTB(gPart, sStadium, glGlobal.fBrush, 10, 0, "CIW", 14, 2, 1, "", "", 0, 0, 0)
        End If

        Dim it As Integer
        For it = 0 To 1
            If ssg.t(it) > 0 Then
                Dim sLogo As String = Library_Graphics.fGetTeamLogo(ssg.t(it), False)
                If sLogo <> "" Then
                    Dim il As New Image()
                    AddLogo(ssg.t(it), il)
                    il.HorizontalAlignment = Windows.HorizontalAlignment.Center
                    il.VerticalAlignment = Windows.VerticalAlignment.Center
                    il.MaxHeight = rowH * 2
                    Grid.SetRow(il, 2 + ((it) * 6))
                    Grid.SetColumnSpan(il, 4)
                    Grid.SetRowSpan(il, 2)
                    gPart.Children.Add(il)
                End If

                Dim suf As String = ""
                Dim fb As Brush = glGlobal.fBrush
                If it = iBold Then
                    suf = "B"
                    fb = glGlobal.hbrush
                End If

                Dim st As String = ""
                ' A positive seed becomes a prefix, so seed 3 puts "#3 " before the team name.
                If glTeamDB(ssg.t(it)).Seed > 0 Then st = "#" & Format(glTeamDB(ssg.t(it)).Seed) & " "
                st &= fGetYearTeam(ssg.t(it), False, False)
                Call AddGridTB(gPart, st, fb, 4 + ((it) * 3), 1, "C" & suf, 16, 1, 1, "", "", 0, 0, 0)
                If ssg.Archived = True Then Call AddGridTB(gPart, Format(ssg.SBQ(0, it)), fb, 5 + ((it)), 2, "C" & suf, 20, 1, 1, "", "", 0, 0, 0)
            End If
        Next

        ssg = Nothing
    End Sub

    ''' <summary>
    ''' Adds one game box for rounds one to four to column istk at position iGamePos. iG is the
    ''' schedule index, and 0 or -1 gives an empty box. bDisable switches the border to the skin's
    ''' disable colour.
    ''' </summary>
    Public Sub PostPlayoffGame(ByVal iG As Integer, ByVal iR As Integer, ByVal istk As Integer, ByVal iGamePos As Integer, ByVal bDisable As Boolean)
        Dim b As New Border
        Dim rowH As Single = glSeasonW.ActualHeight / mrowH
        b.BorderBrush = New SolidColorBrush(glSkin.High)
        If bDisable = True Then b.BorderBrush = New SolidColorBrush(glSkin.Disable)
        ' Left-half boxes are open on the left with rounded right corners, so they point toward
        ' the centre. Boxes in right-half columns 5-8 are mirrored.
        b.BorderThickness = New Thickness(0, GetThickness(1), GetThickness(1), GetThickness(1))
        b.CornerRadius = New CornerRadius(0, GetThickness(5), GetThickness(5), 0)
        If istk > 4 Then
            b.BorderThickness = New Thickness(GetThickness(1), GetThickness(1), 0, GetThickness(1))
            b.CornerRadius = New CornerRadius(GetThickness(5), 0, 0, GetThickness(5))
        End If
        b.Padding = New Thickness(0)

        ' Margins space the boxes so each later-round box falls between the two boxes that feed
        ' it. Round two offsets its first box by 1.5 rows and the others by 3 rows. Rounds three
        ' and four add top and bottom margins that grow with iGamePos.
        Select Case iR
            Case 1
                b.Margin = New Thickness(0, GetThickness(3), 0, 0)
                b.Height = rowH * 3
            Case 2
                b.Height = GetThickness(4) + (rowH * 3)
                Select Case iGamePos
                    Case 1
                        b.Margin = New Thickness(0, GetThickness(2) + rowH * 1.5, 0, 0)
                    Case 2 To 4
                        b.Margin = New Thickness(0, GetThickness(2) + rowH * 3, 0, 0)
                End Select
            Case 3
                b.Margin = New Thickness(GetThickness(2), GetThickness(4 * iGamePos) + rowH * 3, GetThickness(2), GetThickness(4 * iGamePos) + rowH * 3)
            Case 4
                b.Margin = New Thickness(GetThickness(2), GetThickness(4 * iGamePos) + rowH * 6.5, GetThickness(2), GetThickness(4 * iGamePos) + rowH * 6.5)
        End Select

        mstk(istk).Children.Add(b)

        Dim gPart As New Grid
        ' Two digits per round give the row count: round r reads characters 2r-1 and 2r. Round 3
        ' reads "06" for six rows, and round 4 reads "12" for twelve. The three columns hold seed,
        ' team name and score.
        Dim sCols As String = "0303061209"
        SetGrid(gPart, CInt(Val(Mid(sCols, 1 + (iR - 1) * 2, 2))), 3, rowH, "161")
        b.Child = gPart
        gPart.Margin = New Thickness(GetThickness(2), 0, GetThickness(2), 0)
        gPart.VerticalAlignment = VerticalAlignment.Center
        If iG > 0 Then
            Dim iBold As Integer = -1
            ' A played game opens the box score when any part of the box is clicked, and the tag
            ' carries the schedule index after "1:". The team with the higher score is bolded, and
            ' a tie bolds the second team.
            If glScheduleDB(iG).Archived Then
                AddHandler b.MouseDown, AddressOf Display_BoxScore.BoxScore_Click
                b.Tag = "1:" & Format(iG)
                b.Cursor = Cursors.Hand
                AddHandler gPart.MouseDown, AddressOf Display_BoxScore.BoxScore_Click
                gPart.Tag = "1:" & Format(iG)
                gPart.Cursor = Cursors.Hand
                If (glScheduleDB(iG).SBQ(0, 0) > glScheduleDB(iG).SBQ(0, 1)) Then
                    iBold = 0
                Else
                    iBold = 1
                End If
            End If


            Dim sp As New StackPanel
            ' Round-one and round-two boxes are short, so both logos share row 1 side by side,
            ' between the name rows 0 and 2.
            If iR < 3 Then
                sp.Orientation = Orientation.Horizontal
                Grid.SetRow(sp, 1)
                Grid.SetColumnSpan(sp, 3)
                gPart.Children.Add(sp)
                sp.HorizontalAlignment = Windows.HorizontalAlignment.Center
            End If

            Dim it As Integer
            For it = 0 To 1
                If glScheduleDB(iG).t(it) > 0 Then
                    If iR < 3 Then
                        Dim sLogo As String = Library_Graphics.fGetTeamLogo(glScheduleDB(iG).t(it), False)
                        If sLogo <> "" Then
                            Dim il As New Image()
                            AddLogo(glScheduleDB(iG).t(it), il)
                            il.Margin = New Thickness(GetThickness(14), 0, GetThickness(14), 0)
                            il.VerticalAlignment = Windows.VerticalAlignment.Center
                            sp.Children.Add(il)
                            il.MaxHeight = rowH
                        End If
                    ElseIf iR = 3 Then
                        Dim sLogo As String = Library_Graphics.fGetTeamLogo(glScheduleDB(iG).t(it), False)
                        If sLogo <> "" Then
                            Dim il As New Image()
                            AddLogo(glScheduleDB(iG).t(it), il)
                            il.HorizontalAlignment = Windows.HorizontalAlignment.Center
                            il.VerticalAlignment = Windows.VerticalAlignment.Center
                            il.MaxHeight = rowH * 2
                            Grid.SetRow(il, it * 4)
                            Grid.SetColumnSpan(il, 4)
                            Grid.SetRowSpan(il, 2)
                            gPart.Children.Add(il)
                        End If
                    ElseIf iR = 4 Then
                        Dim sLogo As String = Library_Graphics.fGetTeamLogo(glScheduleDB(iG).t(it), False)
                        If sLogo <> "" Then
                            Dim il As New Image()
                            AddLogo(glScheduleDB(iG).t(it), il)
                            il.HorizontalAlignment = Windows.HorizontalAlignment.Center
                            il.VerticalAlignment = Windows.VerticalAlignment.Center
                            il.MaxHeight = rowH * 3
                            Grid.SetRow(il, it * 8)
                            Grid.SetColumnSpan(il, 4)
                            Grid.SetRowSpan(il, 4)
                            gPart.Children.Add(il)
                        End If
                    End If

                    ' sRow is the row shared by the team's name, seed and score, chosen to fit
                    ' between the logo rows above.
                    Dim sRow As Integer = 0
                    Select Case iR
                        Case 1, 2
                            sRow = it * 2
                        Case 3
                            sRow = 2 + (it * 1)
                        Case 4
                            sRow = 5 + (it * 1)
                        Case 5
                            sRow = 3 + (it * 3)
                    End Select
                    Dim suf As String = ""
                    Dim fb As Brush = glGlobal.fBrush
                    If it = iBold Then
                        suf = "B"
                        fb = glGlobal.hbrush
                    End If
                    Call AddGridTB(gPart, fGetYearTeam(glScheduleDB(iG).t(it), False, False), fb, sRow, 1, "L" & suf, 15, 1, 1, "", "", 0, 0, 0)
                    If glTeamDB(glScheduleDB(iG).t(it)).Seed > 0 Then Call AddGridTB(gPart, "#" & Format(glTeamDB(glScheduleDB(iG).t(it)).Seed), fb, sRow, 0, "L", 12, 1, 1, "", "", 0, 0, 0)
                    ' Scores appear only once the game is archived, right-aligned in column 2.
                    If glScheduleDB(iG).Archived Then Call AddGridTB(gPart, Format(glScheduleDB(iG).SBQ(0, it)), fb, sRow, 2, "R" & suf, 16, 1, 1, "", "", 0, 0, 0)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds a standalone game border styled like the left-half boxes, placed at iRow and iCol and
    ''' spanning two columns and iRowSpan rows. Unlike PostPlayoffGame, it uses fixed pixel sizes
    ''' rather than GetThickness.
    ''' </summary>
    Public Function GetPlayoffBorder(ByVal iRow As Integer, ByVal iCol As Integer, ByVal iRowSpan As Integer) As Border
        Dim b As New Border
        b.BorderBrush = New SolidColorBrush(glSkin.High)
        b.BorderThickness = New Thickness(0, 2, 2, 2)
        b.CornerRadius = New CornerRadius(0, 5, 5, 0)
        b.Margin = New Thickness(1)
        Grid.SetRow(b, iRow)
        Grid.SetColumnSpan(b, 2)
        Grid.SetColumn(b, iCol)
        Grid.SetRowSpan(b, iRowSpan)
        Return b
    End Function

    ''' <summary>
    ''' Returns the first schedule index from sStart to sStop where sTeam is either team, or 0 if
    ''' there is none. For example, a team stored as t(1) of game 30, searched over 29-30, returns
    ''' 30. Callers treat 0 as not found.
    ''' </summary>
    Public Function fGetGameB(ByVal sStart As Integer, ByVal sStop As Integer, ByVal sTeam As Integer) As Integer
        fGetGameB = 0
        For i = sStart To sStop
            If glScheduleDB(i).t(0) = sTeam Then
                fGetGameB = i : Exit For
            End If
            If glScheduleDB(i).t(1) = sTeam Then
                fGetGameB = i : Exit For
            End If
        Next
    End Function

End Module
