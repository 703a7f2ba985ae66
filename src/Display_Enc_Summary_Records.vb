' Fills a window panel with fifty grouped record cards, each showing a high and, for most cards, a
' low value of one team statistic across the stored team-season rows, with that row's year,
' franchise logo and franchise name. ShowEncSummaryRecordsSeasonOff and
' ShowEncSummaryRecordsSeasonDef clear the target panel, insert nine section headings between
' cards, and ask AddSummaryStatO or AddSummaryStatD for each card. Each card builder maps its card
' number to a label and a stat ID, then calls GetSummaryStatO or GetSummaryStatD once for the high
' and once for the low. The scan routines read the list chosen by glGlobal.EncSummaryShowing and
' return results through ByRef arguments. They start from sentinel values that the card builders
' turn into "N/A".
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Display_Enc_Summary_Records

    '*************************************************************************************************************************************************
    'Season Off Records *****************************************************************************************************************************
    '*************************************************************************************************************************************************
    Public Sub ShowEncSummaryRecordsSeasonOff()
        ' Clearing first means repeated calls replace the previous cards rather than appending to
        ' them.
        Dim wp As WrapPanel = glSeasonW.dp_EncSummaryStuff
        wp.Children.Clear()

        ' All fifty cards and headings go into one inner WrapPanel, so they flow left to right and
        ' wrap by width. Each heading is inserted just before card i, giving sections of 5 or 10
        ' cards; for example, PASSING covers cards 6 through 15.
        Dim w As New WrapPanel
        For i As Integer = 1 To 50
            Select Case i
                Case 1
                    w.Children.Add(TitleBorder("GENERAL", True))
                Case 6
                    w.Children.Add(TitleBorder("PASSING", True))
                Case 16
                    w.Children.Add(TitleBorder("RUSHING", True))
                Case 21
                    w.Children.Add(TitleBorder("RECEIVING", True))
                Case 26
                    w.Children.Add(TitleBorder("SCORING", True))
                Case 31
                    w.Children.Add(TitleBorder("DEFENSE", True))
                Case 36
                    w.Children.Add(TitleBorder("PUNTING", True))
                Case 41
                    w.Children.Add(TitleBorder("KICKOFF RETURNS", True))
                Case 46
                    w.Children.Add(TitleBorder("PUNT RETURNS", True))
            End Select

            ' The card number i is passed straight through; the card builder uses i - 1 as the
            ' label index and i to pick the stat ID slice.
            w.Children.Add(AddSummaryStatO(i))
        Next
        wp.Children.Add(w)

        ' Only the local reference is dropped; the panel and its new children stay in the window.
        wp = Nothing

    End Sub

    '*************************************************************************************************************************************************
    'Season Def Records *****************************************************************************************************************************
    '*************************************************************************************************************************************************
    Public Sub ShowEncSummaryRecordsSeasonDef()
        ' Same section layout as the DataO view, so card numbers and labels line up between the
        ' two views.
        Dim wp As WrapPanel = glSeasonW.dp_EncSummaryStuff
        wp.Children.Clear()

        Dim w As New WrapPanel
        For i As Integer = 1 To 50
            Select Case i
                Case 1
                    w.Children.Add(TitleBorder("GENERAL", True))
                Case 6
                    w.Children.Add(TitleBorder("PASSING", True))
                Case 16
                    w.Children.Add(TitleBorder("RUSHING", True))
                Case 21
                    w.Children.Add(TitleBorder("RECEIVING", True))
                Case 26
                    w.Children.Add(TitleBorder("SCORING", True))
                Case 31
                    w.Children.Add(TitleBorder("DEFENSE", True))
                Case 36
                    w.Children.Add(TitleBorder("PUNTING", True))
                Case 41
                    w.Children.Add(TitleBorder("KICKOFF RETURNS", True))
                Case 46
                    w.Children.Add(TitleBorder("PUNT RETURNS", True))
            End Select

            w.Children.Add(AddSummaryStatD(i))
        Next
        wp.Children.Add(w)

        wp = Nothing

    End Sub
    ''' <summary>
    ''' Builds one card as a Border holding a six-row, two-column grid: row 0 has the label spanning
    ''' both columns, row 1 the headers, then value, logo, franchise name and year in rows 2 to 5.
    ''' Unlike AddSummaryStatO, the low result goes in column 0 and the high result in column 1,
    ''' with headers placed to match.
    ''' </summary>
    Public Function AddSummaryStatD(ByVal iW As Integer) As Border
        Dim b As New Border
        b.Visibility = Visibility.Visible
        b.Background = GetSkinBrushTBD()
        b.BorderBrush = Brushes.White
        b.BorderThickness = New Thickness(GetThickness(1.0))
        b.CornerRadius = New CornerRadius(GetThickness(3.0))
        b.VerticalAlignment = Windows.VerticalAlignment.Top
        b.Background.Opacity = 0.6
        Dim g As New Grid
        b.Child = g
        b.Margin = New Thickness(GetThickness(3.0))
        b.Padding = New Thickness(GetThickness(5.0))
        ' Dividing the window width by 5.4 leaves room for about five cards per row after margins;
        ' the width is set once and does not follow later resizes.
        b.Width = glSeasonW.ActualWidth / 5.4
        SetGrid(g, 6, 2, 0.0, "11")

        ' Fifty labels split on "*" and indexed by card number minus one, so card 1 gets "TOTAL
        ' YDS/GAME" and card 50 the last "LONG".
        Dim v() As String = Split("TOTAL YDS/GAME*PENALTIES/GAME*NET TURNOVER*TIME OF POSS*1st DOWNS/GAME*QB RATING*ATTEMPTS/GAME*COMPLETIONS/GAME*COMP %*TD %*YARDS/GAME*NET YARDS/ATT*YARDS/COMP*INTERCEPTION %*SACK %*ATTEMPTS/GAME*YARDS/GAME*RUSH AVG*TD/GAME*LONG*RECEPTIONS/GAME*YARDS/GAME*REC AVG*TD/GAME*LONG*TOTAL TD/GAME*PTS/GAME*FGA/GAME*FGM/GAME*FG PCT*INTERCEPTIONS/GAME*SACKS/GAME*TACKLES/GAME*HURRIES/GAME*FORCED FUMBLES/GAME*PUNTS/GAME*YARDS/GAME*NET AVG*GROSS AVG*LONG*KO RETURNS/GAME*YARDS/GAME*KOR AVG*TD*LONG*PUNT RETURNS/GAME*YARDS/GAME*PR AVG*TD*LONG", "*")
        ' The header pair depends on the card: the first list says HIGHEST/LOWEST, cards 20, 25,
        ' 40, 45 and 50 say LONGEST/SHORTEST, and every other card says MOST/FEWEST.
        Select Case iW
            Case 3, 4, 6, 9, 10, 12, 13, 14, 15, 18, 23, 30, 38, 39, 43, 48
                AddGridTB(g, "HIGHEST", glGlobal.hbrush, 1, 1, "CB", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                AddGridTB(g, "LOWEST", glGlobal.hbrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            Case 20, 25, 40, 45, 50
                AddGridTB(g, "LONGEST", glGlobal.hbrush, 1, 1, "CB", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                AddGridTB(g, "SHORTEST", glGlobal.hbrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            Case Else
                AddGridTB(g, "MOST", glGlobal.hbrush, 1, 1, "CB", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                ' Cards 44 and 49 get no low header, matching the low lookup they skip below.
                If iW <> 44 And iW <> 49 Then AddGridTB(g, "FEWEST", glGlobal.hbrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
        End Select
        ' Picks the stat ID from a string of three-digit groups. The slice starts at character 1 +
        ' (iW - 1) * 3, so card 1 reads characters 1-3 and card 2 reads 4-6. Val turns the slice
        ' into the DataD index, and AddSummaryStatO uses the same string.
        Dim iStat As Integer = Val(Mid("116159143119118123120160121145122117032161162124126125163045160127179178038164135165166138167168169170171172173136137053174175134086087176177133090091", 1 + (iW - 1) * 3, 3))
        AddGridTB(g, v(iW - 1), glGlobal.hbrush, 0, 0, "CB", 16, 1, 2, "", "", 0, 0.0F, 0.0F)
        Dim z As Single, yr As Long, rk As Long
        ' Card 3 gets only its label and headers; no value lookup is made for it in this view.
        If iW <> 3 Then
            If iW <> 44 And iW <> 49 Then
                ' Called without bHigh, so the scan searches for the smallest qualifying value,
                ' starting from its large sentinel.
                GetSummaryStatD(iStat, z, yr, rk)
                Select Case iW
                    Case 9, 10, 14, 15, 30

                        ' These cards are scaled by 100 before formatting; for example, a stored
                        ' 0.625 displays as 62.5.
                        z *= 100.0
                End Select
                ' One decimal with thousands separators is the default; the next Select overrides
                ' it per card.
                Dim a As String = Format(z, "#,##0.0")
                Select Case iW
                    Case 3, 20, 25, 40, 44, 45, 49, 50
                        a = Format(z, "#,##0")
                    ' Card 4 is shown as m:ss by splitting the rounded value into 60s. For
                    ' example, 1835 gives Int(1835 / 60) = 30 and a remainder of 35, so the text
                    ' is "30:35".
                    Case 4
                        z = CSng(Math.Round(z))
                        a = Format(Int(z / 60), "#0")
                        a &= ":"
                        a &= Format(z - Int(z / 60) * 60, "00")
                    Case 18
                        a = Format(z, "#,##0.00")
                    Case 6, 9, 12, 13, 30, 38, 39, 43, 48
                        a = Format(z, "#,##0.0")
                End Select
                ' An empty low scan leaves the sentinel 1000000000, which exceeds 90000 and so
                ' shows as N/A. Real values above 90000 are hidden the same way.
                If z < 0.0 Or z > 90000 Then a = "N/A"
                AddGridTB(g, a, glGlobal.fBrush, 2, 0, "CB", 20, 1, 1, "", "", 0, 0.0F, 0.0F)
                ' Year and franchise outputs are read only when a value was found, because the
                ' scan leaves them unchanged when no row qualifies.
                If a <> "N/A" Then
                    ' yr holds the row's Year value and is used as an index into glEncYear; rk
                    ' holds the franchise number and indexes glEncFranchises.
                    AddGridTB(g, glEncYear(yr).Year, glGlobal.fBrush, 5, 0, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                    Dim loc As String = fGetFranchiseLogo(rk)
                    ' An empty logo path means no image is added, leaving row 3 of that column
                    ' blank.
                    If loc <> "" Then
                        AddGridImage(g, loc, 3, 0, 1, 1, glSeasonW.ActualHeight / 20, 0)
                    End If
                    AddGridTB(g, glEncFranchises(rk).AKA, glGlobal.fBrush, 4, 0, "C", 16, 1, 1, rk, "", 107, 0.0F, 0.0F)
                End If
            End If
            ' The high scan runs for every card except 3, including 44 and 49, whose single result
            ' goes in column 1.
            GetSummaryStatD(iStat, z, yr, rk, True)
            Select Case iW
                Case 9, 10, 14, 15, 30
                    z *= 100.0
            End Select
            Dim a2 As String = Format(z, "#,##0.0")
            Select Case iW
                Case 3, 20, 25, 40, 44, 45, 49, 50
                    a2 = Format(z, "#,##0")
                Case 4
                    z = CSng(Math.Round(z))
                    a2 = Format(Int(z / 60), "#0")
                    a2 &= ":"
                    a2 &= Format(z - Int(z / 60) * 60, "00")
                Case 18
                    a2 = Format(z, "#,##0.00")
                Case 6, 9, 12, 13, 30, 38, 39, 43, 48
                    a2 = Format(z, "#,##0.0")
            End Select
            ' For the high scan the sentinel is -1, so a card with no qualifying rows shows N/A
            ' through the z < 0 test.
            If z < 0.0 Or z > 90000 Then a2 = "N/A"
            AddGridTB(g, a2, glGlobal.fBrush, 2, 1, "CB", 20, 1, 1, "", "", 0, 0.0F, 0.0F)
            If a2 <> "N/A" Then
                AddGridTB(g, glEncYear(yr).Year, glGlobal.fBrush, 5, 1, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                Dim loc2 As String = fGetFranchiseLogo(rk)
                If loc2 <> "" Then
                    AddGridImage(g, loc2, 3, 1, 1, 1, glSeasonW.ActualHeight / 20, 0)
                End If
                AddGridTB(g, glEncFranchises(rk).AKA, glGlobal.fBrush, 4, 1, "C", 16, 1, 1, rk, "", 107, 0.0F, 0.0F)
            End If
        End If
        Return b
    End Function

    ''' <summary>
    ''' Scans the team-season list for the smallest (default) or largest (bHigh True) DataD value at
    ''' StatID. It returns the value, the row's Year and its Franchise through the ByRef arguments.
    ''' Only rows with a positive franchise, year and value count, so zero entries never become the
    ''' low record. When nothing qualifies, iStat keeps its sentinel and iYear and iRank keep
    ''' whatever the caller passed in.
    ''' </summary>
    Public Sub GetSummaryStatD(ByVal StatID As Integer, ByRef iStat As Single, ByRef iYear As Long, ByRef iRank As Long, Optional ByVal bHigh As Boolean = False)
        ' -1 for the high search lets any positive value win; 1000000000 for the low search is
        ' beaten by any value below it.
        iStat = -1.0
        If bHigh = False Then iStat = 1000000000.0
        Dim etd As New c_EncTeamStats
        Dim z As Integer = 0
        ' EncSummaryShowing = 1 selects glEncTeamStatsPO and any other value uses glEncTeamStats;
        ' the same choice is repeated inside the loop.
        If glGlobal.EncSummaryShowing = 1 Then
            z = glEncTeamStatsPO.Count - 1
        Else
            z = glEncTeamStats.Count - 1
        End If
        ' Visits indices 1 through Count - 1; the entry at index 0 is not examined.
        For i As Integer = 1 To z
            If glGlobal.EncSummaryShowing = 1 Then
                etd = glEncTeamStatsPO(i)
            Else
                etd = glEncTeamStats(i)
            End If
            With etd
                If .Franchise > 0 And .Year > 0 And .DataD(StatID) > 0.0 Then
                    If bHigh = True Then
                        ' Strict comparisons keep the first row found when several tie.
                        If .DataD(StatID) > iStat Then
                            iStat = .DataD(StatID)
                            iYear = .Year
                            iRank = .Franchise
                        End If
                    Else
                        If .DataD(StatID) < iStat Then
                            iStat = .DataD(StatID)
                            iYear = .Year
                            iRank = .Franchise
                        End If
                    End If
                End If
            End With
        Next

    End Sub


    ''' <summary>
    ''' Builds one DataO card in the same grid layout as AddSummaryStatD, with three differences.
    ''' The high result goes in column 0 and the low in column 1. Both lookups are made for card 3.
    ''' The card is slightly narrower.
    ''' </summary>
    Public Function AddSummaryStatO(ByVal iW As Integer) As Border
        Dim b As New Border
        b.Visibility = Visibility.Visible
        b.Background = GetSkinBrushTBD()
        b.BorderBrush = Brushes.White
        b.BorderThickness = New Thickness(GetThickness(1.0))
        b.CornerRadius = New CornerRadius(GetThickness(3.0))
        b.VerticalAlignment = Windows.VerticalAlignment.Top
        b.Background.Opacity = 0.6
        Dim g As New Grid
        b.Child = g
        b.Margin = New Thickness(GetThickness(3.0))
        b.Padding = New Thickness(GetThickness(5.0))
        b.Width = glSeasonW.ActualWidth / 5.575
        SetGrid(g, 6, 2, 0.0, "11")

        Dim v() As String = Split("TOTAL YDS/GAME*PENALTIES/GAME*NET TURNOVER*TIME OF POSS*1st DOWNS/GAME*QB RATING*ATTEMPTS/GAME*COMPLETIONS/GAME*COMP %*TD %*YARDS/GAME*NET YARDS/ATT*YARDS/COMP*INTERCEPTION %*SACK %*ATTEMPTS/GAME*YARDS/GAME*RUSH AVG*TD/GAME*LONG*RECEPTIONS/GAME*YARDS/GAME*REC AVG*TD/GAME*LONG*TOTAL TD/GAME*PTS/GAME*FGA/GAME*FGM/GAME*FG PCT*INTERCEPTIONS/GAME*SACKS/GAME*TACKLES/GAME*HURRIES/GAME*FORCED FUMBLES/GAME*PUNTS/GAME*YARDS/GAME*NET AVG*GROSS AVG*LONG*KO RETURNS/GAME*YARDS/GAME*KOR AVG*TD*LONG*PUNT RETURNS/GAME*YARDS/GAME*PR AVG*TD*LONG", "*")
        Select Case iW
            Case 3, 4, 6, 9, 10, 12, 13, 14, 15, 18, 23, 30, 38, 39, 43, 48
                AddGridTB(g, "HIGHEST", glGlobal.hbrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                AddGridTB(g, "LOWEST", glGlobal.hbrush, 1, 1, "CB", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            Case 20, 25, 40, 45, 50
                AddGridTB(g, "LONGEST", glGlobal.hbrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                AddGridTB(g, "SHORTEST", glGlobal.hbrush, 1, 1, "CB", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            Case Else
                AddGridTB(g, "MOST", glGlobal.hbrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                If iW <> 44 And iW <> 49 Then AddGridTB(g, "FEWEST", glGlobal.hbrush, 1, 1, "CB", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
        End Select
        Dim iStat As Integer = Val(Mid("116159143119118123120160121145122117032161162124126125163045160127179178038164135165166138167168169170171172173136137053174175134086087176177133090091", 1 + (iW - 1) * 3, 3))
        AddGridTB(g, v(iW - 1), glGlobal.hbrush, 0, 0, "CB", 16, 1, 2, "", "", 0, 0.0F, 0.0F)
        Dim z As Single, yr As Long, rk As Long

        ' The high lookup runs first for every card, so 44 and 49, which have no low lookup, still
        ' get a value in column 0.
        GetSummaryStatO(iStat, z, yr, rk, True)
        Select Case iW
            Case 9, 10, 14, 15, 30
                z *= 100.0
        End Select
        Dim a As String = Format(z, "#,##0.0")
        Select Case iW
            Case 3, 20, 25, 40, 44, 45, 49, 50
                a = Format(z, "#,##0")
            Case 4
                z = CSng(Math.Round(z))
                a = Format(Int(z / 60), "#0")
                a &= ":"
                a &= Format(z - Int(z / 60) * 60, "00")
            Case 18
                a = Format(z, "#,##0.00")
            Case 6, 9, 12, 13, 30, 38, 39, 43, 48
                a = Format(z, "#,##0.0")
        End Select
        ' The highest value is checked against both sentinels here.
        If z < 0.0 Or z > 90000 Then a = "N/A"
        AddGridTB(g, a, glGlobal.fBrush, 2, 0, "CB", 20, 1, 1, "", "", 0, 0.0F, 0.0F)
        If a <> "N/A" Then
            AddGridTB(g, glEncYear(yr).Year, glGlobal.fBrush, 5, 0, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            Dim loc As String = fGetFranchiseLogo(rk)
            If loc <> "" Then
                AddGridImage(g, loc, 3, 0, 1, 1, glSeasonW.ActualHeight / 20, 0)
            End If
            AddGridTB(g, glEncFranchises(rk).AKA, glGlobal.fBrush, 4, 0, "C", 16, 1, 1, rk, "", 107, 0.0F, 0.0F)
        End If

        ' Cards 44 and 49 stop after the high result, so their column 1 stays empty below the
        ' header row.
        If iW <> 44 And iW <> 49 Then
            GetSummaryStatO(iStat, z, yr, rk)
            Select Case iW
                Case 9, 10, 14, 15, 30
                    z *= 100.0
            End Select
            ' The string a is reused for the low result and fully reassigned before it is shown.
            a = Format(z, "#,##0.0")
            Select Case iW
                Case 3, 20, 25, 40, 44, 45, 49, 50
                    a = Format(z, "#,##0")
                Case 4
                    z = CSng(Math.Round(z))
                    a = Format(Int(z / 60), "#0")
                    a &= ":"
                    a &= Format(z - Int(z / 60) * 60, "00")
                Case 18
                    a = Format(z, "#,##0.00")
                Case 6, 9, 12, 13, 30, 38, 39, 43, 48
                    a = Format(z, "#,##0.0")
            End Select
            ' Only the upper bound is tested here. For stat ID 143, where the scan also accepts
            ' zero and negative values, a lowest value of zero or below is therefore displayed
            ' rather than replaced by N/A.
            If z > 90000 Then a = "N/A"
            AddGridTB(g, a, glGlobal.fBrush, 2, 1, "CB", 20, 1, 1, "", "", 0, 0.0F, 0.0F)
            If a <> "N/A" Then
                AddGridTB(g, glEncYear(yr).Year, glGlobal.fBrush, 5, 1, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                Dim loc2 As String = fGetFranchiseLogo(rk)
                If loc2 <> "" Then
                    AddGridImage(g, loc2, 3, 1, 1, 1, glSeasonW.ActualHeight / 20, 0)
                End If
                AddGridTB(g, glEncFranchises(rk).AKA, glGlobal.fBrush, 4, 1, "C", 16, 1, 1, rk, "", 107, 0.0F, 0.0F)
            End If
        End If

        Return b
    End Function

    ''' <summary>
    ''' Same scan as GetSummaryStatD, but over the DataO arrays of the same list and with one
    ''' exception in the row filter.
    ''' </summary>
    Public Sub GetSummaryStatO(ByVal StatID As Integer, ByRef iStat As Single, ByRef iYear As Long, ByRef iRank As Long, Optional ByVal bHigh As Boolean = False)
        iStat = -1.0
        If bHigh = False Then iStat = 1000000000.0
        Dim etd As New c_EncTeamStats
        Dim z As Integer = 0
        If glGlobal.EncSummaryShowing = 1 Then
            z = glEncTeamStatsPO.Count - 1
        Else
            z = glEncTeamStats.Count - 1
        End If
        For i As Integer = 1 To z
            If glGlobal.EncSummaryShowing = 1 Then
                etd = glEncTeamStatsPO(i)
            Else
                etd = glEncTeamStats(i)
            End If
            With etd
                ' For StatID 143 the positive-value requirement is dropped, so rows with zero or
                ' negative values can become either record.
                If .Franchise > 0 And .Year > 0 And (.DataO(StatID) > 0.0 Or StatID = 143) Then
                    If bHigh = True Then
                        If .DataO(StatID) > iStat Then
                            iStat = .DataO(StatID)
                            iYear = .Year
                            iRank = .Franchise
                        End If
                    Else
                        If .DataO(StatID) < iStat Then
                            iStat = .DataO(StatID)
                            iYear = .Year
                            iRank = .Franchise
                        End If
                    End If
                End If
            End With
        Next

    End Sub

End Module
