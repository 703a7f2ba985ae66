' Builds the encyclopedia options screen on the glSeasonW window: a styled header band, a panel
' for editing the career and team multipliers, and a read-only table of qualifying minimums
' derived from those multipliers. ShowEncOptions runs the three builders in order, while
' EncOptions rebuilds only the table, so the shown thresholds can be refreshed after glEnc's
' multipliers change without rebuilding the input boxes. Each builder clears its target StackPanel
' before adding content, so a repeated call replaces the earlier content instead of appending to
' it. Sizes are scaled from the window's ActualWidth and ActualHeight, so they depend on the
' window having already been laid out.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Module Display_Enc_Options
    Public Sub ShowEncOptions()
        Call DisplayEncOptionsHeader()
        Call ShowEncOptions1()
        Call ShowEncOptions2()
    End Sub

    Public Sub ShowEncOptions1()

        ' Clearing first keeps a second call from stacking a duplicate options grid under the
        ' first.
        glSeasonW.stk_Encoptions1.Children.Clear()
        Dim g As Grid = AddGridStructureOption("Qualifying Options", glSeasonW.stk_Encoptions1, glSeasonW)

        Call AddGridRow(g, 0)
        Call AddGridTB(g, "These options are used to determine the qualifying performances for displaying various stats.  They prevent a low usage player from appearing at the top of leaderboards in categories like Rushing Average." & vbCr & vbCr &
                       "Based on the number of seasons in your encyclopedia, the program will set default values for the career/franchise/team multipliers.  You can change these if you wish.  The program will make an internal adjustment for any franchise/team which has played in less than the total number of years in the encyclopedia." & vbCr, glGlobal.fBrush, 1, 0, "LIW", 15, 1, 1, "", "", 0, 0, 0)

        ' Each panel is placed in the row just added by taking the last row index (Count - 1), so
        ' the row must be added before Grid.SetRow is called.
        Dim s As New StackPanel
        AddGridRow(g, 0)
        Grid.SetRow(s, g.RowDefinitions.Count - 1)
        g.Children.Add(s)
        s.HorizontalAlignment = Windows.HorizontalAlignment.Left
        s.Orientation = Orientation.Horizontal
        ' The text box width is one fortieth of the window width, so a 1200-pixel-wide window
        ' gives a width of 30.
        s.Children.Add(GetOptionsTextBox("CareerModifier", 5, CInt(glSeasonW.ActualWidth / 40), False, 0, ""))
        AddStkTB(s, "Career Modifier", 0, "L", "")
        ' The button width is one eighteenth of the window width, and CInt rounds it: 1200 / 18 =
        ' 66.67 becomes 67.
        s.Children.Add(AddButton("Update", "", 134, g.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 18), 1, False, False, False, False, 1, ""))

        ' The team row repeats the career row's layout, but its panel is attached to the grid
        ' after it has been filled.
        s = New StackPanel
        AddGridRow(g, 0)
        Grid.SetRow(s, g.RowDefinitions.Count - 1)
        s.HorizontalAlignment = Windows.HorizontalAlignment.Left
        s.Orientation = Orientation.Horizontal
        s.Children.Add(GetOptionsTextBox("TeamModifier", 5, CInt(glSeasonW.ActualWidth / 40), False, 0, ""))
        AddStkTB(s, "Team Modifier", 0, "L", "")
        s.Children.Add(AddButton("Update", "", 134, g.RowDefinitions.Count - 1, 0, True, False, False, False, 1, 0, CInt(glSeasonW.ActualWidth / 18), 1, False, False, False, False, 1, ""))
        g.Children.Add(s)


    End Sub
    ''' <summary>
    ''' Rebuilds only the thresholds table and leaves the header and the modifier inputs untouched.
    ''' </summary>
    Public Sub EncOptions()

        Call ShowEncOptions2()

    End Sub
    Public Sub ShowEncOptions2()


        glSeasonW.stk_Encoptions2.Children.Clear()
        Dim g As Grid = AddGridStructureOption("Qualifying Options", glSeasonW.stk_Encoptions2, glSeasonW)

        ' The column headings and the six categories are written to rows 1 through 7.
        AddGridRow(g, 0)
        AddGridRow(g, 0)
        AddGridRow(g, 0)
        AddGridRow(g, 0)
        AddGridRow(g, 0)
        AddGridRow(g, 0)
        AddGridRow(g, 0)
        ' The four columns hold the category name and the career, team and season minimums.
        g.ColumnDefinitions.Add(New ColumnDefinition)
        g.ColumnDefinitions.Add(New ColumnDefinition)
        g.ColumnDefinitions.Add(New ColumnDefinition)
        g.ColumnDefinitions.Add(New ColumnDefinition)
        ' Only the first column gets a fixed width of one sixth of the window width (1200 gives
        ' 200). The other three keep WPF's default star width and share the rest equally.
        g.ColumnDefinitions.Item(0).Width = New GridLength(glSeasonW.ActualWidth / 3 / 2)
        AddGridTB(g, "CATEGORY", glGlobal.fBrush, 1, 0, "LB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "CAREER", glGlobal.fBrush, 1, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "TEAM", glGlobal.fBrush, 1, 2, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "SEASON", glGlobal.fBrush, 1, 3, "CB", 16, 1, 1, "", "", 0, 0, 0)


        AddGridTB(g, "Pass Attempts", glGlobal.fBrush, 2, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Rush Attempts", glGlobal.fBrush, 3, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Receptions", glGlobal.fBrush, 4, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "FG/XP Atts", glGlobal.fBrush, 5, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Punts", glGlobal.fBrush, 6, 0, "L", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "KO/Punt Returns", glGlobal.fBrush, 7, 0, "L", 16, 1, 1, "", "", 0, 0, 0)


        ' Career minimums are the season base values multiplied by CareerModifier and truncated by
        ' Int. With a modifier of 1.3, FG/XP attempts give 16 * 1.3 = 20.8, which is shown as 20.
        AddGridTB(g, Format(Int(200 * glEnc.CareerModifier), ""), glGlobal.fBrush, 2, 1, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(Int(100 * glEnc.CareerModifier), ""), glGlobal.fBrush, 3, 1, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(Int(24 * glEnc.CareerModifier), ""), glGlobal.fBrush, 4, 1, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(Int(16 * glEnc.CareerModifier), ""), glGlobal.fBrush, 5, 1, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(Int(24 * glEnc.CareerModifier), ""), glGlobal.fBrush, 6, 1, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(Int(24 * glEnc.CareerModifier), ""), glGlobal.fBrush, 7, 1, "C", 16, 1, 1, "", "", 0, 0, 0)


        ' Team minimums scale the same base values by TeamModifier.
        AddGridTB(g, Format(Int(200 * glEnc.TeamModifier), ""), glGlobal.fBrush, 2, 2, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(Int(100 * glEnc.TeamModifier), ""), glGlobal.fBrush, 3, 2, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(Int(24 * glEnc.TeamModifier), ""), glGlobal.fBrush, 4, 2, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(Int(16 * glEnc.TeamModifier), ""), glGlobal.fBrush, 5, 2, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(Int(24 * glEnc.TeamModifier), ""), glGlobal.fBrush, 6, 2, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(Int(24 * glEnc.TeamModifier), ""), glGlobal.fBrush, 7, 2, "C", 16, 1, 1, "", "", 0, 0, 0)


        ' The season column shows the unscaled base values that the career and team columns
        ' multiply, so a base changed here must also be changed in those two blocks to keep the
        ' columns consistent.
        AddGridTB(g, Format(Int(200), ""), glGlobal.fBrush, 2, 3, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(Int(100), ""), glGlobal.fBrush, 3, 3, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(Int(24), ""), glGlobal.fBrush, 4, 3, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(Int(16), ""), glGlobal.fBrush, 5, 3, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(Int(24), ""), glGlobal.fBrush, 6, 3, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(Int(24), ""), glGlobal.fBrush, 7, 3, "C", 16, 1, 1, "", "", 0, 0, 0)

    End Sub
    Public Sub DisplayEncOptionsHeader()

        With glSeasonW
            ' The header band is one fifteenth of the window height, and the header grid rows use
            ' half of that: a 900-pixel window gives a 60-pixel band with 30-pixel rows.
            .bdrEncoptions.Height = glSeasonW.ActualHeight / 15
            Dim startpoint As Point = New Point
            startpoint.X = 0
            startpoint.Y = 0
            Dim endpoint As Point = New Point
            ' In the brush's relative coordinates this end point lies outside the border, so the
            ' fade from black runs diagonally toward the top right and is not fully transparent
            ' within the band.
            endpoint.X = 2
            endpoint.Y = -1
            .bdrEncoptions.BorderThickness = New Thickness(GetThickness(2))
            .bdrEncoptions.BorderBrush = Windows.Media.Brushes.White
            .bdrEncoptions.Background = New LinearGradientBrush(Colors.Black, Colors.Transparent, startpoint, endpoint)
            SetGrid(.g_Encoptions_Header, 2, 10, CSng(glSeasonW.ActualHeight / 15 / 2), "1333333333")
            Dim dse As New System.Windows.Media.Effects.DropShadowEffect
            dse.Opacity = 1
            dse.ShadowDepth = 0
            dse.BlurRadius = 9
            dse.RenderingBias = Media.Effects.RenderingBias.Quality
            dse.Color = Colors.Black
            ' The title joins the global encyclopedia name with " - Options" and goes in row 0,
            ' column 1 of the header grid.
            Call AddGridTB(.g_Encoptions_Header, glGlobal.Enc & " - Options", Brushes.White, 0, 1, "CBI", 22, 1, 99, "", "", 0, 0, 0)

        End With


    End Sub


End Module
