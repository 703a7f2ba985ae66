' Builds WPF grid tables for the team roster: one for a chosen defensive group and one for
' punters, plus the two filters that pick and order the players they show. Each table method first
' calls a filter. The filter clears the shared sort list, adds each qualifying database index with
' a sort key, and sorts. The table then walks glSortNo from index 1 and reads each player by that
' index. Cells go through AddGridTB, many with the player index as a tag and a numeric code that
' is set to 0 in drafting or game-team mode.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Module Display_TeamRoster
    ''' <summary>
    ''' Expects iWhich from 1 to 7. It runs GetRosterDef case iWhich + 4 (cases 5 to 11) and takes
    ''' title xR(iWhich - 1), so iWhich 1 pairs case 5 with the first title; any other value runs
    ''' past the title array.
    ''' </summary>
    Function RosterDef(ByVal iWhich As Integer) As Border

        GetRosterDef(iWhich + 4)
        Dim bb As New Border
        Dim localuser As Integer = 0
        ' Rows are read from index 1, so an upper bound of 0 means no player qualified and a bare
        ' Border is returned.
        If UBound(glSortNo) = 0 Then Return bb
        bb = GetRosterBorder()
        If UBound(glSortNo) = 0 Then Return bb

        Dim glg As New Grid
        ' po is the last column index: 11 normally, 12 in test mode for one extra column. Column 0
        ' gets 4/30 of the season window width and every other column 1/30, so a 900-wide window
        ' gives 120 and 30.
        Dim po As Integer = 11
        If glGlobal.Test Then po = 12
        For New_Columns = 0 To po
            Dim colNew As New ColumnDefinition
            colNew.Width = New GridLength(glSeasonW.ActualWidth / 30)
            If New_Columns = 0 Then colNew.Width = New GridLength(glSeasonW.ActualWidth / 30 * 4)
            glg.ColumnDefinitions.Add(colNew)
        Next
        glg.RowDefinitions.Add(New RowDefinition)
        bb.Child = glg
        ' Each label goes one column right of its index, because column 0 holds the group title.
        ' The second label becomes an asterisk afterwards, since the asterisk is the Split
        ' separator and cannot sit inside the source string.
        Dim PosV() As String = Split("ST*_*Run*PC*LPC*Int*Sack*Inj*IN*OUT*PV", "*")
        If po = 12 Then PosV = Split("ST*_*Run*PC*LPC*Int*Sack*Inj*IN*OUT*PV*GS", "*")
        PosV(1) = "*"
        Dim xR() As String = Split("DEFENSIVE ENDS*DEFENSIVE TACKLES*DEFENSIVE LINE*LINEBACKERS*CORNERBACKS*SAFETIES*DEFENSIVE BACKS", "*")
        Dim gText As String = xR(iWhich - 1)
        AddGridTB(glg, gText, New SolidColorBrush(glSkin.High), 0, 0, "CBL", 16, 1, 1, "", "", 0, 0, 0)
        For New_Columns = 0 To UBound(PosV)
            ' Index 11 exists only in test mode, and it alone gets an L-prefixed code, like the
            ' test data cells in column 12.
            If New_Columns = 11 Then
                AddGridTB(glg, PosV(New_Columns), New SolidColorBrush(glSkin.High), 0, New_Columns + 1, "LBU", 16, 1, 1, "", "", 0, 0, 0)
            Else
                AddGridTB(glg, PosV(New_Columns), New SolidColorBrush(glSkin.High), 0, New_Columns + 1, "CBU", 16, 1, 1, "", "", 0, 0, 0)
            End If
        Next
        For row = 1 To UBound(glSortNo)
            glg.RowDefinitions.Add(New RowDefinition)
            Dim cp As c_PlayersDefDB
            cp = glDefDB(glSortNo(row))
            Dim bInactive As Boolean = fInactive(cp.GIn, cp.GOut)
            Dim uname As String = ""
            ' A "+" marks players whose picture file exists. The name has its periods removed, so
            ' first name "A.B." and last name "Cee" look for AB_Cee.jpg.
            If File.Exists(glGraphicsPath & "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(cp.cName) & "_" & Trim(cp.sName), ".", "") & ".jpg") Then uname = "+"

            Dim crectFill As Brush = New SolidColorBrush(glSkin.Fore)
            If bInactive Then crectFill = New SolidColorBrush(glSkin.Disable)
            gText = Trim(cp.cName) & " " & Trim(cp.sName) & fGetPYear(cp.UID, mDraft) & uname
            If glGlobal.Test And cp.Def.KeyDef Then gText = gText & " (K)"
            ' The name cell gets code 3, which becomes 999 while drafting. The game-team check
            ' runs last, so it forces 0 in either case. This cell's tag is the negated index, so
            ' player 42 gets "-42", while the other cells carry the plain index.
            localuser = 3
            If glGlobal.Drafting Then
                If localuser = 3 Then localuser = 999 Else localuser = 0
            End If
            If glGlobal.TeamFromGame Then localuser = 0

            AddGridTB(glg, gText, crectFill, row, 0, "L", 16, 1, 1, Format(0 - glSortNo(row), ""), "", localuser, 0, 0)
            gText = "   "
            ' Only slot 1 of Starter and Star is read. The star cell shows one or two asterisks
            ' for values 1 and 2, and blanks otherwise.
            If cp.Def.Starter(1) Then gText = "Y"
            localuser = 19
            If glGlobal.Drafting Then localuser = 0
            If glGlobal.TeamFromGame Then localuser = 0
            AddGridTB(glg, gText, crectFill, row, 1, "C", 16, 1, 1, Format(glSortNo(row), ""), "", localuser, 0, 0)
            gText = "   "
            If cp.Def.Star(1) = 1 Then gText = "*"
            If cp.Def.Star(1) = 2 Then gText = "**"
            localuser = 20
            If glGlobal.TeamFromGame Then localuser = 0
            If glGlobal.Drafting Then localuser = 0
            AddGridTB(glg, gText, crectFill, row, 2, "C", 16, 1, 1, Format(glSortNo(row), ""), "", localuser, 0, 0)
            gText = "   "
            localuser = 0

            ' Rating codes depend on the group. Run (21) is set for iWhich 1 to 4, PC (22) for 4
            ' to 7 and LPC (23) for 5 to 7, and other groups keep 0. Values of 0 or below show as
            ' three blanks.
            If iWhich < 5 Then localuser = 21
            If glGlobal.TeamFromGame Then localuser = 0
            If glGlobal.Drafting Then localuser = 0
            If cp.Def.RunDef > 0 Then gText = Format(cp.Def.RunDef, "")
            ' For one hard-coded college team and season, groups 1 to 4 show the run value even
            ' when it is 0 or negative.
            If glUserOpt.College And glTeamDB(cp.Team).Name = "Connecticut" And glTeamDB(cp.Team).Year = 2018 And iWhich < 5 Then gText = Format(cp.Def.RunDef, "")
            ' Each rating cell passes one KeyPos entry to GetDefBrush, so a positive entry draws
            ' the highlight brush instead of the row fill.
            AddGridTB(glg, gText, GetDefBrush(cp.Def.KeyPos(3)), row, 3, "C", 16, 1, 1, Format(glSortNo(row), ""), "", localuser, 0, 0)
            gText = "   "
            localuser = 0
            If iWhich > 3 Then localuser = 22
            If glGlobal.TeamFromGame Then localuser = 0
            If glGlobal.Drafting Then localuser = 0
            If cp.Def.PCDef > 0 Then gText = Format(cp.Def.PCDef, "")
            AddGridTB(glg, gText, GetDefBrush(cp.Def.KeyPos(4)), row, 4, "C", 16, 1, 1, Format(glSortNo(row), ""), "", localuser, 0, 0)
            gText = "   "
            localuser = 0
            If iWhich > 4 Then localuser = 23
            If glGlobal.TeamFromGame Then localuser = 0
            If glGlobal.Drafting Then localuser = 0
            If cp.Def.LPCDef > 0 Then gText = Format(cp.Def.LPCDef, "")
            AddGridTB(glg, gText, GetDefBrush(cp.Def.KeyPos(6)), row, 5, "C", 16, 1, 1, Format(glSortNo(row), ""), "", localuser, 0, 0)
            gText = "   "
            If cp.Def.IntDef > 0 Then gText = Format(cp.Def.IntDef, "")
            localuser = 24
            If glGlobal.TeamFromGame Then localuser = 0
            If glGlobal.Drafting Then localuser = 0
            AddGridTB(glg, gText, GetDefBrush(cp.Def.KeyPos(7)), row, 6, "C", 16, 1, 1, Format(glSortNo(row), ""), "", localuser, 0, 0)
            gText = "   "
            localuser = 25
            If glGlobal.TeamFromGame Then localuser = 0
            If glGlobal.Drafting Then localuser = 0
            If cp.Def.SackDef > 0 Then gText = Format(cp.Def.SackDef, "")
            AddGridTB(glg, gText, GetDefBrush(cp.Def.KeyPos(5)), row, 7, "C", 16, 1, 1, Format(glSortNo(row), ""), "", localuser, 0, 0)
            gText = "   "
            If cp.InjRat > 0 Then gText = Format(cp.InjRat, "")
            ' Code 667 on the injury cell is not reset for drafting or game-team mode, unlike the
            ' codes before it.
            localuser = 667
            AddGridTB(glg, gText, crectFill, row, 8, "C", 16, 1, 1, Format(glSortNo(row), ""), "", localuser, 0, 0)
            gText = ""
            If cp.GIn > 0 Then gText = Format(cp.GIn, "")
            AddGridTB(glg, gText, crectFill, row, 9, "C", 16, 1, 1, "", "", 0, 0, 0)
            gText = ""
            If cp.GOut > 0 Then gText = Format(cp.GOut, "")
            AddGridTB(glg, gText, crectFill, row, 10, "C", 16, 1, 1, "", "", 0, 0, 0)
            gText = Format(cp.PV, "")
            AddGridTB(glg, gText, crectFill, row, 11, "C", 16, 1, 1, "", "", 0, 0, 0)

            ' The test column shows entry 53 of RealStatsT when it is nonzero. Otherwise it shows
            ' entry 1 at size 14 with a different style code.
            If glGlobal.Test Then
                gText = Format(cp.RealStatsT(53), "")
                If gText = "0" Then
                    gText = Format(cp.RealStatsT(1), "")
                    AddGridTB(glg, gText, crectFill, row, 12, "LI", 14, 1, 1, "", "", 0, 0, 0)
                Else
                    AddGridTB(glg, gText, crectFill, row, 12, "LB", 16, 1, 1, "", "", 0, 0, 0)
                End If
            End If

            cp = Nothing
        Next
        Return bb
    End Function
    ''' <summary>
    ''' Any positive value picks hbrush, and zero or a negative value picks fBrush.
    ''' </summary>
    Function GetDefBrush(ByVal iD As Integer) As Brush
        If iD > 0 Then Return glGlobal.hbrush Else Return glGlobal.fBrush
    End Function
    ''' <summary>
    ''' GetRosterPlayers(7) fills glSortNo with this team's players that have base punt attempts,
    ''' ordered by current attempts. Unlike RosterDef, header labels sit at their own index, with
    ''' the name in column 5.
    ''' </summary>
    Function RosterP() As Border
        Dim bb As Border = GetRosterBorder()
        Dim glg As Grid = GetRosterGrid(0)
        glg.RowDefinitions.Add(New RowDefinition)
        bb.Child = glg
        GetRosterPlayers(7)
        Dim xR() As String = Split("AGE*INJ*IN*OUT*PV*PUNTERS*ATT*RAT*LNG*BLK", "*")
        For New_Columns = 0 To UBound(xR)
            Dim cIc As String = "CBU"
            Select Case New_Columns
                Case 5
                    cIc = "LBU"
            End Select
            AddGridTB(glg, xR(New_Columns), New SolidColorBrush(glSkin.High), 0, New_Columns, cIc, 16, 1, 1, "", "", 0, 0, 0)
        Next
        For row = 1 To UBound(glSortNo)
            glg.RowDefinitions.Add(New RowDefinition)
            Dim cp As c_PlayersDB
            cp = glPlayersDB(glSortNo(row))
            Dim bInactive As Boolean = fInactive(cp.GIn, cp.GOut)
            Dim uname As String = ""
            If File.Exists(glGraphicsPath & "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(cp.cName) & "_" & Trim(cp.sName), ".", "") & ".jpg") Then uname = "+"

            Dim crectFill As Brush = New SolidColorBrush(glSkin.Fore)
            If bInactive Then crectFill = New SolidColorBrush(glSkin.Disable)
            ' Fourteen cells are added per row, but columns 10 to 13 match no Case, so they get
            ' empty text, no tag and code 0.
            For New_Columns = 0 To 13
                Dim localuser As Integer = 0
                Dim cDo As String = ""
                Dim gText As String = ""
                Dim cAlign As String = "C"
                Dim cLowLite As Boolean = False

                Select Case New_Columns
                    Case 0
                        If cp.Age > 0 Then gText = Format(cp.Age, "")
                    Case 1
                        If cp.InjRat > 0 Then gText = Format(cp.InjRat, "")
                        cDo = Format(glSortNo(row), "")
                        localuser = 666
                    Case 2
                        If cp.GIn > 0 Then gText = Format(cp.GIn, "")
                    Case 3
                        If cp.GOut > 0 Then gText = Format(cp.GOut, "")
                    Case 4
                        gText = Format(cp.PV, "")
                    Case 5
                        cAlign = "L"
                        cDo = Format(glSortNo(row), "")
                        localuser = 3
                        gText = Trim(cp.cName) & " " & Trim(cp.sName) & fGetPYear(cp.UID, mDraft) & uname
                    Case 6
                        If cp.P.P_Att > 0 Then
                            gText = Format(cp.P.P_Att, "")
                            ' Current attempts below the base count are drawn with the highlight
                            ' brush, except for inactive players, who keep the disabled fill.
                            If cp.P.P_Att < cp.P.BaseP_Att And Not bInactive Then cLowLite = True
                        End If
                        ' GetRosterPlayers(7) admits only players with base attempts, so every row
                        ' shown here gets code 9 on this cell.
                        If cp.P.BaseP_Att > 0 Then
                            cDo = Format(glSortNo(row), "")
                            localuser = 9
                        End If
                    Case 7
                        If cp.P.P_Att > 0 Then gText = Format(cp.P.Rating, "")
                    Case 8
                        If cp.P.P_Att > 0 Then gText = Format(cp.P.LG, "")
                    Case 9
                        If cp.P.Blk > 0 Then gText = Format(cp.P.Blk, "")
                End Select
                If glGlobal.TeamFromGame Then localuser = 0
                ' On one line, the Else binds to the inner If, so while drafting a 3 becomes 999
                ' and every other code becomes 0. Unlike RosterDef, the injury code 666 is cleared
                ' here too.
                If glGlobal.Drafting Then If localuser = 3 Then localuser = 999 Else localuser = 0
                AddGridTB(glg, gText, If(cLowLite, New SolidColorBrush(glSkin.High), crectFill), row, New_Columns, cAlign, 16, 1, 1, cDo, "", localuser, 0, 0)
            Next
            cp = Nothing
        Next
        Return bb
    End Function
    ''' <summary>
    ''' iWhich picks a position group from 1 to 7 and sets the sort key for it. Any other value adds
    ''' nobody, and the sort list is left cleared.
    ''' </summary>
    Sub GetRosterPlayers(ByVal iWhich As Integer)
        ClearSort()
        ' Index 0 of the database is skipped. Only players on the current team with GOut of 0 or
        ' more are considered.
        For rIndex = 1 To glPlayersDB.Count - 1
            Dim cp As c_PlayersDB
            cp = glPlayersDB(rIndex)

            Dim bYes As Boolean = False
            Dim iV As Integer = 0
            If cp.Team = glGlobal.Team And cp.GOut > -1 Then
                Select Case iWhich
                    Case 1
                        bYes = cp.QB.IsQB
                        iV = cp.QB.ATTS
                    Case 2
                        bYes = cp.RB.Pos > 0
                        ' With the roster option on, a player who is not a runner, receiver or
                        ' passer still qualifies when those two stats sum past 2.
                        If cp.RealStatsT(12) + cp.RealStatsT(17) > 2 And Not bYes And cp.Rec.Pos = 0 And Not cp.QB.IsQB And glUserOpt.ShowOnRoster Then bYes = True

                        ' If RPGS is 0 and RPG is 5, the key is 105. If RPGS is 1, the key is just
                        ' 5.
                        iV = (1 - cp.RB.RPGS) * 100 + cp.RB.RPG
                    Case 3
                        bYes = cp.Rec.Pos > 0
                        ' CPGS 0, CPG 2 and CPGAdd 1 give 100 + 20 + 0 = 120.
                        iV = (1 - cp.Rec.CPGS) * 100 + cp.Rec.CPG * 10 + (1 - cp.Rec.CPGAdd)
                    Case 4
                        bYes = cp.KR.BaseKR_Att > 0
                        iV = cp.KR.KR_Att
                    Case 5
                        bYes = cp.PR.BasePR_Att > 0
                        iV = cp.PR.PR_Att
                    Case 6
                        bYes = cp.K.BaseFG_Att + cp.K.BaseKO_Att + cp.K.BaseXP_Att > 0
                        ' FG 3, XP 4 and base FG 20 give 304020. Field-goal attempts dominate the
                        ' key as long as XP stays under 100 and base FG under 1000.
                        iV = cp.K.FG_Att * 100000 + cp.K.XP_Att * 1000 + cp.K.BaseFG_Att
                    Case 7 'PUNTER
                        bYes = cp.P.BaseP_Att > 0
                        iV = cp.P.P_Att
                End Select
            End If
            If bYes Then AddSort(rIndex, iV, False)
            cp = Nothing
            ' SortIt runs after every index, so the list is ordered whenever the loop ends. If the
            ' database has no entries past 0, the loop body never runs and SortIt is not called.
            SortIt()
        Next

    End Sub
    ''' <summary>
    ''' Cases 1 to 4 filter on OffPos and key on PVO. Cases 5 to 11 filter on DefPos and key on PVD.
    ''' Cases 13 and 14 take any player with an offensive or defensive position.
    ''' </summary>
    Sub GetRosterDef(ByVal iWhich As Integer)
        ClearSort()
        For rIndex = 1 To glDefDB.Count - 1
            Dim cp As c_PlayersDefDB
            cp = glDefDB(rIndex)

            Dim bYes As Boolean = False
            Dim iV As Integer = 0
            If cp.Team = glGlobal.Team And cp.GOut > -1 Then
                Select Case iWhich
                    Case 1
                        bYes = cp.Def.OffPos = 8
                        iV = cp.Def.PVO
                    Case 2
                        bYes = cp.Def.OffPos > 8 And cp.Def.OffPos < 12

                        iV = cp.Def.PVO
                    Case 3
                        bYes = cp.Def.OffPos > 11 And cp.Def.OffPos < 15
                        iV = cp.Def.PVO
                    Case 4
                        bYes = cp.Def.OffPos = 7
                        iV = cp.Def.PVO

                    Case 5
                        bYes = cp.Def.DefPos = 16
                        iV = cp.Def.PVD
                    Case 6
                        bYes = cp.Def.DefPos = 17
                        iV = cp.Def.PVD
                    Case 7
                        bYes = cp.Def.DefPos = 15
                        iV = cp.Def.PVD
                    Case 8
                        ' Case 8 takes DefPos 18 to 20 and case 9 takes 22 to 24. Case 10 takes 25
                        ' to 27, while 21 belongs to case 11 alone.
                        bYes = (cp.Def.DefPos > 17 And cp.Def.DefPos < 21)
                        iV = cp.Def.PVD
                    Case 9
                        bYes = cp.Def.DefPos > 21 And cp.Def.DefPos < 25
                        iV = cp.Def.PVD
                    Case 10
                        bYes = cp.Def.DefPos > 24 And cp.Def.DefPos < 28
                        iV = cp.Def.PVD
                    Case 11
                        bYes = cp.Def.DefPos = 21
                        iV = cp.Def.PVD
                    Case 12
                        ' Case 12 admits players with a positive sum of stats 46 and 48, but sorts
                        ' them by stat 46 alone.
                        bYes = cp.RealStatsT(46) + cp.RealStatsT(48) > 0
                        iV = CInt(cp.RealStatsT(46))

                    Case 13
                        bYes = cp.Def.OffPos > 0
                        iV = cp.Def.PVO
                    Case 14
                        bYes = cp.Def.DefPos > 0
                        iV = cp.Def.PVD
                End Select
            End If
            If bYes Then AddSort(rIndex, iV, False)
            cp = Nothing
            SortIt()
        Next

    End Sub
End Module
