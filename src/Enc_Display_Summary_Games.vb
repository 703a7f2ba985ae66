' Builds the encyclopedia's single-game record pages as WPF cards inside the season window:
' team-stat records for one franchise or the whole league, and individual player records. Each
' Show routine clears its target panel and walks a fixed stat index range, 1 to 50 for team stats
' and 1 to 45 for individual stats. It drops a section heading before the first index of each
' group and adds one card per index from the matching Add function. The Add functions choose a
' record object from glEncFranchises using the franchise id (0 on the league summary) and the
' current regular, playoff or championship selection. They then lay out the value, year, logos,
' names and a Boxscore link. Each stat index must line up with its label's position in the Add
' function's star-separated name list and with the heading indices in the Show routines.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Input

Module Display_Enc_Summary_Games

    ''' <summary>
    ''' Fills the team tab with the 50 team-stat game-record cards for the franchise in
    ''' glGlobal.Team; bOff picks the offensive record sets when True and the defensive ones when
    ''' False.
    ''' </summary>
    Public Sub ShowEncTeamRecordsGame(ByVal bOff As Boolean)

        With glSeasonW.dp_EncTeamStuff
            .Children.Clear()
            Dim temp As New WrapPanel
            temp.HorizontalAlignment = Windows.HorizontalAlignment.Center
            ' Each heading is added just before the card with the same index, so heading indices
            ' must match the first label of each group in AddSummaryGameStatO's name list, e.g. 7
            ' is QB RATING and 17 is the rushing ATTEMPTS entry.
            For i = 1 To 50
                Select Case i
                    Case 1
                        temp.Children.Add(TitleBorder("GENERAL", True))
                    Case 7
                        temp.Children.Add(TitleBorder("PASSING", True))
                    Case 17
                        temp.Children.Add(TitleBorder("RUSHING", True))
                    Case 22
                        temp.Children.Add(TitleBorder("RECEIVING", True))
                    Case 27
                        temp.Children.Add(TitleBorder("SCORING", True))
                    Case 31
                        temp.Children.Add(TitleBorder("DEFENSE", True))
                    Case 36
                        temp.Children.Add(TitleBorder("PUNTING", True))
                    Case 41
                        temp.Children.Add(TitleBorder("KICKOFF RETURNS", True))
                    Case 46
                        temp.Children.Add(TitleBorder("PUNT RETURNS", True))
                End Select
                temp.Children.Add(AddSummaryGameStatO(i, glGlobal.Team, bOff))
            Next
            .Children.Add(temp)
        End With
    End Sub
    ''' <summary>
    ''' Same card sequence as the team tab but placed in the summary panel with franchise id 0,
    ''' which makes AddSummaryGameStatO read entry 0 and show the record holder's own logo and name.
    ''' </summary>
    Public Sub ShowEncSummaryRecordsGame(ByVal bOff As Boolean)

        With glSeasonW.dp_EncSummaryStuff
            .Children.Clear()
            Dim temp As New WrapPanel
            temp.HorizontalAlignment = Windows.HorizontalAlignment.Center

            For i = 1 To 50

                Select Case i
                    Case 1
                        temp.Children.Add(TitleBorder("GENERAL", True))
                    Case 7
                        temp.Children.Add(TitleBorder("PASSING", True))
                    Case 17
                        temp.Children.Add(TitleBorder("RUSHING", True))
                    Case 22
                        temp.Children.Add(TitleBorder("RECEIVING", True))
                    Case 27
                        temp.Children.Add(TitleBorder("SCORING", True))
                    Case 31
                        temp.Children.Add(TitleBorder("DEFENSE", True))
                    Case 36
                        temp.Children.Add(TitleBorder("PUNTING", True))
                    Case 41
                        temp.Children.Add(TitleBorder("KICKOFF RETURNS", True))
                    Case 46
                        temp.Children.Add(TitleBorder("PUNT RETURNS", True))
                End Select
                temp.Children.Add(AddSummaryGameStatO(i, 0, bOff))
            Next
            .Children.Add(temp)
        End With
    End Sub
    ''' <summary>
    ''' Builds one card for team stat iW (1 to 50); iFID 0 means the league summary and a positive
    ''' id means that franchise's tab. Stats that track both extremes get a high side and a low
    ''' side, the rest only a high side.
    ''' </summary>
    Public Function AddSummaryGameStatO(ByVal iW As Integer, ByVal iFID As Integer, ByVal bOff As Boolean) As Border
        Dim bdr As New Border
        bdr.Visibility = Windows.Visibility.Visible
        bdr.Background = GetSkinBrushTBD()
        bdr.BorderBrush = Brushes.White
        bdr.BorderThickness = New Thickness(GetThickness(1))
        bdr.CornerRadius = New CornerRadius(GetThickness(3))
        bdr.VerticalAlignment = Windows.VerticalAlignment.Top
        bdr.Background.Opacity = 0.6
        Dim grd As New Grid
        bdr.Child = grd
        bdr.Margin = New Thickness(GetThickness(3))
        bdr.Padding = New Thickness(GetThickness(5))
        Dim col As Integer = 2

        Dim FullRow As Integer = 1

        ' Width is a fixed fraction of the window: a 1115-wide window gives 200 per card, and
        ' stats 3 and 4 get half, 100.
        bdr.Width = glSeasonW.ActualWidth / 5.575
        ' The listed stats are exactly the ones that later receive a LOWEST or FEWEST header and a
        ' low-side value; they keep col = 2 and FullRow = 1, every other stat drops to col = 1 and
        ' FullRow = 2.
        Select Case iW
            Case 1, 2, 5, 6, 7, 8, 9, 10, 12, 13, 14, 17, 18, 19, 22, 23, 24, 33, 36, 37, 38, 39  'normal, single column


            Case Else
                FullRow = 2
                col = 1
        End Select
        Select Case iW
            Case 3, 4
                bdr.Width = glSeasonW.ActualWidth / 11.15


        End Select
        ' col from above goes to SetGrid, so single-sided cards are set up with 1 instead of 2.
        SetGrid(grd, 7, col, 0, "11")

        ' Fifty labels indexed by iW - 1 in the same order as the headings: iW 5 gives TIME OF
        ' POSS, iW 10 gives COMP %, iW 21 gives the rushing LONG.
        Dim sStatName() As String = Split("TOTAL YDS*PENALTIES*PENALTY YARDS*TURNOVERS*TIME OF POSS*1st DOWNS*QB RATING*ATTEMPTS*COMPLETIONS*COMP %*TDS*YARDS*NET YARDS/ATT*YARDS/COMP*INTERCEPTIONS*SACKS" &
                                          "*ATTEMPTS*YARDS*RUSH AVG*TDS*LONG" &
                                          "*RECEPTIONS*YARDS*REC AVG*TDS*LONG" &
                                          "*TOTAL TD*PTS*FGA*FGM*INTERCEPTIONS*SACKS*TACKLES*HURRIES*FORCED FUMBLES*PUNTS*YARDS*NET AVG*GROSS AVG*LONG" &
                                          "*KO RETURNS*YARDS*KOR AVG*TDS*LONG" &
                                          "*PUNT RETURNS*YARDS*PR AVG*TDS*LONG", "*")
        ' col1 holds the high-side record and col2 the low side; offensive cards put the high side
        ' in column 0, defensive cards swap them so it sits in column 1.
        Dim col1 As Integer = 0
        Dim col2 As Integer = 1
        If bOff = False Then
            col1 = 1
            col2 = 0
        End If
        ' Header wording follows the stat kind: averages and rates read HIGHEST, with LOWEST added
        ' except for the return averages 43 and 48; LONG stats read LONGEST only; counts read
        ' MOST, with FEWEST only for the two-sided counts.
        Select Case iW
            Case 7, 10, 13, 14, 19, 24, 38, 39, 43, 48
                AddGridTB(grd, "HIGHEST", glGlobal.hbrush, 1, col1, "CB", 16, 1, FullRow, "", "", 0, 0, 0)
                Select Case iW
                    Case 7, 10, 13, 14, 19, 24, 38, 39
                        AddGridTB(grd, "LOWEST", glGlobal.hbrush, 1, col2, "CB", 16, 1, FullRow, "", "", 0, 0, 0)
                End Select

            Case 21, 26, 40, 45, 50
                AddGridTB(grd, "LONGEST", glGlobal.hbrush, 1, col1, "CB", 16, 1, FullRow, "", "", 0, 0, 0)
            Case Else
                AddGridTB(grd, "MOST", glGlobal.hbrush, 1, col1, "CB", 16, 1, FullRow, "", "", 0, 0, 0)
                Select Case iW
                    Case 1, 2, 5, 6, 8, 9, 12, 17, 18, 22, 23, 33, 36, 37
                        AddGridTB(grd, "FEWEST", glGlobal.hbrush, 1, col2, "CB", 16, 1, FullRow, "", "", 0, 0, 0)
                End Select
        End Select


        ' Stat label goes in row 0, column 0, above the side headers in row 1.
        AddGridTB(grd, sStatName(iW - 1), glGlobal.hbrush, 0, 0, "CB", 16, 1, 2, "", "", 0, 0, 0)

        ' es selects the record set: 1 is playoff, 2 is championship, anything else regular
        ' season; the league page and the team page each keep their own selection.
        Dim es As Integer = glGlobal.EncSummaryShowing
        If iFID > 0 Then es = glGlobal.EncTeamShowing

        Dim eTR As New c_EncTR

        ' Both branches read glEncFranchises(iFID), so the league view reads entry 0. When bOff is
        ' False, the defensive set replaces the offensive pick, with es applied again the same
        ' way.
        If iFID > 0 Then
            eTR = glEncFranchises(iFID).GameRecOff(iW)
            If es = 1 Then eTR = glEncFranchises(iFID).GameRecOffPO(iW)
            If es = 2 Then eTR = glEncFranchises(iFID).GameRecOffChamp(iW)
            If bOff = False Then
                eTR = glEncFranchises(iFID).GameRecDef(iW)
                If es = 1 Then eTR = glEncFranchises(iFID).GameRecDefPO(iW)
                If es = 2 Then eTR = glEncFranchises(iFID).GameRecDefChamp(iW)
            End If
        Else
            eTR = glEncFranchises(iFID).GameRecOff(iW)
            If es = 1 Then eTR = glEncFranchises(iFID).GameRecOffPO(iW)
            If es = 2 Then eTR = glEncFranchises(iFID).GameRecOffChamp(iW)
            If bOff = False Then
                eTR = glEncFranchises(iFID).GameRecDef(iW)
                If es = 1 Then eTR = glEncFranchises(iFID).GameRecDefPO(iW)
                If es = 2 Then eTR = glEncFranchises(iFID).GameRecDefChamp(iW)
            End If
        End If


        ' The ...H fields describe the high-side record and the ...L fields the low side: value,
        ' year slot, franchise, opponent and game.
        With eTR
            Dim fV As Single = .RecordH
            Dim sV As String
            Select Case iW
                ' COMP % is scaled by 100 before formatting and before the N/A range test, so
                ' 0.625 becomes 62.5 and shows as 62.5.
                Case 10
                    fV *= 100
            End Select
            sV = Format(fV, "#,##0")

            ' Time of possession is shown as minutes:seconds: 1925 gives Int(1925 / 60) = 32 and
            ' 1925 - 1920 = 5, so 32:05. Averages and rates get one decimal; other stats stay
            ' whole numbers with thousands separators.
            Select Case iW
                Case 5
                    sV = Format(Int(fV / 60), "#0")
                    sV &= ":"
                    sV &= Format(fV - (Int(fV / 60) * 60), "00")
                Case 7, 10, 13, 14, 19, 24, 38, 39, 43, 48
                    sV = Format(fV, "#,##0.0")
            End Select

            ' Values below 1 or above 90000 count as no record and show only N/A on that side, so
            ' a stored value of 0, such as zero turnovers, also reads N/A.
            If fV < 1 Or fV > 90000 Then
                AddGridTB(grd, "N/A", glGlobal.fBrush, 2, col1, "CB", 20, 1, 1, FullRow, "", 0, 0, 0)
            Else
                AddGridTB(grd, sV, glGlobal.fBrush, 2, col1, "CB", 20, 1, 1, FullRow, "", 0, 0, 0)
                ' Row 2 holds the value and row 5 the season year, looked up through glEncYear by
                ' the record's year slot.
                AddGridTB(grd, glEncYear(.YearH).Year, glGlobal.fBrush, 5, col1, "CI", 16, 1, 1, FullRow, "", 0, 0, 0)
                ' The league view shows the record holder's logo, the team view the opponent's; an
                ' empty path means no logo is added.
                Dim sURI As String = fGetFranchiseLogo(.FIDH)
                If iFID > 0 Then sURI = fGetFranchiseLogo(.OppH)

                If sURI <> "" Then
                    AddGridImage(grd, sURI, 3, col1, 1, 1, CInt(glSeasonW.ActualHeight / 20), 0)
                End If
                ' Row 4 names the same franchise whose logo is shown, passing its id and 107 to
                ' AddGridTB.
                If iFID = 0 Then
                    AddGridTB(grd, glEncFranchises(.FIDH).AKA, glGlobal.fBrush, 4, col1, "C", 16, 1, 1, .FIDH, "", 107, 0, 0)
                Else
                    AddGridTB(grd, glEncFranchises(.OppH).AKA, glGlobal.fBrush, 4, col1, "C", 16, 1, 1, .OppH, "", 107, 0, 0)
                End If

                Dim etb As New TextBlock
                etb.FontSize = GetFontSize(15, False)
                etb.Cursor = Cursors.Hand
                etb.Text = "Boxscore"
                ' The Tag tells EncBoxScore_Click which game to open: playoff and championship
                ' records (es 1 or 2) look the game up with FindEncGamePO and get a P: prefix,
                ' regular-season records use FindEncGame and R:.
                If es > 0 Then
                    etb.Tag = "P:" & Format(FindEncGamePO(.GameH, .YearH))
                Else
                    etb.Tag = "R:" & Format(FindEncGame(.GameH, .YearH))

                End If
                etb.TextDecorations = Windows.TextDecorations.Underline
                etb.FontStyle = Windows.FontStyles.Italic
                etb.HorizontalAlignment = Windows.HorizontalAlignment.Center
                etb.TextAlignment = Windows.TextAlignment.Center
                AddHandler etb.MouseDown, AddressOf EncBoxScore_Click
                etb.TextWrapping = Windows.TextWrapping.Wrap
                etb.Margin = New Thickness(8, 2, 0, 2)
                etb.Foreground = New SolidColorBrush(glSkin.High)

                Grid.SetColumn(etb, col1)
                ' The link goes in row 7 under the side it belongs to.
                Grid.SetRow(etb, 7)
                grd.Children.Add(etb)
            End If

            ' Only the two-sided stats from the first Select get a low side; it repeats the
            ' high-side formatting, range test and layout using the ...L fields and col2.
            Select Case iW
                Case 1, 2, 5, 6, 7, 8, 9, 10, 12, 13, 14, 17, 18, 19, 22, 23, 24, 33, 36, 37, 38, 39  'normal, single column
                    ' Same scaling and formatting rules as the high side, e.g. a RecordL of 1790
                    ' for stat 5 shows as 29:50.
                    fV = .RecordL
                    Select Case iW
                        Case 10
                            fV *= 100
                    End Select
                    sV = Format(fV, "#,##0")
                    Select Case iW
                        Case 5
                            sV = Format(Int(fV / 60), "#0")
                            sV &= ":"
                            sV &= Format(fV - (Int(fV / 60) * 60), "00")
                        Case 7, 10, 13, 14, 19, 24, 38, 39, 43, 48
                            sV = Format(fV, "#,##0.0")
                    End Select
                    ' The same 1 to 90000 window decides whether the low side shows N/A or a full
                    ' record.
                    If fV < 1 Or fV > 90000 Then
                        AddGridTB(grd, "N/A", glGlobal.fBrush, 2, col2, "CB", 20, 1, 1, FullRow, "", 0, 0, 0)
                    Else
                        AddGridTB(grd, sV, glGlobal.fBrush, 2, col2, "CB", 20, 1, 1, "", "", 0, 0, 0)
                        AddGridTB(grd, glEncYear(.YearL).Year, glGlobal.fBrush, 5, col2, "CI", 16, 1, 1, "", "", 0, 0, 0)
                        Dim sURI As String = fGetFranchiseLogo(.FIDL)
                        ' Same choice as the high side: holder's logo on the league page,
                        ' opponent's on a team page.
                        If iFID > 0 Then sURI = fGetFranchiseLogo(.OppL)

                        If sURI <> "" Then
                            AddGridImage(grd, sURI, 3, col2, 1, 1, CInt(glSeasonW.ActualHeight / 20), 0)
                        End If
                        ' The name follows the logo choice, with the franchise id passed alongside
                        ' 107.
                        If iFID > 0 Then
                            AddGridTB(grd, glEncFranchises(.OppL).AKA, glGlobal.fBrush, 4, col2, "C", 16, 1, 1, .OppL, "", 107, 0, 0)
                        Else
                            AddGridTB(grd, glEncFranchises(.FIDL).AKA, glGlobal.fBrush, 4, col2, "C", 16, 1, 1, .FIDL, "", 107, 0, 0)
                        End If

                        Dim etb As New TextBlock
                        etb = New TextBlock
                        etb.FontSize = GetFontSize(15, False)
                        etb.Cursor = Cursors.Hand
                        etb.Text = "Boxscore"
                        ' Tag prefix and finder follow es exactly as on the high side, so both
                        ' links open the right kind of game.
                        If es > 0 Then
                            etb.Tag = "P:" & Format(FindEncGamePO(.GameL, .YearL))
                        Else
                            etb.Tag = "R:" & Format(FindEncGame(.GameL, .YearL))

                        End If
                        etb.TextDecorations = Windows.TextDecorations.Underline
                        etb.FontStyle = Windows.FontStyles.Italic
                        etb.HorizontalAlignment = Windows.HorizontalAlignment.Center
                        etb.TextAlignment = Windows.TextAlignment.Center
                        AddHandler etb.MouseDown, AddressOf EncBoxScore_Click
                        etb.TextWrapping = Windows.TextWrapping.Wrap
                        etb.Margin = New Thickness(8, 2, 0, 2)
                        etb.Foreground = New SolidColorBrush(glSkin.High)


                        Grid.SetRow(etb, 7)
                        Grid.SetColumn(etb, col2)
                        grd.Children.Add(etb)
                    End If
            End Select
        End With
        Return bdr
    End Function

End Module
''' <summary>
''' Individual player single-game records: no offense/defense switch and only the high record per
''' stat.
''' </summary>
Module Display_Enc_Summary_Games_Ind

    ''' <summary>
    ''' Fills the summary tab with the 45 league-wide individual cards, using franchise id 0.
    ''' </summary>
    Public Sub ShowEncSummaryRecordsGameInd()

        With glSeasonW.dp_EncSummaryStuff
            .Children.Clear()
            Dim temp As New WrapPanel
            temp.HorizontalAlignment = Windows.HorizontalAlignment.Center
            For i = 1 To 45

                ' Heading indices match the first label of each group in AddSummaryGameIndStat's
                ' list: 1 QB RATING, 11 rushing ATTEMPTS, 16 RECEPTIONS, 21 TOTAL TD, 26
                ' INTERCEPTIONS, 31 PUNTS, 36 KO RETURNS, 41 PUNT RETURNS.
                Select Case i
                    Case 1
                        temp.Children.Add(TitleBorder("PASSING", True))
                    Case 11
                        temp.Children.Add(TitleBorder("RUSHING", True))
                    Case 16
                        temp.Children.Add(TitleBorder("RECEIVING", True))
                    Case 21
                        temp.Children.Add(TitleBorder("SCORING", True))
                    Case 26
                        temp.Children.Add(TitleBorder("DEFENSE", True))
                    Case 31
                        temp.Children.Add(TitleBorder("PUNTING", True))
                    Case 36
                        temp.Children.Add(TitleBorder("KICKOFF RETURNS", True))
                    Case 41
                        temp.Children.Add(TitleBorder("PUNT RETURNS", True))
                End Select
                temp.Children.Add(AddSummaryGameIndStat(i, 0))
            Next
            .Children.Add(temp)
        End With
    End Sub
    ''' <summary>
    ''' Team-tab counterpart of ShowEncSummaryRecordsGameInd, reading the individual records stored
    ''' for the franchise in glGlobal.Team.
    ''' </summary>
    Sub ShowEncTeamRecordsGameInd()

        With glSeasonW.dp_EncTeamStuff
            .Children.Clear()
            Dim temp As New WrapPanel
            temp.HorizontalAlignment = Windows.HorizontalAlignment.Center
            For i = 1 To 45

                Select Case i
                    Case 1
                        temp.Children.Add(TitleBorder("PASSING", True))
                    Case 11
                        temp.Children.Add(TitleBorder("RUSHING", True))
                    Case 16
                        temp.Children.Add(TitleBorder("RECEIVING", True))
                    Case 21
                        temp.Children.Add(TitleBorder("SCORING", True))
                    Case 26
                        temp.Children.Add(TitleBorder("DEFENSE", True))
                    Case 31
                        temp.Children.Add(TitleBorder("PUNTING", True))
                    Case 36
                        temp.Children.Add(TitleBorder("KICKOFF RETURNS", True))
                    Case 41
                        temp.Children.Add(TitleBorder("PUNT RETURNS", True))
                End Select
                temp.Children.Add(AddSummaryGameIndStat(i, glGlobal.Team))
            Next
            .Children.Add(temp)
        End With
    End Sub

    ''' <summary>
    ''' Builds one card for individual stat iW (1 to 45), laid out in three columns. The player's
    ''' photo and franchise go on the left, the year in the middle, and the name, value and opponent
    ''' on the right.
    ''' </summary>
    Public Function AddSummaryGameIndStat(ByVal iW As Integer, ByVal iFID As Integer) As Border
        Dim bdr As New Border
        bdr.Visibility = Windows.Visibility.Visible
        bdr.Background = GetSkinBrushTBD()
        bdr.BorderBrush = Brushes.White
        bdr.BorderThickness = New Thickness(GetThickness(1))
        bdr.CornerRadius = New CornerRadius(GetThickness(3))
        bdr.VerticalAlignment = Windows.VerticalAlignment.Top
        bdr.Background.Opacity = 0.6
        Dim grd As New Grid
        bdr.Child = grd
        bdr.Margin = New Thickness(GetThickness(3))
        bdr.Padding = New Thickness(GetThickness(5))
        Dim col As Integer = 2

        Dim FullRow As Integer = 1

        bdr.Width = glSeasonW.ActualWidth / 5.575


        SetGrid(grd, 8, 3, 0, "626")

        ' Forty-five labels indexed by iW - 1, e.g. iW 4 is COMP % and iW 33 is the punting NET
        ' AVG.
        Dim sStatName() As String = Split("QB RATING*ATTEMPTS*COMPLETIONS*COMP %*TD*YARDS*YARDS/ATT*YARDS/COMP*INTERCEPTIONS*SACKS" &
                                          "*ATTEMPTS*YARDS*RUSH AVG*TD*LONG" &
                                          "*RECEPTIONS*YARDS*REC AVG*TD*LONG" &
                                          "*TOTAL TD*PTS*FGA*FGM*LONG" &
                                          "*INTERCEPTIONS*SACKS*TACKLES*HURRIES*FORCED FUMBLES*PUNTS*YARDS*NET AVG*GROSS AVG*LONG" &
                                          "*KO RETURNS*YARDS*KOR AVG*TD*LONG" &
                                          "*PUNT RETURNS*YARDS*PR AVG*TD*LONG", "*")
        ' One decimal for the averages and rates, by zero-based index: 0 QB RATING, 3 COMP %, 6
        ' YARDS/ATT, 7 YARDS/COMP, 12 RUSH AVG, 17 REC AVG, 32 NET AVG, 33 GROSS AVG, 37 KOR AVG,
        ' 42 PR AVG.
        Dim sn As String = "#,##0"
        Select Case iW - 1
            Case 0, 3, 6, 7, 12, 17, 32, 33, 37, 42
                sn = "#,##0.0"
        End Select


        AddGridTB(grd, sStatName(iW - 1), glGlobal.hbrush, 0, 0, "CB", 18, 1, 3, "", "", 0, 0, 0)
        Dim eTR As New c_EncTRP
        Dim es As Integer = glGlobal.EncSummaryShowing
        ' The team page uses its own regular, playoff or championship selection instead of the
        ' summary page's.
        If iFID > 0 Then
            es = glGlobal.EncTeamShowing

        End If
        ' Records come from GameRecInd, GameRecIndPO or GameRecIndChamp of glEncFranchises(iFID),
        ' where es 1 means playoff and 2 championship.
        eTR = glEncFranchises(iFID).GameRecInd(iW)
        If es = 1 Then eTR = glEncFranchises(iFID).GameRecIndPO(iW)
        If es = 2 Then eTR = glEncFranchises(iFID).GameRecIndChamp(iW)


        With eTR
            Dim fV As Single = .RecordH
            Dim sV As String
            Select Case iW - 1
                ' Index 3 is COMP %, scaled by 100 as on the team cards.
                Case 3
                    fV *= 100
            End Select
            sV = Format(fV, sn)


            ' Same 1 to 90000 window as the team cards; outside it only N/A is shown.
            If fV < 1 Or fV > 90000 Then
                AddGridTB(grd, "N/A", glGlobal.fBrush, 2, 0, "CB", 20, 1, 4, "", "", 0, 0, 0)
            Else
                ' The player's two name parts are stacked on two lines, and the player id goes to
                ' AddGridTB with 105.
                AddGridTB(grd, glEncPlayers(.PID).cName & vbCr & glEncPlayers(.PID).sName, glGlobal.fBrush, 1, 2, "CB", 16, 1, 1, .PID, "", 105, 0, 0)
                AddGridTB(grd, sV, glGlobal.hbrush, 2, 2, "CB", 20, 1, 1, "", "", 0, 0, 0)
                AddGridTB(grd, glEncYear(.YearH).Year, glGlobal.fBrush, 4, 1, "CI", 16, 1, 1, "", "", 0, 0, 0)
                ' The photo lookup uses the record's season year and the TIDH team id; with no
                ' photo path, the slot stays empty.
                Dim sURI As String = fGetEncPlayerPhoto(.PID, glEncYear(.YearH).Year, .TIDH)
                If sURI <> "" Then
                    AddGridImage(grd, sURI, 1, 0, 2, 1, CInt(glSeasonW.ActualHeight / 10), 0)
                End If
                ' Row 4 shows logos and row 5 names: the player's franchise in column 0 and the
                ' opponent in column 2.
                sURI = fGetFranchiseLogo(.FIDH)
                If sURI <> "" Then
                    AddGridImage(grd, sURI, 4, 0, 1, 1, CInt(glSeasonW.ActualHeight / 20), 0)
                End If
                AddGridTB(grd, glEncFranchises(.FIDH).AKA, glGlobal.fBrush, 5, 0, "C", 16, 1, 1, .FIDH, "", 107, 0, 0)
                sURI = fGetFranchiseLogo(.OppH)
                If sURI <> "" Then
                    AddGridImage(grd, sURI, 4, 2, 1, 1, CInt(glSeasonW.ActualHeight / 20), 0)
                End If
                AddGridTB(grd, glEncFranchises(.OppH).AKA, glGlobal.fBrush, 5, 2, "C", 16, 1, 1, .OppH, "", 107, 0, 0)

                Dim etb As New TextBlock
                etb.FontSize = GetFontSize(15, False)
                etb.Cursor = Cursors.Hand
                etb.Text = "Boxscore"
                ' Playoff and championship records resolve through FindEncGamePO with a P: prefix,
                ' regular-season ones through FindEncGame with R:.
                If es > 0 Then
                    etb.Tag = "P:" & Format(FindEncGamePO(.GameH, .YearH))
                Else
                    etb.Tag = "R:" & Format(FindEncGame(.GameH, .YearH))

                End If
                etb.TextDecorations = Windows.TextDecorations.Underline
                etb.FontStyle = Windows.FontStyles.Italic
                etb.HorizontalAlignment = Windows.HorizontalAlignment.Center
                etb.TextAlignment = Windows.TextAlignment.Center
                AddHandler etb.MouseDown, AddressOf EncBoxScore_Click
                etb.TextWrapping = Windows.TextWrapping.Wrap
                etb.Margin = New Thickness(8, 2, 0, 2)
                etb.Foreground = New SolidColorBrush(glSkin.High)
                ' The Boxscore link spans all three columns of row 7.
                Grid.SetColumn(etb, 0)
                Grid.SetColumnSpan(etb, 3)
                Grid.SetRow(etb, 7)
                grd.Children.Add(etb)
            End If
        End With
        Return bdr
    End Function

End Module
