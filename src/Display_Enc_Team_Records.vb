' Builds the team records panel from 50 stat cards, grouped under section headings, for the
' selected franchise. Each card maps its number to a title and to a stat id taken from a fixed
' digit string. It then asks a Get routine for the franchise's best and worst season values. The
' Get routines read the regular-season or playoff tables, depending on glGlobal.EncTeamShowing,
' and rank the found value against every season in that table. Each card formats its values per
' stat and shows them with year and rank.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Display_Enc_Team_Records

#Region "Team Records"

    ''' <summary>
    ''' Rebuilds the offensive view from scratch; clearing first keeps repeated calls from stacking
    ''' panels. Headings go in before cards 1, 6, 16, 21, 26, 31, 36, 41 and 46, so each section
    ''' holds five cards except passing, which holds ten (6 to 15).
    ''' </summary>
    Sub ShowEncTeamRecordsSeasonOff()
        With glSeasonW.dp_EncTeamStuff
            .Children.Clear()
            Dim wp As New WrapPanel
            For hh = 1 To 50
                Select Case hh
                    Case 1 : wp.Children.Add(TitleBorder("GENERAL", True))
                    Case 6 : wp.Children.Add(TitleBorder("PASSING", True))
                    Case 16 : wp.Children.Add(TitleBorder("RUSHING", True))
                    Case 21 : wp.Children.Add(TitleBorder("RECEIVING", True))
                    Case 26 : wp.Children.Add(TitleBorder("SCORING", True))
                    Case 31 : wp.Children.Add(TitleBorder("DEFENSE", True))
                    Case 36 : wp.Children.Add(TitleBorder("PUNTING", True))
                    Case 41 : wp.Children.Add(TitleBorder("KICKOFF RETURNS", True))
                    Case 46 : wp.Children.Add(TitleBorder("PUNT RETURNS", True))
                End Select
                wp.Children.Add(AddTeamStatO(hh))
            Next
            .Children.Add(wp)
        End With
    End Sub

    ''' <summary>
    ''' Same card numbers, headings and titles as the offensive view; only the card builder, and so
    ''' the stat source, differs.
    ''' </summary>
    Sub ShowEncTeamRecordsSeasonDef()
        With glSeasonW.dp_EncTeamStuff
            .Children.Clear()
            Dim wp As New WrapPanel
            For hh = 1 To 50
                Select Case hh
                    Case 1 : wp.Children.Add(TitleBorder("GENERAL", True))
                    Case 6 : wp.Children.Add(TitleBorder("PASSING", True))
                    Case 16 : wp.Children.Add(TitleBorder("RUSHING", True))
                    Case 21 : wp.Children.Add(TitleBorder("RECEIVING", True))
                    Case 26 : wp.Children.Add(TitleBorder("SCORING", True))
                    Case 31 : wp.Children.Add(TitleBorder("DEFENSE", True))
                    Case 36 : wp.Children.Add(TitleBorder("PUNTING", True))
                    Case 41 : wp.Children.Add(TitleBorder("KICKOFF RETURNS", True))
                    Case 46 : wp.Children.Add(TitleBorder("PUNT RETURNS", True))
                End Select
                wp.Children.Add(AddTeamStatD(hh))
            Next
            .Children.Add(wp)
        End With
    End Sub
    ''' <summary>
    ''' Builds one defensive card. Column 0 holds the low result and column 1 the high result, the
    ''' reverse of AddTeamStatO, and the header labels follow that order.
    ''' </summary>
    Function AddTeamStatD(ByVal iW As Integer) As Border
        Dim ff As New Border
        ff.Visibility = Windows.Visibility.Visible
        ff.Background = GetSkinBrushTBD()
        ff.BorderBrush = Brushes.White
        ff.BorderThickness = New Thickness(GetThickness(1))
        ff.CornerRadius = New CornerRadius(GetThickness(3))
        ff.VerticalAlignment = Windows.VerticalAlignment.Top
        ff.Background.Opacity = 0.6
        Dim wg As New Grid
        ff.Child = wg
        ff.Margin = New Thickness(GetThickness(3))
        ff.Padding = New Thickness(GetThickness(5))
        ff.Width = glSeasonW.ActualWidth / 5.4
        SetGrid(wg, 5, 2, 0, "11")
        ' Fifty titles split on '*'. Entry iW-1 titles card iW, so the order must match the
        ' section breaks in the Show routines and the digit string below.
        Dim ss() As String = Split("TOTAL YDS/GAME*PENALTIES/GAME*NET TURNOVER*TIME OF POSS*1st DOWNS/GAME*" & _
                                   "QB RATING*ATTEMPTS/GAME*COMPLETIONS/GAME*COMP %*TD %*YARDS/GAME*NET YARDS/ATT*YARDS/COMP*INTERCEPTION %*SACK %*ATTEMPTS/GAME*YARDS/GAME*RUSH AVG*TD/GAME*LONG*RECEPTIONS/GAME*YARDS/GAME*REC AVG*TD/GAME*LONG*TOTAL TD/GAME*PTS/GAME*FGA/GAME*" & _
                                   "FGM/GAME*FG PCT*INTERCEPTIONS/GAME*SACKS/GAME*TACKLES/GAME*HURRIES/GAME*FORCED FUMBLES/GAME*PUNTS/GAME*YARDS/GAME*NET AVG*GROSS AVG*LONG*KO RETURNS/GAME*YARDS/GAME*KOR AVG*TD*LONG*PUNT RETURNS/GAME*YARDS/GAME*PR AVG*TD*LONG", "*")
        ' Cards 20, 25, 40, 45 and 50 use LONGEST/SHORTEST, and the listed rate-style cards use
        ' HIGHEST/LOWEST. The rest use MOST/FEWEST, except that cards 44 and 49 get no low header
        ' because their low search is skipped.
        Select Case iW
            Case 3, 4, 6, 9, 10, 12, 13, 14, 15, 18, 23, 30, 38, 39, 43, 48
                AddGridTB(wg, "HIGHEST", glGlobal.hbrush, 1, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(wg, "LOWEST", glGlobal.hbrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            Case 20, 25, 40, 45, 50
                AddGridTB(wg, "LONGEST", glGlobal.hbrush, 1, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(wg, "SHORTEST", glGlobal.hbrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            Case Else
                AddGridTB(wg, "MOST", glGlobal.hbrush, 1, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)
                If iW <> 44 And iW <> 49 Then AddGridTB(wg, "FEWEST", glGlobal.hbrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
        End Select
        ' The stat id is the three-character slice starting at 1 + (iW-1)*3, so card 1 reads
        ' characters 1 to 3 and card 2 reads 4 to 6. Val turns a slice such as 032 into 32. A new
        ' card needs three more digits appended here.
        Dim s1 As Integer = Val(Mid("116159143119118123120160121145122117032161162124126125163045160127179178038164135165166138167168169170171172173136137053174175134086087176177133090091", 1 + (iW - 1) * 3, 3))
        AddGridTB(wg, ss(iW - 1), glGlobal.hbrush, 0, 0, "CB", 16, 1, 2, "", "", 0, 0, 0)
        Dim insI As Single : Dim iyear As Long : Dim iRank As Long
        ' Card 3 returns with only its title and headers; no value, year or rank cells are added.
        If iW = 3 Then Return ff
        Dim s As String
        If iW <> 44 And iW <> 49 Then
            ' Low search, shown in column 0. insI, iyear and iRank are ByRef outputs that the high
            ' search below overwrites, so they must be used before that call.
            GetTeamStatD(s1, insI, iyear, iRank, False)
            Select Case iW
                ' Fractions are scaled to percents: 0.625 becomes 62.5.
                Case 9, 10, 14, 15, 30 : insI *= 100
            End Select
            ' One decimal is the default. The next two Select blocks can override it, and the last
            ' match wins, so card 3 ends as a whole number.
            s = Format(insI, "#,##0.0")
            Select Case iW
                Case 3, 20, 25, 40, 44, 45, 49, 50 : s = Format(insI, "#,##0")
            End Select
            Select Case iW
                ' The value is rounded and shown as minutes:seconds. For example, 1834 gives
                ' Int(1834/60) = 30 and a remainder of 34, which shows as 30:34.
                Case 4
                    insI = CSng(Math.Round(insI))
                    s = Format(Int(insI / 60), "#0")
                    s &= ":"
                    s &= Format(insI - Int(insI / 60) * 60, "00")
                Case 18 : s = Format(insI, "#,##0.00")
                Case 6, 9, 12, 13, 30, 38, 39, 43, 48 : s = Format(insI, "#,##0.0")
            End Select
            ' The search start values (-1, 1,000,000,000 and -99) lie outside 0 to 90000, so a
            ' card with no qualifying season shows N/A with blank year and rank cells.
            If insI < 0 Or insI > 90000 Then s = "N/A"
            AddGridTB(wg, s, glGlobal.fBrush, 2, 0, "CB", 20, 1, 1, "", "", 0, 0, 0)
            If s <> "N/A" Then
                AddGridTB(wg, glEncYear(iyear).Year, glGlobal.fBrush, 3, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(wg, fGetTH(iRank), glGlobal.fBrush, 4, 0, "C", 18, 1, 1, "", "", 0, 0, 0)
            Else
                AddGridTB(wg, "", glGlobal.fBrush, 3, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(wg, "", glGlobal.fBrush, 4, 0, "C", 18, 1, 1, "", "", 0, 0, 0)
            End If
        End If
        ' High search, shown in column 1. It runs for every card that gets this far, including 44
        ' and 49.
        GetTeamStatD(s1, insI, iyear, iRank, True)
        Select Case iW
            Case 9, 10, 14, 15, 30 : insI *= 100
        End Select
        s = Format(insI, "#,##0.0")
        Select Case iW
            Case 3, 20, 25, 40, 44, 45, 49, 50 : s = Format(insI, "#,##0")
        End Select
        Select Case iW
            Case 4
                insI = CSng(Math.Round(insI))
                s = Format(Int(insI / 60), "#0")
                s &= ":"
                s &= Format(insI - Int(insI / 60) * 60, "00")
            Case 18 : s = Format(insI, "#,##0.00")
            Case 6, 9, 12, 13, 30, 38, 39, 43, 48 : s = Format(insI, "#,##0.0")
        End Select
        If insI < 0 Or insI > 90000 Then s = "N/A"
        AddGridTB(wg, s, glGlobal.fBrush, 2, 1, "CB", 20, 1, 1, "", "", 0, 0, 0)
        If s <> "N/A" Then
            AddGridTB(wg, glEncYear(iyear).Year, glGlobal.fBrush, 3, 1, "CI", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(wg, fGetTH(iRank), glGlobal.fBrush, 4, 1, "C", 18, 1, 1, "", "", 0, 0, 0)
        Else
            AddGridTB(wg, "", glGlobal.fBrush, 3, 1, "CI", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(wg, "", glGlobal.fBrush, 4, 1, "C", 18, 1, 1, "", "", 0, 0, 0)
        End If
        Return ff
    End Function
    ''' <summary>
    ''' Finds the franchise's highest (bHigh) or lowest season value of DataD(StatID), returning the
    ''' value, that season's year and a rank. The start values are sentinels that any real value
    ''' replaces. Stat 143 starts at -99 whichever direction is searched.
    ''' </summary>
    Sub GetTeamStatD(ByVal StatID As Integer, ByRef iStat As Single, ByRef iYear As Long, ByRef iRank As Long, ByVal bHigh As Boolean)
        iStat = -1
        If bHigh = False Then iStat = 1000000000
        If StatID = 143 Then iStat = -99
        Dim s As String
        ' StatsY, or StatsYPO in the playoff view, is a run of five-character indexes. For
        ' example, "0001200045" yields seasons 12 and 45 of the matching table.
        s = glEncFranchises(glGlobal.Team).StatsY
        If glGlobal.EncTeamShowing = 1 Then s = glEncFranchises(glGlobal.Team).StatsYPO
        Dim t As New c_EncTeamStats
        For hj As Integer = 1 To Len(s) / 5
            Dim hg As Integer = Val(Mid(s, 1 + (hj - 1) * 5, 5))
            If glGlobal.EncTeamShowing = 1 Then
                t = glEncTeamStatsPO(hg)
            Else
                t = glEncTeamStats(hg)
            End If
            With t
                ' Only positive values compete. The strict comparisons keep the first season
                ' reached when values tie.
                If .DataD(StatID) > 0 Then
                    If bHigh Then
                        If .DataD(StatID) > iStat Then
                            iStat = .DataD(StatID)
                            iYear = .Year
                        End If
                    Else
                        If .DataD(StatID) < iStat Then
                            iStat = .DataD(StatID)
                            iYear = .Year
                        End If
                    End If
                End If
            End With
        Next
        ' Rank is 1 plus the number of valid seasons in the whole table that beat the found value.
        ' Seasons of other franchises count too, so two better seasons anywhere give rank 3. Index
        ' 0 is never visited.
        iRank = 1
        Dim h1 As Integer = glEncTeamStats.Count - 1
        If glGlobal.EncTeamShowing = 1 Then h1 = glEncTeamStatsPO.Count - 1
        For j As Integer = 1 To h1
            If glGlobal.EncTeamShowing = 1 Then
                t = glEncTeamStatsPO(j)
            Else
                t = glEncTeamStats(j)
            End If
            With t
                If .Year > 0 And .Team > 0 Then
                    If bHigh Then
                        If .DataD(StatID) > iStat Then iRank += 1
                    Else
                        ' In the low direction, zero values are not counted as better, which
                        ' matches the search's positive filter.
                        If .DataD(StatID) < iStat And .DataD(StatID) > 0 Then iRank += 1
                    End If
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Builds one offensive card with the high result in column 0 and the low result in column 1.
    ''' Here the high search always runs, and stat 143 is kept out of the N/A rule.
    ''' </summary>
    Function AddTeamStatO(ByVal iW As Integer) As Border
        Dim ff As New Border
        ff.Visibility = Windows.Visibility.Visible
        ff.Background = GetSkinBrushTBD()
        ff.BorderBrush = Brushes.White
        ff.BorderThickness = New Thickness(GetThickness(1))
        ff.CornerRadius = New CornerRadius(GetThickness(3))
        ff.VerticalAlignment = Windows.VerticalAlignment.Top
        ff.Background.Opacity = 0.6
        Dim wg As New Grid
        ff.Child = wg
        ff.Margin = New Thickness(GetThickness(3))
        ff.Padding = New Thickness(GetThickness(5))
        ' The card width is a fixed fraction of the window's current width, so it is set once at
        ' build time and does not follow later resizes.
        ff.Width = glSeasonW.ActualWidth / 5.575
        SetGrid(wg, 5, 2, 0, "11")
        Dim ss() As String = Split("TOTAL YDS/GAME*PENALTIES/GAME*NET TURNOVER*TIME OF POSS*1st DOWNS/GAME*" & _
                                   "QB RATING*ATTEMPTS/GAME*COMPLETIONS/GAME*COMP %*TD %*YARDS/GAME*NET YARDS/ATT*YARDS/COMP*INTERCEPTION %*SACK %*ATTEMPTS/GAME*YARDS/GAME*RUSH AVG*TD/GAME*LONG*RECEPTIONS/GAME*YARDS/GAME*REC AVG*TD/GAME*LONG*TOTAL TD/GAME*PTS/GAME*FGA/GAME*" & _
                                   "FGM/GAME*FG PCT*INTERCEPTIONS/GAME*SACKS/GAME*TACKLES/GAME*HURRIES/GAME*FORCED FUMBLES/GAME*PUNTS/GAME*YARDS/GAME*NET AVG*GROSS AVG*LONG*KO RETURNS/GAME*YARDS/GAME*KOR AVG*TD*LONG*PUNT RETURNS/GAME*YARDS/GAME*PR AVG*TD*LONG", "*")
        Select Case iW
            Case 3, 4, 6, 9, 10, 12, 13, 14, 15, 18, 23, 30, 38, 39, 43, 48
                AddGridTB(wg, "HIGHEST", glGlobal.hbrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(wg, "LOWEST", glGlobal.hbrush, 1, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)
            Case 20, 25, 40, 45, 50
                AddGridTB(wg, "LONGEST", glGlobal.hbrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(wg, "SHORTEST", glGlobal.hbrush, 1, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)
            Case Else
                AddGridTB(wg, "MOST", glGlobal.hbrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
                If iW <> 44 And iW <> 49 Then AddGridTB(wg, "FEWEST", glGlobal.hbrush, 1, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)
        End Select
        Dim s1 As Integer = Val(Mid("116159143119118123120160121145122117032161162124126125163045160127179178038164135165166138167168169170171172173136137053174175134086087176177133090091", 1 + (iW - 1) * 3, 3))
        AddGridTB(wg, ss(iW - 1), glGlobal.hbrush, 0, 0, "CB", 16, 1, 2, "", "", 0, 0, 0)
        Dim insI As Single : Dim iyear As Long : Dim iRank As Long
        Dim s As String
        ' High search, shown in column 0. Every offensive card gets this value, including card 3.
        GetTeamStatO(s1, insI, iyear, iRank, True)
        Select Case iW
            Case 9, 10, 14, 15, 30 : insI *= 100
        End Select
        s = Format(insI, "#,##0.0")
        Select Case iW
            Case 3, 20, 25, 40, 44, 45, 49, 50 : s = Format(insI, "#,##0")
        End Select
        Select Case iW
            Case 4
                insI = CSng(Math.Round(insI))
                s = Format(Int(insI / 60), "#0")
                s &= ":"
                s &= Format(insI - Int(insI / 60) * 60, "00")
            Case 18 : s = Format(insI, "#,##0.00")
            Case 6, 9, 12, 13, 30, 38, 39, 43, 48 : s = Format(insI, "#,##0.0")
        End Select
        ' Stat 143 may be zero or negative, so it keeps its number, year and rank even outside 0
        ' to 90000. Other stats still show N/A for the sentinels.
        If (insI < 0 Or insI > 90000) And s1 <> 143 Then s = "N/A"
        AddGridTB(wg, s, glGlobal.fBrush, 2, 0, "CB", 20, 1, 1, "", "", 0, 0, 0)
        If s <> "N/A" Then
            AddGridTB(wg, glEncYear(iyear).Year, glGlobal.fBrush, 3, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(wg, fGetTH(iRank), glGlobal.fBrush, 4, 0, "C", 18, 1, 1, "", "", 0, 0, 0)
        Else
            AddGridTB(wg, "", glGlobal.fBrush, 3, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(wg, "", glGlobal.fBrush, 4, 0, "C", 18, 1, 1, "", "", 0, 0, 0)
        End If
        If s1 = 143 Then s1 = 143
        ' Cards 44 and 49 show only the high result; column 1 gets no value, year or rank cells.
        If iW <> 44 And iW <> 49 Then
            GetTeamStatO(s1, insI, iyear, iRank, False)
            Select Case iW
                Case 9, 10, 14, 15, 30 : insI *= 100
            End Select
            s = Format(insI, "#,##0.0")
            Select Case iW
                Case 3, 20, 25, 40, 44, 45, 49, 50 : s = Format(insI, "#,##0")
            End Select
            Select Case iW
                Case 4
                    insI = CSng(Math.Round(insI))
                    s = Format(Int(insI / 60), "#0")
                    s &= ":"
                    s &= Format(insI - Int(insI / 60) * 60, "00")
                Case 18 : s = Format(insI, "#,##0.00")
                Case 6, 9, 12, 13, 30, 38, 39, 43, 48 : s = Format(insI, "#,##0.0")
            End Select
            If (insI < 0 Or insI > 90000) And s1 <> 143 Then s = "N/A"
            If insI < 0 Then insI = 0
            If s = "-1" Then s = s
            Debug.Print(ss(iW - 1))
            If ss(iW - 1) = "TD" Then iW = iW
            AddGridTB(wg, s, glGlobal.fBrush, 2, 1, "CB", 20, 1, 1, "", "", 0, 0, 0)
            If s <> "N/A" Then
                AddGridTB(wg, glEncYear(iyear).Year, glGlobal.fBrush, 3, 1, "CI", 16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(wg, fGetTH(iRank), glGlobal.fBrush, 4, 1, "C", 18, 1, 1, "", "", 0, 0, 0)
            Else
                AddGridTB(wg, "", glGlobal.fBrush, 3, 1, "CI", 16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(wg, "", glGlobal.fBrush, 4, 1, "C", 18, 1, 1, "", "", 0, 0, 0)
            End If
        End If
        Return ff

    End Function
    ''' <summary>
    ''' Offensive counterpart of GetTeamStatD, reading DataO. Stat 143 starts at -99 only in the
    ''' high direction; the low direction keeps the 1,000,000,000 start. Stat 143 also bypasses the
    ''' positive filter in both the search and the rank count.
    ''' </summary>
    Sub GetTeamStatO(ByVal StatID As Integer, ByRef iStat As Single, ByRef iYear As Long, ByRef iRank As Long, ByVal bHigh As Boolean)
        iStat = -1
        If bHigh = False Then iStat = 1000000000
        If StatID = 143 And bHigh = True Then iStat = -99
        Dim s As String
        s = glEncFranchises(glGlobal.Team).StatsY
        If glGlobal.EncTeamShowing = 1 Then s = glEncFranchises(glGlobal.Team).StatsYPO
        Dim t As New c_EncTeamStats
        For hj As Integer = 1 To Len(s) / 5
            Dim hg As Integer = Val(Mid(s, 1 + (hj - 1) * 5, 5))
            If glGlobal.EncTeamShowing = 1 Then
                t = glEncTeamStatsPO(hg)
            Else
                t = glEncTeamStats(hg)
            End If
            With t
                ' For stat 143 any value competes, including zero and negatives. For example,
                ' seasons of -3 and 2 give a high of 2 and a low of -3.
                If .DataO(StatID) > 0 Or StatID = 143 Then
                    If bHigh Then
                        If .DataO(StatID) > iStat Then
                            iStat = .DataO(StatID)
                            iYear = .Year
                        End If
                    Else
                        If .DataO(StatID) < iStat Then
                            iStat = .DataO(StatID)
                            iYear = .Year
                        End If
                    End If
                End If
            End With
        Next
        ' Rank compares against every season in the chosen table, not just this franchise's list,
        ' and it uses the same table the search used.
        iRank = 1
        Dim h1 As Integer = glEncTeamStats.Count - 1
        If glGlobal.EncTeamShowing = 1 Then h1 = glEncTeamStatsPO.Count - 1
        For j As Integer = 1 To h1
            If glGlobal.EncTeamShowing = 1 Then
                t = glEncTeamStatsPO(j)
            Else
                t = glEncTeamStats(j)
            End If
            With t
                ' Entries without a year or team are skipped. The low-search count repeats the
                ' search's "> 0" filter, so zero values do not rank ahead.
                If .Year > 0 And .Team > 0 Then
                    If bHigh Then
                        If .DataO(StatID) > iStat Then iRank += 1
                    Else
                        If .DataO(StatID) < iStat And (.DataO(StatID) > 0 Or StatID = 143) Then iRank += 1
                    End If
                End If
            End With
        Next
    End Sub

#End Region

End Module
