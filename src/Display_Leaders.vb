' Builds the season Leaders page. A combo box picks one of seven categories (four team rankings,
' three individual groups) and a button switches between top-5 and top-10 lists. ShowLeaders draws
' one bordered card per statistic into a five-column grid. For each card it loads a fresh report
' sorted on that statistic, reads the ranked indexes from glSortNo, and formats each value from
' per-statistic code tables. The module fields mShowWhat and mTop10 carry the current choices
' between the event handlers and ShowLeaders.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Module Display_Leaders
    ''' <summary>
    ''' Current category, 1 to 7, equal to the combo index plus one: 1 to 4 are the team best/worst
    ''' offense/defense rankings, 5 to 7 the individual offense, defense and special-teams groups.
    ''' </summary>
    Public mShowWhat As Int32
    ''' <summary>
    ''' True shows ten ranked rows per card; False shows five, with the first leader featured and
    ''' pictured.
    ''' </summary>
    Public mTop10 As Boolean
    ''' <summary>
    ''' Resets to the top-5 view and the first category so that the freshly built combo selection
    ''' and "Top 10" button label match the state.
    ''' </summary>
    Sub DisplayLeaders()

        mTop10 = False
        mShowWhat = 1
        SetLeadersHeader()
        ShowLeaderCombos()
        ShowLeaders()

    End Sub

    Sub ShowLeaderCombos()
        Dim stlist() As String
        Dim ctr As Int32
        Dim cMenu As New ComboBox
        Dim c As ComboBoxItem

        glSeasonW.stk_Leaders_menu.Children.Clear()

        cMenu = GetNewComboBox()

        cMenu.Background = New SolidColorBrush(glSkin.Back_L)
        cMenu.Margin = New Thickness(2)
        cMenu.FontSize = GetFontSize(14, False)
        cMenu.Foreground = Brushes.Black
        c = New ComboBoxItem

        cMenu.MinWidth = glSeasonW.ActualWidth / 10

        ' The item order fixes the mShowWhat mapping, so reordering these entries changes which
        ' tables ShowLeaders uses.
        stlist = Split("Team - Best Offense*Team - Best Defense*Team - Worst Offense*Team - Worst Defense*Individual - Offense*Individual - Defense*Individual - Special Teams", "*")
        For ctr = 0 To UBound(stlist)
            c = New ComboBoxItem
            c.FontSize = GetFontSize(14, False)
            c.Margin = New Thickness(2, 2, 5, 2)
            c.Content = stlist(ctr)
            cMenu.Items.Add(c)
        Next

        ' The index is set before AddHandler, so building the menu does not raise
        ' Leaders_team_Click; DisplayLeaders draws the first view itself.
        cMenu.SelectedIndex = 0
        cMenu.MaxDropDownHeight = glSeasonW.ActualHeight * 0.75
        AddHandler cMenu.SelectionChanged, AddressOf Leaders_team_Click
        glSeasonW.stk_Leaders_menu.Children.Add(cMenu)

        ' The caption is always "Top 10" here, which is correct only because DisplayLeaders clears
        ' mTop10 before calling this.
        glSeasonW.stk_Leaders_menu.Children.Add(AddButton("Top 10", "Top10", 53, 0, 0, True, mTop10, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
    End Sub

    Sub Leaders_team_Click(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim t1 As String
        t1 = CType(sender, FrameworkElement).Tag

        e.Handled = True
        ' SelectedIndex is -1 when the selection is cleared, and there is no category to show
        ' then.
        If sender.selectedindex < 0 Then Exit Sub

        ' For example, picking "Individual - Offense" (index 4) gives mShowWhat 5.
        mShowWhat = sender.selectedindex + 1

        ShowLeaders()
    End Sub


    Sub SetLeadersHeader()

        glSeasonW.lblLeadersName.Content = glGlobal.Year & " Leaders"

        glSeasonW.lblLeadersName.FontSize = GetFontSize(20, False)

        SetHeader(glSeasonW.bdrLeaders, True, glSeasonW.imgLeadersLogo)
        glSeasonW.imgLeadersLogo.Tag = "110207"
        glSeasonW.imgLeadersLogo.Cursor = Cursors.Hand
    End Sub

    ''' <summary>
    ''' Toggles the list length and relabels the button with the mode a further click would switch
    ''' to, then redraws the header and all cards.
    ''' </summary>
    Sub LeaderTop10(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim btn As Button
        mTop10 = Not mTop10


        btn = sender
        If mTop10 = True Then
            btn.Content = "Top 5"
        Else
            btn.Content = "Top 10"
        End If

        SetLeadersHeader()

        ShowLeaders()
    End Sub

    ''' <summary>
    ''' Rebuilds every card for the current category. The order within each pass matters: set Sort
    ''' and ID on a new glReport, run the report so glSortNo is refilled, then read the ranked
    ''' values for that statistic.
    ''' </summary>
    Sub ShowLeaders()
        Dim ctr As Int32
        Dim rndg As String, ctr1 As Int32
        Dim rndg2 As String
        Dim cols As String
        Dim strTitle As String, strTitle1 As String
        Dim t As String
        Dim t1 As String
        Dim strType() As String
        Dim strpLW() As String
        Dim strpSR() As String
        Dim icol As Int32, irow As Int32
        Dim j As Int32
        Dim i As Int32
        Dim iX As Int32, iY As Int32
        Dim gr1 As Grid
        Dim strLogo As String
        Dim strgroup As String
        Dim iHidden As Int32
        Dim mult As Single


        t = ""
        rndg = ""
        rndg2 = ""
        ' Starting at column 4 and row -1 makes the first card's increment wrap to column 0 and
        ' row 0, which also adds the first row definition.
        icol = 1
        irow = 2
        iY = -1
        iX = 4
        j = 1


        ReDim strType(0)

        ReDim strpLW(0)
        ReDim strpSR(0)
        Mouse.OverrideCursor = Cursors.Wait

        glSeasonW.sb_Leaders.ScrollToTop()

        With glSeasonW.g_Leaders

            .RowDefinitions.Clear()
            .ColumnDefinitions.Clear()
            .Children.Clear()
            .Background = Brushes.Transparent
            ' Five equal columns give five cards per row.
            For ctr = 0 To 4
                .ColumnDefinitions.Add(New ColumnDefinition())
            Next

            .Margin = New Thickness(5)

        End With


        ' Per category, strType holds card titles, strpLW holds subtitles, cols holds the sort
        ' column of each statistic, and strgroup holds one format digit per statistic, all matched
        ' by position.
        Select Case mShowWhat
            Case 1, 2, 3, 4
                strType = Split("YARDS / G*POINTS / G*TOUCHDOWNS*FIRST DOWNS / G*PENALTIES*TIMES SACKED*TIME OF POSSESSION*PASS ATT / G*PASS YDS / G*PASS YPA*PASS TD*RUSH ATT / G*RUSH YDS / G*RUSH AVG*RUSH TD*FIELD GOALS MADE*FIELD GOALS ATT*XP MADE*XP ATT*PUNT ATT*PUNT GROSS AVG*PUNT NET AVG*KOR ATT*KOR YDS*KOR AVG*KOR TD*PR ATT*PR YDS*PR AVG*PR TD", "*")
                ' These subtitles are never read for team categories, because the titles use
                ' strpLW only when mShowWhat is above 4.
                strpLW = Split("YDS*YDS*YDS*PTS*TD*1stD*PEN*SACK*TOP", "*")
                ' Three digits per statistic; position ctr1 holds the statistic column used both
                ' to sort and to read team values.
                cols = "116135115118019041119120122158039124126125046062061074073050137136084085134086088089133090"
                ' Format digits: 1 is a one-decimal value scaled by 100, 2 is two decimals, 3 is
                ' one decimal, 4 is minutes:seconds, and anything else is a whole number with
                ' separators.
                strgroup = "330300433303330000003300300030"

            Case 5
                strType = Split("PASSING*PASSING*PASSING*PASSING*PASSING*PASSING*PASSING*PASSING*PASSING*RUSHING*RUSHING*RUSHING*RUSHING*RECEIVING*RECEIVING*RECEIVING*RECEIVING", "*")
                strpLW = Split("YDS*RATING*ATTS*CMP%*YPA*YPC*TD*INT*SACKS*YDS*ATTS*AVG*TD*REC*YDS*AVG*TD", "*")
                cols = "004091002092095096006007008011010099013078079102081"
                strgroup = "03013300000300030"
            Case 6
                strType = Split("INTERCEPTIONS*INTERCEPTIONS*INTERCEPTIONS*SACKS*SAF*BLK TD*DEFENSE*DEFENSE*DEFENSE*DEFENSE*DEFENSE", "*")
                strpLW = Split("NO*YDS*TD*NO*SAF*TD*TKL*STUFF*HURRY*PD*FF", "*")
                cols = "020021022024026027033029030031035"
                ' Statistics past the end of this string get an empty Mid result, and Val of it is
                ' 0, so they fall to the whole-number format.
                strgroup = "000000"
            Case 7
                strType = Split("FIELD GOALS*FIELD GOALS*FIELD GOALS*XP*XP*XP*PUNTING*PUNTING*PUNTING*PUNTING*PUNTING*KO RETURNS*KO RETURNS*KO RETURNS*KO RETURNS*PUNT RETURNS*PUNT RETURNS*PUNT RETURNS*PUNT RETURNS", "*")
                strpLW = Split("MADE*ATT*PCT*MADE*ATT*PCT*ATT*GAVG*NAVG*BLK*In20*NO*YDS*AVG*TD*NO*YDS*AVG*TD", "*")
                cols = "037036105049048106068107108074075059060109061063064110065"
                strgroup = "0010010330000300030"
        End Select
        For ctr1 = 0 To UBound(strType)
            glReport = New c_Report
            ' For example, with ctr1 = 1 the code reads characters 4 to 6 of cols; in the team
            ' table that is "135", so Sort is 135.
            glReport.Sort = Val(Mid(cols, 1 + ctr1 * 3, 3))

            Select Case mShowWhat
                Case 1, 3
                    Dim local As Boolean
                    ' Worst-offense (3) reverses the ranking direction that best-offense (1) uses.
                    local = mShowWhat = 3
                    Select Case glReport.Sort
                        ' Columns 19 and 41 sit at the PENALTIES and TIMES SACKED positions of the
                        ' team tables, and for them the direction is flipped once more.
                        Case 19, 41
                            local = Not local
                    End Select
                    GetReportTeamOff(local)

                Case 2, 4
                    Dim local As Boolean
                    local = mShowWhat = 4
                    ' GetReportTeamDef itself turns penalties (19) and times sacked (41) round.
                    GetReportTeamDef(local)

                Case 5
                    t1 = strType(ctr1)
                    Select Case t1
                        Case "PASSING" : glReport.ID = 0
                        Case "RUSHING" : glReport.ID = 1
                        Case "RECEIVING" : glReport.ID = 2
                    End Select

                    GetReport()
                Case 6
                    glReport.ID = 3
                    GetReport()

                Case 7
                    t1 = strType(ctr1)
                    Select Case t1
                        Case "FIELD GOALS" : glReport.ID = 4
                        ' Field goals and extra points share report 4 and differ only by their
                        ' sort column.
                        Case "XP" : glReport.ID = 4
                        Case "PUNTING" : glReport.ID = 5
                        Case "KO RETURNS" : glReport.ID = 6
                        Case "PUNT RETURNS" : glReport.ID = 7
                    End Select
                    GetReport()

            End Select


            ' mult is applied only to individual values; team values are shown unscaled.
            mult = 1.0#

            Select Case Val(Mid(strgroup, ctr1 + 1, 1))
                Case 1
                    rndg = "##0.0"
                    mult = 100.0#
                Case 2
                    rndg = "0.00"
                Case 3
                    rndg = "##0.0"
                Case 4
                    ' Time values skip the rndg assignment, so rndg keeps its earlier value; this
                    ' is harmless because digit 4 is formatted as minutes:seconds below and never
                    ' uses rndg.
                    GoTo nextstat

                Case Else
                    rndg = "#,##0"
            End Select
nextstat:

            ' Card k (0-based) goes to row k \ 5, column k Mod 5; for example the sixth statistic
            ' (ctr1 = 5) opens row 1 at column 0.
            iX = iX + 1                         'next column
            If iX = 5 Then                      'next row
                iX = 0                          'reset column
                iY = iY + 1
                glSeasonW.g_Leaders.RowDefinitions.Add(New RowDefinition())
            End If

            gr1 = New Grid

            ' Row 0 holds the title. The top-10 view needs rows 1 to 10. The top-5 view uses rows
            ' 1 to 4 for the featured leader and rows 5 to 8 for places 2 to 5.
            If mTop10 = True Then
                SetGrid(gr1, 11, 5, CSng(glSeasonW.ActualHeight / 35), "22132")
            Else
                SetGrid(gr1, 9, 5, CSng(glSeasonW.ActualHeight / 35), "22132")

            End If
            gr1.Margin = New Thickness(5)

            Dim bdr As New System.Windows.Controls.Border
            bdr.Margin = New Thickness(2)
            bdr.BorderBrush = New SolidColorBrush(glSkin.Back_D)

            bdr.BorderThickness = New Thickness(1)
            bdr.Background = GetSkinBrushTB()
            ' Only the card background is made semi-transparent; the text brushes keep full
            ' opacity.
            bdr.Background.Opacity = 0.6
            bdr.Child = gr1
            Grid.SetRow(bdr, iY)
            Grid.SetColumn(bdr, iX)

            glSeasonW.g_Leaders.Children.Add(bdr)

            ' Individual categories repeat group names such as PASSING, so the subtitle is
            ' appended to tell the cards apart.
            If mShowWhat > 4 Then
                AddGridTB(gr1, strType(ctr1) & " - " & strpLW(ctr1), New SolidColorBrush(glSkin.High), 0, 0, "CB", 14, 1, 5, "", "", 0, 0, 0)
            Else
                AddGridTB(gr1, strType(ctr1), New SolidColorBrush(glSkin.High), 0, 0, "CB", 14, 1, 5, "", "", 0, 0, 0)
            End If

            If mTop10 = True Then
                For i = 1 To 10
                    iHidden = 0
                    strTitle = ""
                    Dim fVal As Single
                    Dim strRnd As String
                    Dim strName As String
                    Dim strTeam As String
                    Dim strheTitle As String

                    ' glSortNo is read from index 1, so a report ranking fewer than ten entries
                    ' simply produces fewer rows.
                    If i <= UBound(glSortNo) Then
                        iHidden = 0
                        strTitle = ""
                        fVal = 0

                        strheTitle = ""
                        strName = ""
                        strTeam = ""
                        strRnd = ""
                        Select Case mShowWhat
                            Case 1, 3
                                ' Team rows pass the team index with hidden code 1, and player
                                ' rows pass the player number with code 100, together with the
                                ' displayed name.
                                iHidden = 1
                                strRnd = glSortNo(i)
                                strheTitle = fGetYearTeam(glSortNo(i), False, False)
                                ' Team stat arrays are indexed by statistic column first, then by
                                ' team.
                                fVal = glTStatsO(glReport.Sort, glSortNo(i))
                                strName = ""

                            Case 2, 4
                                iHidden = 1
                                strRnd = glSortNo(i)
                                strheTitle = fGetYearTeam(glSortNo(i), False, False)
                                fVal = glTStatsD(glReport.Sort, glSortNo(i))
                                strName = ""

                            Case Else
                                iHidden = 100
                                ' Data(0) of a player stats record holds the player number used
                                ' for name, team and picture lookups.
                                strRnd = glPStats(glSortNo(i)).Data(0)
                                strheTitle = fGetNameP(CInt(glPStats(glSortNo(i)).Data(0)))
                                fVal = glPStats(glSortNo(i)).Data(glReport.Sort) * mult
                                strName = fGetTeamP(CInt(glPStats(glSortNo(i)).Data(0)))

                        End Select

                        AddGridTB(gr1, strheTitle, New SolidColorBrush(glSkin.Fore), i, 0, "L", 14, 1, 3, strRnd, "", iHidden, 0, 0)

                        If Val(Mid(strgroup, ctr1 + 1, 1)) = 4 Then
                            ' fVal is in seconds, for example 1845 gives Int(30.75) = 30 minutes
                            ' and 1845 - 1800 = 45, shown as "30:45".
                            strTitle = Format(Int(fVal / 60), "#0")
                            strTitle += ":"
                            strTitle += Format(fVal - Int(fVal / 60) * 60, "00")
                            AddGridTB(gr1, strTitle, New SolidColorBrush(glSkin.Fore), i, 4, "R", 14, 1, 1, "", "", 0, 0, 0)
                        Else
                            AddGridTB(gr1, Format(fVal, rndg), New SolidColorBrush(glSkin.Fore), i, 4, "R", 14, 1, 1, "", "", 0, 0, 0)
                        End If
                        AddGridTB(gr1, strName, New SolidColorBrush(glSkin.Fore), i, 3, "C", 14, 1, 1, "", "", 0, 0, 0)

                    End If
                Next
            Else
                ' Top-5 layout. Place 1 gets a large featured block with a picture, and places 2
                ' to 5 are compact rows.
                For i = 1 To 5
                    Dim intHidden As Int32 = 0
                    Dim strRnd As String = ""

                    If i <= UBound(glSortNo) Then
                        Dim fVal As Single = 0
                        Dim strheTitle As String = ""
                        Dim strName As String = ""
                        Dim strTeam As String = ""
                        Dim strPic As String = ""
                        Select Case mShowWhat

                            Case 1, 3
                                intHidden = 1
                                strRnd = glSortNo(i)
                                strheTitle = fGetYearTeam(glSortNo(i), False, False)
                                fVal = glTStatsO(glReport.Sort, glSortNo(i))
                                strName = ""
                                strPic = fGetTeamLogo(glSortNo(i), False)
                            Case 2, 4
                                intHidden = 1
                                strRnd = glSortNo(i)
                                strheTitle = fGetYearTeam(glSortNo(i), False, False)
                                fVal = glTStatsD(glReport.Sort, glSortNo(i))
                                strName = ""
                                strPic = fGetTeamLogo(glSortNo(i), False)
                            Case Else
                                intHidden = 100
                                strRnd = glPStats(glSortNo(i)).Data(0)
                                strheTitle = fGetNameP(CInt(glPStats(glSortNo(i)).Data(0)))
                                fVal = glPStats(glSortNo(i)).Data(glReport.Sort) * mult
                                strName = fGetTeamP(CInt(glPStats(glSortNo(i)).Data(0)))
                                strPic = fGetPPic(CInt(glPStats(glSortNo(i)).Data(0)), fGetTeamPF(CInt(glPStats(glSortNo(i)).Data(0))))
                        End Select
                        ' The leader's name is on row 1, the team on row 2, and the value in a
                        ' larger font spans rows 3 and 4 beside the picture in columns 0 to 1.
                        If i = 1 Then
                            AddGridTB(gr1, strheTitle, New SolidColorBrush(glSkin.High), 1, 2, "CB", 16, 1, 3, strRnd, "", intHidden, 0, 0)
                            AddGridTB(gr1, strName, New SolidColorBrush(glSkin.Fore), 2, 2, "CB", 16, 1, 3, "", "", 0, 0, 0)
                            If Val(Mid(strgroup, ctr1 + 1, 1)) = 4 Then
                                strTitle = Format(Int(fVal / 60), "#0")
                                strTitle += ":"
                                strTitle += Format(fVal - Int(fVal / 60) * 60, "00")
                                AddGridTB(gr1, strTitle, New SolidColorBrush(glSkin.Fore), 3, 2, "CB", 24, 2, 3, "", "", 0, 0, 0)
                            Else
                                AddGridTB(gr1, Format(fVal, rndg), New SolidColorBrush(glSkin.Fore), 3, 2, "CB", 24, 2, 3, "", "", 0, 0, 0)

                            End If
                            Dim Image1 As Image
                            Dim myUriSource As Uri


                            If strPic <> "" Then
                                Try

                                    Image1 = New Image()


                                    myUriSource = New Uri(strPic)

                                    Dim bitmap As New BitmapImage()
                                    bitmap.BeginInit()
                                    bitmap.UriSource = myUriSource
                                    ' OnLoad reads the whole image during EndInit, so the file is
                                    ' not held open after the card is built.
                                    bitmap.CacheOption = BitmapCacheOption.OnLoad
                                    bitmap.EndInit()
                                    Image1.Source = bitmap


                                    Image1.Margin = New Thickness(2)

                                    Image1.HorizontalAlignment = HorizontalAlignment.Left
                                    Grid.SetRow(Image1, 1)
                                    Grid.SetRowSpan(Image1, 4)
                                    Grid.SetColumnSpan(Image1, 2)
                                    gr1.Children.Add(Image1)
                                Catch
                                    MsgBox("Error with picture " & strPic)
                                End Try
                            End If
                        Else
                            ' Places 2 to 5 land on rows 5 to 8, below the featured block that
                            ' uses rows 1 to 4.
                            AddGridTB(gr1, strheTitle, New SolidColorBrush(glSkin.Fore), 3 + i, 0, "LZ", 14, 1, 3, strRnd, "", intHidden, 0, 0)
                            If Val(Mid(strgroup, ctr1 + 1, 1)) = 4 Then
                                strTitle = Format(Int(fVal / 60), "#0")
                                strTitle += ":"
                                strTitle += Format(fVal - Int(fVal / 60) * 60, "00")
                                AddGridTB(gr1, strTitle, New SolidColorBrush(glSkin.Fore), 3 + i, 4, "R", 14, 1, 1, "", "", 0, 0, 0)
                            Else
                                AddGridTB(gr1, Format(fVal, rndg), New SolidColorBrush(glSkin.Fore), 3 + i, 4, "R", 14, 1, 1, "", "", 0, 0, 0)
                            End If


                            AddGridTB(gr1, strName, New SolidColorBrush(glSkin.Fore), 3 + i, 3, "C", 14, 1, 1, "", "", 0, 0, 0)


                        End If
                    End If
                Next
            End If
        Next
        ' The wait cursor set at the start is cleared only after every card has been built.
        Mouse.OverrideCursor = Nothing

    End Sub

End Module
