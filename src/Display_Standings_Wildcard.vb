' Builds the playoff-race standings panels for each conference and stacks them in
' glSeasonW.stk_standings. ShowWildCardStandings is the entry point: for every conference after
' index 0 it adds a divisional-leaders panel and then a wild-card panel, in that order. Each panel
' is a bordered Grid with a title row, a row holding the conference name and column labels, one
' row per team slot in glChampP or glWCP, and then any text notes from glChampM or glWCM for that
' conference. The "Real" variants swap the Home/Road/Conf/Div/Streak columns for six columns taken
' from glTeamDB. Which variant runs depends on glGlobalOpt.ShowRealStatsSchedule.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Display_Standings_Wildcard


    ''' <summary>
    ''' Only appends children to stk_standings; nothing in this module removes panels added by an
    ''' earlier call, so repeated calls keep stacking them.
    ''' </summary>
    Public Sub ShowWildCardStandings()
        Dim tmpString As String, isConf As Integer
        Dim tmpStringList() As String
        Dim isBye As Integer, tmpBrush As Brush
        Dim fatness As Single

        ' Index 0 of glConfDB is skipped. If Count is 1 or less, the loop body never runs and
        ' nothing is drawn.
        For isConf = 1 To glConfDB.Count - 1
            ' Both calls of a branch run for the same conference, so each conference gets its
            ' leaders panel directly above its wild-card panel.
            If glGlobalOpt.ShowRealStatsSchedule = True Then
                ShowIndChampReal(isConf)
                ShowIndWildCardReal(isConf)
            Else
                ShowIndChamp(isConf)
                ShowIndWildCard(isConf)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Draws one conference's divisional-leaders panel with twelve columns: a name column,
    ''' W/L/T/PCT/PF/PA, and then Home, Road, Conf, Div and Streak taken from the c_StandingsDB
    ''' entries.
    ''' </summary>
    Public Sub ShowIndChamp(ByVal iConf As Integer)
        Dim tmpBorder As New Border, tmpGrid As New Grid, iRow As Integer
        Dim tmpStringList() As String, tmpString As String
        Dim iC As Integer, tmpBrush As Brush, isYear As Integer
        Dim tmpAlign As String
        Dim qS As c_StandingsDB

        tmpBorder.Background = New SolidColorBrush(glSkin.Back_D)
        tmpBorder.BorderBrush = New SolidColorBrush(glSkin.Back_VD)
        tmpBorder.CornerRadius = New CornerRadius(GetThickness(2))
        tmpBorder.Margin = New Thickness(3)
        tmpBorder.HorizontalAlignment = HorizontalAlignment.Center
        tmpBorder.Child = tmpGrid
        iRow = 0

        ' Row heights follow the window height: the title row gets ActualHeight/30 and every later
        ' row ActualHeight/40. For example, an 800-pixel-tall window gives a title row of about
        ' 26.7 and data rows of 20.
        SetGrid(tmpGrid, 1, 12, glSeasonW.ActualHeight / 40, "511111122222")
        tmpGrid.RowDefinitions(iRow).Height = New GridLength(glSeasonW.ActualHeight / 30)
        ' The title is placed in row 0 and spans all twelve columns; AddGridRow then opens row 1
        ' for the name and labels.
        AddGridTB(tmpGrid, glConfDB(iConf).Name & " Divisional Leaders Standings", New SolidColorBrush(glSkin.High), iRow, 0, "LBM", 16, 1, 12)
        AddGridRow(tmpGrid, CInt(glSeasonW.ActualHeight / 40))
        iRow += 1

        tmpGrid.HorizontalAlignment = Windows.HorizontalAlignment.Center

        ' Widths are set explicitly from the window width. At 1200 wide, column 0 is 100, columns
        ' 1–7 are 48 each, and columns 8–11 are 60 each, because the record strings and streak
        ' text are wider than plain numbers.
        For iC = 0 To 11
            Select Case iC
                Case 0
                    tmpGrid.ColumnDefinitions(iC).Width = New GridLength(glSeasonW.ActualWidth / 12)
                Case 1 To 7
                    tmpGrid.ColumnDefinitions(iC).Width = New GridLength(glSeasonW.ActualWidth / 25)
                Case Else
                    tmpGrid.ColumnDefinitions(iC).Width = New GridLength(glSeasonW.ActualWidth / 20)
            End Select
        Next

        ' The border is attached before the grid is filled. Rows added later still appear because
        ' the grid is already its child.
        glSeasonW.stk_standings.Children.Add(tmpBorder)
        tmpGrid.Margin = New Thickness(GetThickness(5))
        tmpGrid.Background = New SolidColorBrush(glSkin.Back_D)

        ' The conference name and the column labels below both go into row 1. The label at index 0
        ' is blank, so the name shows in the first column of that row.
        tmpString = Trim(glConfDB(iConf).Name)
        AddGridTB(tmpGrid, tmpString, New SolidColorBrush(glSkin.High), iRow, 0, "LBM", 16, 1, 12)

        ' Splitting on "*" gives twelve labels, indexes 0–11, one per column. Index 0 is
        ' left-aligned, 1–6 are right-aligned numbers, and 7–11 are centred record and streak
        ' text.
        tmpString = "  *W*L*T*PCT*PF*PA*Home*Road*Conf*Div*Streak"
        tmpStringList = Split(tmpString, "*")
        For iC = 0 To UBound(tmpStringList)
            tmpAlign = "R"
            If iC > 6 Then tmpAlign = "C"
            If iC = 0 Then tmpAlign = "L"
            AddGridTB(tmpGrid, tmpStringList(iC), New SolidColorBrush(glSkin.High), iRow, iC, tmpAlign, 16)
        Next

        Dim ls As Integer = UBound(glLS)
        tmpBrush = New SolidColorBrush(glSkin.Fore)

        ' Slots 1 to 8 are scanned, and a slot produces a row only when its id is positive, so
        ' empty slots leave no gap. The same id then indexes glStandingsDB.
        For isYear = 1 To 8
            If glChampP(isYear, iConf).id > 0 Then
                qS = glStandingsDB(glChampP(isYear, iConf).id)
                AddGridRow(tmpGrid, CInt(glSeasonW.ActualHeight / 40))
                iRow += 1
                tmpString = fGetYearName(qS.id)
                ' The first cell shows the name returned by fGetYearName, and the id is also
                ' passed to AddGridTB as text.
                AddGridTB(tmpGrid, tmpString, tmpBrush, iRow, 0, "LM", 16, 1, 1, Format(qS.id), , 1)

                AddGridTB(tmpGrid, Format(qS.W), tmpBrush, iRow, 1, "R", 16)
                AddGridTB(tmpGrid, Format(qS.L), tmpBrush, iRow, 2, "R", 16)
                AddGridTB(tmpGrid, Format(qS.t), tmpBrush, iRow, 3, "R", 16)
                AddGridTB(tmpGrid, Format(qS.Pct, "#.000"), tmpBrush, iRow, 4, "R", 16)
                AddGridTB(tmpGrid, Format(qS.PF), tmpBrush, iRow, 5, "R", 16)
                AddGridTB(tmpGrid, Format(qS.PA), tmpBrush, iRow, 6, "R", 16)
                ' A split record shows the tie count only when it is above zero. HW=5, HL=3, HT=0
                ' gives "5-3", while HT=1 gives "5-3-1". The Road, Conf and Div cells below follow
                ' the same rule.
                tmpString = Format(qS.HW) & "-" & Format(qS.HL)
                If qS.HT > 0 Then tmpString &= "-" & Format(qS.HT)
                AddGridTB(tmpGrid, tmpString, tmpBrush, iRow, 7, "C", 16)
                tmpString = Format(qS.RW) & "-" & Format(qS.RL)
                If qS.RT > 0 Then tmpString &= "-" & Format(qS.RT)
                AddGridTB(tmpGrid, tmpString, tmpBrush, iRow, 8, "C", 16)
                ' Only the first element of the CW/cl/CT arrays feeds the Conf column.
                tmpString = Format(qS.CW(1)) & "-" & Format(qS.cl(1))
                If qS.CT(1) > 0 Then tmpString &= "-" & Format(qS.CT(1))
                AddGridTB(tmpGrid, tmpString, tmpBrush, iRow, 9, "C", 16)
                tmpString = Format(qS.dw) & "-" & Format(qS.DL)
                If qS.DT > 0 Then tmpString &= "-" & Format(qS.DT)
                AddGridTB(tmpGrid, tmpString, tmpBrush, iRow, 10, "C", 16)

                ' A negative streak is shown by its magnitude as a loss, and zero shows a dash: −3
                ' gives "Lost 3", 0 gives "-", and 4 gives "Won 4".
                If qS.Streak < 0 Then
                    tmpString = "Lost " & Format(-(qS.Streak))
                ElseIf qS.Streak = 0 Then
                    tmpString = "-"
                Else
                    tmpString = "Won " & Format(qS.Streak)
                End If
                AddGridTB(tmpGrid, tmpString, tmpBrush, iRow, 11, "C", 16)
                qS = Nothing

            End If
        Next

        ' Each column of glChampM is a note. Row 0 of that column is tested by its first
        ' character, and row 1 holds the text shown. Because only one character is read, only
        ' conference numbers 1–9 can match. A non-digit reads as 0 and never matches, since iConf
        ' starts at 1.
        For isYear = 1 To UBound(glChampM, 2)
            If Val(Left(glChampM(0, isYear), 1)) = iConf Then
                AddGridRow(tmpGrid, CInt(glSeasonW.ActualHeight / 40))
                iRow += 1
                ' Notes go below the team rows, starting in column 0 with the "LMI" style at size
                ' 15.
                AddGridTB(tmpGrid, glChampM(1, isYear), tmpBrush, iRow, 0, "LMI", 15, 1, 99)
            End If
        Next


    End Sub
    ''' <summary>
    ''' Same layout and columns as ShowIndChamp, but the rows come from glWCP and the notes from
    ''' glWCM, under a "Wild Card Standings" title.
    ''' </summary>
    Public Sub ShowIndWildCard(ByVal iConf As Integer)
        Dim tmpBorder As New Border, tmpGrid As New Grid, iRow As Integer
        Dim tmpStringList() As String, tmpString As String
        Dim iC As Integer, tmpBrush As Brush, isYear As Integer
        Dim tmpAlign As String
        Dim qS As c_StandingsDB

        tmpBorder.Background = New SolidColorBrush(glSkin.Back_D)
        tmpBorder.BorderBrush = New SolidColorBrush(glSkin.Back_VD)
        tmpBorder.CornerRadius = New CornerRadius(GetThickness(2))
        tmpBorder.Margin = New Thickness(3)
        tmpBorder.HorizontalAlignment = HorizontalAlignment.Center
        tmpBorder.Child = tmpGrid
        iRow = 0

        SetGrid(tmpGrid, 1, 12, glSeasonW.ActualHeight / 40, "511111122222")
        tmpGrid.RowDefinitions(iRow).Height = New GridLength(glSeasonW.ActualHeight / 30)
        AddGridTB(tmpGrid, glConfDB(iConf).Name & " Wild Card Standings", New SolidColorBrush(glSkin.High), iRow, 0, "LBM", 16, 1, 12)
        AddGridRow(tmpGrid, CInt(glSeasonW.ActualHeight / 40))
        iRow += 1

        tmpGrid.HorizontalAlignment = Windows.HorizontalAlignment.Center

        For iC = 0 To 11
            Select Case iC
                Case 0
                    tmpGrid.ColumnDefinitions(iC).Width = New GridLength(glSeasonW.ActualWidth / 12)
                Case 1 To 7
                    tmpGrid.ColumnDefinitions(iC).Width = New GridLength(glSeasonW.ActualWidth / 25)
                Case Else
                    tmpGrid.ColumnDefinitions(iC).Width = New GridLength(glSeasonW.ActualWidth / 20)
            End Select
        Next

        glSeasonW.stk_standings.Children.Add(tmpBorder)
        tmpGrid.Margin = New Thickness(GetThickness(5))
        tmpGrid.Background = New SolidColorBrush(glSkin.Back_D)

        tmpString = Trim(glConfDB(iConf).Name)
        AddGridTB(tmpGrid, tmpString, New SolidColorBrush(glSkin.High), iRow, 0, "LBM", 16, 1, 12)

        tmpString = "  *W*L*T*PCT*PF*PA*Home*Road*Conf*Div*Streak"
        tmpStringList = Split(tmpString, "*")
        For iC = 0 To UBound(tmpStringList)
            tmpAlign = "R"
            If iC > 6 Then tmpAlign = "C"
            If iC = 0 Then tmpAlign = "L"
            AddGridTB(tmpGrid, tmpStringList(iC), New SolidColorBrush(glSkin.High), iRow, iC, tmpAlign, 16)
        Next

        Dim ls As Integer = UBound(glLS)
        tmpBrush = New SolidColorBrush(glSkin.Fore)

        ' Up to 20 slots are scanned here, against 8 for the leaders panel. Slots whose id is not
        ' positive are skipped without leaving a row.
        For isYear = 1 To 20
            If glWCP(isYear, iConf).id > 0 Then
                qS = glStandingsDB(glWCP(isYear, iConf).id)
                AddGridRow(tmpGrid, CInt(glSeasonW.ActualHeight / 40))
                iRow += 1
                tmpString = fGetYearName(qS.id)
                AddGridTB(tmpGrid, tmpString, tmpBrush, iRow, 0, "LM", 16, 1, 1, Format(qS.id), , 1)

                AddGridTB(tmpGrid, Format(qS.W), tmpBrush, iRow, 1, "R", 16)
                AddGridTB(tmpGrid, Format(qS.L), tmpBrush, iRow, 2, "R", 16)
                AddGridTB(tmpGrid, Format(qS.t), tmpBrush, iRow, 3, "R", 16)
                AddGridTB(tmpGrid, Format(qS.Pct, "#.000"), tmpBrush, iRow, 4, "R", 16)
                AddGridTB(tmpGrid, Format(qS.PF), tmpBrush, iRow, 5, "R", 16)
                AddGridTB(tmpGrid, Format(qS.PA), tmpBrush, iRow, 6, "R", 16)
                tmpString = Format(qS.HW) & "-" & Format(qS.HL)
                If qS.HT > 0 Then tmpString &= "-" & Format(qS.HT)
                AddGridTB(tmpGrid, tmpString, tmpBrush, iRow, 7, "C", 16)
                tmpString = Format(qS.RW) & "-" & Format(qS.RL)
                If qS.RT > 0 Then tmpString &= "-" & Format(qS.RT)
                AddGridTB(tmpGrid, tmpString, tmpBrush, iRow, 8, "C", 16)
                tmpString = Format(qS.CW(1)) & "-" & Format(qS.cl(1))
                If qS.CT(1) > 0 Then tmpString &= "-" & Format(qS.CT(1))
                AddGridTB(tmpGrid, tmpString, tmpBrush, iRow, 9, "C", 16)
                tmpString = Format(qS.dw) & "-" & Format(qS.DL)
                If qS.DT > 0 Then tmpString &= "-" & Format(qS.DT)
                AddGridTB(tmpGrid, tmpString, tmpBrush, iRow, 10, "C", 16)

                If qS.Streak < 0 Then
                    tmpString = "Lost " & Format(-(qS.Streak))
                ElseIf qS.Streak = 0 Then
                    tmpString = "-"
                Else
                    tmpString = "Won " & Format(qS.Streak)
                End If
                AddGridTB(tmpGrid, tmpString, tmpBrush, iRow, 11, "C", 16)
                qS = Nothing

            End If
        Next
        ' Notes match a conference by the first character of row 0, as in the leaders panel. The
        ' rows are added with 0 as the height argument and use the "LMIW" style rather than the
        ' ActualHeight/40 rows and "LMI" style used there.
        For isYear = 1 To UBound(glWCM, 2)
            If Val(Left(glWCM(0, isYear), 1)) = iConf Then
                AddGridRow(tmpGrid, 0)
                iRow += 1
                AddGridTB(tmpGrid, glWCM(1, isYear), tmpBrush, iRow, 0, "LMIW", 15, 1, 99)
            End If
        Next

    End Sub


    ''' <summary>
    ''' Leaders panel for the real-stats mode. It has thirteen columns: the first six values come
    ''' from c_StandingsDB, and the next six come from the glTeamDB entry with the same id.
    ''' </summary>
    Public Sub ShowIndChampReal(ByVal iConf As Integer)
        Dim tmpBorder As New Border, tmpGrid As New Grid, iRow As Integer
        Dim tmpStringList() As String, tmpString As String
        Dim iC As Integer, tmpBrush As Brush, isYear As Integer
        Dim tmpAlign As String
        Dim qS As c_StandingsDB, qT As c_TeamDB

        tmpBorder.Background = New SolidColorBrush(glSkin.Back_D)
        tmpBorder.BorderBrush = New SolidColorBrush(glSkin.Back_VD)
        tmpBorder.CornerRadius = New CornerRadius(GetThickness(2))
        tmpBorder.Margin = New Thickness(3)
        tmpBorder.HorizontalAlignment = HorizontalAlignment.Center
        tmpBorder.Child = tmpGrid
        iRow = 0

        ' One more column than the non-real panel. Every column after the first gets the same
        ' width, ActualWidth/25 (48 at a width of 1200), while column 0 keeps ActualWidth/12.
        SetGrid(tmpGrid, 1, 13, glSeasonW.ActualHeight / 40, "5111111111111")
        tmpGrid.RowDefinitions(iRow).Height = New GridLength(glSeasonW.ActualHeight / 30)
        AddGridTB(tmpGrid, glConfDB(iConf).Name & " Divisional Leaders Standings", New SolidColorBrush(glSkin.High), iRow, 0, "LBM", 16, 1, 12)
        AddGridRow(tmpGrid, CInt(glSeasonW.ActualHeight / 40))
        iRow += 1

        tmpGrid.HorizontalAlignment = Windows.HorizontalAlignment.Center

        For iC = 0 To 12
            Select Case iC
                Case 0
                    tmpGrid.ColumnDefinitions(iC).Width = New GridLength(glSeasonW.ActualWidth / 12)
                Case Else    '1 To 12
                    tmpGrid.ColumnDefinitions(iC).Width = New GridLength(glSeasonW.ActualWidth / 25)
            End Select
        Next

        glSeasonW.stk_standings.Children.Add(tmpBorder)
        tmpGrid.Margin = New Thickness(GetThickness(5))
        tmpGrid.Background = New SolidColorBrush(glSkin.Back_D)

        tmpString = Trim(glConfDB(iConf).Name)
        AddGridTB(tmpGrid, tmpString, New SolidColorBrush(glSkin.High), iRow, 0, "LBM", 16, 1, 12)

        ' Thirteen labels, indexes 0–12. The second W/L/T/PCT/PF/PA set, indexes 7–12, gets "RI"
        ' alignment so it matches the team-stat cells written under it.
        tmpString = "  *W*L*T*PCT*PF*PA*W*L*T*PCT*PF*PA"
        tmpStringList = Split(tmpString, "*")
        For iC = 0 To UBound(tmpStringList)
            tmpAlign = "R"
            If iC > 6 Then tmpAlign &= "I"
            If iC = 0 Then tmpAlign = "L"
            AddGridTB(tmpGrid, tmpStringList(iC), New SolidColorBrush(glSkin.High), iRow, iC, tmpAlign, 16)
        Next

        Dim ls As Integer = UBound(glLS)
        tmpBrush = New SolidColorBrush(glSkin.Fore)
        Dim fc As Single, fg As Integer

        For isYear = 1 To 8
            If glChampP(isYear, iConf).id > 0 Then
                qS = glStandingsDB(glChampP(isYear, iConf).id)
                AddGridRow(tmpGrid, CInt(glSeasonW.ActualHeight / 40))
                iRow += 1
                tmpString = fGetYearName(qS.id)
                AddGridTB(tmpGrid, tmpString, tmpBrush, iRow, 0, "LM", 16, 1, 1, Format(qS.id), , 1)

                AddGridTB(tmpGrid, Format(qS.W), tmpBrush, iRow, 1, "R", 16)
                AddGridTB(tmpGrid, Format(qS.L), tmpBrush, iRow, 2, "R", 16)
                AddGridTB(tmpGrid, Format(qS.t), tmpBrush, iRow, 3, "R", 16)
                AddGridTB(tmpGrid, Format(qS.Pct, "#.000"), tmpBrush, iRow, 4, "R", 16)
                AddGridTB(tmpGrid, Format(qS.PF), tmpBrush, iRow, 5, "R", 16)
                AddGridTB(tmpGrid, Format(qS.PA), tmpBrush, iRow, 6, "R", 16)

                ' qS.id indexes both glStandingsDB and glTeamDB, so the two tables must share ids
                ' for a row to mix consistent data.
                qT = glTeamDB(qS.id)
                AddGridTB(tmpGrid, Format(qT.StatsO(37)), tmpBrush, iRow, 7, "RI", 16)
                AddGridTB(tmpGrid, Format(qT.StatsO(38)), tmpBrush, iRow, 8, "RI", 16)
                AddGridTB(tmpGrid, Format(qT.StatsO(39)), tmpBrush, iRow, 9, "RI", 16)
                ' The percentage is computed from StatsO(37), (38) and (39) rather than read from
                ' the standings. With 37=10, 38=3 and 39=1, the default branch gives (10 + 1/2) /
                ' 14 = 0.75.
                fc = 0 : fg = CInt(qT.StatsO(37) + qT.StatsO(39) + qT.StatsO(38))
                ' When the first four characters of glGlobal.Year read as a number from 1 through
                ' 1971, StatsO(39) is left out of both the divisor and the numerator: the same
                ' 10/3/1 gives 10 / 13 ≈ 0.769. A year string that does not start with digits
                ' reads as 0 and takes the default formula.
                If Val(Left(glGlobal.Year, 4)) > 0 And Val(Left(glGlobal.Year, 4)) <= 1971 Then fg = CInt(qT.StatsO(37) + qT.StatsO(38))
                ' If the divisor is 0, fc stays 0 and the cell shows ".000", so no division by
                ' zero occurs.
                If fg > 0 Then
                    If Val(Left(glGlobal.Year, 4)) > 0 And Val(Left(glGlobal.Year, 4)) <= 1971 Then
                        fc = qT.StatsO(37) / fg
                    Else
                        fc = (qT.StatsO(37) + (qT.StatsO(39) / 2)) / fg
                    End If
                End If
                ' The "#.000" format drops the leading zero: 0.75 prints as ".750", while 1 prints
                ' as "1.000".
                AddGridTB(tmpGrid, Format(fc, "#.000"), tmpBrush, iRow, 10, "RI", 16)
                ' The last two columns show StatsO(1) and StatsD(1) under the second PF and PA
                ' labels.
                AddGridTB(tmpGrid, Format(qT.StatsO(1)), tmpBrush, iRow, 11, "RI", 16)
                AddGridTB(tmpGrid, Format(qT.StatsD(1)), tmpBrush, iRow, 12, "RI", 16)
                qT = Nothing
                qS = Nothing
            End If
        Next

        ' Same note scan as the non-real leaders panel, reading glChampM and matching on the first
        ' character of row 0.
        For isYear = 1 To UBound(glChampM, 2)
            If Val(Left(glChampM(0, isYear), 1)) = iConf Then
                AddGridRow(tmpGrid, CInt(glSeasonW.ActualHeight / 40))
                iRow += 1
                AddGridTB(tmpGrid, glChampM(1, isYear), tmpBrush, iRow, 0, "LMI", 15, 1, 99)
            End If
        Next


    End Sub

    ''' <summary>
    ''' Real-stats wild-card panel. It follows ShowIndChampReal column for column but takes up to 20
    ''' slots from glWCP and its notes from glWCM.
    ''' </summary>
    Public Sub ShowIndWildCardReal(ByVal iConf As Integer)
        Dim tmpBorder As New Border, tmpGrid As New Grid, iRow As Integer
        Dim tmpStringList() As String, tmpString As String
        Dim iC As Integer, tmpBrush As Brush, isYear As Integer
        Dim tmpAlign As String
        Dim qS As c_StandingsDB, qT As c_TeamDB

        tmpBorder.Background = New SolidColorBrush(glSkin.Back_D)
        tmpBorder.BorderBrush = New SolidColorBrush(glSkin.Back_VD)
        tmpBorder.CornerRadius = New CornerRadius(GetThickness(2))
        tmpBorder.Margin = New Thickness(3)
        tmpBorder.HorizontalAlignment = HorizontalAlignment.Center
        tmpBorder.Child = tmpGrid
        iRow = 0

        SetGrid(tmpGrid, 1, 13, glSeasonW.ActualHeight / 40, "5111111111111")
        tmpGrid.RowDefinitions(iRow).Height = New GridLength(glSeasonW.ActualHeight / 30)
        AddGridTB(tmpGrid, glConfDB(iConf).Name & " Wild Card Standings", New SolidColorBrush(glSkin.High), iRow, 0, "LBM", 16, 1, 12)
        AddGridRow(tmpGrid, CInt(glSeasonW.ActualHeight / 40))
        iRow += 1

        tmpGrid.HorizontalAlignment = Windows.HorizontalAlignment.Center

        For iC = 0 To 12
            Select Case iC
                Case 0
                    tmpGrid.ColumnDefinitions(iC).Width = New GridLength(glSeasonW.ActualWidth / 12)
                Case Else
                    tmpGrid.ColumnDefinitions(iC).Width = New GridLength(glSeasonW.ActualWidth / 25)
            End Select
        Next

        glSeasonW.stk_standings.Children.Add(tmpBorder)
        tmpGrid.Margin = New Thickness(GetThickness(5))
        tmpGrid.Background = New SolidColorBrush(glSkin.Back_D)

        tmpString = Trim(glConfDB(iConf).Name)
        AddGridTB(tmpGrid, tmpString, New SolidColorBrush(glSkin.High), iRow, 0, "LBM", 16, 1, 12)

        tmpString = "  *W*L*T*PCT*PF*PA*W*L*T*PCT*PF*PA"
        tmpStringList = Split(tmpString, "*")
        For iC = 0 To UBound(tmpStringList)
            tmpAlign = "R"
            If iC > 6 Then tmpAlign &= "I"
            If iC = 0 Then tmpAlign = "L"
            AddGridTB(tmpGrid, tmpStringList(iC), New SolidColorBrush(glSkin.High), iRow, iC, tmpAlign, 16)
        Next

        Dim ls As Integer = UBound(glLS)
        tmpBrush = New SolidColorBrush(glSkin.Fore)
        Dim fc As Single, fg As Integer

        ' Only slots with a positive id produce rows. Each id indexes both glStandingsDB and,
        ' below, glTeamDB.
        For isYear = 1 To 20
            If glWCP(isYear, iConf).id > 0 Then
                qS = glStandingsDB(glWCP(isYear, iConf).id)
                AddGridRow(tmpGrid, CInt(glSeasonW.ActualHeight / 40))
                iRow += 1
                tmpString = fGetYearName(qS.id)
                AddGridTB(tmpGrid, tmpString, tmpBrush, iRow, 0, "LM", 16, 1, 1, Format(qS.id), , 1)

                AddGridTB(tmpGrid, Format(qS.W), tmpBrush, iRow, 1, "R", 16)
                AddGridTB(tmpGrid, Format(qS.L), tmpBrush, iRow, 2, "R", 16)
                AddGridTB(tmpGrid, Format(qS.t), tmpBrush, iRow, 3, "R", 16)
                AddGridTB(tmpGrid, Format(qS.Pct, "#.000"), tmpBrush, iRow, 4, "R", 16)
                AddGridTB(tmpGrid, Format(qS.PF), tmpBrush, iRow, 5, "R", 16)
                AddGridTB(tmpGrid, Format(qS.PA), tmpBrush, iRow, 6, "R", 16)

                qT = glTeamDB(qS.id)
                AddGridTB(tmpGrid, Format(qT.StatsO(37)), tmpBrush, iRow, 7, "RI", 16)
                AddGridTB(tmpGrid, Format(qT.StatsO(38)), tmpBrush, iRow, 8, "RI", 16)
                AddGridTB(tmpGrid, Format(qT.StatsO(39)), tmpBrush, iRow, 9, "RI", 16)

                ' Same two percentage formulas as the leaders panel, switched on the year prefix
                ' and protected against a zero divisor in the same way.
                fc = 0 : fg = CInt(qT.StatsO(37) + qT.StatsO(39) + qT.StatsO(38))
                If Val(Left(glGlobal.Year, 4)) > 0 And Val(Left(glGlobal.Year, 4)) <= 1971 Then fg = CInt(qT.StatsO(37) + qT.StatsO(38))
                If fg > 0 Then
                    If Val(Left(glGlobal.Year, 4)) > 0 And Val(Left(glGlobal.Year, 4)) <= 1971 Then
                        fc = qT.StatsO(37) / fg
                    Else
                        fc = (qT.StatsO(37) + (qT.StatsO(39) / 2)) / fg
                    End If
                End If
                AddGridTB(tmpGrid, Format(fc, "#.000"), tmpBrush, iRow, 10, "RI", 16)
                AddGridTB(tmpGrid, Format(qT.StatsO(1)), tmpBrush, iRow, 11, "RI", 16)
                AddGridTB(tmpGrid, Format(qT.StatsD(1)), tmpBrush, iRow, 12, "RI", 16)

                qT = Nothing
                qS = Nothing

            End If
        Next
        ' Wild-card notes are added with 0 as the height argument and the "LMIW" style, as in the
        ' non-real wild-card panel.
        For isYear = 1 To UBound(glWCM, 2)
            If Val(Left(glWCM(0, isYear), 1)) = iConf Then
                AddGridRow(tmpGrid, 0)
                iRow += 1
                AddGridTB(tmpGrid, glWCM(1, isYear), tmpBrush, iRow, 0, "LMIW", 15, 1, 99)
            End If
        Next

    End Sub


End Module
