' Draws the coach's playoff history. Each game in glEncGamesP that involves the current coach
' becomes its own one-game grid. Games are grouped into bordered panels, one for each run of
' consecutive games that share a Year, and these panels are stacked as rows of an outer grid. Each
' line is told from the coach's side: that side's team, result and score come first and the
' opponent follows. A box score link tagged "P:" plus the glEncGamesP index passes the game to
' EncBoxScore_Click.
Imports System
Imports System.Windows.Ink
Imports System.Math
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Input

Module Display_enc_Coach_PO

    '************
    Public Sub ShowEncCoachScreenPO()
        ' Year of the panel being filled; because it starts at 0, the first matching game with a
        ' nonzero Year opens the first panel.
        Dim iYear = 0
        With glSeasonW.dp_EncCoachScreenStuff
            .Children.Clear()
            Dim myGrid As New Grid
            .Children.Add(myGrid)

            Dim loc As Integer = -1

            ' Receives each game grid and is replaced by a fresh panel at every Year change, so
            ' games are grouped only while same-Year games are consecutive in glEncGamesP.
            Dim o As New StackPanel
            For I = 1 To glEncGamesP.Count - 1
                With glEncGamesP(I)
                    Dim homevis As Integer = 0
                    ' homevis is the index of the coach's side in Coach, Teams and Score; when
                    ' both sides have this coach, side 1 is taken.
                    If .Coach(0) = glGlobal.Coach Or .Coach(1) = glGlobal.Coach Then
                        If .Coach(1) = glGlobal.Coach Then homevis = 1
                        Dim myGrid2 As New Grid
                        ' Each game gets its own ten-column grid with no initial rows; the
                        ' 10-digit width string lines up with those columns.
                        SetGrid(myGrid2, 0, 10, glSeasonW.ActualHeight / 30, "4121441663")
                        If .Year <> iYear Then
                            o = New StackPanel
                            Dim myB As Border = New Border

                            myB.BorderBrush = glGlobal.fBrush
                            myB.BorderThickness = New Thickness(GetThickness(2))
                            myB.Background = GetSkinBrushTBD()
                            myB.Background.Opacity = 0.6
                            myGrid.Children.Add(myB)
                            myB.Child = o
                            loc = loc + 1


                            myB.Width = glSeasonW.ActualWidth * 0.9
                            o.Width = glSeasonW.ActualWidth * 0.9
                            myB.Margin = New Thickness(GetThickness(5))
                            DockPanel.SetDock(myB, Dock.Top)
                            o.HorizontalAlignment = HorizontalAlignment.Left
                            ' Each year's border takes a new row in the outer grid, so panels
                            ' stack downward in the order their years first appear.
                            AddGridRow(myGrid, 0)
                            Grid.SetRow(myB, myGrid.RowDefinitions.Count - 1)
                            iYear = .Year
                            AddGridRow(myGrid2, 0)
                            ' The year heading shares the first game's grid, spanning all ten
                            ' columns in the row above that game.
                            AddGridTB(myGrid2, glEncYear(.Year).Name, glGlobal.hbrush, myGrid2.RowDefinitions.Count - 1, 0, "LB", 18, 1, 10)
                        End If


                        o.Children.Add(myGrid2)
                        myGrid2.Width = o.Width * 0.98
                        ' Scores are reordered so the coach's side comes first: homevis=1 with
                        ' Score (17, 24) gives S0=24 and S1=17, shown as a W and "24-17".
                        Dim S0 As Integer = .Score(homevis)
                        Dim S1 As Integer = .Score(1 - homevis)
                        ' Every cell of the game goes in the row just added, addressed as
                        ' RowDefinitions.Count - 1; this is row 1 when a year heading was placed
                        ' and row 0 otherwise.
                        AddGridRow(myGrid2, 0)
                        AddGridTB(myGrid2, glEncTeams(.Teams(homevis)).AKA, glGlobal.fBrush, myGrid2.RowDefinitions.Count - 1, 0, "L", 16, 1, 1)
                        AddGridTB(myGrid2, glEncTeams(.Teams(1 - homevis)).AKA, glGlobal.fBrush, myGrid2.RowDefinitions.Count - 1, 5, "L", 16, 1, 1)
                        If S0 > S1 Then
                            AddGridTB(myGrid2, "W", glGlobal.hbrush, myGrid2.RowDefinitions.Count - 1, 1, "CB", 20, 1, 1)
                        ElseIf S0 = S1 Then
                            AddGridTB(myGrid2, "T", glGlobal.fBrush, myGrid2.RowDefinitions.Count - 1, 1, "CB", 18, 1, 1)
                        Else
                            AddGridTB(myGrid2, "L", glGlobal.fBrush, myGrid2.RowDefinitions.Count - 1, 1, "CB", 20, 1, 1)
                        End If
                        AddGridTB(myGrid2, Format(S0, "") & "-" & Format(S1, ""), glGlobal.fBrush, myGrid2.RowDefinitions.Count - 1, 2, "C", 16, 1, 1)
                        AddGridTB(myGrid2, glStadiumsPDB(.Stadium).Name, glGlobal.fBrush, myGrid2.RowDefinitions.Count - 1, 7, "L", 16, 1, 1)

                        ' Games with GameID 31 show their name in the highlight brush.
                        If .GameID = 31 Then
                            AddGridTB(myGrid2, .Name, glGlobal.hbrush, myGrid2.RowDefinitions.Count - 1, 8, "L", 16, 1, 1)
                        Else
                            AddGridTB(myGrid2, .Name, glGlobal.fBrush, myGrid2.RowDefinitions.Count - 1, 8, "L", 16, 1, 1)
                        End If


                        Dim myDate As Date = fGetEncScheduleDate(glEncGamesP(I))

                        Dim strX As String = fGetDayNameShort(myDate.DayOfWeek) & ", " & fGetMonthNameShort(myDate.Month) & " " & Format(myDate.Day, "") & ", " & Format(myDate.Year, "")



                        AddGridTB(myGrid2, strX, glGlobal.fBrush, myGrid2.RowDefinitions.Count - 1, 4, "L", 16, 1, 1)

                        ' The "@" marker is left out only when the coach is side 1, the game is
                        ' not neutral and GameID is not 31; in every other case it is shown.
                        If homevis = 1 And .Neutral = False And .GameID <> 31 Then
                        Else
                            AddGridTB(myGrid2, "@", glGlobal.fBrush, myGrid2.RowDefinitions.Count - 1, 6, "C", 16, 1, 1)
                        End If

                        If .OT Then
                            AddGridTB(myGrid2, "(OT)", glGlobal.fBrush, myGrid2.RowDefinitions.Count - 1, 3, "CB", 16, 1, 1)
                        End If
                        Dim myTB As New TextBlock
                        myTB.FontSize = CDbl(GetFontSize(15))
                        myTB.Cursor = Cursors.Hand
                        myTB.Text = "Boxscore"
                        myTB.Tag = "P:" & Format(I, "")
                        myTB.TextDecorations = TextDecorations.Underline
                        myTB.FontStyle = FontStyles.Italic
                        myTB.HorizontalAlignment = HorizontalAlignment.Center
                        myTB.TextAlignment = TextAlignment.Center
                        AddHandler myTB.MouseDown, AddressOf EncBoxScore_Click
                        myTB.TextWrapping = TextWrapping.Wrap
                        myTB.Margin = New Thickness(8, 2, 0, 2)
                        myTB.Foreground = New SolidColorBrush(glSkin.High)
                        Grid.SetRow(myTB, myGrid2.RowDefinitions.Count - 1)
                        Grid.SetColumn(myTB, 9)
                        myGrid2.Children.Add(myTB)

                    End If

                End With
            Next


        End With
    End Sub

End Module
