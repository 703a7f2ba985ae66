''' <summary>
''' Rebuilds the standings menu strip in the season window. It clears the stack panel and adds one
''' tab per entry: conference names in college mode, otherwise "Standings" plus an optional "Wild
''' Card". It then appends a "Real Stats" check box and sizes and centres the panel.
''' </summary>
Module Display_menu
    Public Sub ShowStandingsMenu(Index As Integer)
        Dim menu_width As Single
        With glSeasonW.stk_standings_menu
            .Children.Clear()
            Dim Menus() As String
            Dim sMenus As String = ""
            Dim dDiv As Integer = 0
            If glUserOpt.College Then
                For i = 1 To glConfDB.Count - 1
                    sMenus = sMenus & glConfDB(i).sName & ":"
                Next i
                dDiv = 47
                ' Drops the trailing colon so Split does not produce an empty last tab.
                sMenus = Left(sMenus, Len(sMenus) - 1)
            Else
                sMenus = "Standings:Wild Card"
                dDiv = glSeasonW.ActualWidth / 15
                ' With wild card hidden only one tab is built, so an Index of 1 selects nothing.
                If glGlobal.ShowWC = False Then sMenus = "Standings"
            End If

            Menus = Split(sMenus, ":")
            For I = 0 To UBound(Menus)
                ' Only the tab whose position equals Index is marked selected, and Format(I) gives
                ' its key, e.g. "1" for the second tab.
                .Children.Add(MenuBorder(Format(I), Menus(I), I = Index, "STAND", dDiv, 0, False))
            Next

            Dim chkReal As New CheckBox()
            .Children.Add(chkReal)
            With chkReal
                .Foreground = glGlobal.fBrush
                .VerticalAlignment = Windows.VerticalAlignment.Center
                .Margin = New Thickness(fGetMargin(15), 0, 0, 0)
            End With
            Dim tblk As New TextBlock
            With tblk
                .TextWrapping = TextWrapping.Wrap
                .FontSize = GetFontSize(16, False)
                .TextWrapping = TextWrapping.Wrap
                .VerticalAlignment = VerticalAlignment.Center
                .TextAlignment = TextAlignment.Left
                .Text = "Real Stats"
            End With
            ' Set before the handlers are attached, so the initial state does not raise
            ' RealStatsSched_Click.
            chkReal.IsChecked = glGlobalOpt.ShowRealStatsSchedule
            chkReal.Content = tblk
            AddHandler chkReal.Checked, AddressOf Display_Standings.RealStatsSched_Click
            AddHandler chkReal.Unchecked, AddressOf Display_Standings.RealStatsSched_Click
        End With
        ' Width ignores the tab count: 1/12 + 7/25 + 4/20 of window width, e.g. 1200 gives 100 +
        ' 336 + 240 = 676.
        menu_width = 0
        For iMenu = 0 To 11
            Select Case iMenu
                Case 0
                    menu_width = menu_width + (glSeasonW.ActualWidth / 12)
                Case 1 To 7
                    menu_width = menu_width + (glSeasonW.ActualWidth / 25)
                Case Else
                    menu_width = menu_width + (glSeasonW.ActualWidth / 20)
            End Select
        Next
        With glSeasonW.stk_standings_menu
            .Width = menu_width
            .HorizontalAlignment = HorizontalAlignment.Center
            .Margin = New Thickness(0, GetThickness(5), 0, 0)
        End With
    End Sub

End Module
