' Builds the coach's record-by-opponent screen as two side-by-side panels in one grid. The left
' panel has one row per opponent franchise, taken from the coach's stats entries; the right panel
' lists every game in the coach's game log against the selected opponent. Both lists are ordered
' through the shared coach sort buffer (ClearCoachSort, AddCoachSort, SortItCoach, then
' glCoachSortNo), so the opponent table must be fully drawn before the buffer is cleared and
' refilled with games. The module-level mOpp carries the selected opponent across rebuilds;
' EncCoachByOpp_Click sets it from a clicked element's Tag and redraws without resetting it.
Imports System
Imports System.Windows.Ink
Imports System.Math
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Input

Module Display_Enc_Coach_ByOpp
    ''' <summary>
    ''' Franchise number of the opponent whose games fill the right-hand panel; 0 means none chosen
    ''' yet, and the next rebuild then picks the opponent in the first sorted row.
    ''' </summary>
    Dim mOpp As Integer = 0

    '************
    Public Sub ShowEncCoachScreenByOpp(bNew As Boolean)
        ' bNew clears the remembered opponent so a fresh visit starts from the first sorted
        ' opponent; the click handler passes False to keep its choice.
        If bNew Then
            mOpp = 0
        End If
        ClearCoachSort()
        ' Index 0 of glEncCoachStats is skipped, and only entries for the current coach with a
        ' positive Opp become rows.
        For I = 1 To glEncCoachStats.Count - 1
            With glEncCoachStats(I)
                If .CID = glGlobal.Coach Then
                    If .Opp > 0 Then
                        ' Sort key is the value shown in the G column (Data(15)) times 1000 plus
                        ' the W column value (Data(0)); e.g. 9 and 6 give 9006, so games decide
                        ' the order and wins only break ties while wins stay below 1000.
                        AddCoachSort(I, .Data(15) * 1000 + .Data(0))
                    End If
                End If
            End With
        Next
        SortItCoach()
        With glSeasonW.dp_EncCoachScreenStuff
            .Children.Clear()
            Dim myGrid As New Grid
            .Children.Add(myGrid)
            myGrid.ColumnDefinitions.Add(New ColumnDefinition)
            myGrid.ColumnDefinitions.Add(New ColumnDefinition)
            myGrid.ColumnDefinitions(0).Width = New GridLength(3, GridUnitType.Star)
            myGrid.ColumnDefinitions(1).Width = New GridLength(3, GridUnitType.Star)
            Dim sp As StackPanel = New StackPanel
            ' Each panel is half the window width less 4 percent, matching the two equal star
            ' columns so both halves fit side by side.
            sp.Width = glSeasonW.ActualWidth * 3 / 6 * 0.96
            sp.Margin = New Thickness(5)
            sp.Background = GetSkinBrushTBD()
            sp.Background.Opacity = 0.6
            DockPanel.SetDock(sp, Dock.Top)
            sp.HorizontalAlignment = HorizontalAlignment.Center
            sp.Children.Add(TitleBorder("RECORD BY OPPONENT", False))
            myGrid.Children.Add(sp)
            Dim myGrid2 = New Grid
            sp.Children.Add(myGrid2)
            ' Starts with two rows for the caption and header and 14 columns; the 14-digit width
            ' string lines up with those 14 columns.
            SetGrid(myGrid2, 2, 14, glSeasonW.ActualHeight / 30, "21111111111111")
            myGrid2.Width = sp.Width * 0.98
            myGrid2.Margin = New Thickness(5)
            myGrid2.HorizontalAlignment = HorizontalAlignment.Center

            Dim strHeader As String() = Split("Opponents*G*W*L*T*Pct*PF*PA*W*L*T*W*L*T", "*")
            Dim strAlignment As String = "CB"

            AddGridTB(myGrid2, "Click Opp name to view game-by-game", glGlobal.fBrush, 0, 0, "LI", 15, 1, 9)
            ' Home and Road captions each span three columns, over the W/L/T headers at columns
            ' 8-10 and 11-13.
            AddGridTB(myGrid2, "Home", glGlobal.hbrush, 0, 8, "CB", 16, 1, 3)
            AddGridTB(myGrid2, "Road", glGlobal.hbrush, 0, 11, "CB", 16, 1, 3)

            ' Headers sit in row 1 under the captions; only the Opponents column is left-aligned
            ' so the numeric columns line up on the right.
            For J = 0 To UBound(strHeader)
                strAlignment = "RB"
                If J = 0 Then
                    strAlignment = "LB"
                End If
                AddGridTB(myGrid2, strHeader(J), glGlobal.hbrush, 1, J, strAlignment, 16, 1, 1)
            Next

            ' With no opponent chosen, or a Tag that Val read as 0, the opponent in the first
            ' sorted row is used.
            If mOpp = 0 Then
                mOpp = glEncCoachStats(glCoachSortNo(1)).Opp
            End If

            For I = 1 To UBound(glCoachSortNo)
                AddGridRow(myGrid2, 0)
                With glEncCoachStats(glCoachSortNo(I))
                    ' Data rows start at grid row 2, below the caption and header rows. The
                    ' opponent's number is passed with its name, and EncCoachByOpp_Click reads a
                    ' clicked element's Tag as that number.
                    AddGridTB(myGrid2, glEncFranchises(.Opp).AKA, glGlobal.fBrush, I + 1, 0, "L", 16, 1, 1, Format(.Opp, ""), "", 32)
                    Dim data As Integer
                    For J = 1 To 13
                        ' The digit string is read two characters at a time to pick which Data
                        ' index feeds column J: J=1 reads "15", J=2 reads "00" and J=5 reads "20",
                        ' so G shows Data(15), W shows Data(0) and Pct comes from Data(20).
                        data = Val(Mid("15000102200910030405060708", 1 + (J - 1) * 2, 2))
                        ' Data(20) is stored scaled by 100; e.g. 75 becomes 0.75 and prints as
                        ' ".750" with the "#.000" format, while 100 prints as "1.000".
                        If data = 20 Then
                            AddGridTB(myGrid2, Format(.Data(20) / 100, "#.000"), glGlobal.fBrush, I + 1, J, "R", 16, 1, 1)
                        Else
                            AddGridTB(myGrid2, Format(.Data(data), ""), glGlobal.fBrush, I + 1, J, "R", 16, 1, 1)
                        End If
                    Next J
                End With
            Next I
            'load games
            ClearCoachSort()
            Dim myGame As c_EncGames

            ' The sort buffer is reused here, so from now on glCoachSortNo holds glEncGames
            ' indices instead of stats indices.
            For I = 0 To glEncCoaches(glGlobal.Coach).GameLog.Count - 1
                myGame = glEncGames(glEncCoaches(glGlobal.Coach).GameLog(I))
                ' A game qualifies when the team on either side belongs to the selected franchise.
                If glEncTeams(myGame.Teams(0)).Franchise = mOpp Or glEncTeams(myGame.Teams(1)).Franchise = mOpp Then
                    ' The key falls as each iDate field rises, so all three fields sort in the
                    ' same direction: iDate(2)=3, iDate(1)=4, iDate(0)=10 gives -30000 + 900 + 21
                    ' = -29079, and raising iDate(0) to 11 gives -29080.
                    AddCoachSort(glEncCoaches(glGlobal.Coach).GameLog(I), -myGame.iDate(2) * 10000 + (13 - myGame.iDate(1)) * 100 + (31 - myGame.iDate(0)))
                End If
            Next
            SortItCoach()
            sp = New StackPanel
            sp.Width = glSeasonW.ActualWidth * 3 / 6 * 0.96
            sp.Margin = New Thickness(5)
            sp.Background = GetSkinBrushTBD()
            sp.Background.Opacity = 0.6
            DockPanel.SetDock(sp, Dock.Top)
            sp.HorizontalAlignment = HorizontalAlignment.Center
            sp.Children.Add(TitleBorder("RECORD VS " & glEncFranchises(mOpp).AKA, False))
            ' The games panel goes in the outer grid's second column, beside the opponent table.
            Grid.SetColumn(sp, 1)
            myGrid.Children.Add(sp)
            myGrid2 = New Grid
            sp.Children.Add(myGrid2)
            ' One initial row and seven columns, filled below as result, score, OT, date, "@",
            ' stadium and box score link (columns 0 to 6).
            SetGrid(myGrid2, 1, 7, glSeasonW.ActualHeight / 30, "1214163")
            myGrid2.Width = sp.Width * 0.98
            myGrid2.Margin = New Thickness(5)
            myGrid2.HorizontalAlignment = HorizontalAlignment.Center
            For I = 1 To UBound(glCoachSortNo)
                With glEncGames(glCoachSortNo(I))
                    Dim S0 As Integer = .Score(0)
                    Dim S1 As Integer = .Score(1)
                    Dim bFlip = False
                    ' S0 becomes the coach's side score: the scores stay as they are when the
                    ' opponent is Teams(1) and are swapped otherwise; e.g. scores (10, 21) with
                    ' the opponent as Teams(0) give S0=21, S1=10 and a W.
                    If glEncTeams(.Teams(1)).Franchise <> mOpp Then
                        S0 = .Score(1)
                        S1 = .Score(0)
                        bFlip = True
                    End If
                    AddGridRow(myGrid2, 0)
                    If S0 > S1 Then
                        AddGridTB(myGrid2, "W", glGlobal.hbrush, I, 0, "CB", 20, 1, 1)
                    ElseIf S0 = S1 Then
                        AddGridTB(myGrid2, "T", glGlobal.fBrush, I, 0, "CB", 18, 1, 1)
                    Else
                        AddGridTB(myGrid2, "L", glGlobal.fBrush, I, 0, "CB", 20, 1, 1)
                    End If
                    AddGridTB(myGrid2, Format(S0, "") & "-" & Format(S1, ""), glGlobal.fBrush, I, 1, "CB", 16, 1, 1)
                    AddGridTB(myGrid2, glStadiumsPDB(.Stadium).Name, glGlobal.fBrush, I, 5, "L", 16, 1, 1)
                    Dim myDate As Date = fGetEncScheduleDate(glEncGames(glCoachSortNo(I)))
                    Dim strX As String = fGetDayNameShort(myDate.DayOfWeek) & ", " & fGetMonthNameShort(myDate.Month) & " " & Format(myDate.Day, "") & ", " & Format(myDate.Year, "")
                    AddGridTB(myGrid2, strX, glGlobal.fBrush, I, 3, "L", 16, 1, 1)
                    ' The "@" marker appears only when the opponent is Teams(1), that is, when the
                    ' scores were not swapped.
                    If bFlip Then
                    Else
                        AddGridTB(myGrid2, "@", glGlobal.fBrush, I, 4, "C", 16, 1, 1)
                    End If

                    If .OT Then
                        AddGridTB(myGrid2, "(OT)", glGlobal.fBrush, I, 2, "CB", 16, 1, 1)
                    End If

                    Dim myTB As New TextBlock
                    myTB.FontSize = CDbl(GetFontSize(15))
                    myTB.Cursor = Cursors.Hand
                    myTB.Text = "Boxscore"
                    ' The "R:" prefix marks the number as a glEncGames index; the playoff screen
                    ' tags glEncGamesP indices with "P:" for the same EncBoxScore_Click handler.
                    myTB.Tag = "R:" & Format(glCoachSortNo(I), "")
                    myTB.TextDecorations = TextDecorations.Underline
                    myTB.FontStyle = FontStyles.Italic
                    myTB.HorizontalAlignment = HorizontalAlignment.Center
                    myTB.TextAlignment = TextAlignment.Center
                    AddHandler myTB.MouseDown, AddressOf EncBoxScore_Click
                    myTB.TextWrapping = TextWrapping.Wrap
                    myTB.Margin = New Thickness(8, 2, 0, 2)
                    myTB.Foreground = New SolidColorBrush(glSkin.High)
                    Grid.SetRow(myTB, I)
                    Grid.SetColumn(myTB, 6)
                    myGrid2.Children.Add(myTB)
                End With
            Next


        End With
    End Sub

    '************
    Public Sub EncCoachByOpp_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)

        ' Marking the routed event handled stops it from bubbling to parent elements while the
        ' screen is rebuilt.
        e.Handled = True
        ' Val turns a non-numeric Tag into 0, which makes the rebuild fall back to the first
        ' sorted opponent.
        mOpp = Val(DirectCast(sender, FrameworkElement).Tag)
        ' False keeps the mOpp just set instead of resetting it.
        ShowEncCoachScreenByOpp(False)

    End Sub

End Module
