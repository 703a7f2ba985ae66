''' <summary>
''' Builds the season standings web page by writing HTML text line by line to a file. HTMLStandings
''' creates the file and writes the page head, then calls ShowHTMLStandings for each conference.
''' ShowHTMLStandings calls ShowHTMLLeague once for each division in that conference, and it can
''' also call HTMLWildCard, which adds a divisional-leaders table (ShowHTMLIndChamp) and a wild-card
''' table (ShowHTMLIndWildCard). Every routine writes through HTML_Basics while the stream and
''' writer set up at the start are held in glGlobal, so the table routines may only run between that
''' setup and CloseHTMLFile. Team rows come from standings records selected by ids held in ordering
''' arrays, and tie-break note rows come from string matrices whose column 0 is a
''' conference/division key.
''' </summary>
Module HTML_Standings
    Sub HTMLStandings()
        Dim tTitle As String
        Dim zConf, zConfDiv As Integer, zFN As String

        '----------------------------------------------------------------------
        '   Standings
        '----------------------------------------------------------------------
        zFN = "standings"
        ' The name is lowercased and its spaces become underscores, so any name put in zFN yields
        ' a file name with no blanks.
        zFN = LCase(Replace(zFN, " ", "_"))
        CheckHTML()
        ' FileMode.Create replaces any earlier page of the same name. The year folder under the
        ' HTML directory must already exist, or the FileStream constructor throws
        ' DirectoryNotFoundException.
        glGlobal.htmlFS = New IO.FileStream(glUserPath & fGetHTMLDir() & glGlobal.Year & "\" & zFN & ".html", IO.FileMode.Create)
        ' The stream and writer are kept on glGlobal rather than in locals, so they stay open
        ' after this line until CloseHTMLFile at the end.
        glGlobal.htmlSW = New IO.StreamWriter(glGlobal.htmlFS)

        ' For example, a year of 1985 gives "1985 Standings" followed by whatever fGetStatTitle
        ' returns, and the same text serves as both the title and the H3 heading.
        tTitle = Trim(glGlobal.Year) & " Standings" & fGetStatTitle()
        HTML_Basics.HTMLPrint("<html>")
        HTML_Basics.HTMLPrint("<head>")
        HTML_Basics.HTMLPrint("<title>" & tTitle & "</title>")
        HTML_Basics.HTMLPrint("</head>")
        ' Chr(34) inserts a double quote, so this writes href="SAT.css", a path relative to the
        ' page's own folder.
        HTML_Basics.HTMLPrint("<link rel=" & Chr(34) & "stylesheet" & Chr(34) & " type=" & Chr(34) & "text/css" & Chr(34) & " href=" & Chr(34) & "SAT.css" & Chr(34) & ">")
        HTML_Basics.HTMLPrint("<body bgcolor=" & Chr(34) & "#ffffff" & Chr(34) & " LINK=" & glBlue & " ALINK=" & glBlue & " VLINK=" & glBlue & ">")

        HTML_Basics.HTMLPrint("<H3 align=center>" & tTitle & "</H3>")
        ' Conference indexes start at 1 and end at Count - 1, so entry 0 of glConfDB is never
        ' printed; if Count is 1, no standings tables are written.
        For zConf = 1 To glConfDB.Count - 1
            Call ShowHTMLStandings(zConf, False)
            ' The second, conference-games table is added only in college mode with some free
            ' teams, and only when not every team is free or there are more than 90 teams. With
            ' 120 teams and FreeTeams 120, it prints because 120 > 90; with 60 teams and FreeTeams
            ' 60, it is skipped.
            If glUserOpt.College = True And glSeasonOpt.FreeTeams > 0 And (glSeasonOpt.FreeTeams <> glTeamDB.Count - 1 Or glTeamDB.Count - 1 > 90) Then
                Call ShowHTMLStandings(zConf, True)
            End If
        Next

        ' Wild card and leader tables need the wild card tab to be shown, fewer than 90 free teams
        ' and the Playoff option off.
        If glGlobal.ShowWC = True And glSeasonOpt.FreeTeams < 90 And glSeasonOpt.Playoff = False Then HTMLWildCard()


        ' This closes the last table opened by the table routines above, which leave their final
        ' table open.
        HTML_Basics.HTMLPrint("</table>")
        HTML_Basics.HTMLPrint("</body>")
        HTML_Basics.HTMLPrint("</html>")

        ' This must come last, so every HTMLPrint call above has reached the writer before the
        ' file is released.
        Call HTML_Basics.CloseHTMLFile()

    End Sub

    ''' <summary>
    ''' For each conference, this writes a leaders heading bar and its table, then a wild-card
    ''' heading bar and its table, each followed by note rows taken from glChampM or glWCM.
    ''' </summary>
    Sub HTMLWildCard()


        Dim zConf, zConfDiv As Integer


        For zConf = 1 To glConfDB.Count - 1

            ' The heading bar is a one-row table closed right away by HTMLTABLEE, and a second
            ' table is then opened to hold the data rows.
            HTML_Basics.HTMLPrint("<table class=sat cellpadding=3 width=" & Chr(34) & "100%" & Chr(34) & " >")
            HTML_Basics.HTMLTRBlue()
            HTML_Basics.HTMLPrint("<td align=center BGCOLOR=" & glBlue & "><FONT color=" & glWhite & "><B>" & Trim(glConfDB(zConf).Name) & " Divisional Leaders Standings - " & glGlobal.Year & "</B></FONT></td>")
            HTML_Basics.HTMLTRE()
            HTML_Basics.HTMLTABLEE()
            HTML_Basics.HTMLPrint("<table class=sat cellpadding=3 width=" & Chr(34) & "100%" & Chr(34) & " >")
            Call ShowHTMLIndChamp(zConf)


            Dim zT As Boolean = False
            ' Note rows are written under the same FreeTeams < 100 condition that ShowHTMLIndChamp
            ' uses for its team rows.
            If glSeasonOpt.FreeTeams < 100 Then
                For zTeam As Integer = 1 To UBound(glChampM, 2)
                    ' Only the first character of the key in column 0 is compared, via Left(...,
                    ' 1) and Val, so a key starting with "2" matches conference 2.
                    If Val(Left(glChampM(0, zTeam), 1)) = zConf Then
                        ' colspan=11 stretches the note text across the 11 stat columns, and
                        ' column 1 of the matrix is inserted into the HTML as it stands.
                        HTML_Basics.HTMLPrint("<tr class=satbody3><td align=left" & " colspan=11>" & glChampM(1, zTeam) & "</td></tr>")
                        zT = True
                    End If
                Next

            End If
            ' This empty row separates the leader notes from the wild-card heading bar that
            ' follows.
            HTML_Basics.HTMLPrint("<tr><td> </td></tr>")

            HTML_Basics.HTMLPrint("<table class=sat cellpadding=3 width=" & Chr(34) & "100%" & Chr(34) & " >")
            HTML_Basics.HTMLTRBlue()
            HTML_Basics.HTMLPrint("<td align=center BGCOLOR=" & glBlue & "><FONT color=" & glWhite & "><B>" & Trim(glConfDB(zConf).Name) & " Wild Card Standings - " & glGlobal.Year & "</B></FONT></td>")
            HTML_Basics.HTMLTRE()
            HTML_Basics.HTMLTABLEE()
            HTML_Basics.HTMLPrint("<table class=sat cellpadding=3 width=" & Chr(34) & "100%" & Chr(34) & " >")
            Call ShowHTMLIndWildCard(zConf)


            zT = False
            If glSeasonOpt.FreeTeams < 100 Then
                ' This mirrors the leader notes above, but reads from glWCM, whose UBound on
                ' dimension 2 sets how many notes are checked.
                For zTeam As Integer = 1 To UBound(glWCM, 2)
                    If Val(Left(glWCM(0, zTeam), 1)) = zConf Then
                        HTML_Basics.HTMLPrint("<tr class=satbody3><td align=left" & " colspan=11>" & glWCM(1, zTeam) & "</td></tr>")
                        zT = True
                    End If
                Next

            End If
            HTML_Basics.HTMLPrint("<tr><td> </td></tr>")


        Next

    End Sub
    ''' <summary>
    ''' This writes the conference heading row, then one row for each filled slot among the first 8
    ''' leader slots of glChampP for conference sConf; a slot whose id is 0 or less is skipped.
    ''' </summary>
    Sub ShowHTMLIndChamp(ByVal sConf As Integer)

        Dim s As c_StandingsDB, zName As String,
            zT, zHeading() As String, zT1 As String, zCol As String
        Dim zLink As String
        Dim zI, zStandCt As Integer
        Dim zW, zL, zTI, zP, zP1 As String

        zName = Trim(glConfDB(sConf).Name)

        HTML_Basics.HTMLTRBlue()


        HTML_Basics.HTMLPrint("<td align=left><FONT color=" & glWhite & "><B>" & zName & "</B></FONT></td>")

        ' The 11 headings are split on "*". Indexes 0 to 5 are numeric columns and are
        ' right-aligned, and Home through Streak are W-L record text and are centered.
        zName = "W*L*T*PCT*PF*PA*Home*Road*Conf*Div*Streak"
        zHeading = Split(zName, "*")
        For zI = 0 To UBound(zHeading)
            If zI < 6 Then
                HTML_Basics.HTMLPrint("<td align=right><FONT color=" & glWhite & "><B>" & zHeading(zI) & "</B></FONT></td>")
            Else
                HTML_Basics.HTMLPrint("<td align=center><FONT color=" & glWhite & "><B>" & zHeading(zI) & "</B></FONT></td>")
            End If
        Next
        HTML_Basics.HTMLTRE()

        ' This caps the leader slots read at 8, using indexes 1 through 8 of glChampP's first
        ' dimension.
        zStandCt = 8

        If glSeasonOpt.FreeTeams < 100 Then
            For zI = 1 To zStandCt
                If glChampP(zI, sConf).id > 0 Then
                    ' The slot's id selects the standings record, and that record's own id then
                    ' selects the team in glTeamDB.
                    s = glStandingsDB(glChampP(zI, sConf).id)
                    zName = Trim(glTeamDB(s.id).AKA)
                    ' The year suffix from fGetYearRight is appended only when Year1 is off and
                    ' the team is not a Draft team, with a space and an apostrophe in front.
                    If glSeasonOpt.Year1 = False And glTeamDB(s.id).Draft = False Then
                        zName &= (" '" & fGetYearRight(CInt(glTeamDB(s.id).Year), 2, -1))
                    End If

                    ' If fGetTeamLink returns an empty string, the name is written as plain text
                    ' and not as a link.
                    zLink = fGetTeamLink(s.id)
                    HTML_Basics.HTMLTRBody()
                    If zLink <> "" Then
                        HTML_Basics.HTMLPrint("<td align=left><a href=" & zLink & ">" & zName & "</a></td>")
                    Else
                        HTML_Basics.HTMLPrint("<td align=left>" & zName & "</td>")
                    End If

                    HTML_Basics.HTMLTextR(Format(s.W, ""))
                    HTML_Basics.HTMLTextR(Format(s.L, ""))
                    HTML_Basics.HTMLTextR(Format(s.t, ""))
                    ' "#.000" gives three decimals without a leading zero: 0.625 becomes ".625", 1
                    ' becomes "1.000", and 0 becomes ".000".
                    HTML_Basics.HTMLTextR(Format(s.Pct, "#.000"))
                    HTML_Basics.HTMLTextR(Format(s.PF, ""))
                    HTML_Basics.HTMLTextR(Format(s.PA, ""))

                    ' Ties are shown only when there are any: HW 5, HL 3, HT 0 gives "5-3", while
                    ' HT 1 gives "5-3-1". The Road, Conf and Div columns below follow the same
                    ' rule.
                    zName = Format(s.HW, "") & "-" & Format(s.HL, "")
                    If s.HT > 0 Then
                        zName &= "-" & Format(s.HT, "")
                    End If
                    HTML_Basics.HTMLTextC(zName)

                    zName = Format(s.RW, "") & "-" & Format(s.RL, "")
                    If s.RT > 0 Then
                        zName &= "-" & Format(s.RT, "")
                    End If
                    HTML_Basics.HTMLTextC(zName)

                    ' The conference record is read from element 1 of the CW, cl and CT arrays.
                    zName = Format(s.CW(1), "") & "-" & Format(s.cl(1), "")
                    If s.CT(1) > 0 Then
                        zName &= "-" & Format(s.CT(1), "")
                    End If
                    HTML_Basics.HTMLTextC(zName)


                    zName = Format(s.dw, "") & "-" & Format(s.dl, "")
                    If s.DT > 0 Then
                        zName &= "-" & Format(s.DT, "")
                    End If
                    HTML_Basics.HTMLTextC(zName)

                    ' The sign of Streak sets the wording: -3 gives "Lost 3", 0 gives "-", and 4
                    ' gives "Won 4".
                    If s.Streak < 0 Then
                        zName = "Lost " & Format(-s.Streak, "")
                    ElseIf s.Streak = 0 Then
                        zName = "-"
                    Else
                        zName = "Won " & Format(s.Streak, "")
                    End If
                    HTML_Basics.HTMLTextC(zName)

                    HTML_Basics.HTMLTRE()
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' This is the same as ShowHTMLIndChamp in its layout and formatting, but it reads its teams
    ''' from glWCP and allows up to 20 slots.
    ''' </summary>
    Sub ShowHTMLIndWildCard(ByVal sConf As Integer)


        Dim s As c_StandingsDB, zName As String,
            zT, zHeading() As String, zT1 As String, zCol As String
        Dim zLink As String
        Dim zI, zStandCt As Integer
        Dim zW, zL, zTI, zP, zP1 As String

        zName = Trim(glConfDB(sConf).Name)

        HTML_Basics.HTMLTRBlue()


        HTML_Basics.HTMLPrint("<td align=left><FONT color=" & glWhite & "><B>" & zName & "</B></FONT></td>")

        zName = "W*L*T*PCT*PF*PA*Home*Road*Conf*Div*Streak"
        zHeading = Split(zName, "*")
        For zI = 0 To UBound(zHeading)
            If zI < 6 Then
                HTML_Basics.HTMLPrint("<td align=right><FONT color=" & glWhite & "><B>" & zHeading(zI) & "</B></FONT></td>")
            Else
                HTML_Basics.HTMLPrint("<td align=center><FONT color=" & glWhite & "><B>" & zHeading(zI) & "</B></FONT></td>")
            End If
        Next
        HTML_Basics.HTMLTRE()

        ' Up to 20 wild-card slots are read, using indexes 1 through 20 of glWCP's first
        ' dimension.
        zStandCt = 20

        If glSeasonOpt.FreeTeams < 100 Then
            For zI = 1 To zStandCt
                ' Empty wild-card slots hold an id of 0 or less and produce no row.
                If glWCP(zI, sConf).id > 0 Then
                    s = glStandingsDB(glWCP(zI, sConf).id)
                    zName = Trim(glTeamDB(s.id).AKA)
                    If glSeasonOpt.Year1 = False And glTeamDB(s.id).Draft = False Then
                        zName &= (" '" & fGetYearRight(CInt(glTeamDB(s.id).Year), 2, -1))
                    End If

                    zLink = fGetTeamLink(s.id)
                    HTML_Basics.HTMLTRBody()
                    If zLink <> "" Then
                        HTML_Basics.HTMLPrint("<td align=left><a href=" & zLink & ">" & zName & "</a></td>")
                    Else
                        HTML_Basics.HTMLPrint("<td align=left>" & zName & "</td>")
                    End If

                    HTML_Basics.HTMLTextR(Format(s.W, ""))
                    HTML_Basics.HTMLTextR(Format(s.L, ""))
                    HTML_Basics.HTMLTextR(Format(s.t, ""))
                    HTML_Basics.HTMLTextR(Format(s.Pct, "#.000"))
                    HTML_Basics.HTMLTextR(Format(s.PF, ""))
                    HTML_Basics.HTMLTextR(Format(s.PA, ""))

                    zName = Format(s.HW, "") & "-" & Format(s.HL, "")
                    If s.HT > 0 Then
                        zName &= "-" & Format(s.HT, "")
                    End If
                    HTML_Basics.HTMLTextC(zName)

                    zName = Format(s.RW, "") & "-" & Format(s.RL, "")
                    If s.RT > 0 Then
                        zName &= "-" & Format(s.RT, "")
                    End If
                    HTML_Basics.HTMLTextC(zName)

                    zName = Format(s.CW(1), "") & "-" & Format(s.cl(1), "")
                    If s.CT(1) > 0 Then
                        zName &= "-" & Format(s.CT(1), "")
                    End If
                    HTML_Basics.HTMLTextC(zName)


                    zName = Format(s.dw, "") & "-" & Format(s.dl, "")
                    If s.DT > 0 Then
                        zName &= "-" & Format(s.DT, "")
                    End If
                    HTML_Basics.HTMLTextC(zName)

                    If s.Streak < 0 Then
                        zName = "Lost " & Format(-s.Streak, "")
                    ElseIf s.Streak = 0 Then
                        zName = "-"
                    Else
                        zName = "Won " & Format(s.Streak, "")
                    End If
                    HTML_Basics.HTMLTextC(zName)

                    HTML_Basics.HTMLTRE()
                End If
            Next
        End If


    End Sub
    ''' <summary>
    ''' sColl selects the conference-games data (glLSC, glStandingsConfDB, glLSMC) in place of the
    ''' all-games data. The heading bar is followed by one block per division whose Conf equals
    ''' sConf.
    ''' </summary>
    Sub ShowHTMLStandings(ByVal sConf As Integer, ByVal sColl As Boolean)

        Dim zConf As Integer, zDiv As Integer
        Dim s As c_StandingsDB, zName As String,
            zHeading() As String, zT1 As String, zCol As String
        Dim zI, zStandCt As Integer


        zName = Trim(glConfDB(sConf).Name)
        ' The label suffix is added only when FreeTeams is neither 0 nor the full team count. So
        ' when every team is free and there are more than 90, HTMLStandings prints both tables,
        ' but neither one gets a suffix.
        If glUserOpt.College = True And glSeasonOpt.FreeTeams <> glTeamDB.Count - 1 And glSeasonOpt.FreeTeams <> 0 Then
            If sColl = True Then
                zName &= " - Conference Games"
            Else
                zName &= " - All Games"
            End If
        End If
        HTML_Basics.HTMLPrint("<table class=sat cellpadding=3 width=" & Chr(34) & "100%" & Chr(34) & " >")
        HTML_Basics.HTMLTRBlue()



        ' For example, this gives "East - All Games-1985", because the year is joined to the name
        ' with a bare hyphen.
        HTML_Basics.HTMLPrint("<td align=left BGCOLOR=" & glBlue & "><FONT color=" & glWhite & " size=3><B>" & zName & "-" & glGlobal.Year & "</B></FONT></td>")
        HTML_Basics.HTMLTRE()
        HTML_Basics.HTMLTABLEE()
        HTML_Basics.HTMLPrint("<table class=sat cellpadding=3 width=" & Chr(34) & "100%" & Chr(34) & " >")


        ' Divisions are scanned by index across the whole glDivDB, and only those belonging to
        ' sConf are printed, in index order.
        For zDiv = 1 To glDivDB.Count - 1
            If glDivDB(zDiv).Conf = sConf Then
                Call ShowHTMLLeague(sConf, zDiv, sColl)

                Dim zT As Boolean = False
                ' Tie-break notes and the spacer row after them are written only when ShowTB is
                ' on.
                If glGlobal.ShowTB = True Then
                    Dim d As Integer = UBound(glLSM, 2)
                    ' The loop bound must come from the same matrix that is read below, so it is
                    ' switched along with sColl.
                    If sColl Then d = UBound(glLSMC, 2)
                    For zTeam As Integer = 1 To d
                        If sColl = True Then
                            ' The key's first two characters give the conference and its last two
                            ' give the division; for example, "0103" gives conference 1, division
                            ' 3.
                            If Val(Left(glLSMC(0, zTeam), 2)) = sConf And Val(Right(glLSMC(0, zTeam), 2)) = zDiv Then
                                HTML_Basics.HTMLPrint("<tr class=satbody3><td align=left" & " colspan=11>" & glLSMC(1, zTeam) & "</td></tr>")
                                zT = True
                            End If
                        Else
                            If Val(Left(glLSM(0, zTeam), 2)) = sConf And Val(Right(glLSM(0, zTeam), 2)) = zDiv Then
                                HTML_Basics.HTMLPrint("<tr class=satbody3><td align=left" & " colspan=11>" & glLSM(1, zTeam) & "</td></tr>")
                                zT = True
                            End If
                        End If

                    Next
                    HTML_Basics.HTMLPrint("<tr><td> </td></tr>")

                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' This writes a division heading row, then one row for each team in the ordering array glLS
    ''' (or glLSC when sColl) whose Conf and Div match. Rows appear in the array's order.
    ''' </summary>
    Sub ShowHTMLLeague(ByVal sConf As Integer, ByVal sDiv As Integer, ByVal sColl As Boolean)


        Dim s As c_StandingsDB, zName As String,
            zT, zHeading() As String, zT1 As String, zCol As String
        Dim zI, zStandCt As Integer
        Dim zW, zL, zTI, zP, zP1 As String
        Dim zNZeroWGC, zNZeroW, zNZeroWC As Long
        Dim zLink As String

        zName = Trim(glDivDB(sDiv).Name)
        HTML_Basics.HTMLTRBlue()

        ' The division name cell takes 30% of the width, and the 11 stat columns share the rest.
        HTML_Basics.HTMLPrint("<td align=left width=" & Chr(34) & "30%" & Chr(34) & "><FONT color=" & glWhite & "><B>" & zName & "</B></FONT></td>")

        zName = "W*L*T*PCT*PF*PA*Home*Road*"
        zName &= "Conf*"
        zName &= "Div*Streak"

        zHeading = Split(zName, "*")
        For zI = 0 To UBound(zHeading)
            ' Only the first six headings, W through PA, are right-aligned here, because zName at
            ' this point always holds the full heading list.
            If zI < 6 Or zName = "W*L*T*PCT*PF*PA*W*L*T*PCT*PF*PA" Then
                HTML_Basics.HTMLPrint("<td align=right><FONT color=" & glWhite & "><B>" & zHeading(zI) & "</B></FONT></td>")
            Else
                HTML_Basics.HTMLPrint("<td align=center><FONT color=" & glWhite & "><B>" & zHeading(zI) & "</B></FONT></td>")
            End If
        Next
        HTML_Basics.HTMLTRE()


        zNZeroWGC = zNZeroW
        ' Index 0 of the ordering array is skipped, and the loop order sets the display order of
        ' the teams.
        Dim zLast As Integer = UBound(glLS)
        If sColl = True Then zLast = UBound(glLSC)
        For zI = 1 To zLast
            ' glLS(zI) is read even when sColl is True, so glLS must have at least as many entries
            ' as glLSC, or this line throws IndexOutOfRangeException.
            Dim zTB As c_TB = glLS(zI)
            If sColl = True Then zTB = glLSC(zI)
            With zTB
                If .Conf = sConf And .Div = sDiv Then
                    If sColl = True Then
                        ' Conference-game records come from glStandingsConfDB using the same id
                        ' that glStandingsDB would take.
                        s = glStandingsConfDB(.id)
                    Else
                        s = glStandingsDB(.id)
                    End If
                    zName = Trim(glTeamDB(s.id).AKA)
                    If glSeasonOpt.Year1 = False And glTeamDB(s.id).Draft = False Then
                        ' The name and year suffix are trimmed together here, so any trailing
                        ' blank from fGetYearRight is removed.
                        zName = Trim(zName & " '" & fGetYearRight(CInt(glTeamDB(s.id).Year), 2, -1))
                    End If

                    zLink = fGetTeamLink(s.id)
                    HTML_Basics.HTMLTRBody()
                    If zLink <> "" Then
                        HTML_Basics.HTMLPrint("<td align=left><a href=" & zLink & ">" & zName & "</a></td>")
                    Else
                        HTML_Basics.HTMLPrint("<td align=left>" & zName & "</td>")
                    End If

                    HTML_Basics.HTMLTextR(Format(s.W, ""))
                    HTML_Basics.HTMLTextR(Format(s.L, ""))
                    HTML_Basics.HTMLTextR(Format(s.t, ""))
                    HTML_Basics.HTMLTextR(Format(s.Pct, "#.000"))
                    HTML_Basics.HTMLTextR(Format(s.PF, ""))
                    HTML_Basics.HTMLTextR(Format(s.PA, ""))

                    zName = Format(s.HW, "") & "-" & Format(s.HL, "")
                    If s.HT > 0 Then
                        zName &= "-" & Format(s.HT, "")
                    End If
                    HTML_Basics.HTMLTextC(zName)

                    zName = Format(s.RW, "") & "-" & Format(s.RL, "")
                    If s.RT > 0 Then
                        zName &= "-" & Format(s.RT, "")
                    End If
                    HTML_Basics.HTMLTextC(zName)

                    zName = Format(s.CW(1), "") & "-" & Format(s.cl(1), "")
                    If s.CT(1) > 0 Then
                        zName &= "-" & Format(s.CT(1), "")
                    End If
                    HTML_Basics.HTMLTextC(zName)


                    zName = Format(s.dw, "") & "-" & Format(s.dl, "")
                    If s.DT > 0 Then
                        zName &= "-" & Format(s.DT, "")
                    End If
                    HTML_Basics.HTMLTextC(zName)

                    If s.Streak < 0 Then
                        zName = "Lost " & Format(-s.Streak, "")
                    ElseIf s.Streak = 0 Then
                        zName = "-"
                    Else
                        zName = "Won " & Format(s.Streak, "")
                    End If
                    HTML_Basics.HTMLTextC(zName)

                    HTML_Basics.HTMLTRE()
                End If
            End With
        Next

    End Sub

End Module
