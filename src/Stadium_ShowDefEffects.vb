' Draws a reference chart of defensive adjustments into g_DefEffects and then shows its border.
' The top table crosses 16 defensive calls with 11 offensive play types using fGetDefEffect. The
' bottom table crosses blitz rows for standard and tight sets, with and without hurry, against 8
' of those play types. Each of its cells uses two three-character fields from glTables.Blitz.
' Non-zero values show as their absolute value: dark red when positive, dark green with a black
' box when negative. Zeros are left blank.
Option Compare Binary
Imports System.Windows
Imports System.Windows.Media
Module Stadium_ShowDefEffects
    Public Sub ShowDefEffectsChart()
        glSeasonW.bdr_DefEffects.VerticalAlignment = Windows.VerticalAlignment.Center
        glSeasonW.bdr_DefEffects.Margin = New System.Windows.Thickness(GetThickness(15))
        glSeasonW.bdr_DefEffects.Padding = New System.Windows.Thickness(GetThickness(5))
        glSeasonW.bdr_DefEffects.Background = Brushes.WhiteSmoke
        glSeasonW.g_DefEffects.Children.Clear()
        'SET UP COLUMNS
        SetGrid(glSeasonW.g_DefEffects, 41, 23, glSeasonW.ActualHeight / 42, "31111111111111111111111")

        MakeSureNoPreview()
        Dim OptionAdj As Integer = 0
        If glGame(glGlobal.RTSGame).YardLine > 79 Then
            OptionAdj = 10
        End If

            Dim s() As String
            ' Each offense type takes two columns starting at 1 (1, 3 ... 21), and rows 0 and 1
            ' read together as one label.
            s = Split("Ins*Out**Option*Screen*Flair*Quick*Med S*Med*Med L*Long", "*")
            For z = 0 To 10
                AddGridTB(glSeasonW.g_DefEffects, s(z), Brushes.Black, 0, 1 + z * 2, "CB", 14, 1, 2, "", "", 0, 0, 0)
            Next z
            s = Split("Run*Run*Draw*Play*Pass*Pass*Toss*Pass*Pass*Pass*Pass", "*")
            For z = 0 To 10
                AddGridTB(glSeasonW.g_DefEffects, s(z), Brushes.Black, 1, 1 + z * 2, "CB", 14, 1, 2, "", "", 0, 0, 0)
            Next z
            ' The sixteen defensive calls go down column 0. add skips a row after the fifth and
            ' tenth calls, so z 0-4 land in rows 2-6, z 5-9 in rows 8-12 and z 10-15 in rows
            ' 14-19.
            s = Split("Short*Run*Inside R*Outside R*Run Blz*All P*All P-TC*Blz LB*Blz DB*Blz All*B&R*St Man*So Man*St Zone*Dp Zone*Prevent", "*")
        For z = 0 To 15
            Dim add As Integer = z
            If z > 9 Then add = add + 1
            If z > 4 Then add = add + 1

            AddGridTB(glSeasonW.g_DefEffects, s(z), Brushes.Black, 2 + add, 0, "LB", 14, 1, 1, "", "", 0, 0, 0)
        Next z

        For i = 1 To 11
            For j = 1 To 16
                Dim add As Integer
                add = j
                If j > 10 Then add = add + 1
                If j > 5 Then add = add + 1
                Dim bEffect As Boolean = True
                ' The same gap rule on the 1-based j puts each value on its label's row. For
                ' example, j = 12 gives add 14 and row 15, where label z = 11 sits.
                Dim iEffect As Integer = fGetDefEffect(i, j, True)
                Dim str As String = Format(Math.Abs(iEffect), "")
                Dim bgb As Windows.Media.Brush = Brushes.DarkGreen
                ' Positive effects are red and unboxed. Negative ones are green and boxed, which
                ' the legend says favor the defense. Zero is not drawn.
                If iEffect > 0 Then
                    bgb = Brushes.DarkRed
                    bEffect = False
                End If
                If iEffect <> 0 Then
                    AddGridTB(glSeasonW.g_DefEffects, Format(Math.Abs(iEffect), ""), bgb, add + 1, 1 + (i - 1) * 2, "CB", 16, 1, 2, "", "", 0, 0, 0)


                    If bEffect Then
                        Dim brd As Windows.Controls.Border
                        brd = New Windows.Controls.Border
                        brd.BorderThickness = New Windows.Thickness(1)
                        brd.BorderBrush = New SolidColorBrush(Colors.Black)
                        ' The box gets the number's row, column and two-column span, so it frames
                        ' that cell.
                        Windows.Controls.Grid.SetRow(brd, add + 1)
                        Windows.Controls.Grid.SetColumn(brd, 1 + (i - 1) * 2)
                        Windows.Controls.Grid.SetColumnSpan(brd, 2)
                        brd.Width = glSeasonW.ActualWidth / 60
                        glSeasonW.g_DefEffects.Children.Add(brd)
                        brd.Margin = New Windows.Thickness(GetThickness(1))
                    End If
                End If
            Next j
        Next i

        'SET ROW HEIGHTS TO EQUAL ZERO
        For i = 10 To 12
            ' Rows 10 to 12 hold the j = 8 to 10 entries (Blz LB, Blz DB, Blz All); zero height
            ' hides them.
            glSeasonW.g_DefEffects.RowDefinitions(i).Height = New System.Windows.GridLength(0)
        Next i
        ' Rows 7 and 13 are the gaps left by the add rule, given a small fixed height.
        glSeasonW.g_DefEffects.RowDefinitions(7).Height = New System.Windows.GridLength(glSeasonW.ActualHeight / 70)
        glSeasonW.g_DefEffects.RowDefinitions(13).Height = New System.Windows.GridLength(glSeasonW.ActualHeight / 70)

        ' The offense headers repeat at rows 21 and 22 for the bottom table, in the same columns
        ' as above.
        s = Split("Ins*Out**Option*Screen*Flair*Quick*Med S*Med*Med L*Long", "*")
        For z = 0 To 10
            AddGridTB(glSeasonW.g_DefEffects, s(z), Brushes.Black, 21, 1 + z * 2, "LB", 14, 1, 2, "", "", 0, 0, 0)
        Next z
        s = Split("Run*Run*Draw*Play*Pass*Pass*Toss*Pass*Pass*Pass*Pass", "*")
        For z = 0 To 10
            AddGridTB(glSeasonW.g_DefEffects, s(z), Brushes.Black, 22, 1 + z * 2, "LB", 14, 1, 2, "", "", 0, 0, 0)
        Next z

        ' Light yellow bands mark rows 23, 27, 31 and 35, the group headers from the label list
        ' below.
        AddGridBorder(glSeasonW.g_DefEffects, Brushes.LightYellow, 23, 0, 1, 30, False)
        AddGridBorder(glSeasonW.g_DefEffects, Brushes.LightYellow, 27, 0, 1, 30, False)
        AddGridBorder(glSeasonW.g_DefEffects, Brushes.LightYellow, 31, 0, 1, 30, False)
        AddGridBorder(glSeasonW.g_DefEffects, Brushes.LightYellow, 35, 0, 1, 30, False)

        s = Split("Standard*Blz LB*Blz DB*Blz All*Tight*Blz LB*Blz DB*Blz All*Standard+Hurry*Blz LB*Blz DB*Blz All*Tight+Hurry*Blz LB*Blz DB*Blz All", "*")
        ' Labels land in rows 23-38 (2 + z + 21), so each group header is followed by its three
        ' blitz rows.
        For z = 0 To 15
            Dim add As Integer = z + 21
            AddGridTB(glSeasonW.g_DefEffects, s(z), Brushes.Black, 2 + add, 0, "LB", 14, 1, 2, "", "", 0, 0, 0)
        Next z

            For i = 0 To 1
                For j = 1 To 6
                    For k = 1 To 8
                        Dim add As Integer
                        ' For group j, Blitz(2j-1) supplies the large completion figure and
                        ' Blitz(2j) the small yards-after-catch figure, per the legend.
                        add = 1 + (j - 1) * 2
                        ' addmid selects the three-character field: i = 0 reads fields 1-8 and i =
                        ' 1 reads fields 9-16.
                        Dim addmid As Integer = k + i * 8

                        ' For example, i = 1, j = 2, k = 3 gives addmid 11, which reads characters
                        ' 31-33 of Blitz(3) and shows them at row 33, column 11.
                        Dim acc As Integer = Val(Mid(glTables.Blitz(add), 1 + (addmid - 1) * 3, 3))
                        Dim bgb As Windows.Media.Brush = Brushes.DarkGreen
                        Dim bEffect As Boolean = True

                        If acc > 0 Then
                            bgb = Brushes.DarkRed
                            bEffect = False
                        End If
                        Dim ir As Integer
                        ir = 23 + j + i * 8
                        ' Groups 4-6 skip one row for the second header. i = 0 therefore gives
                        ' rows 24-26 and 28-30, and i = 1 gives rows 32-34 and 36-38.
                        If j > 3 Then ir = ir + 1

                        If acc <> 0 Then

                            ' k = 1 to 8 fills columns 7-22 in pairs, under offense headers 4
                            ' through 11 (Option through Long). The first three play types get no
                            ' blitz values.
                            AddGridTB(glSeasonW.g_DefEffects, Format(Math.Abs(acc), ""), bgb, ir, 5 + k * 2, "CB", 16, 1, 1, "", "", 0, 0, 0)
                            If bEffect And acc <> 0 Then
                                Dim brd As Windows.Controls.Border
                                brd = New Windows.Controls.Border
                                brd.BorderThickness = New Windows.Thickness(1)
                                brd.BorderBrush = New SolidColorBrush(Colors.Black)
                                Windows.Controls.Grid.SetRow(brd, ir)

                                Windows.Controls.Grid.SetColumn(brd, 5 + k * 2)
                                glSeasonW.g_DefEffects.Children.Add(brd)
                                brd.Margin = New Windows.Thickness(GetThickness(1))
                            End If
                        End If
                        add = 2 + (j - 1) * 2

                        bEffect = True
                        acc = Val(Mid(glTables.Blitz(add), 1 + (addmid - 1) * 3, 3))
                        bgb = Brushes.DarkGreen

                        If acc > 0 Then
                            bgb = Brushes.DarkRed
                            bEffect = False
                        End If

                        ir = 23 + j + i * 8
                        If j > 3 Then ir = ir + 1

                        If acc <> 0 Then

                        ' The small figure sits in the right-hand column of the pair, in a smaller
                        ' font and left-aligned, with a narrower left-aligned box.
                        AddGridTB(glSeasonW.g_DefEffects, "  " & Format(Math.Abs(acc), ""), bgb, ir, 6 + k * 2, "LB^", 12, 1, 1, "", "", 0, 0, 0)
                        If bEffect And acc <> 0 Then
                            Dim brd As Windows.Controls.Border
                            brd = New Windows.Controls.Border
                            brd.BorderThickness = New Windows.Thickness(1)
                            brd.BorderBrush = New SolidColorBrush(Colors.Black)
                            Windows.Controls.Grid.SetRow(brd, ir)
                            brd.HorizontalAlignment = HorizontalAlignment.Left
                            brd.Width = glSeasonW.ActualWidth / 100
                            Windows.Controls.Grid.SetColumn(brd, 6 + k * 2)
                            glSeasonW.g_DefEffects.Children.Add(brd)
                            brd.Margin = New Windows.Thickness(GetThickness(1))
                        End If
                        End If
                    Next k
                Next j
            Next i
        AddGridTB(glSeasonW.g_DefEffects, "Green boxed adjustments favor the defense. Large numbers indicate adjustment to completion%. Small numbers indicate adjustment to yards after the catch", Brushes.Black, 39, 0, "LIW", 13, 3, 40, "", "", 0, 0, 0)


        ' Shown only after both tables and the legend are built.
        glSeasonW.bdr_DefEffects.Visibility = Windows.Visibility.Visible
    End Sub

End Module
