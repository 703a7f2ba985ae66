' Builds three roster panels, each a WPF Border wrapping a Grid: real kicking stats, real punting
' stats and quarterback ratings. Each function gets the Border and Grid from shared helpers and
' calls GetRosterPlayers with a position code. It then writes a header row 0 in the skin's
' highlight colour, walks glSortNo from index 1, and adds one grid row per player from glPlayersDB
' through AddGridTB. Kicker and punter columns read RealStatsT through packed index strings; the
' QB table formats fields of p.QB, p.RB and p.QBRB.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Module Display_TeamRoster

    Function RosterRealK() As Border
        '====================================================================================================
        'Kickers
        '====================================================================================================
        Dim b As Border
        b = GetRosterBorder()

        Dim g As Grid
        g = GetRosterRealGrid(15)
        ' This first RowDefinition holds the header; each player later adds one more, so the grid
        ' ends with one row per player plus one.
        g.RowDefinitions.Add(New RowDefinition())

        b.Child = g

        Dim ro As Integer
        ro = 6

        ' GetRosterPlayers is called before glSortNo is read below, and the player loop takes its
        ' row order from glSortNo.
        GetRosterPlayers(ro)

        Dim stemp() As String
        ' Element 0 is the name-column caption and elements 1 to 9 are the stat columns, so
        ' UBound(stemp) also sets how many stat cells each player row gets.
        stemp = Split("KICKERS*FGA*FGM*PCT*XPA*XPM*XP%*KO*Avg*TB", "*")

        Dim i As Integer
        Dim sb As String

        For i = 0 To UBound(stemp)
            sb = "RB"

            ' Column 0 is written with its own style code, and every other header cell uses "RB".
            If i = 0 Then
                sb = "LBU"
            End If

            AddGridTB(g, stemp(i), New SolidColorBrush(glSkin.High), 0, i, sb, 16)
        Next

        Dim ii As Integer
        Dim p As c_PlayersDB
        Dim kk As Boolean
        Dim pp As String
        Dim t As Brush
        Dim sout As String
        Dim pv As Single
        Dim vv() As Single

        ' glSortNo is read from index 1, and row ii of the grid matches glSortNo(ii), leaving row
        ' 0 for the headers.
        For ii = 1 To UBound(glSortNo)
            g.RowDefinitions.Add(New RowDefinition())

            p = glPlayersDB(glSortNo(ii))
            kk = fInactive(p.GIn, p.GOut)
            pp = ""

            ' The file name is cName and sName, trimmed, joined by an underscore and stripped of
            ' periods; for example "A.J." and "Lee" look for "AJ_Lee.jpg". A match only adds a "+"
            ' to the displayed name.
            If System.IO.File.Exists(glGraphicsPath & "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(p.cName) & "_" & Trim(p.sName), ".", "") & ".jpg") Then
                pp = "+"
            End If

            t = New SolidColorBrush(glSkin.Fore)

            ' When fInactive reports the player inactive, the disabled colour replaces the normal
            ' foreground for every cell in the row.
            If kk = True Then
                t = New SolidColorBrush(glSkin.Disable)
            End If

            sout = ""
            sout = Trim(p.cName) & " " & Trim(p.sName) & fGetPYear(p.UID, mDraft) & pp

            AddGridTB(g, sout, t, ii, 0, "L")

            ' vv is resized for each player so ratio columns can look back at values already read
            ' for that player's row.
            ReDim vv(UBound(stemp))

            For i = 1 To UBound(stemp)
                ' The string holds two-digit RealStatsT indexes, one per column: column i takes
                ' the two characters starting at 1 + (i - 1) * 2, so i = 1 reads characters 1-2
                ' and i = 3 reads characters 5-6.
                pv = p.RealStatsT(Val(Mid("434255454456586059", (1 + ((i - 1) * 2)), 2)))
                vv(i) = pv
                sout = ""

                ' Column 8 shows the value read for column 8 divided by column 7's value; for
                ' example 1250 over 20 gives "62.5".
                If i = 8 Then
                    If vv(7) > 0 Then
                        sout = Format(vv(8) / vv(7), "#0.0")
                    Else
                        sout = "-"
                    End If
                ElseIf i = 3 Or i = 6 Then
                    sout = Format(pv * 100, "##0.0")
                Else
                    sout = Format(pv, "#,##0")
                End If

                ' Columns 7 to 9 are blanked whenever column 7 is zero. This also covers column 7
                ' itself and overrides the "-" set for column 8 just above.
                If i > 6 And vv(7) = 0 Then
                    sout = ""
                End If

                AddGridTB(g, sout, t, ii, i, "R")
            Next

            p = Nothing
        Next

        Return b
    End Function

    Function RosterRealP() As Border
        '====================================================================================================
        'Punters
        '====================================================================================================
        Dim b As Border
        b = GetRosterBorder()

        Dim g As Grid
        g = GetRosterRealGrid(15)
        g.RowDefinitions.Add(New RowDefinition())

        b.Child = g

        Dim ro As Integer
        ro = 7

        ' Position code 7 selects punters for glSortNo, as code 6 does for the kicker table.
        GetRosterPlayers(ro)

        Dim stemp() As String
        stemp = Split("PUNTERS*ATT*YDS*AVG*LG*BLK", "*")

        Dim i As Integer
        Dim sb As String

        For i = 0 To UBound(stemp)
            sb = "RB"

            If i = 0 Then
                sb = "LBU"
            End If

            AddGridTB(g, stemp(i), New SolidColorBrush(glSkin.High), 0, i, sb, 16)
        Next

        Dim ii As Integer
        Dim p As c_PlayersDB
        Dim kk As Boolean
        Dim pp As String
        Dim t As Brush
        Dim sout As String
        Dim pv As Single
        Dim vv() As Single

        For ii = 1 To UBound(glSortNo)
            g.RowDefinitions.Add(New RowDefinition())

            p = glPlayersDB(glSortNo(ii))
            kk = fInactive(p.GIn, p.GOut)
            pp = ""

            If System.IO.File.Exists(glGraphicsPath & "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(p.cName) & "_" & Trim(p.sName), ".", "") & ".jpg") Then
                pp = "+"
            End If

            t = New SolidColorBrush(glSkin.Fore)

            If kk = True Then
                t = New SolidColorBrush(glSkin.Disable)
            End If

            sout = ""
            sout = Trim(p.cName) & " " & Trim(p.sName) & fGetPYear(p.UID, mDraft) & pp

            AddGridTB(g, sout, t, ii, 0, "L")

            ReDim vv(UBound(stemp))

            For i = 1 To UBound(stemp)
                ' Same packed-index scheme as the kicker table: column i reads the two-digit
                ' RealStatsT index that starts at character 1 + (i - 1) * 2.
                pv = p.RealStatsT(Val(Mid("3334403536", (1 + ((i - 1) * 2)), 2)))
                vv(i) = pv
                sout = ""

                ' The average column divides yards by attempts, so 2100 over 50 gives "42.0"; zero
                ' attempts show "-" instead of dividing by zero.
                If i = 3 Then
                    If vv(1) > 0 Then
                        sout = Format(vv(2) / vv(1), "#0.0")
                    Else
                        sout = "-"
                    End If
                Else
                    sout = Format(pv, "#,##0")
                End If

                AddGridTB(g, sout, t, ii, i, "R")
            Next

            p = Nothing
        Next

        Return b
    End Function

    Function RosterQB() As Border
        Dim b As Border
        b = GetRosterBorder()

        Dim g As Grid
        g = GetRosterGrid(2)

        ' Columns 18 to 20 split one twenty-eighth of the season window width in a 6:2:2 ratio, so
        ' the rating, its flag and the sneak letter together take the width of one normal column.
        g.ColumnDefinitions(18).Width = New GridLength((glSeasonW.ActualWidth / 28) * (6 / 10))
        g.ColumnDefinitions(19).Width = New GridLength((glSeasonW.ActualWidth / 28) * (2 / 10))
        g.ColumnDefinitions(20).Width = New GridLength((glSeasonW.ActualWidth / 28) * (2 / 10))
        g.RowDefinitions.Add(New RowDefinition())

        b.Child = g

        GetRosterPlayers(1)

        Dim stemp() As String
        ' The "***" leaves empty captions at columns 19 and 20, which the "RAT" header at column
        ' 18 covers by spanning three columns.
        stemp = Split("AGE*INJ*IN*OUT*PV*QUARTERBACKS*ATTs*LPC*MLPC*MPC*MSPC*SPC*INT*HUR*SCR*SACK*RZP*RPG*RAT***SCR*LGR*WH*", "*")

        Dim i As Integer
        Dim sb As String

        Dim iw As Integer

        For i = 0 To UBound(stemp)
            sb = "CBU"
            iw = 1

            If i = 5 Then
                sb = "LBU"
            ElseIf i = 18 Then
                ' iw is the column span passed to AddGridTB; only the rating header widens.
                iw = 3
            End If

            AddGridTB(g, stemp(i), New SolidColorBrush(glSkin.High), 0, i, sb, 16, 1, iw)
        Next

        Dim ii As Integer
        Dim p As c_PlayersDB
        Dim kk As Boolean
        Dim pp As String
        Dim t As Brush
        Dim sout As String
        Dim r As Integer
        Dim ss As String
        Dim sc As String
        Dim sd As String
        Dim lc As String = ""
        Dim iChks As Integer

        For ii = 1 To UBound(glSortNo)
            g.RowDefinitions.Add(New RowDefinition())

            p = glPlayersDB(glSortNo(ii))
            kk = fInactive(p.GIn, p.GOut)
            pp = ""

            If System.IO.File.Exists(glGraphicsPath & "pictures\" & fGetPlayerDir() & "\" & Replace(Trim(p.cName) & "_" & Trim(p.sName), ".", "") & ".jpg") Then
                pp = "+"
            End If

            t = New SolidColorBrush(glSkin.Fore)

            If kk = True Then
                t = New SolidColorBrush(glSkin.Disable)
            End If

            ' Columns 0 to 23 are written for every player; unlike the header loop, this loop
            ' stops at 23.
            For r = 0 To 23
                '0 = age
                '1 = inj
                '2 = in
                '3 = out
                '4 = pv
                '5 = QUARTERBACKS
                '6 = ATTs
                '7 = LPC
                '8 = MLPC
                '9 = MPC
                '10 = MSPC
                '11 = SPC
                '12 = INT
                '13 = QB HUR
                '14 = Scramble Runs

                '15 = Sack
                '16 = RZP
                '17 = RPG
                '18 = rat
                '19 = rat flag
                '20 = Sneak
                '21 = QB runs
                '22 = LGR
                '23 = WH

                iChks = 0
                sout = ""
                ss = ""
                sc = "C"

                Select Case r
                    Case 0
                        If p.Age > 0 Then
                            sout = Format(p.Age, "")
                        End If
                    Case 1
                        If p.InjRat > 0 Then
                            sout = Format(p.InjRat, "")
                        End If

                        ' Columns 1, 5 and 6 also pass the player's glSortNo index as text,
                        ' together with a distinct iChks code; every other column passes an empty
                        ' ss and an iChks of 0.
                        ss = Format(glSortNo(ii), "")
                        iChks = 666
                    Case 2
                        If p.GIn > 0 Then
                            sout = Format(p.GIn, "")
                        End If
                    Case 3
                        If p.GOut > 0 Then
                            sout = Format(p.GOut, "")
                        End If
                    Case 4
                        ' PV is always written, even when it is zero, unlike the blank-when-zero
                        ' columns before it.
                        sout = Format(p.PV, "")
                    Case 5
                        sc = "L"
                        ss = Format(glSortNo(ii), "")
                        iChks = 3
                        sout = Trim(p.cName) & " " & Trim(p.sName) & fGetPYear(p.UID, mDraft) & pp
                    Case 6
                        sout = Format(p.QB.ATTS, "")
                        ss = Format(glSortNo(ii), "")
                        iChks = 77
                    Case 7 To 11
                        ' r runs from 7 to 11, so this reads PC(1) through PC(5).
                        sout = Format(Math.Round(p.QB.PC(r - 6), 1), "")
                    Case 12
                        sout = Format(Math.Round(p.QB.Intercept, 1), "")
                    Case 13
                        ' The base HUR is shown when no team is set (0 or 999), or while drafting
                        ' unless SingleTeamDoing is 1; otherwise fGetQBHUR adjusts it for
                        ' glGlobal.Team.
                        If glGlobal.Team = 0 Or glGlobal.Team = 999 Then
                            sout = Format(p.QB.BaseHUR, "")
                        Else
                            If glGlobal.Drafting = True And glGlobal.SingleTeamDoing <> 1 Then
                                sout = Format(p.QB.BaseHUR, "")
                            Else
                                sout = Format(fGetQBHUR(p.QB.BaseHUR, glGlobal.Team), "")
                            End If
                        End If
                    Case 14
                        sout = Format(p.QB.SCR, "")
                    Case 15
                        sout = Format(p.QB.Sack, "#0.0")
                    Case 16
                        sout = Format(p.QB.RZP, "#0.0")
                    Case 17
                        sout = Format(p.RB.RPG, "")

                        ' With RPGAdd set, the value is shown as a range ending at RPG; for
                        ' example RPG 4 becomes "3-4", and with RPGS also set it becomes "3-4s".
                        If p.RB.RPGAdd = 1 Then
                            sout = Format(p.RB.RPG - 1, "") & "-" & sout
                        End If

                        If p.RB.RPGS = 1 Then
                            sout += "s"
                        End If
                    Case 18
                        ' The rating only appears for players with RPG above zero, and "###.0"
                        ' drops a leading zero, so 0.5 prints as ".5".
                        If p.RB.RPG > 0 Then
                            If glGlobal.Drafting = True And glGlobal.SingleTeamDoing <> 1 Then
                                sout = Format(p.RB.BaseRat, "###.0")
                            Else
                                sout = Format(fGetRun(p.RB.BaseRat, glGlobal.Team), "###.0")
                            End If
                        End If

                        sc = "R"
                    Case 19
                        If p.RB.RPG > 0 Then
                            If p.RB.RatA = 1 Then
                                sout = "*"
                            End If
                        End If

                        sc = "L"
                    Case 20
                        If p.RB.RPG > 0 Then
                            ' The sneak value is turned into a lowercase letter: 1 gives "a" and 3
                            ' gives "c".
                            sout = LCase(Chr(p.QBRB.Sneak + 64))
                        End If

                        sc = "L"
                    Case 21
                        sout = Format(p.QBRB.Runs, "#0.0")
                    Case 22
                        sout = Format(p.RB.LGR, "")

                        If p.RB.LGRD = 1 Then
                            sout += "db"
                        End If
                    Case 23
                        If p.RB.WH > 0 Then
                            ' WH is shown as a lowercase letter, with 1 giving "a" and 2 giving
                            ' "b"; zero leaves the cell empty.
                            sout = Chr(p.RB.WH + 96)
                        End If
                End Select

                ' The order matters: when TeamFromGame is set, iChks is already 0 before the
                ' drafting check runs, so the name column never reaches 999 in that case.
                If glGlobal.TeamFromGame Then
                    iChks = 0
                End If

                If glGlobal.Drafting Then
                    ' While drafting, only the name column keeps a code, changed from 3 to 999;
                    ' the codes for columns 1 and 6 are dropped.
                    If iChks = 3 Then
                        iChks = 999
                    Else
                        iChks = 0
                    End If
                End If

                ' lc is passed as an empty string for every cell, since nothing in this function
                ' changes it.
                AddGridTB(g, sout, t, ii, r, sc, 16, 1, 1, ss, lc, iChks)
            Next

            p = Nothing
        Next

        Return b
    End Function

End Module
