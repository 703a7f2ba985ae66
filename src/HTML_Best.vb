''' <summary>
''' Builds the season-leader HTML pages: team stat leaders, individual leaders, the longest single
''' plays and the best single-game performances. Each public report routine first calls its
''' Show...Header partner, which opens a table and writes the title rows. It then walks a fixed
''' number of slots in a global table and closes the table with HTMLTABLEE. Label strings in
''' glTables carry stat indices and a format digit packed at their end, which the routines cut apart
''' with Left, Mid and Right. Rankings pass through the shared glSortNo array, filled by SortTeamsDB
''' or GetReport and read right after; game rows reset glGlobal.RTSGame to 0 before fLoad_GA brings
''' in that game's data.
''' </summary>
Module HTML_Best
    ''' <summary>
    ''' Writes one row per team statistic with the value and team(s) at each end of the ranking.
    ''' sOff picks glTStatsO or glTStatsD and must match the flag given to ShowBestTHeader, which
    ''' uses it to label the columns. Tied teams are named up to three, and a fourth tie replaces
    ''' the names with "4 or more teams".
    ''' </summary>
    Public Sub BestTeams(ByVal sOff As Boolean)

        Dim t As Integer
        Dim i As Integer
        Dim sTeam As String
        Dim sFormat As Integer

        Dim sTeamID As Single

        Dim sSort As Single
        Dim f As Integer
        Dim q As Integer
        Dim sFirst As Single
        Dim sSecond As Single
        Dim sTeamF As String
        Dim sTeamS As String
        Dim sValF As String
        Dim sValS As String

        Dim sNumT As Integer

        ' Opens the five-column table; every row written below must keep to that column count.
        ShowBestTHeader(sOff)

        t = 1
        ' Runs for slots 1 through 24 of glTables.BestTeams, so that table must hold at least 24
        ' entries.
        Do
            ' Each entry is a label, then a three-character stat index, then a one-digit format
            ' code; for example "Total Yards0121" gives label "Total Yards", stat 12 and format 1.
            sTeam = Left(glTables.BestTeams(t), Len(glTables.BestTeams(t)) - 4)
            sFormat = Val(Right(glTables.BestTeams(t), 1))
            sTeamID = Val(Mid(glTables.BestTeams(t), Len(sTeam) + 1, 3))

            ' SortTeamsDB ranks only the teams that pass its filters on this stat and leaves their
            ' team numbers in glSortNo from index 1 up.
            SortTeamsDB(sTeamID, sOff)                                  'sort glSortNo
            ' The bottom of the sort is its last entry, which is below the team count when fewer
            ' teams were sorted; the walk up from the bottom starts there.
            sNumT = UBound(glSortNo)

            sTeamF = ""
            sTeamS = ""
            If sOff = True Then
                ' sFirst and sSecond are the values at the two ends of the sort and fill the first
                ' and second value columns.
                sFirst = glTStatsO(sTeamID, glSortNo(1))
                sSecond = glTStatsO(sTeamID, glSortNo(sNumT))

                ' Only the first three ranked teams can be named; q falls below 3 when fewer teams
                ' were sorted, so the loop stays inside the array.
                q = UBound(glSortNo)
                If q > 3 Then q = 3
                ' Stops at the first team whose value differs from the top, so only an unbroken
                ' run of ties is joined with commas; with values 30, 30, 28 the text names two
                ' teams.
                For f = 1 To q
                    If glTStatsO(sTeamID, glSortNo(f)) = sFirst Then
                        If sTeamF <> "" Then sTeamF = sTeamF + ", "
                        sTeamF = sTeamF + fGetYearTeam((glSortNo(f)), False, False)
                    Else
                        Exit For
                    End If
                Next f
                ' A fourth team equal to the top replaces the list of names with the collapsed
                ' text.
                If UBound(glSortNo) > 3 Then
                    If glTStatsO(sTeamID, glSortNo(4)) = sFirst Then sTeamF = "4 or more teams"
                End If

                ' Steps down from the last entry through at most three entries; the bounds check
                ' skips indices that reach zero or below when two or fewer teams were sorted.
                For f = sNumT To sNumT - 2 Step -1
                    If f <= UBound(glSortNo) And f > 0 Then
                        If glTStatsO(sTeamID, glSortNo(f)) = sSecond Then
                            If sTeamS <> "" Then sTeamS = sTeamS + ", "
                            sTeamS = sTeamS + fGetYearTeam((glSortNo(f)), False, False)
                        Else
                            Exit For
                        End If
                    End If
                Next f
                ' The guard keeps sNumT - 3 at 1 or more; with exactly four teams it checks entry
                ' 1, so a four-way tie shows the collapsed text on both sides.
                If UBound(glSortNo) >= sNumT - 3 And sNumT - 3 > 0 Then
                    If glTStatsO(sTeamID, glSortNo(sNumT - 3)) = sSecond Then sTeamS = "4 or more teams"
                End If

            Else
                ' Same steps as the offensive branch, read from glTStatsD; SortTeamsDB may negate
                ' the defensive key for ordering, but the values shown here are the raw table
                ' values.
                sFirst = glTStatsD(sTeamID, glSortNo(1))
                sSecond = glTStatsD(sTeamID, glSortNo(sNumT))

                q = UBound(glSortNo)
                If q > 3 Then q = 3
                For f = 1 To q
                    If glTStatsD(sTeamID, glSortNo(f)) = sFirst Then
                        If sTeamF <> "" Then sTeamF = sTeamF + ", "
                        sTeamF = sTeamF + fGetYearTeam((glSortNo(f)), False, False)
                    Else
                        Exit For
                    End If
                Next f
                If UBound(glSortNo) > 3 Then
                    If glTStatsD(sTeamID, glSortNo(4)) = sFirst Then sTeamF = "4 or more teams"
                End If

                For f = sNumT To sNumT - 2 Step -1
                    If f <= UBound(glSortNo) And f > 0 Then
                        If glTStatsD(sTeamID, glSortNo(f)) = sSecond Then
                            If sTeamS <> "" Then sTeamS = sTeamS + ", "
                            sTeamS = sTeamS + fGetYearTeam((glSortNo(f)), False, False)
                        Else
                            Exit For
                        End If
                    End If
                Next f
                ' Because sNumT equals UBound(glSortNo), this test keeps sNumT - 3 at 1 or more,
                ' the same rule the offensive branch writes as two conditions.
                If UBound(glSortNo) > 3 Then
                    If glTStatsD(sTeamID, glSortNo(sNumT - 3)) = sSecond Then sTeamS = "4 or more teams"
                End If
            End If

            ' Format 1 prints one decimal, format 2 treats the value as a fraction and prints it
            ' times 100 with one decimal (0.456 shows as 45.6), and any other code prints a whole
            ' number with thousands separators; with the # pattern a value under 1 has no leading
            ' zero, so 0.5 prints as .5.
            If sFormat = 1 Then                                             'round sFirst & sSecond
                sValF = Format(sFirst, "#,###.0")
                sValS = Format(sSecond, "#,###.0")
            ElseIf sFormat = 2 Then
                sValF = Format(sFirst * 100, "#,###.0")
                sValS = Format(sSecond * 100, "#,###.0")
            Else
                sValF = Format(sFirst, "#,##0")
                sValS = Format(sSecond, "#,##0")
            End If

            ' Cells follow the header order: label, top value, top teams, bottom value, bottom
            ' teams.
            HTMLTRBody()
            HTMLPrint("<td align=left><B>" & sTeam & "</B></td>")
            HTMLTextR(sValF)
            HTMLTextL(sTeamF)
            HTMLTextR(sValS)
            HTMLTextL(sTeamS)

            HTMLTRE()
            t = t + 1
        Loop Until t > 24
        ' Closes the table that ShowBestTHeader opened.
        HTMLTABLEE()

    End Sub

    ''' <summary>
    ''' Rebuilds the shared sort from scratch: clears it, adds one key per qualifying team, then
    ''' sorts, leaving team numbers in glSortNo for the caller. sWhich is the stat row index into
    ''' glTStatsO or glTStatsD.
    ''' </summary>
    Public Sub SortTeamsDB(ByVal sWhich As Integer, ByVal sOff As Boolean, Optional ByVal sReverse As Boolean = False, Optional ByVal sGame As Boolean = False)

        ClearSort()

        Dim t As Integer
        Dim sSort As Single

        Dim sNumT As Integer
        ' Team slots run from 1 to Count - 1, so slot 0 is never ranked; in college play with
        ' FreeTeams above zero, only the first FreeTeams slots are ranked.
        sNumT = glTeamDB.Count - 1
        If (glUserOpt.College = True And glSeasonOpt.FreeTeams > 0) Then
            sNumT = glSeasonOpt.FreeTeams
        End If

        For t = 1 To sNumT
            ' With sGame set, a team is ranked only when its offensive stat 1 is above zero; a
            ' ConfFilter of 0 admits every conference, any other value only teams whose Conf
            ' equals it.
            If (sGame = False Or (sGame = True And glTStatsO(1, t) > 0)) And (glGlobal.ConfFilter = 0 Or glGlobal.ConfFilter = glTeamDB(t).Conf) Then
                If sOff = True Then
                    sSort = glTStatsO(sWhich, t)
                Else
                    ' Defensive values are negated before sorting except for the listed indices,
                    ' so the two groups rank in opposite directions of their raw values; 40 To 42
                    ' covers indices 40, 41 and 42.
                    Select Case sWhich
                        Case 15, 17, 19, 20, 40 To 42, 77            'low is good stats
                            sSort = glTStatsD(sWhich, t)
                        Case Else
                            sSort = -glTStatsD(sWhich, t)
                    End Select

                End If
                ' sReverse flips the sign of every key after that choice, inverting the whole
                ' order.
                If sReverse = True Then
                    sSort = -sSort
                End If
                AddSort(t, sSort, False)
            End If
        Next t

        ' glSortNo is ready for the caller only after this sort.
        SortIt()
    End Sub

    ''' <summary>
    ''' Opens the 800-pixel team table and writes a title row spanning five columns, then a row of
    ''' column headings. Offense labels the value columns Most then Fewest; defense swaps them to
    ''' Fewest then Most, in the column order BestTeams fills for the same flag.
    ''' </summary>
    Public Sub ShowBestTHeader(ByVal sOff As Boolean)
        Dim cHead As String
        ' The title joins the season year, the offense or defense side and the suffix from
        ' fGetStatTitle.
        cHead = glGlobal.Year & " Season Leaders - Team"
        If sOff = True Then
            cHead = cHead & " - Offense" & fGetStatTitle()
        Else
            cHead = cHead & " - Defense" & fGetStatTitle()
        End If


        HTMLPrint("<table class=sat cellpadding=2 width=800>")
        HTMLTRBlue()
        HTMLPrint("<td align=center colspan=5><FONT Size=4 color=" & glWhite & "><B>" & cHead & "</B></FONT></td>")
        HTMLTRE()

        HTMLTRBlue()
        If sOff = True Then
            HTMLPrint("<td align=left Width=200><FONT color=" & glWhite & "><B>Offense</B></FONT></td>")
            HTMLPrint("<td align=right Width=50><FONT color=" & glWhite & "><B>Most</B></FONT></td>")
            HTMLPrint("<td align=left Width=250><FONT color=" & glWhite & "><B>Team(s)</B></FONT></td>")
            HTMLPrint("<td align=right Width=50><FONT color=" & glWhite & "><B>Fewest</B></FONT></td>")
            HTMLPrint("<td align=left Width=250><FONT color=" & glWhite & "><B>Team(s)</B></FONT></td>")
        Else
            HTMLPrint("<td align=left Width=200><FONT color=" & glWhite & "><B>Defense</B></FONT></td>")
            HTMLPrint("<td align=right Width=50><FONT color=" & glWhite & "><B>Fewest</B></FONT></td>")
            HTMLPrint("<td align=left Width=250><FONT color=" & glWhite & "><B>Team(s)</B></FONT></td>")
            HTMLPrint("<td align=right Width=50><FONT color=" & glWhite & "><B>Most</B></FONT></td>")
            HTMLPrint("<td align=left Width=250><FONT color=" & glWhite & "><B>Team(s)</B></FONT></td>")
        End If
        HTMLTRE()

        HTMLTRE()
    End Sub

    ''' <summary>
    ''' Writes the individual-leaders table from the 52 slots of glTables.BestPlayers. Each slot is
    ''' either a section heading or a leader row, built by running a stored report through GetReport
    ''' and reading the top of its sort. Up to two tied players are named, and a third tie collapses
    ''' to "3 or more Players".
    ''' </summary>
    Public Sub BestPlayers()
        Dim t As Single
        Dim i As Integer
        Dim sPlayer As String
        Dim sFormat As Single

        Dim sTeamID As Single
        Dim sPlayerID As Single
        Dim sRPID As Single
        Dim sRSort As Single
        Dim n As Single

        ShowBestPHeader()
        t = 1

        Dim sName As String
        Dim sFSort As Single
        Dim sSSort As Single

        Dim sVal As String
        Dim sColor As Single

        ' Slots 1 through 52 are read, so the table must hold that many entries.
        Do
            ' Each entry ends with six characters: a two-digit report number, a three-digit stat
            ' column and a one-digit format code; for example "Pass Yards010150" gives label "Pass
            ' Yards", report 1, column 15 and format 0.
            sPlayer = Left(glTables.BestPlayers(t), Len(glTables.BestPlayers(t)) - 6)
            sFormat = Val(Right(glTables.BestPlayers(t), 1))
            sRPID = Val(Mid(glTables.BestPlayers(t), Len(sPlayer) + 1, 2))
            sRSort = Val(Mid(glTables.BestPlayers(t), Len(sPlayer) + 3, 3))

            ' A report number of 0 marks a heading row spanning the three columns instead of a
            ' stat.
            If sRPID = 0 Then
                HTMLTRBlue()
                HTMLPrint("<td align=left colspan=3><FONT color=" & glWhite & "><B>" & sPlayer & "</B></FONT></td>")
            Else
                ' A fresh c_Report is placed in the shared glReport before each GetReport call;
                ' the stored number is one-based, so stored 1 runs report ID 0.
                glReport = New c_Report
                glReport.ID = sRPID - 1
                ' Sort names the Data column the report ranks by, and the same column is read
                ' below for the value shown.
                glReport.Sort = sRSort
                GetReport()                                 'returns glSortNo() sorted for report

                ' An empty sort leaves the method at once, so no later slots are written.
                If UBound(glSortNo) = 0 Then Exit Sub

                sName = ""
                ' Data(0) of each ranked entry is the index into glUIDDB used for the name, year
                ' and team.
                sFSort = glPStats(glSortNo(1)).Data(sRSort)

                ' Only the first two ranked players can be named; the n <= UBound check covers a
                ' sort holding a single player.
                For n = 1 To 2
                    If n <= UBound(glSortNo) Then
                        If glPStats(glSortNo(n)).Data(sRSort) = sFSort Then
                            If sName <> "" Then sName = sName + ", "
                            sName = sName + Trim(glUIDDB(glPStats(glSortNo(n)).Data(0)).Name) & fGetPYear(glPStats(glSortNo(n)).Data(0), False)
                            sName = sName & " (" & fGetTeamP(glPStats(glSortNo(n)).Data(0)) & ")"

                        Else
                            Exit For
                        End If
                    End If
                Next n
                ' A third player equal to the top replaces the names with the collapsed text.
                If UBound(glSortNo) > 2 Then
                    If glPStats(glSortNo(3)).Data(sRSort) = sFSort Then sName = "3 or more Players"
                End If


                ' Same format codes as in BestTeams: 1 gives one decimal, 2 gives a fraction times
                ' 100, any other code gives a whole number.
                If sFormat = 1 Then
                    sVal = Format(sFSort, "#,###.0")
                ElseIf sFormat = 2 Then
                    sVal = Format(sFSort * 100, "#,###.0")
                Else
                    sVal = Format(sFSort, "#,##0")
                End If


                ' sColor starts at 0 and counts only leader rows, so heading rows leave the
                ' alternation alone and it carries on across sections.
                If sColor Mod 2 = 0 Then                      'alternate row color
                    HTMLTRBody()
                Else
                    HTMLTRBody2()
                End If

                ' A leader row has three cells (label, value and names), matching the three-column
                ' title.
                HTMLPrint("<td align=left><B>" & sPlayer & "</B></td>")
                HTMLPrint("<td align=right><B>" & sVal & "</B></td>")
                HTMLTextL(sName)
                HTMLTRE()
                sColor = sColor + 1


            End If

            t = t + 1
        Loop Until t > 52
        HTMLTRE()
        HTMLTABLEE()

    End Sub

    ''' <summary>
    ''' Opens the 600-pixel individual table with a single title row spanning its three columns.
    ''' </summary>
    Public Sub ShowBestPHeader()
        Dim cHead As String

        cHead = glGlobal.Year & " Season Leaders - Individual" & fGetStatTitle()

        HTMLPrint("<table class=sat cellpadding=2 width=600>")
        HTMLTRBlue()
        HTMLPrint("<td align=center colspan=3><FONT Size=4 color=" & glWhite & "><B>" & cHead & "</B></FONT></td>")
        HTMLTRE()

        HTMLTRE()
    End Sub

    ''' <summary>
    ''' Lists up to 20 long plays of the kind iRep selects, one row per slot in glBestPlays whose
    ''' game loads. Each row holds a linked matchup, the yards and a text naming the players. iRep
    ''' also picks the title in ShowBestPlaysHeader, which names kinds 1 to 7.
    ''' </summary>
    Public Sub BestPlays(ByVal iRep As Integer)
        Dim t As Integer

        Dim sTeam1 As String
        Dim sTeam2 As String

        ShowBestPlaysHeader(iRep)

        For t = 1 To 20
            With glBestPlays(t, iRep)

                Dim sName As String
                Dim sLink As String
                Dim sLinkD As String

                ' RTSGame is reset to 0 before every load. Both operands of And are evaluated, so
                ' fLoad_GA runs even for a slot whose game is 0, but a row is written only when
                ' the game number is positive and the load returns True.
                glGlobal.RTSGame = 0
                If .Game > 0 And fLoad_GA(.Game, True, 0) = True Then
                    sLink = fGetGame(.Game, True, False)
                    sLinkD = fGetGame(.Game, True, True)
                    ' .Team is 0 or 1 and picks one side of the scheduled game in t(); the
                    ' opposing side is t(1 - .Team).
                    sName = Trim(glTeamDB(glScheduleDB(.Game).t(.Team)).AKA)

                    ' Outside one-year play each team name gets an apostrophe and the last two
                    ' characters of its year from fGetYear, so a year of 1985 gives '85.
                    If glSeasonOpt.Year1 = True Then
                        sName = Trim(glTeamDB(glScheduleDB(.Game).t(.Team)).AKA)
                    Else
                        sName = Trim(glTeamDB(glScheduleDB(.Game).t(.Team)).AKA) & " '" & Right(fGetYear(glTeamDB(glScheduleDB(.Game).t(.Team)).Year, -1), 2)
                    End If
                    ' Side 0 is written "at" the opponent and side 1 "vs" the opponent.
                    If .Team = 0 Then
                        sName = sName & " at "
                    Else
                        sName = sName & " vs "
                    End If

                    If glSeasonOpt.Year1 = True Then                 '1Year
                        sName = sName & Trim(glTeamDB(glScheduleDB(.Game).t((1 - .Team))).AKA)
                    Else
                        sName = sName & Trim(glTeamDB(glScheduleDB(.Game).t((1 - .Team))).AKA) & " '" & Right(fGetYear(glTeamDB(glScheduleDB(.Game).t((1 - .Team))).Year, -1), 2)

                    End If


                    HTMLTR()
                    ' The first link from fGetGame is preferred and the second is used only when
                    ' the first is empty; with neither, the matchup is plain text.
                    If sLink = "" And sLinkD = "" Then
                        HTMLPrint("<td align=left><FONT color=" & glBlack & ">" & sName & "</FONT></td>")
                    ElseIf sLink <> "" Then
                        HTMLPrint("<TD align=left><FONT color=" & glBlack & "><A Href=" & sLink & ">" & sName & "</A></FONT></td>")
                    Else
                        HTMLPrint("<TD align=left><FONT color=" & glBlack & "><A Href=" & sLinkD & ">" & sName & "</A></FONT></td>")
                    End If

                    HTMLPrint("<td align=right><FONT color=" & glBlack & ">" & Format(.Yds, "") & "</FONT></td>")

                    HTMLPrint("<td align=right><FONT color=" & glBlack & ">Yds.</FONT></td>")

                    ' For passes the text joins the passer, a word for the pass length and the
                    ' receiver, and lengths outside 4 to 10 add no word. Any other kind names only
                    ' .Player. A set TD flag appends (TD) in both cases.
                    Select Case iRep
                        Case 1                                      'passing
                            sName = Trim(glUIDDB(.QB).cName) & " " & Trim(glUIDDB(.QB).sName) & fGetPYear(.QB, False)

                            Select Case .PassLength
                                Case 4                                       'screen pass
                                    sName = sName & " screen "

                                Case 5
                                    sName = sName & " flare "

                                Case 6
                                    sName = sName & " quick toss "

                                Case 7
                                    sName = sName & " medium short "
                                Case 8
                                    sName = sName & " medium "
                                Case 9
                                    sName = sName & " medium long "
                                Case 10
                                    sName = sName & " long "

                            End Select
                            sName = sName & "to "
                            sName = sName & Trim(glUIDDB(.Player).cName) & " " & Trim(glUIDDB(.Player).sName) & fGetPYear(.Player, False)

                            If .TD = True Then sName = sName & " (TD)"
                        Case Else

                            sName = Trim(glUIDDB(.Player).cName) & " " & Trim(glUIDDB(.Player).sName) & fGetPYear(.Player, False)
                            If .TD = True Then sName = sName & " (TD)"
                    End Select
                    HTMLTextL(sName)

                    HTMLTRE()
                End If
            End With

        Next t
        ' Closes the table from ShowBestPlaysHeader; slots that fail the load test leave no row,
        ' so it can hold fewer than 20.
        HTMLTABLEE()

    End Sub

    ''' <summary>
    ''' Opens a three-column table and writes a title for iRep 1 to 7; any other value leaves only
    ''' the fGetStatTitle suffix as the title.
    ''' </summary>
    Public Sub ShowBestPlaysHeader(ByVal iRep As Integer)
        Dim cHead As String

        cHead = ""
        Select Case iRep
            Case 1
                cHead = "Best Passes"
            Case 2
                cHead = "Best Rushes"
            Case 3
                cHead = "Best Field Goals"
            Case 4
                cHead = "Best Punts"
            Case 5
                cHead = "Best Kickoff Returns"
            Case 6
                cHead = "Best Punt Returns"
            Case 7
                cHead = "Best Interception Returns"
        End Select
        cHead = cHead & fGetStatTitle()

        HTMLPrint("<table class=sat cellpadding=2>")
        HTMLTRBlue()
        HTMLPrint("<td align=center colspan=3><FONT color=" & glWhite & "><B>" & cHead & "</B></FONT></td>")
        HTMLTRE()
    End Sub

    ''' <summary>
    ''' Writes up to ten best single-game rows for report iRep from glBestGames, after
    ''' ShowBestHeader writes the matching headings. Reports 1 to 3 show a game and its total in
    ''' points. Reports above 3 show one player's game line, with columns chosen by the codes stored
    ''' in glTables.BestGames.
    ''' </summary>
    Public Sub BestGames(ByVal iRep As Integer)
        Dim i As Integer
        Dim sGame As String
        Dim w1 As String
        Dim w2 As String
        Dim c As Integer
        Dim f As Integer
        Dim r As String
        Dim sType As Integer
        Dim sPID As Integer
        Dim sName As String
        Dim sFormat As Integer
        Dim sCol As Integer

        ' The loop runs once, with sType equal to iRep.
        For sType = iRep To iRep
            ShowBestHeader(sType)

            For i = 1 To 10
                With glBestGames(i, sType)

                    glGlobal.RTSGame = 0
                    If .Game > 0 And fLoad_GA(.Game, True, 0) = True Then
                        w1 = fGetGame(.Game, True, False)
                        w2 = fGetGame(.Game, True, True)

                        ' Report 1 names the game from the side stored in .id, with "at" for side
                        ' 0 and "vs" otherwise; reports 2 and 3 always write side 0 at side 1.
                        Select Case iRep
                            Case 1, 2, 3
                                If iRep = 1 Then
                                    If glSeasonOpt.Year1 = True Then
                                        sName = Trim(glTeamDB(glScheduleDB(.Game).t(.id)).AKA)
                                    Else
                                        sName = Trim(glTeamDB(glScheduleDB(.Game).t(.id)).AKA) & " '" & Right(fGetYear(glTeamDB(glScheduleDB(.Game).t(.id)).Year, -1), 2)
                                    End If

                                    If .id = 0 Then
                                        sName = sName & " at "
                                    Else
                                        sName = sName & " vs "

                                    End If
                                    If glSeasonOpt.Year1 = True Then
                                        sName = sName & Trim(glTeamDB(glScheduleDB(.Game).t(1 - .id)).AKA)
                                    Else
                                        sName = sName & Trim(glTeamDB(glScheduleDB(.Game).t(1 - .id)).AKA) & " '" & Right(fGetYear(glTeamDB(glScheduleDB(.Game).t(1 - .id)).Year, -1), 2)
                                    End If
                                Else
                                    If glSeasonOpt.Year1 = True Then
                                        sName = Trim(glTeamDB(glScheduleDB(.Game).t(0)).AKA)
                                    Else
                                        sName = Trim(glTeamDB(glScheduleDB(.Game).t(0)).AKA) & " '" & Right(fGetYear(glTeamDB(glScheduleDB(.Game).t(0)).Year, -1), 2)
                                    End If

                                    sName = sName & " at "
                                    If glSeasonOpt.Year1 = True Then
                                        sName = sName & Trim(glTeamDB(glScheduleDB(.Game).t(1)).AKA)
                                    Else
                                        sName = sName & Trim(glTeamDB(glScheduleDB(.Game).t(1)).AKA) & " '" & Right(fGetYear(glTeamDB(glScheduleDB(.Game).t(1)).Year, -1), 2)
                                    End If
                                End If


                                HTMLTR()


                                If w1 = "" And w2 = "" Then
                                    HTMLPrint("<td align=left><FONT color=" & glBlack & ">" & sName & "</FONT></td>")
                                Else
                                    If w1 <> "" Then
                                        HTMLPrint("<TD align=left><FONT color=" & glBlack & "><A Href=" & w1 & ">" & sName & "</A></FONT></td>")
                                    Else
                                        HTMLPrint("<TD align=left><FONT color=" & glBlack & "><A Href=" & w2 & ">" & sName & "</A></FONT></td>")
                                    End If
                                End If


                                ' The total is followed by a "Pts." cell, giving the three columns
                                ' the header spans.
                                HTMLPrint("<td align=right><FONT color=" & glBlack & ">" & Format(.Total, "") & "</FONT></td>")

                                HTMLPrint("<td align=right><FONT color=" & glBlack & ">" & "Pts." & "</FONT></td>")
                        End Select

                        ' Above 3 the row starts instead with the player and the player's matchup,
                        ' then one cell per configured column.
                        If iRep > 3 Then        'show top players
                            Dim sF As Integer

                            ' The search starts at entry 2 of the loaded game's stat list and
                            ' takes the first entry whose Data(0) equals the player id stored in
                            ' .id.
                            With glGA(0)
                                For f = 2 To .GAStats.Count - 1
                                    If .GAStats(f).Data(0) = glBestGames(i, sType).id Then
                                        sF = f
                                        Exit For
                                    End If

                                Next f
                            End With

                            sName = Trim(glUIDDB(glGA(glGlobal.RTSGame).GAStats(sF).Data(0)).cName) & " " & Trim(glUIDDB(glGA(glGlobal.RTSGame).GAStats(sF).Data(0)).sName) & _
                                    fGetPYear(glGA(glGlobal.RTSGame).GAStats(sF).Data(0), False)

                            HTMLTR()
                            HTMLPrint("<td align=left width=150><FONT color=" & glBlack & ">" & sName & "</FONT></td>")


                            ' Data(1) of the player's entry is the side, 0 or 1, used like .Team
                            ' in BestPlays to name the team and its opponent.
                            If glSeasonOpt.Year1 = True Then
                                sName = Trim(glTeamDB(glScheduleDB(.Game).t(glGA(glGlobal.RTSGame).GAStats(sF).Data(1))).AKA)
                            Else
                                sName = Trim(glTeamDB(glScheduleDB(.Game).t(glGA(glGlobal.RTSGame).GAStats(sF).Data(1))).AKA) & " '" & Right(fGetYear(glTeamDB(glScheduleDB(.Game).t(glGA(glGlobal.RTSGame).GAStats(sF).Data(1))).Year, -1), 2)
                            End If
                            If glGA(glGlobal.RTSGame).GAStats(sF).Data(1) = 0 Then
                                sName = sName & " at "
                            Else
                                sName = sName & " vs "
                            End If

                            If glSeasonOpt.Year1 = True Then
                                sName = sName & Trim(glTeamDB(glScheduleDB(.Game).t(1 - glGA(glGlobal.RTSGame).GAStats(sF).Data(1))).AKA)
                            Else
                                sName = sName & Trim(glTeamDB(glScheduleDB(.Game).t(1 - glGA(glGlobal.RTSGame).GAStats(sF).Data(1))).AKA) & " '" & Right(fGetYear(glTeamDB(glScheduleDB(.Game).t(1 - glGA(glGlobal.RTSGame).GAStats(sF).Data(1))).Year, -1), 2)
                            End If


                            ' Only the first game link is used in this cell.
                            If w1 = "" Then
                                HTMLPrint("<td align=left width=150><FONT color=" & glBlack & ">" & sName & "</FONT></td>")
                            Else
                                HTMLPrint("<TD align=left width=150><FONT color=" & glBlack & "><A Href=" & w1 & ">" & sName & "</A></FONT></td>")
                            End If

                            Dim sF2 As Integer
                            ' Each report owns five consecutive glTables.BestGames entries
                            ' starting at 1 + (iRep - 1) * 5: the title, two header lines, the
                            ' column codes and a string whose length is the column count; for
                            ' report 4 these are entries 16 to 20.
                            sF2 = Len(glTables.BestGames(5 + (iRep - 1) * 5))

                            For f = 1 To sF2
                                sGame = ""
                                ' Codes are read three characters at a time, so column 2 takes
                                ' characters 4 to 6; a negative code asks for a derived value, any
                                ' other code is a Data index shown as it is.
                                sCol = CInt(Val(Mid(glTables.BestGames(4 + (iRep - 1) * 5), 1 + (f - 1) * 3, 3)))
                                Select Case sCol
                                    Case -1                              'rush att/yards
                                        ' Shows Data(49), a slash, then Data(48); values 120 and
                                        ' 20 give 120/20.
                                        sGame = Format(glGA(glGlobal.RTSGame).GAStats(sF).Data(49), "") & "/" & Format(glGA(glGlobal.RTSGame).GAStats(sF).Data(48), "")
                                    Case -2
                                        sGame = Format(glGA(glGlobal.RTSGame).GAStats(sF).Data(37), "") & "/" & Format(glGA(glGlobal.RTSGame).GAStats(sF).Data(36), "")
                                    Case -3
                                        ' Sums the seven listed counts and multiplies by 6, then
                                        ' adds Data(37) times 3, Data(49) once and Data(26) times
                                        ' 2; with a group sum of 2, Data(37) 1, Data(49) 50 and
                                        ' Data(26) 1, the cell shows 12 + 3 + 50 + 2 = 67.
                                        sFormat = glGA(glGlobal.RTSGame).GAStats(sF).Data(13)        'pass yds
                                        sFormat = sFormat + glGA(glGlobal.RTSGame).GAStats(sF).Data(19)      'reception yds
                                        sFormat = sFormat + glGA(glGlobal.RTSGame).GAStats(sF).Data(22)       'punt ret
                                        sFormat = sFormat + glGA(glGlobal.RTSGame).GAStats(sF).Data(27)       'kick ret
                                        sFormat = sFormat + glGA(glGlobal.RTSGame).GAStats(sF).Data(61)       'int's
                                        sFormat = sFormat + glGA(glGlobal.RTSGame).GAStats(sF).Data(65)       'misc
                                        sFormat = sFormat + glGA(glGlobal.RTSGame).GAStats(sF).Data(81)       'fum rec

                                        sFormat = sFormat * 6

                                        sFormat = sFormat + glGA(glGlobal.RTSGame).GAStats(sF).Data(37) * 3   'rush TD
                                        sFormat = sFormat + glGA(glGlobal.RTSGame).GAStats(sF).Data(49)       'rush Yds
                                        sFormat = sFormat + glGA(glGlobal.RTSGame).GAStats(sF).Data(26) * 2   '2 Pnt

                                        sGame = Format(sFormat, "")
                                    Case -4
                                        ' Plain sum of the five listed counts, with no weighting.
                                        sFormat = 0
                                        sFormat = sFormat + glGA(glGlobal.RTSGame).GAStats(sF).Data(19)       'reception yds
                                        sFormat = sFormat + glGA(glGlobal.RTSGame).GAStats(sF).Data(22)       'punt ret
                                        sFormat = sFormat + glGA(glGlobal.RTSGame).GAStats(sF).Data(27)       'kick ret
                                        sFormat = sFormat + glGA(glGlobal.RTSGame).GAStats(sF).Data(61)       'int's
                                        sFormat = sFormat + glGA(glGlobal.RTSGame).GAStats(sF).Data(65)       'misc

                                        sGame = Format(sFormat, "")
                                    Case -5
                                        ' Codes -5 to -13 each divide one Data index by another
                                        ' and print one decimal, leaving the cell empty when the
                                        ' divisor is 0; for -6, 450 over 10 shows 45.0.
                                        If glGA(glGlobal.RTSGame).GAStats(sF).Data(10) = 0 Then
                                            sGame = ""
                                        Else
                                            sGame = Format(glGA(glGlobal.RTSGame).GAStats(sF).Data(11) / glGA(glGlobal.RTSGame).GAStats(sF).Data(10), "##0.0")                'fg pct
                                        End If

                                    Case -6
                                        If glGA(glGlobal.RTSGame).GAStats(sF).Data(78) = 0 Then
                                            sGame = ""
                                        Else
                                            sGame = Format(glGA(glGlobal.RTSGame).GAStats(sF).Data(79) / glGA(glGlobal.RTSGame).GAStats(sF).Data(78), "##0.0")    'avg punt yds
                                        End If

                                    Case -7
                                        If glGA(glGlobal.RTSGame).GAStats(sF).Data(20) = 0 Then
                                            sGame = ""
                                        Else
                                            sGame = Format(glGA(glGlobal.RTSGame).GAStats(sF).Data(21) / glGA(glGlobal.RTSGame).GAStats(sF).Data(20), "##0.0")    'avg punt ret yds
                                        End If
                                    Case -8
                                        If glGA(glGlobal.RTSGame).GAStats(sF).Data(24) = 0 Then
                                            sGame = ""
                                        Else
                                            sGame = Format(glGA(glGlobal.RTSGame).GAStats(sF).Data(25) / glGA(glGlobal.RTSGame).GAStats(sF).Data(24), "##0.0")    'avg kick ret yds
                                        End If
                                    Case -9
                                        If glGA(glGlobal.RTSGame).GAStats(sF).Data(36) = 0 Then
                                            sGame = ""
                                        Else
                                            ' This column is scaled by 100, and the other
                                            ' ratios are not. So 3 of 4 shows 75.0
                                            ' here but 0.8 in the -5 column.
                                            sGame = Format(glGA(glGlobal.RTSGame).GAStats(sF).Data(37) / glGA(glGlobal.RTSGame).GAStats(sF).Data(36) * 100, "##0.0")    'rush pct
                                        End If
                                    Case -10
                                        If glGA(glGlobal.RTSGame).GAStats(sF).Data(48) = 0 Then
                                            sGame = ""
                                        Else
                                            sGame = Format(glGA(glGlobal.RTSGame).GAStats(sF).Data(49) / glGA(glGlobal.RTSGame).GAStats(sF).Data(48), "##0.0")    'avg rush yds
                                        End If
                                    Case -11
                                        If glGA(glGlobal.RTSGame).GAStats(sF).Data(68) = 0 Then
                                            sGame = ""
                                        Else
                                            sGame = Format(glGA(glGlobal.RTSGame).GAStats(sF).Data(69) / glGA(glGlobal.RTSGame).GAStats(sF).Data(68), "##0.0")        'avg rec yds
                                        End If
                                    Case -12
                                        If glGA(glGlobal.RTSGame).GAStats(sF).Data(59) = 0 Then
                                            sGame = ""
                                        Else
                                            sGame = Format(glGA(glGlobal.RTSGame).GAStats(sF).Data(60) / glGA(glGlobal.RTSGame).GAStats(sF).Data(59), "##0.0")        'int yards
                                        End If
                                    Case -13
                                        If glGA(glGlobal.RTSGame).GAStats(sF).Data(63) = 0 Then
                                            sGame = ""
                                        Else
                                            sGame = Format(glGA(glGlobal.RTSGame).GAStats(sF).Data(64) / glGA(glGlobal.RTSGame).GAStats(sF).Data(63), "##0.0")        'avg fum rec
                                        End If
                                    ' Codes of 0 or above index Data directly.
                                    Case Else
                                        sGame = Format(glGA(glGlobal.RTSGame).GAStats(sF).Data(sCol), "")

                                End Select
                                ' Every code writes exactly one right-aligned cell, so the row
                                ' width matches the header's column count.
                                HTMLTextR(sGame)
                            Next f


                        End If

                        HTMLTRE()
                    End If
                End With


            Next i
        Next sType
        HTMLTRE()
        HTMLTABLEE()

    End Sub

    ''' <summary>
    ''' Writes the headings for a best-games table and leaves the table open for BestGames. Reports
    ''' 1 to 3 get one three-column title row. Later reports get two heading rows whose column
    ''' labels come from the report's second and third entries.
    ''' </summary>
    Public Sub ShowBestHeader(ByVal iRep As Integer)

        Dim cHead As String
        Dim aList() As String
        Dim sM As Integer

        cHead = glTables.BestGames(1 + (iRep - 1) * 5) & fGetStatTitle()

        HTMLPrint("<table class=sat cellpadding=2>")
        If iRep < 4 Then
            HTMLTRBlue()
            ' The title is the text after the first hyphen, trimmed, so "Game - Most Points" gives
            ' "Most Points"; with no hyphen InStr returns 0 and the whole string is kept.
            cHead = Trim(glTables.BestGames(1 + (iRep - 1) * 5))
            cHead = Trim(Right(cHead, Len(cHead) - InStr(cHead, "-")))

            HTMLPrint("<td align=center colspan=3><FONT color=" & glWhite & "><B>" & cHead & "</B></FONT></td>")
            HTMLTRE()

        End If

        If iRep < 4 Then Exit Sub

        ' The first row puts two blank cells over the name columns and the second puts the report
        ' title across both; each row then gets one label per column.
        For sM = 1 To 2
            ' Labels are separated by "*", so "Att*Yds" gives Att and Yds; each list must hold at
            ' least as many pieces as the column count, since aList(f - 1) is read for every
            ' column.
            aList = Split(glTables.BestGames(1 + sM + (iRep - 1) * 5), "*")
            HTMLTR()
            If sM = 2 Then
                cHead = Trim(glTables.BestGames(1 + (iRep - 1) * 5))
                cHead = Trim(Right(cHead, Len(cHead) - InStr(cHead, "-")))
                HTMLPrint("<td colspan=2 BGCOLOR=" & glBlue & "  align=left width=320>" & glFontW & "<B>" & cHead & "</B></FONT></td>")
            Else
                HTMLBlankR(2)
            End If

            Dim f As Integer
            For f = 1 To Len(glTables.BestGames(5 + (iRep - 1) * 5))
                If Trim(aList(f - 1)) <> "" Then
                    HTMLPrint("<td BGCOLOR=" & glBlue & " align=right width=45><FONT color=" & glWhite & "><B>" & aList(f - 1) & "</B></FONT></td>")
                Else
                    HTMLBlankR(1)
                End If

            Next

            HTMLTRE()
        Next sM

    End Sub


End Module
