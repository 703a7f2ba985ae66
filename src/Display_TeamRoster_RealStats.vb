' Builds the WPF panels that show real-season statistics on the roster screen: one team summary,
' one defensive list, and lists for quarterbacks, running backs, receivers, kick returners and
' punt returners. Each function wraps a grid from GetRosterRealGrid in a border from
' GetRosterBorder. It writes a caption row split from a "*"-separated string, then adds one row
' per entry of glSortNo, which the preceding GetRosterPlayers or GetRosterDef call is relied on to
' fill. Stat cells are read from the team or player record through a string of two-digit indices,
' and average columns are computed from cells already read in the same row. Colours come from
' glSkin.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.IO

Partial Module Display_TeamRoster

    ''' <summary>
    ''' Builds a three-row grid: captions in row 0, the team's offensive figures in row 1 and the
    ''' defensive figures in row 2, all taken from the current team's record in glTeamDB.
    ''' </summary>
    Public Function RosterRealteam() As Border
        Dim brdr As Border = GetRosterBorder()
        Dim grd As Grid = GetRosterRealGrid(15)
        grd.RowDefinitions.Add(New RowDefinition())
        brdr.Child = grd


        ' Splitting on "*" gives 14 captions. Index 0 names the row-label column and indices 1 to
        ' 13 name the stat columns, so UBound is 13 and both loops below run from that bound.
        Dim sCap As String() = Split("TEAM" & "*" & "W*L*T*PTS*TD*PEN*FUM*PC%*YPA*YPC*SCK*INT*RUN", "*")
        Dim iU As Integer = UBound(sCap, 1)
        For i = 0 To iU
            Dim colSpan As String = "RB"
            ' Only the first caption gets the "LBU" style code; every other header cell gets "RB".
            If i = 0 Then
                colSpan = "LBU"
            End If
            AddGridTB(grd, sCap(i), New SolidColorBrush(glSkin.High), 0, i, colSpan, 16, 1, 1, "", "", 0, 0.0F, 0.0F)
        Next

        ' Rows 1 and 2 must exist before any cell is placed in them; row 0 was added before the
        ' captions.
        grd.RowDefinitions.Add(New RowDefinition())
        grd.RowDefinitions.Add(New RowDefinition())
        AddGridTB(grd, "Offense", New SolidColorBrush(glSkin.Fore), 1, 0, "L", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
        AddGridTB(grd, "Defense", New SolidColorBrush(glSkin.Fore), 2, 0, "L", 16, 1, 1, "", "", 0, 0.0F, 0.0F)

        Dim dbT As c_TeamDB = glTeamDB(glGlobal.Team)
        Dim iCol As Integer
        Dim sTemp As String
        iU = UBound(sCap, 1)
        For i As Integer = 1 To iU
            ' Mid takes two characters starting at position 1 + (i - 1) * 2, so column i reads the
            ' i-th pair. For example, i = 3 reads characters 5 and 6. The pairs for columns 8, 9,
            ' 10 and 13 are never used, because those cases read fixed indices.
            iCol = Val(Mid("37383901031820000000121400", 1 + ((i - 1) * 2), 2))
            sTemp = ""
            Select Case i
                ' Columns 1 to 7, 11 and 12 show a stored count directly, formatted as a whole
                ' number with thousands separators.
                Case 1 To 7, 11, 12
                    sTemp = Format(dbT.StatsO(iCol), "#,##0")
                    ' Column 3 (T) is left blank rather than showing 0.
                    If Not (i = 3 And sTemp = "0") Then
                        AddGridTB(grd, sTemp, New SolidColorBrush(glSkin.Fore), 1, i, "R", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                    End If
                    ' Columns 1 to 3 (W, L, T) have no defensive cell, so the defensive row starts
                    ' at column 4.
                    If i > 3 Then
                        sTemp = Format(dbT.StatsD(iCol), "#,##0")
                        AddGridTB(grd, sTemp, New SolidColorBrush(glSkin.Fore), 2, i, "R", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                    End If

                ' PC% is index 9 divided by index 8, times 100. For example, 300 over 500 gives
                ' "60.0". The cell is skipped when the divisor is zero, which avoids a division by
                ' zero.
                Case 8
                    If dbT.StatsO(8) > 0 Then
                        sTemp = Format((dbT.StatsO(9) / dbT.StatsO(8)) * 100, "#,##0.0")
                        AddGridTB(grd, sTemp, New SolidColorBrush(glSkin.Fore), 1, i, "R", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                    End If
                    If dbT.StatsD(8) > 0 Then
                        sTemp = Format((dbT.StatsD(9) / dbT.StatsD(8)) * 100, "#,##0.0")
                        AddGridTB(grd, sTemp, New SolidColorBrush(glSkin.Fore), 2, i, "R", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                    End If

                ' YPA divides index 10 by index 8, under the same zero guard as PC%.
                Case 9
                    If dbT.StatsO(8) > 0 Then
                        sTemp = Format((dbT.StatsO(10) / dbT.StatsO(8)), "#,##0.0")
                        AddGridTB(grd, sTemp, New SolidColorBrush(glSkin.Fore), 1, i, "R", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                    End If
                    If dbT.StatsD(8) > 0 Then
                        sTemp = Format((dbT.StatsD(10) / dbT.StatsD(8)), "#,##0.0")
                        AddGridTB(grd, sTemp, New SolidColorBrush(glSkin.Fore), 2, i, "R", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                    End If

                ' YPC divides index 10 by index 9, so this case has its own zero guard on index 9.
                Case 10
                    If dbT.StatsO(9) > 0 Then
                        sTemp = Format(dbT.StatsO(10) / dbT.StatsO(9), "#,##0.0")
                        AddGridTB(grd, sTemp, New SolidColorBrush(glSkin.Fore), 1, i, "R", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                    End If
                    If dbT.StatsD(9) > 0 Then
                        sTemp = Format(dbT.StatsD(10) / dbT.StatsD(9), "#,##0.0")
                        AddGridTB(grd, sTemp, New SolidColorBrush(glSkin.Fore), 2, i, "R", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                    End If

                ' RUN divides index 16 by index 15. For example, 1,800 over 450 shows "4.0". The
                ' cell stays empty when index 15 is zero.
                Case 13
                    If dbT.StatsO(15) > 0 Then
                        sTemp = Format(dbT.StatsO(16) / dbT.StatsO(15), "#,##0.0")
                        AddGridTB(grd, sTemp, New SolidColorBrush(glSkin.Fore), 1, i, "R", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                    End If
                    If dbT.StatsD(15) > 0 Then
                        sTemp = Format(dbT.StatsD(16) / dbT.StatsD(15), "#,##0.0")
                        AddGridTB(grd, sTemp, New SolidColorBrush(glSkin.Fore), 2, i, "R", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                    End If

            End Select
        Next

        dbT = Nothing

        Return brdr

    End Function

    ''' <summary>
    ''' Builds a defensive list with four columns (name, INT, YDS, SACK) and one row per player that
    ''' GetRosterDef selects.
    ''' </summary>
    Public Function RosterRealDef() As Border
        Dim brdr As Border = GetRosterBorder()
        Dim grd As Grid = GetRosterRealGrid(4)
        grd.RowDefinitions.Add(New RowDefinition())
        brdr.Child = grd

        ' The row loop below walks glSortNo from index 1, so this call must run first. Index 0 of
        ' glSortNo is never read.
        GetRosterDef(12)

        Dim sCap As String() = Split("DEFENSE" & "*" & "INT*YDS*SACK", "*")
        Dim iU As Integer = UBound(sCap, 1)
        For i = 0 To iU
            Dim colSpan As String = "RB"
            If i = 0 Then
                colSpan = "LBU"
            End If
            AddGridTB(grd, sCap(i), New SolidColorBrush(glSkin.High), 0, i, colSpan, 16, 1, 1, "", "", 0, 0.0F, 0.0F)
        Next

        Dim sTemp As String
        ' The For end value is evaluated once, when the loop starts. Reassigning iU inside the
        ' loop to the caption bound therefore does not change how many player rows are drawn.
        iU = UBound(glSortNo, 1)
        For p As Integer = 1 To iU
            grd.RowDefinitions.Add(New RowDefinition())

            Dim db As c_PlayersDefDB = glDefDB(glSortNo(p))
            Dim fInact As Boolean = fInactive(db.GIn, db.GOut)
            sTemp = ""
            ' A "+" is appended to the name when the player's picture file exists. The file name
            ' is first and last name joined by "_", with periods removed, so "A.B." becomes "AB".
            If File.Exists(glGraphicsPath & "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(db.cName) & "_" & Trim(db.sName), ".", "") & ".jpg") Then
                sTemp = "+"
            End If
            Dim brushF As Brush = New SolidColorBrush(glSkin.Fore)
            ' A player whom fInactive flags from GIn and GOut is drawn in the Disable colour for
            ' the whole row.
            If fInact Then
                brushF = New SolidColorBrush(glSkin.Disable)
            End If
            Dim sVal As String = ""
            sVal = Trim(db.cName) & " " & Trim(db.sName) & fGetPYear(db.UID, mDraft) & sTemp
            AddGridTB(grd, sVal, brushF, p, 0, "L", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            ' The array is sized to the caption bound, so sPS(p1) is valid for every stat column;
            ' slot 0 is unused.
            Dim sPS(Val(UBound(sCap))) As Single
            iU = UBound(sCap, 1)
            For p1 As Integer = 1 To iU
                ' The three pairs in the index string select the RealStatsT entries for INT, YDS
                ' and SACK, in column order.
                Dim dVal As Single = db.RealStatsT(Val(Mid("484946", 1 + ((p1 - 1) * 2), 2)))
                sPS(p1) = dVal
                sVal = Format(dVal, "#,##0")
                ' Both INT and YDS are blanked when INT is zero, so return yards only appear for a
                ' player with an interception. SACK is blanked on its own zero.
                If p1 < 3 And sPS(1) = 0 Then
                    sVal = ""
                End If
                If p1 = 3 And sPS(3) = 0 Then
                    sVal = ""
                End If
                AddGridTB(grd, sVal, brushF, p, p1, "R", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            Next

            db = Nothing
        Next

        Return brdr

    End Function

    ''' <summary>
    ''' Builds the quarterback list: passing columns 1 to 8, an empty spacer column 9, then rushing
    ''' columns 10 to 14.
    ''' </summary>
    Public Function RosterRealQB() As Border
        Dim brdr As Border = GetRosterBorder()
        Dim grd As Grid = GetRosterRealGrid(15)
        grd.RowDefinitions.Add(New RowDefinition())
        brdr.Child = grd

        GetRosterPlayers(1)

        ' The "**" yields an empty caption at index 9, which becomes the spacer column between the
        ' passing and rushing groups.
        Dim sCap As String() = Split("QUARTERBACKS" & "*" & "ATT*CMP*YDS*PC%*SK*TD*IN*RT**RSH*YDS*AVG*LG*TD", "*")
        Dim iU As Integer = UBound(sCap, 1)
        For i = 0 To iU
            Dim colSpan As String = "RB"
            If i = 0 Then
                colSpan = "LBU"
            End If
            AddGridTB(grd, sCap(i), New SolidColorBrush(glSkin.High), 0, i, colSpan, 16, 1, 1, "", "", 0, 0.0F, 0.0F)
        Next

        Dim sTemp As String
        iU = UBound(glSortNo, 1)
        For p As Integer = 1 To iU
            grd.RowDefinitions.Add(New RowDefinition())

            Dim db As c_PlayersDB = glPlayersDB(glSortNo(p))
            Dim fInact As Boolean = fInactive(db.GIn, db.GOut)
            sTemp = ""
            If File.Exists(glGraphicsPath & "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(db.cName) & "_" & Trim(db.sName), ".", "") & ".jpg") Then
                sTemp = "+"
            End If
            Dim brushF As Brush = New SolidColorBrush(glSkin.Fore)
            If fInact Then
                brushF = New SolidColorBrush(glSkin.Disable)
            End If
            Dim sVal As String = ""
            sVal = Trim(db.cName) & " " & Trim(db.sName) & fGetPYear(db.UID, mDraft) & sTemp
            AddGridTB(grd, sVal, brushF, p, 0, "L", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            Dim sPS(Val(UBound(sCap))) As Single
            iU = UBound(sCap, 1)
            ' offense all
            For p1 As Integer = 1 To iU
                ' Each column reads its value into sPS before any derived column uses it. The loop
                ' runs upward, so PC% and AVG can rely on sPS(1), sPS(2), sPS(10) and sPS(11)
                ' already being set.
                Dim dVal As Single = db.RealStatsT(Val(Mid("0203050409070811001213141615", 1 + ((p1 - 1) * 2), 2)))
                sPS(p1) = dVal
                ' Column 9 is the spacer: no value is written, although its stat is still stored
                ' in sPS.
                If p1 <> 9 Then
                    sVal = ""
                    ' PC% is computed from this row's CMP and ATT rather than taken from storage.
                    ' For example, 13 of 20 gives "65.0"; with no attempts it shows "-".
                    If p1 = 4 Then
                        If sPS(1) > 0 Then
                            sVal = Format((sPS(2) / sPS(1)) * 100, "#0.0")
                        Else
                            sVal = "-"
                        End If
                    ElseIf p1 = 8 Then
                        sVal = Format(dVal, "#0.0")
                    ElseIf p1 = 12 Then
                        If sPS(10) > 0 Then
                            sVal = Format(sPS(11) / sPS(10), "#0.0")
                        Else
                            sVal = "-"
                        End If
                    Else
                        sVal = Format(dVal, "#,##0")
                    End If
                    ' A quarterback with no rushes gets a blank rushing block. This overrides any
                    ' value or "-" set above.
                    If p1 > 8 And sPS(10) = 0 Then
                        sVal = ""
                    End If
                    AddGridTB(grd, sVal, brushF, p, p1, "R", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                End If
            Next

            db = Nothing
        Next

        Return brdr

    End Function

    ''' <summary>
    ''' Builds the running back list: rushing columns 1 to 5, a spacer at column 6, and receiving
    ''' columns 7 to 11.
    ''' </summary>
    Public Function RosterRealRB() As Border
        Dim brdr As Border = GetRosterBorder()
        Dim grd As Grid = GetRosterRealGrid(15)
        grd.RowDefinitions.Add(New RowDefinition())
        brdr.Child = grd

        GetRosterPlayers(2)

        Dim sCap As String() = Split("RUNNING BACKS" & "*" & "ATT*YDS*AVG*LG*TD**REC*YDS*AVG*LG*TD", "*")
        Dim iU As Integer = UBound(sCap, 1)
        For i = 0 To iU
            Dim colSpan As String = "RB"
            If i = 0 Then
                colSpan = "LBU"
            End If
            AddGridTB(grd, sCap(i), New SolidColorBrush(glSkin.High), 0, i, colSpan, 16, 1, 1, "", "", 0, 0.0F, 0.0F)
        Next

        Dim sTemp As String
        iU = UBound(glSortNo, 1)
        For p As Integer = 1 To iU
            grd.RowDefinitions.Add(New RowDefinition())

            Dim db As c_PlayersDB = glPlayersDB(glSortNo(p))
            Dim fInact As Boolean = fInactive(db.GIn, db.GOut)
            sTemp = ""
            If File.Exists(glGraphicsPath & "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(db.cName) & "_" & Trim(db.sName), ".", "") & ".jpg") Then
                sTemp = "+"
            End If
            Dim brushF As Brush = New SolidColorBrush(glSkin.Fore)
            If fInact Then
                brushF = New SolidColorBrush(glSkin.Disable)
            End If
            Dim sVal As String = ""
            sVal = Trim(db.cName) & " " & Trim(db.sName) & fGetPYear(db.UID, mDraft) & sTemp
            AddGridTB(grd, sVal, brushF, p, 0, "L", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            Dim sPS(Val(UBound(sCap))) As Single
            iU = UBound(sCap, 1)
            ' offense all
            For p1 As Integer = 1 To iU
                ' The same index string is used by RosterRealRec, so both lists read identical
                ' fields; only their blanking rules differ.
                Dim dVal As Single = db.RealStatsT(Val(Mid("1213141615001718192120", 1 + ((p1 - 1) * 2), 2)))
                sPS(p1) = dVal
                If p1 <> 6 Then
                    sVal = ""
                    ' Rushing AVG is yards over attempts. For example, 100 yards on 25 carries
                    ' gives "4.0", and zero attempts gives "-".
                    If p1 = 3 Then
                        If sPS(1) > 0 Then
                            sVal = Format(sPS(2) / sPS(1), "#0.0")
                        Else
                            sVal = "-"
                        End If
                    ElseIf p1 = 9 Then
                        If sPS(7) > 0 Then
                            sVal = Format(sPS(8) / sPS(7), "#0.0")
                        Else
                            sVal = "-"
                        End If
                    Else
                        sVal = Format(dVal, "#,##0")
                    End If
                    ' The receiving block (columns 7 to 11) is blanked when REC is zero; the
                    ' rushing block is always shown.
                    If p1 > 6 And sPS(7) = 0 Then
                        sVal = ""
                    End If
                    AddGridTB(grd, sVal, brushF, p, p1, "R", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                End If
            Next

            db = Nothing
        Next

        Return brdr

    End Function

    ''' <summary>
    ''' Builds the receiver list with the same columns and stat indices as the running back list.
    ''' </summary>
    Public Function RosterRealRec() As Border
        Dim brdr As Border = GetRosterBorder()
        Dim grd As Grid = GetRosterRealGrid(15)
        grd.RowDefinitions.Add(New RowDefinition())
        brdr.Child = grd

        GetRosterPlayers(3)

        Dim sCap As String() = Split("RECEIVERS" & "*" & "ATT*YDS*AVG*LG*TD**REC*YDS*AVG*LG*TD", "*")
        Dim iU As Integer = UBound(sCap, 1)
        For i = 0 To iU
            Dim colSpan As String = "RB"
            If i = 0 Then
                colSpan = "LBU"
            End If
            AddGridTB(grd, sCap(i), New SolidColorBrush(glSkin.High), 0, i, colSpan, 16, 1, 1, "", "", 0, 0.0F, 0.0F)
        Next

        Dim sTemp As String
        iU = UBound(glSortNo, 1)
        For p As Integer = 1 To iU
            grd.RowDefinitions.Add(New RowDefinition())

            Dim db As c_PlayersDB = glPlayersDB(glSortNo(p))
            Dim fInact As Boolean = fInactive(db.GIn, db.GOut)
            sTemp = ""
            If File.Exists(glGraphicsPath & "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(db.cName) & "_" & Trim(db.sName), ".", "") & ".jpg") Then
                sTemp = "+"
            End If
            Dim brushF As Brush = New SolidColorBrush(glSkin.Fore)
            If fInact Then
                brushF = New SolidColorBrush(glSkin.Disable)
            End If
            Dim sVal As String = ""
            sVal = Trim(db.cName) & " " & Trim(db.sName) & fGetPYear(db.UID, mDraft) & sTemp
            AddGridTB(grd, sVal, brushF, p, 0, "L", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            Dim sPS(Val(UBound(sCap))) As Single
            iU = UBound(sCap, 1)
            ' offense all
            For p1 As Integer = 1 To iU
                Dim dVal As Single = db.RealStatsT(Val(Mid("1213141615001718192120", 1 + ((p1 - 1) * 2), 2)))
                sPS(p1) = dVal
                If p1 <> 6 Then
                    sVal = ""
                    If p1 = 3 Then
                        If sPS(1) > 0 Then
                            sVal = Format(sPS(2) / sPS(1), "#0.0")
                        Else
                            sVal = "-"
                        End If
                    ElseIf p1 = 9 Then
                        If sPS(7) > 0 Then
                            sVal = Format(sPS(8) / sPS(7), "#0.0")
                        Else
                            sVal = "-"
                        End If
                    Else
                        sVal = Format(dVal, "#,##0")
                    End If
                    ' Unlike the running back list, the rushing block (columns 1 to 5) is blanked
                    ' when ATT is zero, while the receiving block is always shown.
                    If p1 < 6 Then
                        If sPS(1) = 0 Then
                            sVal = ""
                        End If
                    End If
                    AddGridTB(grd, sVal, brushF, p, p1, "R", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                End If
            Next

            db = Nothing
        Next

        Return brdr

    End Function

    ''' <summary>
    ''' Builds the kick returner list with five columns and no blanking, so zero counts appear as
    ''' "0".
    ''' </summary>
    Public Function RosterRealKR() As Border
        Dim brdr As Border = GetRosterBorder()
        Dim grd As Grid = GetRosterRealGrid(15)
        grd.RowDefinitions.Add(New RowDefinition())
        brdr.Child = grd

        GetRosterPlayers(4)

        Dim sCap As String() = Split("KICK RETURNERS" & "*" & "RET*YDS*AVG*LG*TD", "*")
        Dim iU As Integer = UBound(sCap, 1)
        For i = 0 To iU
            Dim colSpan As String = "RB"
            If i = 0 Then
                colSpan = "LBU"
            End If
            AddGridTB(grd, sCap(i), New SolidColorBrush(glSkin.High), 0, i, colSpan, 16, 1, 1, "", "", 0, 0.0F, 0.0F)
        Next

        Dim sTemp As String
        iU = UBound(glSortNo, 1)
        For p As Integer = 1 To iU
            grd.RowDefinitions.Add(New RowDefinition())

            Dim db As c_PlayersDB = glPlayersDB(glSortNo(p))
            Dim fInact As Boolean = fInactive(db.GIn, db.GOut)
            sTemp = ""
            If File.Exists(glGraphicsPath & "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(db.cName) & "_" & Trim(db.sName), ".", "") & ".jpg") Then
                sTemp = "+"
            End If
            Dim brushF As Brush = New SolidColorBrush(glSkin.Fore)
            If fInact Then
                brushF = New SolidColorBrush(glSkin.Disable)
            End If
            Dim sVal As String = ""
            sVal = Trim(db.cName) & " " & Trim(db.sName) & fGetPYear(db.UID, mDraft) & sTemp
            AddGridTB(grd, sVal, brushF, p, 0, "L", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            Dim sPS(Val(UBound(sCap))) As Single
            iU = UBound(sCap, 1)
            For p1 As Integer = 1 To iU
                ' The five pairs map RET, YDS, AVG, LG and TD to RealStatsT entries. The AVG entry
                ' is read but replaced by the computed value below.
                Dim dVal As Single = db.RealStatsT(Val(Mid("2829303132", 1 + ((p1 - 1) * 2), 2)))
                sPS(p1) = dVal
                sVal = ""
                ' AVG is yards over returns. For example, 6 returns for 132 yards gives "22.0";
                ' with no returns it shows "-".
                If p1 = 3 Then
                    If sPS(1) > 0 Then
                        sVal = Format(sPS(2) / sPS(1), "#0.0")
                    Else
                        sVal = "-"
                    End If
                Else
                    sVal = Format(dVal, "#,##0")
                End If
                AddGridTB(grd, sVal, brushF, p, p1, "R", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            Next

            db = Nothing
        Next

        Return brdr

    End Function

    ''' <summary>
    ''' Builds the punt returner list. Its FC column sits between RET and YDS, which shifts yards to
    ''' column 3 and the average to column 4.
    ''' </summary>
    Public Function RosterRealpr() As Border
        Dim brdr As Border = GetRosterBorder()
        Dim grd As Grid = GetRosterRealGrid(15)
        grd.RowDefinitions.Add(New RowDefinition())
        brdr.Child = grd

        GetRosterPlayers(5)

        Dim sCap As String() = Split("PUNT RETURNERS" & "*" & "RET*FC*YDS*AVG*LG*TD", "*")
        Dim iU As Integer = UBound(sCap, 1)
        For i = 0 To iU
            Dim colSpan As String = "RB"
            If i = 0 Then
                colSpan = "LBU"
            End If
            AddGridTB(grd, sCap(i), New SolidColorBrush(glSkin.High), 0, i, colSpan, 16, 1, 1, "", "", 0, 0.0F, 0.0F)
        Next

        Dim sTemp As String
        iU = UBound(glSortNo, 1)
        For p As Integer = 1 To iU
            grd.RowDefinitions.Add(New RowDefinition())

            Dim db As c_PlayersDB = glPlayersDB(glSortNo(p))
            Dim fInact As Boolean = fInactive(db.GIn, db.GOut)
            sTemp = ""
            If File.Exists(glGraphicsPath & "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(db.cName) & "_" & Trim(db.sName), ".", "") & ".jpg") Then
                sTemp = "+"
            End If
            Dim brushF As Brush = New SolidColorBrush(glSkin.Fore)
            If fInact Then
                brushF = New SolidColorBrush(glSkin.Disable)
            End If
            Dim sVal As String = ""
            sVal = Trim(db.cName) & " " & Trim(db.sName) & fGetPYear(db.UID, mDraft) & sTemp
            AddGridTB(grd, sVal, brushF, p, 0, "L", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            Dim sPS(Val(UBound(sCap))) As Single
            iU = UBound(sCap, 1)
            For p1 As Integer = 1 To iU
                Dim dVal As Single = db.RealStatsT(Val(Mid("222523242627", 1 + ((p1 - 1) * 2), 2)))
                sPS(p1) = dVal
                sVal = ""
                ' AVG divides column 3 (YDS) by column 1 (RET) and skips FC. For example, 10
                ' returns for 85 yards gives "8.5"; with no returns it shows "-".
                If p1 = 4 Then
                    If sPS(1) > 0 Then
                        sVal = Format(sPS(3) / sPS(1), "#0.0")
                    Else
                        sVal = "-"
                    End If
                Else
                    sVal = Format(dVal, "#,##0")
                End If
                AddGridTB(grd, sVal, brushF, p, p1, "R", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            Next

            db = Nothing
        Next

        Return brdr

    End Function

End Module
