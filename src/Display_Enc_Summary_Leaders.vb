' Builds the encyclopedia summary's records-leaders view by ranking player stat rows into a
' top-five table per stat, then rendering one card per stat under group headings.
' ShowEncSummaryRecordsLeaders scans either the regular or the playoff stats list, picked by
' glGlobal.EncSummaryShowing = 1, and keeps only career rows or only single-season rows. For rate
' stats it asks fEncQual whether a row has enough volume, and it fills the module-level Leaders
' array. AddSummaryLeaders (career) or AddSummaryLeadersS (seasons) then read Leaders back, so
' Leaders must be filled first. The three click handlers open the team, player or coach screen.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Module Display_Enc_Summary_Leaders

#Region "Display Summary Records Leaders"
    ''' <summary>
    ''' Layout of Leaders: the first index is the position in the stat list and the second is the
    ''' rank (1 best, 5 last, 0 unused). The third index is the field: 0 = row index in the stats
    ''' list, 1 = player ID, 2 = stat value. ReDim zero-fills it, so an empty rank reads ID 0.
    ''' </summary>
    Dim Leaders(,,) As Single 'Will hold your top 5 spots for each stat.


#Region "Display Summary Records Leaders"

    ''' <summary>
    ''' Returns whether row iLoop has enough volume for stat code iStat; codes outside the listed
    ''' ranges always pass. Thresholds scale by QualMod. For example, a career row with a
    ''' CareerModifier of 10 needs 2000 on Data(2) for passing rates, while any playoff row needs
    ''' only 100.
    ''' </summary>
    Function fEncQual(ByVal iStat As Integer, ByVal iLoop As Single)
        Dim EPS As c_EncPlayerStats = New c_EncPlayerStats
        If (glGlobal.EncSummaryShowing = 1) Then
            EPS = glEncPlayerStatsPO(iLoop)
        Else
            EPS = glEncPlayerStats(iLoop)
        End If
        With EPS
            'Set default modifiers for Seasons
            Dim QualMod As Single = 1.0
            If (.Year = 0 And .Franchise = 0) Then QualMod = glEnc.CareerModifier
            If (.Year = 0 And .Franchise > 0) Then QualMod = glEnc.TeamModifier
            ' The playoff view overrides the career and team modifiers, so it wins even for career
            ' rows.
            If (glGlobal.EncSummaryShowing = 1) Then QualMod = 0.5

            ' By the label order in the card builders, each gate is the attempt count behind its
            ' rate. 91, 92, 95 and 96 check Data(2) attempts, 99 (rush avg) checks Data(10), and
            ' 102 (rec avg) checks Data(78) receptions. 105 (FG pct) checks Data(36) FGA, 107–108
            ' (punt averages) check Data(68) punts, and 109 and 110 check Data(59) and Data(63)
            ' returns.
            Select Case iStat
                Case 91 To 98 'passing
                    Return (.Data(2) >= (200 * QualMod))
                Case 99 To 101 'rushing
                    Return (.Data(10) >= (100 * QualMod))
                Case 102 To 103 'scoring/kicking
                    Return (.Data(78) >= (24 * QualMod))
                Case 105 'Defense
                    Return (.Data(36) >= (16 * QualMod))
                Case 106 'sacks
                    Return (.Data(48) >= (16 * QualMod))
                Case 107 To 108 'punting
                    Return (.Data(68) >= (40 * QualMod))
                Case 109 'kickoff returns
                    Return (.Data(59) >= (24 * QualMod))
                Case 110 'punt returns
                    Return (.Data(63) >= (24 * QualMod))
                Case Else
                    Return True
            End Select
        End With

    End Function


    Public Sub ShowEncSummaryRecordsLeaders(ByVal bCareer As Boolean)
        With glSeasonW.dp_EncSummaryStuff
            Dim iMaxLine As Integer = 30
            .Children.Clear()
            ' Data indexes in display order: 45 codes that match the 45 labels in sStats position
            ' for position. The headings below assume groups start at 0, 10, 15, 20, 25, 30, 35
            ' and 40, so adding or removing a code means updating those too.
            Dim iStats() As String = Split("91*2*3" + "*92*6*4" + "*95*96*7*8" + "*10*11" +
                        "*99*13*12" + "*78*79" + "*102*81*80" + "*111*112" +
                         "*36*105*50*20*24*33" +
                         "*30*35" +
                         "*68*69" +
                         "*108*107" +
                         "*71*59*60" + "*109" +
                         "*61*62*63*64" + "*110" +
                         "*65*66", "*")
            ' Every call resets all ranks to zero, so a value must be above 0 to enter the table.
            ReDim Leaders(0 To UBound(iStats) + 1, 0 To 5, 0 To 2)

            Dim iCount As Integer = glEncPlayerStats.Count - 1
            If (glGlobal.EncSummaryShowing = 1) Then iCount = glEncPlayerStatsPO.Count - 1

            Dim EPS As c_EncPlayerStats = New c_EncPlayerStats
            ' Starts at 1, so element 0 of either list is never ranked.
            For x = 1 To iCount
                If (glGlobal.EncSummaryShowing = 1) Then EPS = glEncPlayerStatsPO(x) Else EPS = glEncPlayerStats(x)
                With EPS

                    ' Career mode takes only all-team career totals (Year 0, Franchise 0), and
                    ' season mode takes only per-team single seasons (Year > 0, Franchise > 0).
                    ' Team career totals qualify in neither mode.
                    If (((.Year = 0 And bCareer) And .Franchise = 0) Or ((.Year > 0 And Not bCareer) And .Franchise > 0)) Then

                        For iSt = 0 To UBound(iStats)
                            ' The cheap value test runs before the qualification call. It is
                            ' strict, so a value tying fifth place does not displace it, and
                            ' earlier rows stay ahead on ties.
                            If (.Data(iStats(iSt)) > Leaders(iSt, 5, 2)) Then
                                If (fEncQual(iStats(iSt), x)) Then
                                    'Do the search thing...
                                    Leaders(iSt, 5, 2) = .Data(iStats(iSt))
                                    Leaders(iSt, 5, 1) = .ID
                                    Leaders(iSt, 5, 0) = x
                                    Dim k As Integer = 5
                                    ' Stops after k = 2, so rank 1 is the last compared and rank 0
                                    ' is never touched.
                                    Do Until k < 2
                                        If Leaders(iSt, k, 2) > Leaders(iSt, k - 1, 2) Then
                                            Dim sTemp As Single = Leaders(iSt, k, 2)
                                            Leaders(iSt, k, 2) = Leaders(iSt, k - 1, 2)
                                            Leaders(iSt, k - 1, 2) = sTemp
                                            sTemp = Leaders(iSt, k, 1)
                                            Leaders(iSt, k, 1) = Leaders(iSt, k - 1, 1)
                                            Leaders(iSt, k - 1, 1) = sTemp
                                            sTemp = Leaders(iSt, k, 0)
                                            Leaders(iSt, k, 0) = Leaders(iSt, k - 1, 0)
                                            Leaders(iSt, k - 1, 0) = sTemp
                                        Else
                                            Exit Do
                                        End If
                                        k -= 1
                                    Loop
                                End If
                            End If
                        Next

                    End If
                End With
            Next
            Dim pLeaders As New WrapPanel
            pLeaders.HorizontalAlignment = HorizontalAlignment.Center
            ' A heading goes in before the card at its group's first position, even when that card
            ' is skipped.
            For x = 0 To UBound(iStats)
                Select Case x
                    Case 0
                        pLeaders.Children.Add(TitleBorder("PASSING", True))
                    Case 10
                        pLeaders.Children.Add(TitleBorder("RUSHING", True))
                    Case 15
                        pLeaders.Children.Add(TitleBorder("RECEIVING", True))
                    Case 20
                        pLeaders.Children.Add(TitleBorder("SCORING", True))
                    Case 25
                        pLeaders.Children.Add(TitleBorder("DEFENSE", True))
                    Case 30
                        pLeaders.Children.Add(TitleBorder("PUNTING", True))
                    Case 35
                        pLeaders.Children.Add(TitleBorder("KICKOFF RETURNS", True))
                    Case 40
                        pLeaders.Children.Add(TitleBorder("PUNT RETURNS", True))
                End Select
                ' A card appears only when rank 1 holds a player ID; stats where no row qualified
                ' are skipped.
                If Leaders(x, 1, 1) > 0 Then
                    If (bCareer) Then
                        pLeaders.Children.Add(AddSummaryLeaders(x))
                    Else
                        pLeaders.Children.Add(AddSummaryLeadersS(x))
                    End If
                End If
            Next
            .Children.Add(pLeaders)
        End With
    End Sub
    Sub EncTeam_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True
        ' Val turns the Tag into the ID, and a non-numeric Tag gives 0.
        glGlobal.Team = Val(CType(sender, FrameworkElement).Tag)
        AddEncTeamCombo(False)
        ' The team screen inherits the summary's regular or playoff mode.
        glGlobal.EncTeamShowing = glGlobal.EncSummaryShowing
        DisplayEncTeam(1)
        HideShow(27)
    End Sub
    Sub EncPlayer_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True
        glGlobal.Player = Val(CType(sender, FrameworkElement).Tag)
        glGlobal.EncPlayerShowing = glGlobal.EncSummaryShowing
        ' Falls back to mode 0 when GetPlayerSummaryLine(True) returns 0.
        If (GetPlayerSummaryLine(True) = 0) Then glGlobal.EncPlayerShowing = 0
        DisplayEncPlayer(1, True)
        HideShow(31)
    End Sub
    Sub EncCoach_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        e.Handled = True
        glGlobal.Coach = Val(CType(sender, FrameworkElement).Tag)
        AddEncCoachScreenCombo(False)
        DisplayEncCoachScreen(1)
        HideShow(30)
    End Sub

    ''' <summary>
    ''' Builds the career card: the leader's full name, value and photo at the top, with ranks 2–5
    ''' below as short name and value in rows 3–6. iW is the stat position shared by Leaders and
    ''' sStats.
    ''' </summary>
    Public Function AddSummaryLeaders(ByVal iW As Integer) As Border
        Dim b As New Border
        b.Visibility = Visibility.Visible
        b.Background = GetSkinBrushTBD()
        b.BorderBrush = Brushes.White
        b.BorderThickness = New Thickness(GetThickness(1))
        b.CornerRadius = New CornerRadius(GetThickness(3))
        b.VerticalAlignment = VerticalAlignment.Top
        b.Background.Opacity = 0.6

        Dim g As New Grid
        b.Child = g

        b.Margin = New Thickness(GetThickness(3))
        b.Padding = New Thickness(GetThickness(5))
        b.Width = glSeasonW.ActualWidth / 5.5

        SetGrid(g, 8, 3, 0, "188")

        Dim sFormatting As String = "#,##0"
        Select Case iW
            ' Rate and average positions get one decimal.
            Case 0, 3, 6, 7, 12, 17, 32, 33, 37, 42
                sFormatting = "#,##0.0"
        End Select
        Dim sStats() As String = Split("QB RATING*ATTEMPTS*COMPLETIONS*COMP %*TD*YARDS*YARDS/ATT*YARDS/COMP*INTERCEPTIONS*SACKS*ATTEMPTS*YARDS*RUSH AVG*TD*LONG*RECEPTIONS*YARDS*REC AVG*TD*LONG*TOTAL TD*PTS*FGA*FG PCT*LONG*INTERCEPTIONS*SACKS*TACKLES*HURRIES*FORCED FUMBLES*PUNTS*YARDS*NET AVG*GROSS AVG*LONG*KO RETURNS*YARDS*KOR AVG*TD*LONG*PUNT RETURNS*YARDS*PR AVG*TD*LONG", "*")
        AddGridTB(g, sStats(iW), glGlobal.hbrush, 0, 2, "CB", 16, 1, 1)

        Dim iPly As Long = Leaders(iW, 1, 1) : Dim iVal As Single = Leaders(iW, 1, 2)
        ' Positions 3 (COMP %) and 23 (FG PCT) are fractions scaled to percent. So 0.652 shows as
        ' 65.2 for completions, while FG PCT keeps whole-number formatting and 0.85 shows as 85.
        If (iW = 3 Or iW = 23) Then iVal = iVal * 100
        AddGridTB(g, glEncPlayers(iPly).cName & vbCr & glEncPlayers(iPly).sName, glGlobal.fBrush, 1, 2, "CB", 16, 1, 1, CStr(iPly), "", 105)
        AddGridTB(g, Format(iVal, sFormatting), glGlobal.fBrush, 2, 2, "CB", 20, 1, 1)

        Dim EPS As c_EncPlayerStats = New c_EncPlayerStats
        If (glGlobal.EncSummaryShowing = 1) Then
            ' Field 0 picks the row in the same list used for ranking, chosen again by
            ' EncSummaryShowing, so the mode must not change between ranking and display.
            EPS = glEncPlayerStatsPO(Leaders(iW, 1, 0))
        Else
            EPS = glEncPlayerStats(Leaders(iW, 1, 0))
        End If
        With EPS
            ' The photo is looked up by the row's year and team; career rows have Year 0, so
            ' glEncYear(0) supplies the year.
            Dim sPhotoFile As String = fGetEncPlayerPhoto(iPly, glEncYear(.Year).Year, .Team)
            If (sPhotoFile <> "") Then AddGridImage(g, sPhotoFile, 0, 0, 3, 2, glSeasonW.ActualHeight / 10)
        End With

        For j = 2 To 5
            AddGridTB(g, Format(j, ""), glGlobal.fBrush, 1 + j, 0, "CB", 16, 1, 1) 'rank

            iPly = Leaders(iW, j, 1) : iVal = Leaders(iW, j, 2)
            If (iW = 3 Or iW = 23) Then iVal = iVal * 100
            ' An empty rank (ID 0) shows only its rank number.
            If (iPly > 0) Then
                AddGridTB(g, fGetEncNamePShort(iPly), glGlobal.fBrush, 1 + j, 1, "L", 16, 1, 1, CStr(iPly), "", 105)

                AddGridTB(g, Format(iVal, sFormatting), glGlobal.fBrush, 1 + j, 2, "R", 16, 1, 1)
            End If

        Next

        Return b
    End Function
    ''' <summary>
    ''' Builds the season card, which adds a fourth column and an extra row for each entry's season
    ''' year. Ranks 2–5 therefore sit one row lower (2 + j), and the title, name and value span two
    ''' columns.
    ''' </summary>
    Public Function AddSummaryLeadersS(ByVal iW As Integer) As Border
        Dim b As New Border
        b.Visibility = Visibility.Visible
        b.Background = GetSkinBrushTBD()
        b.BorderBrush = Brushes.White
        b.BorderThickness = New Thickness(GetThickness(1))
        b.CornerRadius = New CornerRadius(GetThickness(3))
        b.VerticalAlignment = VerticalAlignment.Top
        b.Background.Opacity = 0.6

        Dim g As New Grid
        b.Child = g

        b.Margin = New Thickness(GetThickness(3))
        b.Padding = New Thickness(GetThickness(5))
        b.Width = glSeasonW.ActualWidth / 5.5

        SetGrid(g, 8, 4, 0, "1733")

        Dim sFormatting As String = "#,##0"
        Select Case iW
            Case 0, 3, 6, 7, 12, 17, 32, 33, 37, 42
                sFormatting = "#,##0.0"
        End Select
        Dim sStats() As String = Split("QB RATING*ATTEMPTS*COMPLETIONS*COMP %*TD*YARDS*YARDS/ATT*YARDS/COMP*INTERCEPTIONS*SACKS*ATTEMPTS*YARDS*RUSH AVG*TD*LONG*RECEPTIONS*YARDS*REC AVG*TD*LONG*TOTAL TD*PTS*FGA*FG PCT*LONG*INTERCEPTIONS*SACKS*TACKLES*HURRIES*FORCED FUMBLES*PUNTS*YARDS*NET AVG*GROSS AVG*LONG*KO RETURNS*YARDS*KOR AVG*TD*LONG*PUNT RETURNS*YARDS*PR AVG*TD*LONG", "*")
        AddGridTB(g, sStats(iW), glGlobal.hbrush, 0, 2, "CB", 16, 1, 2)

        Dim iPly As Long = Leaders(iW, 1, 1) : Dim iVal As Single = Leaders(iW, 1, 2)
        If (iW = 3 Or iW = 23) Then iVal = iVal * 100
        AddGridTB(g, glEncPlayers(iPly).cName & vbCr & glEncPlayers(iPly).sName, glGlobal.fBrush, 1, 2, "CB", 16, 1, 2, CStr(iPly), "", 105)
        AddGridTB(g, Format(iVal, sFormatting), glGlobal.fBrush, 2, 2, "CB", 20, 1, 2)
        Dim EPS As c_EncPlayerStats = New c_EncPlayerStats
        If (glGlobal.EncSummaryShowing = 1) Then
            EPS = glEncPlayerStatsPO(Leaders(iW, 1, 0))
        Else
            EPS = glEncPlayerStats(Leaders(iW, 1, 0))
        End If
        With EPS
            AddGridTB(g, Format(glEncYear(.Year).Year, ""), glGlobal.fBrush, 3, 2, "CI", 14, 1, 2)
            Dim sPhotoFile As String = fGetEncPlayerPhoto(iPly, glEncYear(.Year).Year, .Team)
            If (sPhotoFile <> "") Then AddGridImage(g, sPhotoFile, 0, 0, 3, 2, glSeasonW.ActualHeight / 10)
        End With

        For j = 2 To 5
            AddGridTB(g, Format(j, ""), glGlobal.fBrush, 2 + j, 0, "CB", 16, 1, 1) 'rank

            iPly = Leaders(iW, j, 1) : iVal = Leaders(iW, j, 2)
            If (iW = 3 Or iW = 23) Then iVal = iVal * 100
            If (iPly > 0) Then
                AddGridTB(g, fGetEncNamePShort(iPly), glGlobal.fBrush, 2 + j, 1, "L", 16, 1, 1, CStr(iPly), "", 105)
                ' Each ranked entry can come from a different season, so its own row is looked up
                ' to show its year.
                If (glGlobal.EncSummaryShowing = 1) Then
                    EPS = glEncPlayerStatsPO(Leaders(iW, j, 0))
                Else
                    EPS = glEncPlayerStats(Leaders(iW, j, 0))
                End If
                With EPS
                    AddGridTB(g, Format(glEncYear(.Year).Year, ""), glGlobal.fBrush, 2 + j, 2, "RI", 14, 1, 1)
                End With
                AddGridTB(g, Format(iVal, sFormatting), glGlobal.fBrush, 2 + j, 3, "R", 16, 1, 1)
            End If

        Next

        Return b
    End Function
#End Region

#End Region


End Module
