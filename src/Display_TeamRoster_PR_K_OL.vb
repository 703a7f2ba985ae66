' Builds WPF roster panels for one team: punt returners and kickers as stat grids, offensive-line
' players with run and pass ratings, and one-row totals that compare summed line and defensive
' ratings with the team's own ratings. Each builder first calls a loader (GetRosterPlayers or
' GetRosterDef) that fills the shared glSortNo index list. It then walks glSortNo from index 1,
' reads glPlayersDB or glDefDB, and adds cells with AddGridTB into a grid inside the border from
' GetRosterBorder. Cell colours come from glSkin, and the last AddGridTB argument is a code that
' glGlobal.TeamFromGame and glGlobal.Drafting usually override. The total builders set
' glGlobal.RosterImbalance to True when any sum differs and never reset it.
Imports System.Data.OleDb
Imports System.IO
Imports System.Windows
Imports System.Windows.Media

Partial Module Display_TeamRoster

#Region "Offense"
    ''' <summary>
    ''' Builds the punt-returner grid: header row 0, then one row per player index in glSortNo
    ''' starting at 1, with eleven columns matching the eleven header labels.
    ''' </summary>
    Public Function RosterPR() As Windows.Controls.Border

        Dim TB As Controls.Border
        Dim tGrid As Controls.Grid
        Dim sString() As String
        Dim c As Integer
        Dim n As Integer
        Dim Brush As Media.Brush
        Dim tCol As String
        Dim tWidth As Integer
        Dim sHigh As Integer
        Dim iCount As Integer

        TB = GetRosterBorder()
        tGrid = GetRosterGrid()
        tGrid.RowDefinitions.Add(New Controls.RowDefinition)
        TB.Child = tGrid
        ' Must run before the row loop, because it fills glSortNo, which the loop walks; the
        ' argument selects punt returners.
        GetRosterPlayers(5) 'pr

        ' Labels are split on "*", giving indexes 0 to 10; index 5 (the name column) gets "LBU" so
        ' it lines up with the left-aligned name cells.
        sString = Split("AGE*INJ*IN*OUT*PV*PUNT RETURNERS*ATT*FC*RAT*TD*LGR", "*")
        For c = 0 To UBound(sString)
            tCol = "CBU"
            If c = 5 Then tCol = "LBU"
            AddGridTB(tGrid, sString(c), New System.Windows.Media.SolidColorBrush(glSkin.High), 0, c, tCol)
        Next

        ' Row 0 holds the headers, so data rows start at 1 and glSortNo(0) is never read; with
        ' UBound 0 no data rows are added.
        For iRowCount As Integer = 1 To UBound(glSortNo)
            tGrid.RowDefinitions.Add(New Controls.RowDefinition)
            Dim oP As c_PlayersDB
            oP = glPlayersDB(glSortNo(iRowCount))
            Dim bInact As Boolean = fInactive(oP.GIn, oP.GOut)
            Dim sPicMark As String = ""
            ' Looks for a .jpg named first_last with dots removed, e.g. "A.B." and "Cee" gives
            ' "AB_Cee.jpg"; when it exists, "+" is appended to the shown name.
            If File.Exists(glGraphicsPath & "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(oP.cName) & "_" & Trim(oP.sName), ".", "") & ".jpg") Then
                sPicMark = "+"
            End If

            ' Brush is set per column below, so only a column that sets bColor is drawn in the
            ' highlight colour.
            Brush = New Media.SolidColorBrush(glSkin.Fore)
            ' fInactive decides from games in and out; inactive rows use the Disable colour and
            ' never get the attempts highlight.
            If bInact Then Brush = New Media.SolidColorBrush(glSkin.Disable)

            For iColCount As Integer = 0 To 10
                sHigh = 0
                Dim tDepth As String = ""
                Dim tText As String = ""
                Dim tImage As String = "C"
                Dim bColor As Boolean = False
                ' Age, injury, games in and out, and TD stay blank when zero or below, while PV,
                ' FC, RAT and LG are always formatted.
                Select Case iColCount
                    Case 0 'Age
                        If oP.Age > 0 Then tText = Format(oP.Age)
                    Case 1 'Inj
                        If oP.InjRat > 0 Then tText = Format(oP.InjRat)
                        tDepth = Format(glSortNo(iRowCount))
                        sHigh = 666
                    Case 2 'In
                        If oP.GIn > 0 Then tText = Format(oP.GIn)
                    Case 3 'Out
                        If oP.GOut > 0 Then tText = Format(oP.GOut)
                    Case 4 'PV
                        tText = Format(oP.PV)
                    Case 5 'Name
                        tImage = "L"
                        tDepth = Format(glSortNo(iRowCount))
                        sHigh = 3
                        tText = Trim(oP.cName) & " " & Trim(oP.sName) & fGetPYear(oP.UID, mDraft) & sPicMark
                    Case 6
                        tText = Format(oP.PR.PR_Att)
                        ' Highlights attempts below the base count for an active player, e.g.
                        ' PR_Att 3 with BasePR_Att 5 gives the High colour; equal or higher keeps
                        ' the row brush.
                        If oP.PR.PR_Att < oP.PR.BasePR_Att And Not bInact Then bColor = True
                        ' The depth key and code 11 are attached only when a base attempt count
                        ' exists; a player with BasePR_Att 0 gets neither.
                        If oP.PR.BasePR_Att > 0 Then
                            tDepth = Format(glSortNo(iRowCount))
                            sHigh = 11
                        End If
                    Case 7
                        tText = Format(oP.PR.fc)
                    Case 8 'RAT
                        tText = Format(oP.PR.Rat)
                    Case 9 'TD
                        ' A touchdown count of 2 shows as "1-2"; zero leaves the cell blank.
                        If oP.PR.TD > 0 Then tText = "1-" & Format(oP.PR.TD)
                    Case 10 'ls
                        tText = Format(oP.PR.LGR)
                        ' LGRD = 1 adds the "db" suffix to the longest return.
                        If oP.PR.LGRD = 1 Then tText = tText & "db"
                End Select
                iCount = iRowCount
                ' TeamFromGame zeroes every code; Drafting then keeps only the name column,
                ' turning 3 into 999 and zeroing the rest, including the injury column's 666.
                If glGlobal.TeamFromGame Then sHigh = 0
                If glGlobal.Drafting Then
                    If sHigh = 3 Then
                        sHigh = 999
                    Else
                        sHigh = 0
                    End If
                End If
                ' tDepth carries the player's glPlayersDB index for the cells that set it and is
                ' empty otherwise.
                AddGridTB(tGrid, tText, If(bColor, New Media.SolidColorBrush(glSkin.High), Brush), iRowCount, iColCount, tImage, , , , tDepth, , sHigh)
            Next 'cOL
            oP = Nothing
        Next 'icount
        Return TB
    End Function

    ''' <summary>
    ''' Same layout as RosterPR but for kickers, loaded with GetRosterPlayers(6), with fourteen
    ''' columns for field goals, extra points and kickoffs.
    ''' </summary>
    Public Function RosterK() As Windows.Controls.Border

        Dim TB As Controls.Border
        Dim tGrid As Controls.Grid
        Dim sString() As String
        Dim c As Integer
        Dim n As Integer
        Dim Brush As Media.Brush
        Dim tCol As String
        Dim tWidth As Integer
        Dim sHigh As Integer
        Dim iCount As Integer

        TB = GetRosterBorder()
        tGrid = GetRosterGrid()
        tGrid.RowDefinitions.Add(New Controls.RowDefinition)
        TB.Child = tGrid
        GetRosterPlayers(6) 'k

        sString = Split("AGE*INJ*IN*OUT*PV*KICKERS*FG#*RAT*LNG*XP#*RAT*KO#*TB*KOR", "*")
        For c = 0 To UBound(sString)
            tCol = "CBU"
            If c = 5 Then tCol = "LBU"
            AddGridTB(tGrid, sString(c), New System.Windows.Media.SolidColorBrush(glSkin.High), 0, c, tCol)
        Next

        For iRowCount As Integer = 1 To UBound(glSortNo)
            tGrid.RowDefinitions.Add(New Controls.RowDefinition)
            Dim oP As c_PlayersDB
            oP = glPlayersDB(glSortNo(iRowCount))
            Dim bInact As Boolean = fInactive(oP.GIn, oP.GOut)
            Dim sPicMark As String = ""
            If File.Exists(glGraphicsPath & "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(oP.cName) & "_" & Trim(oP.sName), ".", "") & ".jpg") Then
                sPicMark = "+"
            End If

            Brush = New Media.SolidColorBrush(glSkin.Fore)
            If bInact Then Brush = New Media.SolidColorBrush(glSkin.Disable)

            For iColCount As Integer = 0 To 13
                sHigh = 0
                Dim tDepth As String = ""
                Dim tText As String = ""
                Dim tImage As String = "C"
                Dim bColor As Boolean = False
                Select Case iColCount
                    Case 0 'Age
                        If oP.Age > 0 Then tText = Format(oP.Age)
                    Case 1 'Inj
                        If oP.InjRat > 0 Then tText = Format(oP.InjRat)
                        tDepth = Format(glSortNo(iRowCount))
                        sHigh = 666
                    Case 2 'In
                        If oP.GIn > 0 Then tText = Format(oP.GIn)
                    Case 3 'Out
                        If oP.GOut > 0 Then tText = Format(oP.GOut)
                    Case 4 'PV
                        tText = Format(oP.PV)
                    Case 5 'Name
                        tImage = "L"
                        tDepth = Format(glSortNo(iRowCount))
                        sHigh = 3
                        tText = Trim(oP.cName) & " " & Trim(oP.sName) & fGetPYear(oP.UID, mDraft) & sPicMark
                    Case 6 'FG#
                        ' Field-goal columns 6 to 8 stay blank unless the player has field-goal
                        ' attempts; the highlight follows the same below-base rule as returner
                        ' attempts.
                        If oP.K.FG_Att > 0 Then
                            tText = Format(oP.K.FG_Att)
                            If oP.K.FG_Att < oP.K.BaseFG_Att And Not bInact Then bColor = True
                        End If
                        ' Unlike the extra-point and kickoff columns, code 6 here depends on the
                        ' base count, so a kicker with a base but no current attempts still gets
                        ' it on an empty cell.
                        If oP.K.BaseFG_Att > 0 Then
                            tDepth = Format(glSortNo(iRowCount))
                            sHigh = 6
                        End If
                    Case 7 'R30
                        If oP.K.FG_Att > 0 Then tText = Format(oP.K.R30)
                    Case 8 'Lng
                        If oP.K.FG_Att > 0 Then tText = Format(oP.K.LNG)
                    Case 9 'xp#
                        If oP.K.XP_Att > 0 Then
                            tText = Format(oP.K.XP_Att)
                            If oP.K.XP_Att < oP.K.BaseXP_Att And Not bInact Then bColor = True
                        End If
                        ' Extra-point and kickoff codes 7 and 8 instead require current attempts,
                        ' so a zero count leaves the whole group blank with no code.
                        If oP.K.XP_Att > 0 Then
                            tDepth = Format(glSortNo(iRowCount))
                            sHigh = 7
                        End If
                    Case 10 'xp
                        If oP.K.XP_Att > 0 Then tText = Format(oP.K.XP)
                    Case 11 'K0#
                        If oP.K.KO_Att > 0 Then
                            tText = Format(oP.K.KO_Att)
                            If oP.K.KO_Att < oP.K.BaseKO_Att And Not bInact Then bColor = True
                        End If
                        If oP.K.KO_Att > 0 Then
                            tDepth = Format(glSortNo(iRowCount))
                            sHigh = 8
                        End If
                    Case 12 'tb
                        If oP.K.KO_Att > 0 Then tText = Format(oP.K.TB)
                    Case 13 'kor
                        If oP.K.KO_Att > 0 Then tText = Format(oP.K.KOR)
                End Select
                iCount = iRowCount
                If glGlobal.TeamFromGame Then sHigh = 0
                If glGlobal.Drafting Then
                    If sHigh = 3 Then
                        sHigh = 999
                    Else
                        sHigh = 0
                    End If
                End If
                AddGridTB(tGrid, tText, If(bColor, New Media.SolidColorBrush(glSkin.High), Brush), iRowCount, iColCount, tImage, , , , tDepth, , sHigh)
            Next 'cOL
            oP = Nothing
        Next 'icount
        Return TB
    End Function

    ''' <summary>
    ''' Fills glSortNo through GetRosterDef(13), sums the run and pass values of players whose
    ''' KeyPos flags are 1, and shows each sum minus the team rating in row 0.
    ''' </summary>
    Public Function RosterOLTotal() As Windows.Controls.Border
        Dim oTG As Controls.Grid
        Dim oTB As Controls.Border = New Controls.Border
        Dim iTChange As Integer = 0
        Dim tGS As Integer

        tGS = 0
        Dim iRun As Integer = 0
        Dim iPass As Integer = 0

        GetRosterDef(13)

        oTB = GetRosterBorder()
        Dim oG As New Controls.Grid

        For iColCount As Integer = 0 To 8 'c2
            Dim col1 As New Controls.ColumnDefinition
            ' Each column is one thirtieth of glSeasonW's current width and column 0 is four times
            ' that; a width of 1200 gives 40 and 160.
            col1.Width = New GridLength(glSeasonW.ActualWidth / 30)
            If iColCount = 0 Then col1.Width = New GridLength(glSeasonW.ActualWidth / 30 * 4)
            oG.ColumnDefinitions.Add(col1)
        Next
        oG.RowDefinitions.Add(New Controls.RowDefinition)
        oTB.Child = oG

        Dim iAS As Integer = 0
        Dim iAP As Integer = 0
        oG.RowDefinitions.Add(New Controls.RowDefinition)

        For idef As Integer = 1 To UBound(glSortNo)
            Dim oPDef As c_PlayersDefDB
            oPDef = glDefDB(glSortNo(idef))

            ' Only players flagged in KeyPos(1) count toward the run sum, and only those flagged
            ' in KeyPos(2) count toward the pass sum; other players are ignored.
            If oPDef.Def.KeyPos(1) = 1 Then iAS = iAS + oPDef.Def.RunOff
            If oPDef.Def.KeyPos(2) = 1 Then iAP = iAP + oPDef.Def.PROff
            oPDef = Nothing
        Next

        ' The shown figure is sum minus team value, e.g. OffRun 10 with iAS 12 shows "2" and with
        ' iAS 8 shows "-2"; equal values show "-" and leave RosterImbalance untouched.
        If glTeamDB(glGlobal.Team).OffRun - iAS <> 0 Then
            AddGridTB(oG, Format(-glTeamDB(glGlobal.Team).OffRun + iAS), glGlobal.hbrush, 0, 3, "CB")
            glGlobal.RosterImbalance = True
        Else
            AddGridTB(oG, "-", glGlobal.hbrush, 0, 3, "CB")
        End If

        If glTeamDB(glGlobal.Team).OffPR - iAP <> 0 Then
            AddGridTB(oG, Format(-glTeamDB(glGlobal.Team).OffPR + iAP), glGlobal.hbrush, 0, 4, "CB")
            glGlobal.RosterImbalance = True
        Else
            AddGridTB(oG, "-", glGlobal.hbrush, 0, 4, "CB")
        End If
        Return oTB
    End Function
#End Region

#Region "Defense"

    ''' <summary>
    ''' Defensive counterpart of RosterOLTotal: loads GetRosterDef(14) and compares five summed
    ''' ratings, each picked by its own KeyPos flag, with the team's DefRun, DefPC, DefLPC, DefInt
    ''' and DefSack in columns 3 to 7.
    ''' </summary>
    Public Function RosterDLTotal() As Windows.Controls.Border
        Dim oTG As Controls.Grid
        Dim oTB As Controls.Border = New Controls.Border
        Dim iTChange As Integer = 0
        Dim tGS As Integer
        ' Slots 1 to 5 hold the run, pass-coverage, LPC, interception and sack sums; slot 0 is
        ' unused.
        Dim arrDef(5) As Integer

        tGS = 0
        Dim iRun As Integer = 0
        Dim iPass As Integer = 0

        GetRosterDef(14)

        oTB = GetRosterBorder()
        Dim oG As New Controls.Grid

        For iColCount As Integer = 0 To 8 'c2
            Dim col1 As New Controls.ColumnDefinition
            col1.Width = New GridLength(glSeasonW.ActualWidth / 30)
            If iColCount = 0 Then col1.Width = New GridLength(glSeasonW.ActualWidth / 30 * 4)
            oG.ColumnDefinitions.Add(col1)
        Next
        oG.RowDefinitions.Add(New Controls.RowDefinition)
        oTB.Child = oG

        Dim iAS As Integer = 0
        Dim iAP As Integer = 0
        oG.RowDefinitions.Add(New Controls.RowDefinition)

        For idef As Integer = 1 To UBound(glSortNo)
            Dim oPDef As c_PlayersDefDB
            oPDef = glDefDB(glSortNo(idef))

            If oPDef.Def.KeyPos(3) = 1 Then arrDef(1) += oPDef.Def.RunDef
            If oPDef.Def.KeyPos(4) = 1 Then arrDef(2) += oPDef.Def.PCDef
            If oPDef.Def.KeyPos(6) = 1 Then arrDef(3) += oPDef.Def.LPCDef
            If oPDef.Def.KeyPos(7) = 1 Then arrDef(4) += oPDef.Def.IntDef
            ' Sack uses flag KeyPos(5) and LPC uses KeyPos(6), so the flag order differs from the
            ' slot order.
            If oPDef.Def.KeyPos(5) = 1 Then arrDef(5) += oPDef.Def.SackDef
            oPDef = Nothing
        Next

        ' For one specific college team and season, the run sum is set to the team's own DefRun,
        ' so its run difference is always zero and shows "-".
        If glUserOpt.College And glTeamDB(glGlobal.Team).Name = "Connecticut" And glTeamDB(glGlobal.Team).Year = 2018 Then
            arrDef(1) = glTeamDB(glGlobal.Team).DefRun
        End If

        If glTeamDB(glGlobal.Team).DefRun - arrDef(1) <> 0 Then
            AddGridTB(oG, Format(-glTeamDB(glGlobal.Team).DefRun + arrDef(1)), glGlobal.hbrush, 0, 3, "CB")
            glGlobal.RosterImbalance = True
        Else
            AddGridTB(oG, "-", glGlobal.hbrush, 0, 3, "CB")
        End If

        If glTeamDB(glGlobal.Team).DefPC - arrDef(2) <> 0 Then
            AddGridTB(oG, Format(-glTeamDB(glGlobal.Team).DefPC + arrDef(2)), glGlobal.hbrush, 0, 4, "CB")
            glGlobal.RosterImbalance = True
        Else
            AddGridTB(oG, "-", glGlobal.hbrush, 0, 4, "CB")
        End If

        If glTeamDB(glGlobal.Team).DefLPC - arrDef(3) <> 0 Then
            AddGridTB(oG, Format(-glTeamDB(glGlobal.Team).DefLPC + arrDef(3)), glGlobal.hbrush, 0, 5, "CB")
            glGlobal.RosterImbalance = True
        Else
            AddGridTB(oG, "-", glGlobal.hbrush, 0, 5, "CB")
        End If

        If glTeamDB(glGlobal.Team).DefInt - arrDef(4) <> 0 Then
            AddGridTB(oG, Format(-glTeamDB(glGlobal.Team).DefInt + arrDef(4)), glGlobal.hbrush, 0, 6, "CB")
            glGlobal.RosterImbalance = True
        Else
            AddGridTB(oG, "-", glGlobal.hbrush, 0, 6, "CB")
        End If

        If glTeamDB(glGlobal.Team).DefSack - arrDef(5) <> 0 Then
            AddGridTB(oG, Format(-glTeamDB(glGlobal.Team).DefSack + arrDef(5)), glGlobal.hbrush, 0, 7, "CB")
            glGlobal.RosterImbalance = True
        Else
            AddGridTB(oG, "-", glGlobal.hbrush, 0, 7, "CB")
        End If
        Return oTB
    End Function

    ''' <summary>
    ''' Builds the line-player grid for the group chosen by iWhich: 2 is guards, 3 is tackles, 4 is
    ''' the whole offensive line, and any other value is centers; the same value is passed to
    ''' GetRosterDef to fill glSortNo.
    ''' </summary>
    Public Function RosterOL(iWhich As Integer) As Windows.Controls.Border
        Dim oTG As Controls.Grid
        Dim oTB As Controls.Border = New Controls.Border
        Dim n As Integer
        Dim colLR As Double
        Dim iTChange As Integer = 0

        Dim sColName() As String
        Dim sTmp As String
        Dim tGS As Integer

        GetRosterDef(iWhich)

        tGS = 0
        oTB = New Controls.Border

        ' When the loader leaves only slot 0, a plain empty Border is returned instead of the
        ' styled one.
        If UBound(glSortNo) = 0 Then Return oTB
        oTB = GetRosterBorder()
        Dim oG As New Controls.Grid

        Dim j As Integer = 8
        ' Test mode adds a tenth column for a GS value read from RealStatsT(53).
        If glGlobal.Test Then j = 9
        For iColCount As Integer = 0 To j 'c2
            Dim col1 As New Controls.ColumnDefinition
            col1.Width = New GridLength(glSeasonW.ActualWidth / 30)
            If iColCount = 0 Then col1.Width = New GridLength(glSeasonW.ActualWidth / 30 * 4)
            oG.ColumnDefinitions.Add(col1)
        Next
        oG.RowDefinitions.Add(New Controls.RowDefinition)
        oTB.Child = oG

        Dim Brush As Media.Brush

        sColName = Split("ST*_*Run*Pass*Inj*IN*OUT*PV", "*")
        If j = 9 Then sColName = Split("ST*_*Run*Pass*Inj*IN*OUT*PV*GS", "*")
        ' The split string cannot hold a literal "*" because it is the delimiter, so the
        ' placeholder "_" is replaced after splitting.
        sColName(1) = "*"
        sTmp = ""
        sTmp = "CENTERS"
        If iWhich = 2 Then sTmp = "GUARDS"
        If iWhich = 3 Then sTmp = "TACKLES"
        If iWhich = 4 Then sTmp = "OFFENSIVE LINE"
        AddGridTB(oG, sTmp, New System.Windows.Media.SolidColorBrush(glSkin.High), 0, 0, "CBL")

        ' Labels go to column c + 1 because column 0 holds the group title, so "ST" lands in
        ' column 1 and "PV" in column 8, matching the data cells below.
        For c As Integer = 0 To UBound(sColName)
            AddGridTB(oG, sColName(c), New System.Windows.Media.SolidColorBrush(glSkin.High), 0, c + 1, "CBU")
        Next c


        Dim iAS As Integer = 0
        Dim iAP As Integer = 0
        For i As Integer = 1 To UBound(glSortNo)
            Dim oPDef As c_PlayersDefDB
            oG.RowDefinitions.Add(New Controls.RowDefinition)
            oPDef = glDefDB(glSortNo(i))
            Dim bInact As Boolean = fInactive(oPDef.GIn, oPDef.GOut)
            Dim sPicMark As String = ""
            If File.Exists(glGraphicsPath & "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(oPDef.cName) & "_" & Trim(oPDef.sName), ".", "") & ".jpg") Then
                sPicMark = "+"
            End If

            Brush = New Media.SolidColorBrush(glSkin.Fore)
            If bInact Then Brush = New Media.SolidColorBrush(glSkin.Disable)

            sTmp = Trim(oPDef.cName) & " " & Trim(oPDef.sName) & fGetPYear(oPDef.UID, mDraft) & sPicMark
            n = 15

            If glGlobal.TeamFromGame Then n = 0
            If glGlobal.Drafting Then
                ' Drafting turns the name code 15 into 999, while the flag, star, run and pass
                ' columns get 0 and the injury code 667 is never changed.
                If n = 15 Then n = 999
            End If
            ' Only the name cell passes the negated index as its key, e.g. index 12 becomes "-12",
            ' while the other keyed cells pass "12".
            AddGridTB(oG, sTmp, Brush, i, 0, "L", , , , Format(-glSortNo(i)), , n)

            sTmp = "   "
            ' Any nonzero Starter(0) shows "Y"; a Star(0) of 1 or 2 shows one or two asterisks,
            ' and any other value leaves three spaces.
            If oPDef.Def.Starter(0) <> 0 Then sTmp = "Y"

            n = 16
            If glGlobal.TeamFromGame Then n = 0
            If glGlobal.Drafting Then n = 0
            AddGridTB(oG, sTmp, Brush, i, 1, "C", , , , Format(glSortNo(i)), , n)

            sTmp = "   "
            If oPDef.Def.Star(0) = 1 Then sTmp = "*"
            If oPDef.Def.Star(0) = 2 Then sTmp = "**"
            n = 17
            If glGlobal.TeamFromGame Then n = 0
            If glGlobal.Drafting Then n = 0
            AddGridTB(oG, sTmp, Brush, i, 2, "C", , , , Format(glSortNo(i)), , n)

            sTmp = Format(oPDef.Def.RunOff)
            n = 26
            If glGlobal.TeamFromGame Then n = 0
            If glGlobal.Drafting Then n = 0
            ' Run and pass values are coloured by GetDefBrush on their KeyPos flag, the same flags
            ' that RosterOLTotal counts.
            AddGridTB(oG, sTmp, GetDefBrush(oPDef.Def.KeyPos(1)), i, 3, "C", , , , Format(glSortNo(i)), , n)

            sTmp = Format(oPDef.Def.PROff)
            n = 27
            If glGlobal.TeamFromGame Then n = 0
            If glGlobal.Drafting Then n = 0
            AddGridTB(oG, sTmp, GetDefBrush(oPDef.Def.KeyPos(2)), i, 4, "C", , , , Format(glSortNo(i)), , n)


            sTmp = ""
            If oPDef.InjRat > 0 Then sTmp = Format(oPDef.InjRat)
            n = 667
            AddGridTB(oG, sTmp, Brush, i, 5, "C", , , , Format(glSortNo(i)), , n)


            sTmp = ""
            If oPDef.GIn > 0 Then sTmp = Format(oPDef.GIn)
            ' The games-in, games-out and PV cells get no key or code.
            AddGridTB(oG, sTmp, Brush, i, 6, "C")

            sTmp = ""
            If oPDef.GOut > 0 Then sTmp = Format(oPDef.GOut)
            AddGridTB(oG, sTmp, Brush, i, 7, "C")

            sTmp = Format(oPDef.PV)
            AddGridTB(oG, sTmp, Brush, i, 8, "C")

            If glGlobal.Test Then
                sTmp = Format(oPDef.RealStatsT(53))
                AddGridTB(oG, sTmp, Brush, i, 9, "C")
            End If

            oPDef = Nothing
        Next 'icount
        Return oTB
    End Function
#End Region
End Module
