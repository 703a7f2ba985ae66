' Builds the team's record-by-opponent view as two side-by-side panels inside dp_EncTeamStuff. The
' left panel is a table of the current franchise's opponent rows from glEncStandings. The right
' panel lists every game against one selected opponent. That selection lives in mOpp and persists
' between calls: ShowEncTeamByOpp(True) resets it so the first sorted opponent is chosen, and
' EncByOpp_Click sets it from a clicked name and rebuilds with False. Both tables are ordered
' through the shared ClearSort/AddSort/SortIt buffers and read back from glSortNo, so the left
' table must be fully drawn before the second ClearSort replaces that order.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Display_Enc_Team_ByOpp
    ''' <summary>
    ''' Franchise number of the opponent whose games fill the right panel; 0 means none chosen yet,
    ''' and ShowEncTeamByOpp then picks the opponent of the first sorted row.
    ''' </summary>
    Dim mOpp As Integer = 0
    Public Sub ShowEncTeamByOpp(ByVal bNew As Boolean)
        If bNew = True Then mOpp = 0

        Dim X As Integer, Switch As Integer

        ClearSort()
        ' Index 0 is skipped, and only rows for the viewed franchise with a positive Opp are
        ' collected. The key is Data(15)*1000 + Data(0): for example Data(15)=3 and Data(0)=12
        ' give 3012, so Data(15) dominates and Data(0) only separates equal Data(15) values while
        ' it stays under 1000.
        For X = 1 To glEncStandings.Count - 1
            With glEncStandings(X)
                If .FID = glGlobal.Team Then
                    If .Opp > 0 Then
                        AddSort(X, (.Data(15) * 1000) + .Data(0))
                    End If
                End If
            End With
        Next X
        SortIt()

        With glSeasonW.dp_EncTeamStuff
            .Children.Clear()

            Dim Grid As New Grid
            .Children.Add(Grid)
            Grid.ColumnDefinitions.Add(New ColumnDefinition)
            Grid.ColumnDefinitions.Add(New ColumnDefinition)

            Grid.ColumnDefinitions.Item(0).Width = New GridLength(3, GridUnitType.Star)
            Grid.ColumnDefinitions.Item(1).Width = New GridLength(3, GridUnitType.Star)


            Dim sp As New StackPanel
            ' Half the window width (3/6) less 4%, matching the two equal star columns set above.
            sp.Width = glSeasonW.ActualWidth * (3 / 6) * 0.96
            sp.Margin = New Thickness(5)
            sp.Background = GetSkinBrushTBD()
            sp.Background.Opacity = 0.6
            DockPanel.SetDock(sp, Dock.Top)
            sp.HorizontalAlignment = Windows.HorizontalAlignment.Center
            sp.Children.Add(TitleBorder("RECORD BY OPPONENT"))
            Grid.Children.Add(sp)

            Dim Grid2 As New Grid
            sp.Children.Add(Grid2)
            SetGrid(Grid2, 2, 14, glSeasonW.ActualHeight / 30, "21111111111111")
            Grid2.Width = sp.Width * 0.98
            Grid2.Margin = New Thickness(5)
            Grid2.HorizontalAlignment = Windows.HorizontalAlignment.Center

            Dim glStats() As String = Split("Opponents*G*W*L*T*Pct*PF*PA*W*L*T*W*L*T", "*")
            Dim sAlign As String = "CB"
            ' First header row: the hint starts at column 0, Home covers columns 8-10 and Road
            ' 11-13, lining up over the last two W/L/T caption groups; the second row gets one
            ' caption per column, left-aligned only for column 0.
            AddGridTB(Grid2, "Click Opp name to view game-by-game", glGlobal.fBrush, 0, 0, "LI", 15, 1, 9)
            AddGridTB(Grid2, "Home", glGlobal.hbrush, 0, 8, "CB", 16, 1, 3)
            AddGridTB(Grid2, "Road", glGlobal.hbrush, 0, 11, "CB", 16, 1, 3)
            For X = 0 To UBound(glStats)
                sAlign = "RB" : If X = 0 Then sAlign = "LB"
                AddGridTB(Grid2, glStats(X), glGlobal.hbrush, 1, X, sAlign, 16, 1, 1)
            Next X


            ' On a new view the opponent of the first sorted row becomes the selection; this reads
            ' glSortNo(1), so it expects at least one collected row.
            If mOpp = 0 Then
                mOpp = glEncStandings(glSortNo(1)).Opp
            End If

            For X = 1 To UBound(glSortNo)
                AddGridRow(Grid2)
                With glEncStandings(glSortNo(X))
                    ' The name cell carries the opponent number as text; EncByOpp_Click parses it
                    ' back with Val to change the selection.
                    AddGridTB(Grid2, glEncFranchises(.Opp).AKA, glGlobal.fBrush, X + 1, 0, "L", 16, 1, 1, Format(.Opp, ""), , 31)
                    For Switch = 1 To 13
                        ' Each of the 13 stat columns takes a two-digit Data index from the digit
                        ' string: Switch n reads characters 2n-1 and 2n, so Switch 1 uses
                        ' characters 1-2 and Switch 13 uses characters 25-26.
                        Dim iStat As Integer = CInt(Val(Mid("15000102200910030405060708", 1 + ((Switch - 1) * 2), 2)))
                        Select Case iStat
                            ' Index 20 is divided by 100 and shown with three decimals, e.g. 50
                            ' becomes .500; every other index is printed unformatted.
                            Case 20
                                AddGridTB(Grid2, Format(.Data(20) / 100, "#.000"), glGlobal.fBrush, X + 1, Switch, "R", 16, 1, 1)
                            Case Else
                                AddGridTB(Grid2, Format(.Data(iStat), ""), glGlobal.fBrush, X + 1, Switch, "R", 16, 1, 1)
                        End Select
                    Next Switch
                End With
            Next X

            ' Reuses the shared sort buffers, discarding the opponent order that the left table
            ' has already consumed.
            ClearSort()
            Dim iEGC As Integer
            ' Keeps games from the viewed team's GameLog where either side's franchise is mOpp.
            ' Key = -iDate(2)*10000 + (13-iDate(1))*100 + (31-iDate(0)); for example iDate(0)=5,
            ' iDate(1)=2, iDate(2)=10 gives -100000 + 1100 + 26 = -98874.
            For iEGC = 0 To glEncFranchises(glGlobal.Team).GameLog.Count - 1
                With glEncGames(glEncFranchises(glGlobal.Team).GameLog(iEGC))
                    If glEncTeams(.Teams(0)).Franchise = mOpp Or glEncTeams(.Teams(1)).Franchise = mOpp Then
                        AddSort(glEncFranchises(glGlobal.Team).GameLog(iEGC), (-.iDate(2) * 10000) + ((13 - .iDate(1)) * 100) + (31 - .iDate(0)))
                    End If
                End With
            Next iEGC
            SortIt()

            sp = New StackPanel
            sp.Width = glSeasonW.ActualWidth * (3 / 6) * 0.96
            sp.Margin = New Thickness(5)
            sp.Background = GetSkinBrushTBD()
            sp.Background.Opacity = 0.6
            DockPanel.SetDock(sp, Dock.Top)
            sp.HorizontalAlignment = Windows.HorizontalAlignment.Center
            sp.Children.Add(TitleBorder("RECORD VS " & glEncFranchises(mOpp).AKA))
            Grid.SetColumn(sp, 1)
            Grid.Children.Add(sp)

            Grid2 = New Grid
            sp.Children.Add(Grid2)
            ' Columns used below: 0 result, 1 score, 2 OT marker, 3 date, 4 '@', 5 stadium, 6
            ' boxscore link; game X goes in row X, below the header row.
            SetGrid(Grid2, 1, 7, glSeasonW.ActualHeight / 30, "1214163")
            Grid2.Width = sp.Width * 0.98
            Grid2.Margin = New Thickness(5)
            Grid2.HorizontalAlignment = Windows.HorizontalAlignment.Center

            For X = 1 To UBound(glSortNo)
                With glEncGames(glSortNo(X))
                    ' Scores are turned to the viewed team's side: when it is Teams(1), its score
                    ' is Score(1) and bHome is set, so mTS0 is the viewed team's score in the
                    ' W/T/L test.
                    Dim mTS0 As Integer = .Score(0), mTS1 As Integer = .Score(1)
                    Dim bHome As Boolean = False
                    If glEncTeams(.Teams(1)).Franchise = glGlobal.Team Then
                        mTS0 = .Score(1) : mTS1 = .Score(0) : bHome = True
                    End If

                    AddGridRow(Grid2)
                    If mTS0 > mTS1 Then
                        AddGridTB(Grid2, "W", glGlobal.hbrush, X, 0, "CB", 20, 1, 1)
                    Else
                        If mTS0 = mTS1 Then
                            AddGridTB(Grid2, "T", glGlobal.fBrush, X, 0, "CB", 18, 1, 1)
                        Else
                            AddGridTB(Grid2, "L", glGlobal.fBrush, X, 0, "CB", 20, 1, 1)
                        End If
                    End If
                    AddGridTB(Grid2, Format(mTS0, "") & "-" & Format(mTS1, ""), glGlobal.fBrush, X, 1, "CB", 16, 1, 1)
                    AddGridTB(Grid2, glStadiumsPDB(.Stadium).Name, glGlobal.fBrush, X, 5, "L", 16, 1, 1)
                    Dim DateT As Date = fGetEncScheduleDate(glEncGames(glSortNo(X)))

                    Dim sDate As String = fGetDayNameShort(DateT.DayOfWeek) & ", " & fGetMonthNameShort(DateT.Month) & " " & Format(DateT.Day) & ", " & Format(DateT.Year)
                    AddGridTB(Grid2, sDate, glGlobal.fBrush, X, 3, "L", 16, 1, 1)
                    ' Only road games get '@'; for home games column 4 stays empty.
                    If bHome = True Then
                    Else
                        AddGridTB(Grid2, "@", glGlobal.fBrush, X, 4, "C", 16, 1, 1)
                    End If
                    If .OT = True Then
                        AddGridTB(Grid2, "(OT)", glGlobal.fBrush, X, 2, "CB", 16, 1, 1)
                    End If

                    Dim tb As New TextBlock
                    tb.FontSize = GetFontSize(15)
                    tb.Cursor = Cursors.Hand
                    tb.Text = "Boxscore"
                    ' The tag is 'R:' followed by the glEncGames index of this game, which the
                    ' boxscore handler receives.
                    tb.Tag = "R:" & Format(glSortNo(X))
                    tb.TextDecorations = TextDecorations.Underline
                    tb.FontStyle = FontStyles.Italic
                    tb.HorizontalAlignment = Windows.HorizontalAlignment.Center
                    tb.TextAlignment = Windows.TextAlignment.Center
                    AddHandler tb.MouseDown, AddressOf Display_Enc_Team.EncBoxScore_Click
                    tb.TextWrapping = Windows.TextWrapping.Wrap
                    tb.Margin = New Thickness(8, 2, 0, 2)
                    tb.Foreground = New SolidColorBrush(glSkin.High)
                    Grid.SetRow(tb, X)
                    Grid.SetColumn(tb, 6)
                    Grid2.Children.Add(tb)

                End With

            Next X
        End With
    End Sub

    Public Sub EncByOpp_Click(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Marks the click handled so MouseDown does not bubble further. A tag that Val cannot read
        ' gives 0, which makes the rebuild fall back to the first sorted opponent.
        e.Handled = True
        Dim X As Integer
        X = Val(CType(sender, FrameworkElement).Tag)
        mOpp = X
        ' False keeps the mOpp just set instead of resetting it.
        ShowEncTeamByOpp(False)
    End Sub
End Module
