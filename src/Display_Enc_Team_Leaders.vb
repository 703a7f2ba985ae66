' Builds the team leaders view. For each tracked stat it keeps the top five players of the current
' franchise, then renders one bordered card per stat into dp_EncTeamStuff, grouped under section
' titles. ShowEncTeamRecordsLeaders scans either glEncPlayerStats or glEncPlayerStatsPO, chosen by
' glGlobal.EncTeamShowing. It keeps only career rows or only season rows and fills the
' module-level Leaders array. AddTeamLeaders (career) and AddTeamLeadersS (season, adding a year
' to each entry) then read Leaders and index back into the same stats list, so they rely on
' Leaders and EncTeamShowing being unchanged since the scan.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Display_Enc_Team_Leaders

    ''' <summary>
    ''' Leaders(stat, rank, field): ranks 1-5 hold the top five by value, highest first, and rank 0
    ''' is not used. Field 0 is the row index in the stats list, field 1 the player ID and field 2
    ''' the stat value. Unfilled ranks stay at 0.
    ''' </summary>
    Dim Leaders(,,) As Single

    Public Sub ShowEncTeamRecordsLeaders(ByVal bCareer As Boolean)

        With glSeasonW.dp_EncTeamStuff
            .Children.Clear()

            ' Codes here index each player's Data. Their position in this list lines up with the
            ' section breaks below and with the label lists in both card builders, so reordering
            ' one means reordering all three.
            Dim Stat As String = "91*2*3*92*6*4*95*96*7*8*10*11*99*13*12*78*79*102*81*80*111*112*36*" & _
                    "105*050*20*24*33*30*35*68*69*108*107*71*59*60*109*61*62*63*64*110*65*66"

            Dim glStats() As String = Split(Stat, "*")
            ' ReDim clears earlier results, so every call starts from zeros. Because a value must
            ' exceed the current fifth place to enter, zero and negative values are never
            ' recorded.
            ReDim Leaders(UBound(glStats) + 1, 5, 2)

            Dim X As Integer, Y As Integer, Switch As Integer
            Dim iMe As Integer = glEncPlayerStats.Count - 1
            ' When EncTeamShowing is 1 the glEncPlayerStatsPO list is scanned instead; index 0 is
            ' skipped in either list.
            If glGlobal.EncTeamShowing = 1 Then iMe = glEncPlayerStatsPO.Count - 1

            Dim PS As New c_EncPlayerStats
            For X = 1 To iMe
                If glGlobal.EncTeamShowing = 1 Then
                    PS = glEncPlayerStatsPO(X)
                Else
                    PS = glEncPlayerStats(X)
                End If

                With PS
                    ' Year 0 rows are taken only for the career view and rows with Year above 0
                    ' only for the season view, so the two views never mix.
                    If .Franchise = glGlobal.Team And ((.Year = 0 And bCareer = True) Or (.Year > 0 And bCareer = False)) Then
                        For Y = 0 To UBound(glStats)
                            ' A candidate must beat the current fifth place and pass fEncQual
                            ' before it overwrites rank 5, then it bubbles upward by swapping all
                            ' three fields. Example: with ranks 10, 8, 6, 4, 2, a new 7 replaces
                            ' 2, moves past 4 and 6, and stops under 8, leaving 10, 8, 7, 6, 4.
                            If .Data(glStats(Y)) > Leaders(Y, 5, 2) Then
                                If Display_Enc_Summary_Leaders.fEncQual(glStats(Y), X) Then
                                    Leaders(Y, 5, 2) = .Data(glStats(Y))
                                    Leaders(Y, 5, 1) = .ID
                                    Leaders(Y, 5, 0) = X

                                    ' The loop ends at Switch 2, so rank 0 is never touched. Exit
                                    ' For stops the pass as soon as the entry is not larger than
                                    ' the one above, which is enough because the ranks above were
                                    ' already in order.
                                    For Switch = 5 To 2 Step -1
                                        If Leaders(Y, Switch, 2) > Leaders(Y, Switch - 1, 2) Then
                                            Dim tX As Single = Leaders(Y, Switch, 2)
                                            Leaders(Y, Switch, 2) = Leaders(Y, Switch - 1, 2)
                                            Leaders(Y, Switch - 1, 2) = tX
                                            tX = Leaders(Y, Switch, 1)
                                            Leaders(Y, Switch, 1) = Leaders(Y, Switch - 1, 1)
                                            Leaders(Y, Switch - 1, 1) = tX
                                            tX = Leaders(Y, Switch, 0)
                                            Leaders(Y, Switch, 0) = Leaders(Y, Switch - 1, 0)
                                            Leaders(Y, Switch - 1, 0) = tX
                                        Else
                                            Exit For
                                        End If
                                    Next Switch

                                End If
                            End If
                        Next Y
                    End If
                End With

            Next X

            Dim AP As New WrapPanel
            AP.HorizontalAlignment = Windows.HorizontalAlignment.Center
            ' Section titles go before stats 0, 10, 15, 20, 25, 30, 35 and 40. A card is added
            ' only when rank 1 holds a positive player ID, so a stat nobody recorded gets no card,
            ' while its section title still appears.
            For X = 0 To UBound(glStats)
                Select Case X
                    Case 0 : AP.Children.Add(TitleBorder("PASSING", True))
                    Case 10 : AP.Children.Add(TitleBorder("RUSHING", True))
                    Case 15 : AP.Children.Add(TitleBorder("RECEIVING", True))
                    Case 20 : AP.Children.Add(TitleBorder("SCORING", True))
                    Case 25 : AP.Children.Add(TitleBorder("DEFENSE", True))
                    Case 30 : AP.Children.Add(TitleBorder("PUNTING", True))
                    Case 35 : AP.Children.Add(TitleBorder("KICKOFF RETURNS", True))
                    Case 40 : AP.Children.Add(TitleBorder("PUNT RETURNS", True))
                End Select
                If Leaders(X, 1, 1) > 0 Then
                    If bCareer = True Then
                        AP.Children.Add(AddTeamLeaders(X))
                    Else
                        AP.Children.Add(AddTeamLeadersS(X))
                    End If
                End If

            Next X
            .Children.Add(AP)
        End With
    End Sub
    ''' <summary>
    ''' Builds the career card for stat iW: the label, the leader's full name and value in large
    ''' type with an optional photo, then ranks 2 to 5 as short-name and value rows. The name cells
    ''' carry the player ID as text for a click action.
    ''' </summary>
    Public Function AddTeamLeaders(ByVal iW As Integer) As Border
        Dim b As New Border
        b.Visibility = Windows.Visibility.Visible
        b.Background = GetSkinBrushTBD()
        b.BorderBrush = Brushes.White
        b.BorderThickness = New Thickness(GetThickness(1))
        b.CornerRadius = New CornerRadius(GetThickness(3))
        b.VerticalAlignment = Windows.VerticalAlignment.Top
        b.Background.Opacity = 0.6

        Dim G As New Grid
        b.Child = G
        b.Margin = New Thickness(GetThickness(3))
        b.Padding = New Thickness(GetThickness(5))
        b.Width = glSeasonW.ActualWidth / 5.5


        ' Seven rows by three columns: rows 0-2 hold the leader, and ranks 2-5 go to rows 3-6
        ' (1+Y).
        SetGrid(G, 7, 3, 0, "188")

        Dim sFormat As String = "#,##0"
        ' Stats at these positions show one decimal; the rest show whole numbers with thousands
        ' separators.
        Select Case iW
            Case 0, 3, 6, 7, 12, 17, 32, 33, 37, 42 : sFormat = "#,##0.0"
        End Select

        ' Labels match Stat entries by position, so Label(iW) names the stat held in Leaders(iW,
        ' ...).
        Dim LBL As String = "QB RATING*ATTEMPTS*COMPLETIONS*COMP %*TD*YARDS*YARDS/ATT*" & _
                "YARDS/COMP*INTERCEPTIONS*SACKS*ATTEMPTS*YARDS*RUSH AVG*TD*LONG*RECEPTIONS*" & _
                "YARDS*REC AVG*TD*LONG*TOTAL TD*PTS*FGA*FG PCT*LONG*INTERCEPTIONS*SACKS*TACKLES*" & _
                "HURRIES*FORCED FUMBLES*PUNTS*YARDS*NET AVG*GROSS AVG*LONG*KO RETURNS*YARDS*" & _
                "KOR AVG*TD*LONG*PUNT RETURNS*YARDS*PR AVG*TD*LONG"
        Dim Label() As String = Split(LBL, "*")

        AddGridTB(G, Label(iW), glGlobal.hbrush, 0, 2, "CB", 16)
        Dim EPID As Long = Leaders(iW, 1, 1)
        Dim TS As Single = Leaders(iW, 1, 2)
        ' Positions 3 and 23 are stored as fractions and shown times 100, e.g. 0.625 at position 3
        ' displays as 62.5.
        If iW = 3 Or iW = 23 Then TS = TS * 100

        AddGridTB(G, glEncPlayers(EPID).cName & vbCr & glEncPlayers(EPID).sName, _
                  glGlobal.fBrush, 1, 2, "CB", 16, , , CStr(EPID), , 105)
        AddGridTB(G, Format(TS, sFormat), glGlobal.fBrush, 2, 2, "CB", 20)

        Dim PS As New c_EncPlayerStats
        If glGlobal.EncTeamShowing = 1 Then
            ' Field 0 of the leader gives its stats row, whose Year and Team select the photo; no
            ' image is added when fGetEncPlayerPhoto returns an empty string.
            PS = glEncPlayerStatsPO(Leaders(iW, 1, 0))
        Else
            PS = glEncPlayerStats(Leaders(iW, 1, 0))
        End If
        With PS
            Dim sPhoto As String = fGetEncPlayerPhoto(EPID, glEncYear(.Year).Year, .Team)
            If sPhoto = "" Then
            Else
                AddGridImage(G, sPhoto, , 0, 3, 2, glSeasonW.ActualHeight / 10)
            End If

        End With

        ' Ranks 2 to 5 are listed only when filled, since unfilled ranks keep player ID 0.
        For Y As Integer = 2 To 5

            AddGridTB(G, Format(Y), glGlobal.fBrush, 1 + Y, 0, "CB", 16)
            EPID = Leaders(iW, Y, 1) : TS = Leaders(iW, Y, 2)
            If iW = 3 Or iW = 23 Then TS = TS * 100
            If EPID > 0 Then
                AddGridTB(G, fGetEncNamePShort(EPID), glGlobal.fBrush, 1 + Y, 1, "L", 16, , , CStr(EPID), , 105)
                AddGridTB(G, Format(TS, sFormat), glGlobal.fBrush, 1 + Y, 2, "R", 16)
            End If


        Next Y
        Return b
    End Function

    ''' <summary>
    ''' Season variant of AddTeamLeaders: the same leader block with the season year beneath it.
    ''' Each lower rank shows the year of its own stats row between name and value, which is why it
    ''' uses four columns and shifts the ranks down one row.
    ''' </summary>
    Public Function AddTeamLeadersS(ByVal iW As Integer) As Border
        Dim b As New Border
        b.Visibility = Windows.Visibility.Visible
        b.Background = GetSkinBrushTBD()
        b.BorderBrush = Brushes.White
        b.BorderThickness = New Thickness(GetThickness(1))
        b.CornerRadius = New CornerRadius(GetThickness(3))
        b.VerticalAlignment = Windows.VerticalAlignment.Top
        b.Background.Opacity = 0.6

        Dim G As New Grid
        b.Child = G
        b.Margin = New Thickness(GetThickness(3))
        b.Padding = New Thickness(GetThickness(5))
        b.Width = glSeasonW.ActualWidth / 5.5


        ' Eight rows by four columns: row 3 holds the leader's year and ranks 2-5 sit at rows 4-7
        ' (2+Y); the leader's cells span columns 2 and 3.
        SetGrid(G, 8, 4, 0, "1733")

        Dim sFormat As String = "#,##0"
        Select Case iW
            Case 0, 3, 6, 7, 12, 17, 32, 33, 37, 42 : sFormat = "#,##0.0"
        End Select

        Dim LBL As String = "QB RATING*ATTEMPTS*COMPLETIONS*COMP %*TD*YARDS*YARDS/ATT*" & _
                "YARDS/COMP*INTERCEPTIONS*SACKS*ATTEMPTS*YARDS*RUSH AVG*TD*LONG*RECEPTIONS*" & _
                "YARDS*REC AVG*TD*LONG*TOTAL TD*PTS*FGA*FG PCT*LONG*INTERCEPTIONS*SACKS*TACKLES*" & _
                "HURRIES*FORCED FUMBLES*PUNTS*YARDS*NET AVG*GROSS AVG*LONG*KO RETURNS*YARDS*" & _
                "KOR AVG*TD*LONG*PUNT RETURNS*YARDS*PR AVG*TD*LONG"
        Dim Label() As String = Split(LBL, "*")

        AddGridTB(G, Label(iW), glGlobal.hbrush, 0, 2, "CB", 16, 1, 2)
        Dim EPID As Long = Leaders(iW, 1, 1)
        Dim TS As Single = Leaders(iW, 1, 2)
        If iW = 3 Or iW = 23 Then TS = TS * 100

        AddGridTB(G, glEncPlayers(EPID).cName & vbCr & glEncPlayers(EPID).sName, _
                  glGlobal.fBrush, 1, 2, "CB", 16, 1, 2, CStr(EPID), , 105)
        AddGridTB(G, Format(TS, sFormat), glGlobal.fBrush, 2, 2, "CB", 20, 1, 2)

        Dim PS As New c_EncPlayerStats
        If glGlobal.EncTeamShowing = 1 Then
            PS = glEncPlayerStatsPO(Leaders(iW, 1, 0))
        Else
            PS = glEncPlayerStats(Leaders(iW, 1, 0))
        End If
        With PS
            ' The row's Year is an index into glEncYear, whose Year value is displayed here and
            ' reused for the photo lookup.
            AddGridTB(G, Format(glEncYear(.Year).Year), glGlobal.fBrush, 3, 2, "CI", 14, 1, 2)

            Dim sPhoto As String = fGetEncPlayerPhoto(EPID, glEncYear(.Year).Year, .Team)
            If sPhoto = "" Then
            Else
                AddGridImage(G, sPhoto, , 0, 3, 2, glSeasonW.ActualHeight / 10)
            End If

        End With

        For Y As Integer = 2 To 5

            AddGridTB(G, Format(Y), glGlobal.fBrush, 2 + Y, 0, "CB", 16)
            EPID = Leaders(iW, Y, 1) : TS = Leaders(iW, Y, 2)
            If iW = 3 Or iW = 23 Then TS = TS * 100
            If EPID > 0 Then
                AddGridTB(G, fGetEncNamePShort(EPID), glGlobal.fBrush, 2 + Y, 1, "L", 16, , , CStr(EPID), , 105)
                ' Each lower rank looks up its own stats row through Leaders field 0 to show that
                ' season's year, reading the same list the scan used.
                If glGlobal.EncTeamShowing = 1 Then
                    PS = glEncPlayerStatsPO(Leaders(iW, Y, 0))
                Else
                    PS = glEncPlayerStats(Leaders(iW, Y, 0))
                End If
                With PS
                    AddGridTB(G, Format(glEncYear(.Year).Year), glGlobal.fBrush, 2 + Y, 2, "RI", 14)
                End With

                AddGridTB(G, Format(TS, sFormat), glGlobal.fBrush, 2 + Y, 3, "R", 16)
            End If


        Next Y
        Return b
    End Function
End Module
