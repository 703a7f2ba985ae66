' Writes two static HTML pages for the current season into the user's HTML folder: a week-by-week
' schedule with box scores, and a playoff bracket. HTMLSchedule opens the file, prints a row of
' anchor links, then calls ShowHTMLScheduleDB once per week. ShowHTMLScheduleDB finds that week's
' games, computes the week's stat leaders, prints the header through HTMLGameHeader and each game
' through HTMLScreenScheduleDB. HTMLBracket traces the games in glScheduleDB back from the final
' to fill a slot grid, then draws it with PutTeamB. Every page goes through the shared
' glGlobal.htmlFS/htmlSW writer, which must be opened before any HTMLPrint call and released by
' CloseHTMLFile.
Imports System.IO

Module HTML_Schedule
    Public Sub HTMLSchedule()
        Dim team_wk, i, j, sSku, sSkw As Integer
        Dim title, sPosName As String

        title = "schedule"
        title = LCase(Replace(title, " ", "_"))
        Call CheckHTML()
        ' FileMode.Create overwrites any existing schedule.html for this year. CheckHTML runs
        ' first so the folder checks it makes are done before the stream is opened.
        glGlobal.htmlFS = New FileStream(glUserPath & fGetHTMLDir() & glGlobal.Year & "\" & title & ".html", FileMode.Create)
        glGlobal.htmlSW = New StreamWriter(glGlobal.htmlFS)

        ' The title variable is reused: the file name is already fixed, so from here on it holds
        ' the display title.
        title = Trim(glGlobal.Year) & " Schedule" & fGetStatTitle()

        Call HTMLPrint("<html>")
        Call HTMLPrint("<head>")
        Call HTMLPrint("<title>" & title & "</title>")
        Call HTMLPrint("</head>")
        Call HTMLPrint("<link rel=""stylesheet"" type=""text/css"" href=""SAT.css"">")
        Call HTMLPrint("<body bgcolor=""#ffffff"" LINK=" & glBlue & " ALINK=" & glBlue & " VLINK=" & glBlue & ">")
        Call HTMLPrint("<H3 align=center>" & title & "</H3>")

        Call HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")

        Call HTMLPrint("<TR><A Name=top></A>")

        ' The last schedule entry's Week is taken as the final week, so the loops below assume
        ' glScheduleDB is ordered by week.
        team_wk = glScheduleDB(glScheduleDB.Count - 1).Week
        ' The anchors built here must match the names that ShowHTMLScheduleDB writes: lowercase
        ' round names with spaces turned into underscores for playoffs, "wk" plus the number
        ' otherwise. If one side changes, the links stop resolving.
        If glSeasonOpt.Playoff = True Then
            'Playoffs
            sSku = fSetSP()
            sSkw = team_wk
            For i = sSku To sSkw
                If glSeasonOpt.Tourney = True Then
                    title = fGetRound(i)
                Else
                    ' Only rounds 1 to 5 have a case. For any other i, title keeps the value from
                    ' the previous pass.
                    Select Case i
                        Case 1
                            title = Trim(glSeasonOpt.Playoff_Round(1))
                        Case 2
                            title = Trim(glSeasonOpt.Playoff_Round(2))
                        Case 3
                            title = Trim(glSeasonOpt.Playoff_Round(3))
                        Case 4
                            title = Trim(glSeasonOpt.Playoff_Round(4))
                        Case 5
                            title = Trim(glSeasonOpt.Playoff_Round(5))
                    End Select
                End If
                Call HTMLPrint("<td align=center><A HREF=#" & LCase(Replace(title, " ", "_")) & ">" & title & "</A></td>")
            Next
        Else
            For i = 1 To team_wk
                Call HTMLPrint("<TD align=center><A HREF=""#wk" & Format(i) & """>Wk " & Format(i) & "</A></TD>")
            Next
        End If

        Call HTMLPrint("</TR>")
        Call HTMLPrint("</Table>")
        ' Screen ID 0 selects the passing, rushing and receiving columns for every week on this
        ' page.
        For i = 1 To glScheduleDB(glScheduleDB.Count - 1).Week
            Call ShowHTMLScheduleDB(i, 0)
        Next
        Call HTMLPrint("</body>")
        Call HTMLPrint("</html>")
        Call CloseHTMLFile()

    End Sub
    ''' <summary>
    ''' Returns the Week of the first entry among indexes 1 to 31 that has either team set, or 0 if
    ''' none does. It scans fixed indexes, so glScheduleDB needs at least 32 entries.
    ''' </summary>
    Function fSetSP() As Integer
        Dim tsSkw As Integer

        tsSkw = 0
        For i = 1 To 31
            If glScheduleDB(i).t(0) > 0 Or glScheduleDB(i).t(1) > 0 Then
                tsSkw = glScheduleDB(i).Week
                Exit For
            End If
        Next

        Return tsSkw
    End Function
    Public Sub ShowHTMLScheduleDB(ByVal sWeek As Integer, ByVal sScreenID As Integer)
        Dim i, sStart, sEnd, sWk, k, sY As Integer
        Dim txt, teamID As String
        Dim sAny As Boolean
        Dim sQB(9), w As Integer

        sStart = 0
        sEnd = 0
        ' Finds the contiguous run of entries for sWeek, starting at index 1. sStart is the first
        ' match. sEnd is set at the first later entry whose week differs.
        For i = 1 To glScheduleDB.Count - 1
            If glScheduleDB(i).Week = sWeek Then
                If sStart = 0 Then sStart = i
            End If
            If glScheduleDB(i).Week <> sWeek Then
                If sStart > 0 Then
                    'End of this week
                    sEnd = i - 1
                    Exit For
                End If
            End If
        Next
        ' If the run goes to the end, the loop exits with i = Count, so sEnd becomes Count - 1,
        ' the last entry.
        If sEnd = 0 Then sEnd = i - 1
        If glSeasonOpt.Playoff = True Then
            If glSeasonOpt.Tourney = True Then
                'Tournament Round Desc
                If glTeamDB.Count - 1 > 32 Then
                    txt = fGetRound(glScheduleDB(sStart).Week)
                    sWk = glScheduleDB(sStart).Week
                Else
                    txt = fGetRound(sWeek)
                    sWk = sWeek
                End If
            Else
                txt = Trim(glSeasonOpt.Playoff_Round(sWeek))
                sWk = sWeek
            End If
        Else
            ' As in the playoff branch, large leagues and HTH seasons take the heading from the
            ' first game's stored Week.
            If glTeamDB.Count - 1 > 32 Or glSeasonOpt.HTH Then
                txt = "Week " & Format(glScheduleDB(sStart).Week)
                sWk = glScheduleDB(sStart).Week
            Else
                txt = "Week " & Format(sWeek)
                sWk = sWeek
            End If
        End If

        Call HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")
        Call HTMLTRBlue()
        If glSeasonOpt.Playoff = False Then
            ' These anchor names are the targets of the link row that HTMLSchedule prints.
            Call HTMLPrint("<td align=center><FONT Size=3 color=" & glWhite & "><B><A Name=wk" & Format(sWeek) & ">" & txt & "</A></B></FONT></td>")
        Else
            Call HTMLPrint("<td align=center><FONT Size=3 color=" & glWhite & "><B><A Name=" & LCase(Replace(txt, " ", "_")) & ">" & glGlobal.Year & " " & txt & "</A></B></FONT></td>")
        End If
        Call HTMLTRE()
        Call HTMLTABLEE()

        Call HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")
        Call HTMLTR()

        'Find Hi Total
        'MVP
        For i = sStart To sEnd
            If glScheduleDB(i).Archived = True Then
                For j = 0 To 1
                    If glScheduleDB(i).QB(j).Yds > sQB(1) Then sQB(1) = glScheduleDB(i).QB(j).Yds
                    If glScheduleDB(i).RB(j).Yds > sQB(2) Then sQB(2) = glScheduleDB(i).RB(j).Yds
                    If glScheduleDB(i).WR(j).Yds > sQB(3) Then sQB(3) = glScheduleDB(i).WR(j).Yds
                    If glScheduleDB(i).Def(j).Total > sQB(4) Then sQB(4) = glScheduleDB(i).Def(j).Total
                    If glScheduleDB(i).Def(j).Ints > sQB(5) Then sQB(5) = glScheduleDB(i).Def(j).Ints
                    If glScheduleDB(i).Def(j).Sacks > sQB(6) Then sQB(6) = glScheduleDB(i).Def(j).Sacks
                    If glScheduleDB(i).sT(j).Pts > sQB(7) Then sQB(7) = glScheduleDB(i).sT(j).Pts
                    If glScheduleDB(i).sT(j).YdsKR > sQB(8) Then sQB(8) = glScheduleDB(i).sT(j).YdsKR
                    If glScheduleDB(i).sT(j).YdsPR > sQB(9) Then sQB(9) = glScheduleDB(i).sT(j).YdsPR
                Next
            End If
        Next
        ' The header must come before the game rows because it opens the column row that they line
        ' up under.
        Call HTMLGameHeader(sY, sScreenID, sWeek, sWk)

        ' k counts only games with at least one team. It drives the white/grey row striping in
        ' HTMLScreenScheduleDB.
        k = 0
        ' w and sAny remember the previous printed game's Day and Night values. sAny is reused
        ' here as the previous Night flag. A game shows its date cell only when either value
        ' changes. Starting w at -1 makes the first game differ unless its Day is -1.
        w = -1
        sAny = False
        For i = sStart To sEnd
            If glScheduleDB(i).t(0) > 0 Or glScheduleDB(i).t(1) > 0 Then
                k = k + 1
                'Html Game Detail
                HTMLScreenScheduleDB(i, k, sQB(1), sQB(2), sQB(3), sQB(4), sQB(5), sQB(6), sQB(7), sQB(8), sQB(9), (glScheduleDB(i).Day <> w Or glScheduleDB(i).Night <> sAny), sScreenID)
                w = glScheduleDB(i).Day
                sAny = glScheduleDB(i).Night
            End If
        Next
        Call HTMLTABLEE()


    End Sub
    Public Sub HTMLGameHeader(ByVal sY As Integer, ByVal sScreenID As Integer, ByVal sWeek As Integer, ByVal sMVPWeek As Integer)
        Dim mWid, sWid() As String
        Dim st As String
        Dim t1, c As Integer

        ' A zero sMVPWeek falls back to sWeek.
        If sMVPWeek = 0 Then sMVPWeek = sWeek

        ' Prints eight score headers: the first two are left-aligned and the others right-aligned.
        sWid = Split("Date*Team*Q1*Q2*Q3*Q4*OT*Tot", "*")
        For i = 0 To 1
            Call HTMLPrint("<td align=left BGCOLOR=" & glBlue & "><FONT color=" & glWhite & "><B>" & sWid(i) & "</B></FONT></td>")
        Next

        For i = 2 To UBound(sWid)
            Call HTMLPrint("<td align=right BGCOLOR=" & glBlue & "><FONT color=" & glWhite & "><B>" & sWid(i) & "</B></FONT></td>")
        Next
        ' Screens 0 to 2 add 14 stat headers. Entries 0, 6 and 10 are the left-aligned player-name
        ' columns, which match the j = 0, 6 and 10 name cells in HTMLScreenScheduleDB. Empty names
        ' produce blank header cells. Screen 3 and above get the score headers only.
        If sScreenID < 3 Then
            Select Case sScreenID
                Case 0
                    sWid = Split("Passing*Cmp*Att*Yds*TD*IN*Rushing*Att*Yds*TD*Receiving*Rec*Yds*TD", "*")
                Case 1
                    sWid = Split("Tackles***Solo*Ast*Tot*Interceptions*Tot*Yds*TD*Sacks*Tot*Yds*", "*")
                Case 2
                    sWid = Split("Kicking***Att*Md*Pts*KO Returns*Att*Yds*TD*Punt Returns*Att*Yds*TD", "*")
            End Select
            st = "238350380410430450460570600620630740770790"
            st = "270370400430450470480585610630640745770790"

            For i = 0 To UBound(sWid)
                ' Reads the i-th three-digit group of st. The shown loop never uses the value.
                t1 = Val(Mid(st, 1 + i * 3, 3))

                Select Case i
                    Case 0, 6, 10
                        Call HTMLPrint("<td align=left BGCOLOR=" & glBlue & "><FONT color=" & glWhite & "><B>" & sWid(i) & "</B></FONT></td>")
                    Case Else
                        Call HTMLPrint("<td align=right BGCOLOR=" & glBlue & "><FONT color=" & glWhite & "><B>" & sWid(i) & "</B></FONT></td>")
                End Select
            Next
        ElseIf sScreenID = 3 Then

        End If
        Call HTMLTRE()
    End Sub
    Public Sub HTMLScreenScheduleDB(ByVal sFNo As Integer, ByVal sSNo As Integer, _
                               ByVal sQB As Integer, ByVal sRB As Integer, _
                               ByVal sWR As Integer, ByVal sDT As Integer, _
                               ByVal sDI As Integer, ByVal sDS As Integer, _
                               ByVal sSK As Integer, ByVal sSKR As Integer, _
                               ByVal sSPR As Integer, ByVal sDay As Boolean, ByVal sScreenID As Integer)

        Dim myTeam, sTxt, myRec As String
        Dim i, j, k, myWid() As Integer
        Dim t1, t2, c As Integer
        Dim ts(2) As String
        Dim ar, br, st As String
        Dim sDayTxt As String

        ' The two calls differ only in the third argument. When a result is non-empty, it becomes
        ' the link on the final score.
        ar = fGetGame(sFNo, True, False)
        br = fGetGame(sFNo, True, True)

        st = "238350380410430450460570600620630740770790"
        st = "270370400430450470480585610630640745770790"

        ' sSNo is the game counter: odd games use plain rows and even games use grey rows. Both
        ' team rows of a game share one color.
        If sSNo Mod 2 = 1 Then
            Call HTMLTR()
        Else
            Call HTMLTRGrey()
        End If

        ' The date cell appears only on the first game of each Day/Night group. Otherwise an empty
        ' right-aligned cell holds the column.
        If sDay = True Then
            Dim d As Date
            Dim nS As String

            d = fGetScheduleDate(sFNo)

            nS = fGetDayNameShort(d.DayOfWeek) & ", " & fGetMonthNameShort(d.Month) & " " & Format(d.Day)
            Call HTMLTextL(nS)
        Else
            Call HTMLBlankR(1)
        End If

        ' i = 0 and i = 1 are the two sides of the game, each printed as its own table row. The
        ' second row starts with a blank cell under the date column.
        For i = 0 To 1
            If i = 1 Then
                If sSNo Mod 2 = 1 Then
                    Call HTMLTR()
                Else
                    Call HTMLTRGrey()
                End If
                Call HTMLBlankR(1)
            End If

            t1 = glScheduleDB(sFNo).t(i)
            If t1 > 0 Then
                myTeam = Trim(glTeamDB(t1).AKA)
                ' Unless Year1 is set or the team is a draft team, the name gets an apostrophe
                ' followed by whatever fGetYearRight returns for the team's Year.
                If glSeasonOpt.Year1 = False And glTeamDB(t1).Draft = False Then
                    myTeam = myTeam & " '" & fGetYearRight(glTeamDB(t1).Year, 2, -1)
                End If

                myRec = ""
                ' The record is built only in the regular season, and it is skipped for college
                ' teams numbered above a non-zero FreeTeams. A stored WLT string wins. Otherwise
                ' the standings give "W-L", with "-T" added only when ties are above zero, e.g.
                ' 7-2-1.
                If glSeasonOpt.Playoff = False And Not (glUserOpt.College And t1 > glSeasonOpt.FreeTeams And glSeasonOpt.FreeTeams > 0) Then
                    myRec = Trim(glScheduleDB(sFNo).WLT(i))
                    If myRec = "" Then
                        myRec = Format(glStandingsDB(t1).W) & "-" & Format(glStandingsDB(t1).L)
                        If glStandingsDB(t1).t > 0 Then myRec = myRec & "-" & Format(glStandingsDB(t1).t)

                    End If
                End If

                ' The seed label replaces the record. In tourney mode, when the single digit at
                ' position 11 of Playoff_TeamsOriginal is below 3, the team number is used.
                ' Otherwise seeded or fSeedings playoffs use the team's Seed.
                If (glSeasonOpt.Tourney = True) And (Val(Mid(glSeasonOpt.Playoff_TeamsOriginal, 11, 1)) < 3) Then
                    myRec = "#" & Format(t1)
                ElseIf glSeasonOpt.Playoff = True And (glSeasonOpt.Seeded = True Or fSeedings()) Then
                    myRec = "#" & Format(glTeamDB(t1).Seed)
                End If

                Call HTMLTextL(myTeam)

                If glScheduleDB(sFNo).Archived = True Then
                    ' Quarters 1 to 4 sit in SBQ(1..4, side). After the loop j is 5, so the next
                    ' line reads SBQ(5, side) as the overtime score.
                    For j = 1 To 4
                        Call HTMLTextR(Format(glScheduleDB(sFNo).SBQ(j, i)))
                    Next
                    If glScheduleDB(sFNo).OT = True Then
                        Call HTMLTextR(Format(glScheduleDB(sFNo).SBQ(j, i)))
                    Else
                        Call HTMLBlankR(1)
                    End If
                    ' SBQ(0, side) is the final total. It is linked to ar if present, otherwise to
                    ' br, and left as plain text when both are empty.
                    If ar = "" And br = "" Then
                        Call HTMLTextR(Format(glScheduleDB(sFNo).SBQ(0, i)))
                    Else
                        If ar <> "" Then
                            'player ar
                            Call HTMLPrint("<TD align=right><A Href=" & ar & ">" & Format(glScheduleDB(sFNo).SBQ(0, i)) & "</A></td>")
                        Else
                            Call HTMLPrint("<TD align=right><A Href=" & br & ">" & Format(glScheduleDB(sFNo).SBQ(0, i)) & "</A></td>")
                            'player br
                        End If
                    End If
                    ts(0) = ""
                    ts(1) = ""
                    ts(2) = ""

                    ' Each screen builds sTxt as fourteen 3-character fields, one per stat column.
                    ' Fields 0, 6 and 10 are "000" placeholders for the name columns, and ts(0..2)
                    ' hold those names.
                    If sScreenID < 3 Then
                        Select Case sScreenID
                            Case 0
                                If glScheduleDB(sFNo).QB(i).UID > 0 Then ts(0) = Trim(glUIDDB(glScheduleDB(sFNo).QB(i).UID).Name)
                                ' A leading "*" marks the player who equals the week's best, which
                                ' is later rendered in bold. This happens even when no UID is set,
                                ' giving an empty bold cell.
                                If glScheduleDB(sFNo).QB(i).Yds = sQB Then ts(0) = "*" & ts(0)
                                sTxt = "000"
                                ' Right("000" & value, 3) pads to three digits: 7 becomes "007". A
                                ' value above 999 keeps only its last three digits, so 1234
                                ' becomes "234".
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).QB(i).Cmp), 3) 'smpass
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).QB(i).Att), 3) 'smpassatt
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).QB(i).Yds), 3) 'smpassyds
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).QB(i).TD), 3)
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).QB(i).Ints), 3)

                                If glScheduleDB(sFNo).RB(i).UID > 0 Then ts(1) = Trim(glUIDDB(glScheduleDB(sFNo).RB(i).UID).Name)
                                If glScheduleDB(sFNo).RB(i).Yds = sRB Then ts(1) = "*" & ts(1)
                                sTxt = sTxt & "000"
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).RB(i).Att), 3)
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).RB(i).Yds), 3)
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).RB(i).TD), 3)

                                If glScheduleDB(sFNo).WR(i).UID > 0 Then ts(2) = Trim(glUIDDB(glScheduleDB(sFNo).WR(i).UID).Name)
                                If glScheduleDB(sFNo).WR(i).Yds = sWR Then ts(2) = "*" & ts(2)
                                sTxt = sTxt & "000"
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).WR(i).Att), 3)
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).WR(i).Yds), 3)
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).WR(i).TD), 3)
                            Case 1
                                If glScheduleDB(sFNo).Def(i).UIDT > 0 Then ts(0) = Trim(glUIDDB(glScheduleDB(sFNo).Def(i).UIDT).Name)
                                If glScheduleDB(sFNo).Def(i).Total = sDT Then ts(0) = "*" & ts(0)
                                ' Nine zeros fill fields 0 to 2, so the two columns after the
                                ' tackler's name stay blank, matching the empty "Tackles**"
                                ' headers.
                                sTxt = "000000000"
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).Def(i).Tackles), 3)
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).Def(i).Assists), 3)
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).Def(i).Total), 3)

                                If glScheduleDB(sFNo).Def(i).UIDI > 0 Then ts(1) = Trim(glUIDDB(glScheduleDB(sFNo).Def(i).UIDI).Name)
                                If glScheduleDB(sFNo).Def(i).Ints = sDI Then ts(1) = "*" & ts(1)
                                sTxt = sTxt & "000"
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).Def(i).Ints), 3)
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).Def(i).YdsI), 3)
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).Def(i).TD), 3)

                                If glScheduleDB(sFNo).Def(i).UIDS > 0 Then ts(2) = Trim(glUIDDB(glScheduleDB(sFNo).Def(i).UIDS).Name)
                                If glScheduleDB(sFNo).Def(i).Sacks = sDS Then ts(2) = "*" & ts(2)
                                ' This screen builds only 13 fields. For j = 13, Mid returns "",
                                ' Val gives 0, and that cell is blank.
                                sTxt = sTxt & "000"
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).Def(i).Sacks), 3)
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).Def(i).YdsS), 3)
                            Case 2
                                If glScheduleDB(sFNo).sT(i).UIDK > 0 Then ts(0) = Trim(glUIDDB(glScheduleDB(sFNo).sT(i).UIDK).Name)
                                If glScheduleDB(sFNo).sT(i).Pts = sSK Then ts(0) = "*" & ts(0)
                                sTxt = "000000000"
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).sT(i).FGA), 3)
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).sT(i).FGM), 3)
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).sT(i).Pts), 3)

                                If glScheduleDB(sFNo).sT(i).UIDKR > 0 Then ts(1) = Trim(glUIDDB(glScheduleDB(sFNo).sT(i).UIDKR).Name)
                                If glScheduleDB(sFNo).sT(i).YdsKR = sSKR Then ts(1) = "*" & ts(1)
                                sTxt = sTxt & "000"
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).sT(i).AttKR), 3)
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).sT(i).YdsKR), 3)
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).sT(i).TDKR), 3)

                                If glScheduleDB(sFNo).sT(i).UIDPR > 0 Then ts(2) = Trim(glUIDDB(glScheduleDB(sFNo).sT(i).UIDPR).Name)
                                If glScheduleDB(sFNo).sT(i).YdsPR = sSPR Then ts(2) = "*" & ts(2)
                                sTxt = sTxt & "000"
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).sT(i).AttPR), 3)
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).sT(i).YdsPR), 3)
                                sTxt = sTxt & Right("000" & Format(glScheduleDB(sFNo).sT(i).TDPR), 3)

                        End Select


                        ' Walks the 14 columns in header order. Name columns print ts, and the
                        ' others print the parsed number or blank for zero.
                        For j = 0 To 13
                            t2 = Val(Mid(st, 1 + j * 3, 3))
                            Select Case j
                                Case 0, 6, 10
                                    ' Visual Basic treats True as -1, so this maps the name
                                    ' columns to ts indexes. For j = 0, c = 0. For j = 6, c = 0 -
                                    ' (-1) - 0 = 1. For j = 10, c = 0 - 0 - (-1) * 2 = 2.
                                    c = 0 - (j = 6) - (j = 10) * 2
                                    If ts(c) <> "" Then
                                        If Left(ts(c), 1) = "*" Then
                                            ts(c) = Replace(ts(c), "*", "")
                                            Call HTMLPrint("<td align=left><B>" & ts(c) & "</B></td>")

                                        Else

                                            Call HTMLTextL(ts(c))
                                        End If
                                    Else
                                        Call HTMLBlankR(1)
                                    End If
                                Case Else
                                    k = Val(Mid(sTxt, 1 + j * 3, 3))
                                    ' Zero and negative values print as blank cells, so a player
                                    ' with no attempts shows nothing rather than 0.
                                    If k > 0 Then
                                        Call HTMLTextR(Format(k))
                                    Else
                                        Call HTMLBlankR(1)
                                    End If
                            End Select
                        Next
                    End If
                Else
                    ' With no team in this slot, college mode shows the game's Name on the first
                    ' row, for screens below 4.
                    If glUserOpt.College And i = 0 And sScreenID < 4 Then
                        If Trim(glScheduleDB(sFNo).Name) <> "" Then
                            Call HTMLTextL(Trim(glScheduleDB(sFNo).Name))
                        End If
                    End If
                End If
            End If
            Call HTMLTRE()
        Next

    End Sub
    Public Sub HTMLBracket()
        Dim k, kk, ii, c, t1, t2 As Integer
        Dim sAny As Boolean
        Dim tx As Single
        Dim title As String
        ' s(slot, round) holds a glScheduleDB index for each bracket position, with rounds 1 to 5
        ' as columns. Zero means not yet resolved and -1 means no feeding game was found. Games 1
        ' to 16, 17 to 24, 25 to 28, 29 to 30 and 31 are treated as the five rounds.
        Dim s(16, 5) As Integer
        Dim st As String

        title = "bracket"
        title = LCase(Replace(title, " ", "_"))
        Call CheckHTML()
        glGlobal.htmlFS = New FileStream(glUserPath & fGetHTMLDir() & glGlobal.Year & "\" & title & ".html", FileMode.Create)
        glGlobal.htmlSW = New StreamWriter(glGlobal.htmlFS)

        title = Trim(glGlobal.Year) & " Bracket"

        Call HTMLPrint("<html>")
        Call HTMLPrint("<head>")
        Call HTMLPrint("<title>" & title & "</title>")
        Call HTMLPrint("</head>")
        Call HTMLPrint("<link rel=""stylesheet"" type=""text/css"" href=""SAT.css"">")
        Call HTMLPrint("<body bgcolor=""#ffffff"" LINK=" & glBlue & " ALINK=" & glBlue & " VLINK=" & glBlue & ">")
        Call HTMLPrint("<H3 align=left><B>" & title & "</B></H3>")

        Call HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")

        'Final Winner
        If glScheduleDB.Count - 1 = 31 Then
            s(1, 5) = 31
            t2 = glScheduleDB(31).t(0)
            If t2 > 0 Then
                t1 = fGetGameB(29, 30, t2)
                If t1 > 0 Then s(1, 4) = t1 Else s(1, 4) = -1
            End If
            t2 = glScheduleDB(31).t(1)
            If t2 > 0 Then
                t1 = fGetGameB(29, 30, t2)
                If t1 > 0 Then s(2, 4) = t1 Else s(2, 4) = -1
            End If
        End If


        If glScheduleDB.Count - 1 > 29 Then
            ' If the final did not resolve slot 2, it falls back to the natural index, 30. The
            ' same default-then-trace step repeats for every earlier round.
            If s(2, 4) = 0 Then s(2, 4) = 30
            If s(2, 4) > 0 Then
                t2 = glScheduleDB(s(2, 4)).t(0)
                If t2 > 0 Then
                    t1 = fGetGameB(25, 28, t2)
                    If t1 > 0 Then s(3, 3) = t1 Else s(3, 3) = -1
                End If
                t2 = glScheduleDB(s(2, 4)).t(1)
                If t2 > 0 Then
                    t1 = fGetGameB(25, 28, t2)
                    If t1 > 0 Then s(4, 3) = t1 Else s(4, 3) = -1
                End If
            Else
                s(3, 3) = -1
                s(4, 3) = -1
            End If

        End If

        If glScheduleDB.Count - 1 > 28 Then
            If s(1, 4) = 0 Then s(1, 4) = 29
            If s(1, 4) > 0 Then
                t2 = glScheduleDB(s(1, 4)).t(0)
                If t2 > 0 Then
                    t1 = fGetGameB(25, 28, t2)
                    If t1 > 0 Then s(1, 3) = t1 Else s(1, 3) = -1
                End If
                t2 = glScheduleDB(s(1, 4)).t(1)
                If t2 > 0 Then
                    t1 = fGetGameB(25, 28, t2)
                    If t1 > 0 Then s(2, 3) = t1 Else s(2, 3) = -1
                End If
            Else
                s(2, 3) = -1
                s(1, 3) = -1
            End If

        End If

        ' For c = 26, slot c - 24 = 2 in round 3 feeds slots 1 + 1 * 2 = 3 and 4 in round 2. So
        ' each game's two teams trace into a consecutive pair of slots.
        For c = 25 To 28
            If glScheduleDB.Count - 1 >= c Then
                If s(c - 24, 3) = 0 Then s(c - 24, 3) = c
                If s(c - 24, 3) > 0 Then
                    t2 = glScheduleDB(s(c - 24, 3)).t(0)
                    If t2 > 0 Then
                        t1 = fGetGameB(17, 24, t2)
                        If t1 > 0 Then s(1 + (c - 25) * 2, 2) = t1 Else s(1 + (c - 25) * 2, 2) = -1
                    End If
                    t2 = glScheduleDB(s(c - 24, 3)).t(1)
                    If t2 > 0 Then
                        t1 = fGetGameB(17, 24, t2)
                        If t1 > 0 Then s(2 + (c - 25) * 2, 2) = t1 Else s(2 + (c - 25) * 2, 2) = -1
                    End If
                Else
                    s(1 + (c - 25) * 2, 2) = -1
                    s(2 + (c - 25) * 2, 2) = -1
                End If
            End If
        Next

        For c = 17 To 24
            If glScheduleDB.Count - 1 >= c Then
                If s(c - 16, 2) = 0 Then s(c - 16, 2) = c
                If s(c - 16, 2) > 0 Then
                    t2 = glScheduleDB(s(c - 16, 2)).t(0)
                    If t2 > 0 Then
                        t1 = fGetGameB(1, 16, t2)
                        If t1 > 0 Then s(1 + (c - 17) * 2, 1) = t1 Else s(1 + (c - 17) * 2, 1) = -1
                    End If
                    t2 = glScheduleDB(s(c - 16, 2)).t(1)
                    If t2 > 0 Then
                        t1 = fGetGameB(1, 16, t2)
                        If t1 > 0 Then s(2 + (c - 17) * 2, 1) = t1 Else s(2 + (c - 17) * 2, 1) = -1
                    End If
                Else
                    s(1 + (c - 17) * 2, 1) = -1
                    s(2 + (c - 17) * 2, 1) = -1
                End If
            End If
        Next

        ' Round 1 has no earlier games, so unresolved slots just take their own index.
        For c = 1 To 16
            If glScheduleDB.Count - 1 >= c Then
                If s(c, 1) = 0 Then s(c, 1) = c
            End If
        Next


        sAny = False
        Call HTMLTR()
        ' Writes a heading for each round column only if some slot in it holds a game. Each column
        ' is three cells wide, matching PutTeamB.
        For j = 1 To 5

            'Check Any
            sAny = False
            For c = 1 To 16
                If s(c, j) > 0 Then sAny = True
            Next

            If sAny = True Then
                Call HTMLBlankR(1)
                Call HTMLPrint("<td align=left><FONT size=4>" & Trim(glSeasonOpt.Playoff_Round(j)) & "</FONT></td>")
                Call HTMLBlankR(1)
            Else
                Call HTMLBlankR(3)
            End If
        Next
        Call HTMLTRE()
        ' 63 rows lay out the tree. Round 1 takes every odd row, round 2 every fourth, round 3
        ' every eighth, and so on, so each later entry sits between its two feeders. tx is a
        ' Single, but its values are whole numbers, so Mod and Int behave as on integers.
        For tx = 1.0 To 63
            Call HTMLTR()

            ' Checked before the Mod 2 test because rows with remainder 3 are also odd. tx = 1
            ' gives game 1, team 0. tx = 3 gives game 1, team 1. tx = 5 gives game 2, team 0.
            If tx Mod 4 = 3 Then
                k = 1 + Int(tx / 4)
                'Round 1
                Call PutTeamB(k, 1, 1, s(k, 1))

            ElseIf tx Mod 2 = 1 Then
                k = 1 + Int(tx / 4)
                'Round 1
                Call PutTeamB(k, 1, 0, s(k, 1))
            Else
                Call HTMLBlankR(3)
            End If

            ' Remainder 2 of 8 gives the first team and remainder 6 the second. For example, tx =
            ' 2 and tx = 6 both give game 1, and tx = 10 gives game 2.
            If tx Mod 8 = 2 Then
                k = 1 + Int(tx / 8)
                'Round 2
                Call PutTeamB(k, 2, 0, s(k, 2))
            ElseIf tx Mod 8 = 6 Then
                k = 1 + Int(tx / 8)
                'Round 2
                Call PutTeamB(k, 2, 1, s(k, 2))

            Else
                Call HTMLBlankR(3)
            End If

            ' tx = 4 and tx = 12 place game 1 of round 3. tx = 20 and tx = 28 place game 2.
            If tx Mod 16 = 4 Then
                k = 1 + Int(tx / 16)
                'Round 3
                Call PutTeamB(k, 3, 0, s(k, 3))
            ElseIf tx Mod 16 = 12 Then
                k = 1 + Int(tx / 16)
                'Round 3
                Call PutTeamB(k, 3, 1, s(k, 3))

            Else
                Call HTMLBlankR(3)
            End If

            ' Int(tx / 32) gives 0 for rows 8 and 24 and 1 for rows 40 and 56, so they place
            ' round-4 games 1 and 2.
            If tx = 8 Or tx = 40 Then
                k = 1 + Int(tx / 32)
                'Round 4
                Call PutTeamB(k, 4, 0, s(k, 4))
            ElseIf tx = 24 Or tx = 56 Then
                k = 1 + Int(tx / 32)
                'Round 4
                Call PutTeamB(k, 4, 1, s(k, 4))
            Else
                Call HTMLBlankR(3)
            End If


            'Final
            If tx = 16 Then
                Call PutTeamB(k, 5, 0, s(1, 5))
            ElseIf tx = 48 Then
                Call PutTeamB(k, 5, 1, s(1, 5))
            Else
                Call HTMLBlankR(3)
            End If

            ' Row 32 gets 15 extra empty cells after its normal cells.
            If tx = 32 Then
                Call HTMLBlankR(15)
            End If
            Call HTMLTRE()
        Next

        Call HTMLPrint("</body>")
        Call HTMLPrint("</html>")
        Call CloseHTMLFile()
    End Sub
    ''' <summary>
    ''' Prints one bracket entry as seed, name and score cells. sGame is the game's position in its
    ''' round: odd positions print plain and even positions print bold, so neighbouring games
    ''' alternate. sRound is the glScheduleDB index, and sT picks which side of that game.
    ''' </summary>
    Public Sub PutTeamB(ByVal sGame As Integer, ByVal sR As Integer, ByVal sT As Integer, ByVal sRound As Integer)
        Dim sP As String

        ' An index of 0 or -1 means no game for this slot, so three blank cells keep the column
        ' aligned.
        If sRound > 0 Then
            If glScheduleDB(sRound).t(sT) > 0 Then
                ' A seed of 0 or less prints a blank cell in place of the "#" label.
                If glTeamDB(glScheduleDB(sRound).t(sT)).Seed > 0 Then
                    sP = "#" & Format(glTeamDB(glScheduleDB(sRound).t(sT)).Seed)
                    If sGame Mod 2 = 1 Then
                        Call HTMLPrint("<td align=right><FONT size=2>" & sP & "</FONT></td>")
                    Else
                        Call HTMLPrint("<td align=right><FONT size=2><B>" & sP & "</B></FONT></td>")
                    End If
                Else
                    Call HTMLBlankR(1)
                End If
                sP = glTeamDB(glScheduleDB(sRound).t(sT)).AKA
                If glSeasonOpt.Year1 = False And glTeamDB(glScheduleDB(sRound).t(sT)).Draft = False Then
                    sP = Trim(sP) & " '" & fGetYearRight(glTeamDB(glScheduleDB(sRound).t(sT)).Year, 2, -1)
                End If
                If sGame Mod 2 = 1 Then
                    Call HTMLPrint("<td align=left><FONT size=2>" & sP & "</FONT></td>")
                Else
                    Call HTMLPrint("<td align=left><FONT size=2><B>" & sP & "</B></FONT></td>")
                End If
                ' The score cell is written only once the game is archived.
                If glScheduleDB(sRound).Archived = True Then
                    sP = Format(glScheduleDB(sRound).SBQ(0, sT))
                    If sGame Mod 2 = 1 Then
                        Call HTMLPrint("<td align=right><FONT size=2>" & sP & "</FONT></td>")
                    Else
                        Call HTMLPrint("<td align=right><FONT size=2><B>" & sP & "</B></FONT></td>")
                    End If
                End If
            Else

                ' A game with no team yet on this side shows an underline placeholder between two
                ' blank cells.
                Call HTMLBlankR(1)
                If sGame Mod 2 = 1 Then
                    Call HTMLPrint("<td align=left><FONT size=2>" & "____________________" & "</FONT></td>")
                Else
                    Call HTMLPrint("<td align=left><FONT size=2><B>" & "____________________" & "</B></FONT></td>")
                End If
                Call HTMLBlankR(1)
            End If
        Else

            Call HTMLBlankR(3)
        End If

    End Sub
End Module
