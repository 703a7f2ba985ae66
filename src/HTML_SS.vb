''' <summary>
''' Builds HTML season summary pages and writes them into the season's year folder under the user's
''' HTML directory. A page is either a league page, optionally narrowed to one conference, or a page
''' for a single team. HTMLSS opens the shared writer in glGlobal and writes the header and
''' navigation links, linking only to report files already on disk. It then lays out a master table:
''' the tall left cell holds standings, the poll, fixtures or team totals, and the right-hand cells
''' hold leader tables. Each leader table takes steps that must run in order: set glReport.ID and
''' Sort, call GetSSReport to fill the sorted list glSortNo, then call HTMLSSTeamPlRepDB to print
''' from it. glGlobal.Team, TeamHTML and ConfFilter are read throughout and steer file names,
''' filters and which rows appear; each page ends with a call to CloseHTMLFile.
''' </summary>
Module HTML_SS
    ''' <summary>
    ''' sW of 0 writes the league summary and 1 writes the page for glGlobal.Team, which the caller
    ''' must set first. When FreeTeams is 1 the file is named as a summary, but the team layout is
    ''' used for team 1.
    ''' </summary>
    Public Sub HTMLSS(ByVal sW As Integer)
        CheckHTML()

        Dim sFilePath As String
        Dim ssFilePath As String

        Dim FileName As String = ""

        ' Clearing Team on league pages keeps the leader filter from using a team and keeps
        ' TeamHTML off when the leader tables are built further down.
        If sW = 0 Then glGlobal.Team = 0
        ' TeamHTML is turned on again only for team pages and is turned off after the file is
        ' closed, so other code sees it set only while a team page is being written.
        glGlobal.TeamHTML = False

        ' FreeTeams = 1 takes the summary name even when a team page was asked for. With
        ' ConfFilter pointing at a conference named "West Hills", the name becomes "summary_west
        ' hills" and then "summary_west_hills".
        If sW = 0 Or glSeasonOpt.FreeTeams = 1 Then
            FileName = "summary"
            If glGlobal.ConfFilter > 0 Then
                FileName = FileName & "_" & LCase(Trim(glConfDB(glGlobal.ConfFilter).Name))
                FileName = Replace(FileName, " ", "_")
            End If
        Else
            glGlobal.TeamHTML = True
            ' Year1 seasons and draft teams get no year prefix; other teams are prefixed with
            ' fGetYear(Year, -1). A team "Red Hill" with nickname "Hawks" in a Year1 season gives
            ' "red_hill_hawks".
            If glSeasonOpt.Year1 = True Or glTeamDB(glGlobal.Team).Draft = True Then
                FileName = LCase(Trim(glTeamDB(glGlobal.Team).Name)) & "_" & LCase(Trim(glTeamDB(glGlobal.Team).Nickname))
            Else
                FileName = fGetYear(glTeamDB(glGlobal.Team).Year, -1) & "_" & LCase(Trim(glTeamDB(glGlobal.Team).Name)) & "_" & LCase(Trim(glTeamDB(glGlobal.Team).Nickname))
            End If
            FileName = Replace(FileName, " ", "_")
        End If
        ' This override runs after the file name is fixed, so the summary name stays while the
        ' rest of the page is laid out as a team page for team 1.
        If glSeasonOpt.FreeTeams = 1 Then
            sW = 1
            glGlobal.Team = 1
        End If

        FileName = FileName & ".html"

        ' FileMode.Create replaces any existing page of the same name. The year folder must
        ' already exist, otherwise the FileStream constructor throws.
        glGlobal.htmlFS = New System.IO.FileStream(glUserPath & fGetHTMLDir() & glGlobal.Year & "\" & FileName, System.IO.FileMode.Create)
        ' The stream and writer are kept in glGlobal so that HTMLPrint and CloseHTMLFile, called
        ' from every routine below, write to this one file.
        glGlobal.htmlSW = New System.IO.StreamWriter(glGlobal.htmlFS)

        If sW = 1 Then
            ' sFilePath holds the page heading, not a path, and serves as both the title and the
            ' banner text. fGetStatTitle adds the " - Final" or " - Thru ..." suffix, which brings
            ' its own leading space.
            sFilePath = Trim(glGlobal.Year) & " " & Trim(glTeamDB(glGlobal.Team).Name) & " " & Trim(glTeamDB(glGlobal.Team).Nickname) & " Season Summary " & fGetStatTitle()
        Else
            sFilePath = Trim(glGlobal.Year) & " Season Summary"
            If glGlobal.ConfFilter > 0 Then
                sFilePath = sFilePath & ", " & Trim(glConfDB(glGlobal.ConfFilter).Name)
            End If
            sFilePath = sFilePath & fGetStatTitle()
        End If

        'Start Head
        HTMLPrint("<html>")
        HTMLPrint("<head>")

        HTMLPrint("<title>" & sFilePath & "</title>")

        HTMLPrint("</head>")
        'End Head

        HTMLPrint("<link rel=""stylesheet"" type=""text/css"" href=""SAT.css"">")
        'Start Open Body
        HTMLPrint("<body bgcolor=""#ffffff"" LINK=" & glBlue & " ALINK=" & glBlue & " VLINK=" & glBlue & ">")

        ' League pages get a blue banner row with white text. Team pages get a two-cell banner
        ' with black text in the wide cell and an empty right cell.
        Select Case sW
            Case 0 'League Summary
                HTMLPrint("<table class=sat cellpadding=2 width=" & Chr(34) & "100%" & Chr(34) & " >")
                HTMLPrint(glTRBlue)
                HTMLPrint("<td align=center><FONT Size=3 color=" & glWhite & "><B>" & sFilePath & "</B></FONT></td>")
                HTMLPrint("</tr>")
                HTMLPrint("</table>")
            Case 1 'Team Summary File
                HTMLPrint("<table class=sat cellpadding=2 width=" & Chr(34) & "100%" & Chr(34) & " >")
                HTMLPrint("<TR>")
                HTMLPrint("<td align=center width=" & Chr(34) & "90%" & Chr(34) & "><FONT Size=3 color=" & glBlack & "><B>" & sFilePath & "</B></FONT></td>")
                HTMLPrint("<td align=center width=" & Chr(34) & "10%" & Chr(34) & "><FONT Size=3 color=" & glBlack & "><B></B></FONT></td>")
                HTMLPrint("</tr>")
                HTMLPrint("</table>")
        End Select

        'Start Filters
        If sW = 0 And glSeasonOpt.FreeTeams <> 1 And glGlobal.ConfFilter = 0 Then
            ' glConfDB entries are read from index 1, so Count - 1 is the number of conferences,
            ' and the block is skipped when there are none.
            If glConfDB.Count - 1 > 0 Then
                ssFilePath = "summary" & "_" & Trim(LCase(glConfDB(1).Name))
                ssFilePath = Replace(ssFilePath, " ", "_")

                ' Only the first conference's page is checked. If it exists, links to every
                ' conference page are written without checking each one, so all conference links
                ' depend on that one file.
                If System.IO.File.Exists(glUserPath & fGetHTMLDir() & LCase(glGlobal.Year) & "\" & ssFilePath & ".html") = True Then
                    'Start Conference Names with Links
                    HTMLPrint("<table align=top class=sat cellpadding=2 width=" & Chr(34) & "100%" & Chr(34) & " >")
                    HTMLPrint("<tr>")
                    ' Each link name follows the same lowercase, underscore rule as the summary
                    ' file name, so it matches the name HTMLSS writes when ConfFilter is set to
                    ' that conference.
                    For sNo As Integer = 1 To glConfDB.Count - 1
                        ssFilePath = "summary" & "_" & Trim(LCase(glConfDB(sNo).Name))
                        ssFilePath = Replace(ssFilePath, " ", "_")
                        HTMLPrint("<td align=center><B><A HREF=" & ssFilePath & ".html>" & Trim(glConfDB(sNo).Name) & "</A></B></FONT></td>")
                    Next sNo
                    HTMLPrint("</tr>")
                    HTMLPrint("</table>")
                    'End Conference Names
                End If
            End If
        End If
        'Close Filters

        If sW = 0 Or glSeasonOpt.FreeTeams = 1 Then
            ' This link bar appears on summary pages only. Each link is added only when its target
            ' file already exists in the year folder, so the links shown depend on which reports
            ' were generated before this page.
            HTMLPrint("<table align=top class=sat cellpadding=2 width=" & Chr(34) & "100%" & Chr(34) & " >")
            HTMLPrint("<tr>")

            ' Schedule, bracket, standings and leader pages are linked only when no conference
            ' filter is set.
            If glGlobal.ConfFilter = 0 Then
                'Start Links to other Season Reports
                'SCHEDULE
                If System.IO.File.Exists(glUserPath & fGetHTMLDir() & LCase(glGlobal.Year) & "\schedule.html") = True Then
                    HTMLPrint("<td align=center><B><A HREF=schedule.html>Schedule</A></B></FONT></td>")
                End If
                'BRACKET
                If System.IO.File.Exists(glUserPath & fGetHTMLDir() & LCase(glGlobal.Year) & "\bracket.html") = True Then
                    HTMLPrint("<td align=center><B><A HREF=bracket.html>Bracket</A></B></FONT></td>")
                End If
                'STANDINGS
                If Not glSeasonOpt.Playoff Then
                    ' Full standings are not linked in playoff mode.
                    If System.IO.File.Exists(glUserPath & fGetHTMLDir() & LCase(glGlobal.Year) & "\standings.html") = True Then
                        HTMLPrint("<td align=center><B><A HREF=standings.html>Full Standings</A></B></FONT></td>")
                    End If
                End If
            End If

            'TEAM OFFENSE
            FileName = "teamoffense"
            ' The team offense file takes the same conference suffix as the summary, for example
            ' "teamoffense_west_hills".
            If glGlobal.ConfFilter > 0 Then
                FileName = FileName & "_" & LCase(Trim(glConfDB(glGlobal.ConfFilter).Name))
            End If
            FileName = Replace(FileName, " ", "_")

            ' Only the offense file is checked. The defense link is derived from it by swapping
            ' "offense" for "defense", for example "teamdefense_west_hills".
            If System.IO.File.Exists(glUserPath & fGetHTMLDir() & LCase(glGlobal.Year) & "\" & FileName & ".html") = True Then
                HTMLPrint("<td align=center><B><A HREF=" & FileName & ".html>Team Offense</A></B></FONT></td>")
                'TEAM DEFENSE
                HTMLPrint("<td align=center><B><A HREF=" & Replace(FileName, "offense", "defense") & ".html>Team Defense</A></B></FONT></td>")
            End If
            If glGlobal.ConfFilter = 0 Then
                ' The existence of bestgames.html alone decides whether all three leader links are
                ' written.
                If System.IO.File.Exists(glUserPath & fGetHTMLDir() & LCase(glGlobal.Year) & "\bestgames.html") = True Then
                    'BEST TEAMS
                    HTMLPrint("<td align=center><B><A HREF=bestteams.html>Season Leaders - Teams</A></B></FONT></td>")
                    'BEST PLAYERS
                    HTMLPrint("<td align=center><B><A HREF=bestplayers.html>Season Leaders - Individual</A></B></FONT></td>")
                    'BEST GAMES
                    HTMLPrint("<td align=center><B><A HREF=bestgames.html>Top Performance - Game</A></B></FONT></td>")
                End If
                'BEST PLAYS
                If System.IO.File.Exists(glUserPath & fGetHTMLDir() & LCase(glGlobal.Year) & "\bestplays.html") = True Then
                    HTMLPrint("<td align=center><B><A HREF=bestplays.html>Best Plays</A></B></FONT></td>")
                End If
            End If
            HTMLPrint("</tr>")
            HTMLPrint("</table>")
            'End Links to other Season Reports
        End If

        'Start Master table
        HTMLPrint("<table class=sat cellpadding=2 width=" & Chr(34) & "100%" & Chr(34) & " >")
        'Start First Row
        HTMLPrint("<tr valign=top>")
        ' The left cell spans the six rows of leader tables written to its right.
        HTMLPrint("<td ROWSPAN=6>")

        ' Team pages show either the fixture list (playoff) or the schedule and results, followed
        ' by the team totals. League pages show the fixtures, the college poll or the standings.
        If sW = 1 Then
            If glSeasonOpt.Playoff Then
                HTMLSSPOFix(glGlobal.Team)
                ' HTMLSSPOFix leaves its table open, so it is closed here before HTMLSSTStats
                ' opens a new one.
                HTMLPrint("</table>")
            Else
                HTMLSSSchedule(False) 'Schedule & Results
            End If
            HTMLSSTStats() 'Team Statistics
        Else
            'Start Standings (Playoff)
            If glSeasonOpt.Playoff Then
                HTMLSSPOFix(0)
            Else
                'Start Top 40 Poll (College)
                If glUserOpt.College = True And glSeasonOpt.CollegePoll = True And glGlobal.ConfFilter = 0 Then
                    ' The poll replaces the standings only for college play with the poll enabled
                    ' and no conference filter.
                    HTMLSSPOLL()
                Else
                    HTMLSSStandings() 'Standings
                End If
            End If
        End If
        ' Closes the table left open by whichever routine ran last in the left cell; HTMLSSTStats,
        ' HTMLSSPOFix, HTMLSSPOLL and HTMLSSStandings all leave their table open.
        HTMLPrint("</Table>")
        HTMLPrint("</TD>")
        'SEASON LEADERS
        '------------------------------------------TEAM OFFENSE LEADERS--------------------------------------------
        HTMLPrint("<td COLSPAN=2>")

        ' One new c_Report is reused for every leader table on the page. Filter is compared with
        ' each player's team column in GetSSReport. A conference is stored as its number plus 200,
        ' so conference 3 gives 203, and a team is stored as its team number. With neither, Filter
        ' keeps the value the new c_Report starts with.
        glReport = New c_Report
        glReport.ID = 1
        If glGlobal.ConfFilter > 0 Then
            glReport.Filter = glGlobal.ConfFilter + 200
        ElseIf glGlobal.Team > 0 Then
            glReport.Filter = glGlobal.Team
        End If
        ' Each table's sort column comes from its glRepSSP layout. A negative value makes
        ' GetSSReport read real player stats instead of glPStats.
        glReport.Sort = glRepSSP(glReport.ID).Sort

        ' Covers the FreeTeams = 1 case, where Team was set to 1 after TeamHTML had been cleared.
        If glGlobal.Team > 0 Then glGlobal.TeamHTML = True
        ' GetSSReport must run before HTMLSSTeamPlRepDB, which prints rows in the order left in
        ' glSortNo.
        GetSSReport()

        HTMLSSTeamPlRepDB(sW, 0)
        HTMLPrint("</TD>")
        'Ends first row
        HTMLPrint("</tr>")

        'Starts second row
        HTMLPrint("<tr>")
        HTMLPrint("<TD valign=top>")

        ' The remaining tables repeat the same steps: set the ID, set the Sort, build the list,
        ' print it. The IDs are placed as 1 across the top, then 4 and 7, 2 and 3, 10 and 9, 8
        ' beside an empty cell, and finally 5 and 6.
        glReport.ID = 4
        glReport.Sort = glRepSSP(glReport.ID).Sort

        GetSSReport()

        hTMLSSTeamPlRepDB(sW, 0)
        HTMLPrint("</TD>")
        HTMLPrint("<td valign=top>")

        glReport.ID = 7
        glReport.Sort = glRepSSP(glReport.ID).Sort

        GetSSReport()

        HTMLSSTeamPlRepDB(sW, 0)

        HTMLPrint("</TD>")
        'Ends second row
        HTMLPrint("</tr>")

        'Start third row
        HTMLPrint("<tr>")
        HTMLPrint("<td valign=top>")

        glReport.ID = 2
        glReport.Sort = glRepSSP(glReport.ID).Sort

        GetSSReport()

        HTMLSSTeamPlRepDB(sW, 0)
        HTMLPrint("</TD>")
        HTMLPrint("<td valign=top>")
        glReport.ID = 3
        glReport.Sort = glRepSSP(glReport.ID).Sort

        GetSSReport()

        HTMLSSTeamPlRepDB(sW, 0)

        HTMLPrint("</TD>")
        'Ends third row
        HTMLPrint("</tr>")

        'Start fourth row
        HTMLPrint("<tr>")
        HTMLPrint("<td valign=top>")

        glReport.ID = 10
        glReport.Sort = glRepSSP(glReport.ID).Sort

        GetSSReport()

        HTMLSSTeamPlRepDB(sW, 0)

        HTMLPrint("</TD>")
        HTMLPrint("<td valign=top>")

        glReport.ID = 9
        glReport.Sort = glRepSSP(glReport.ID).Sort
        GetSSReport()

        HTMLSSTeamPlRepDB(sW, 0)

        HTMLPrint("</TD>")
        'End fourth row
        HTMLPrint("</tr>")
        'Start fifth row
        HTMLPrint("<tr>")
        HTMLPrint("<td valign=top>")
        glReport.ID = 8
        glReport.Sort = glRepSSP(glReport.ID).Sort
        GetSSReport()

        HTMLSSTeamPlRepDB(sW, 0)

        HTMLPrint("</TD>")

        ' An empty cell keeps the fifth row two columns wide.
        HTMLPrint("<td valign=top>")
        HTMLPrint("</TD>")
        'End fifth row
        HTMLPrint("</tr>")
        'Start sixth row
        HTMLPrint("<tr>")
        HTMLPrint("<td valign=top>")

        glReport.ID = 5
        glReport.Sort = glRepSSP(glReport.ID).Sort

        GetSSReport()

        HTMLSSTeamPlRepDB(sW, 0)

        HTMLPrint("</TD>")

        HTMLPrint("<td valign=top>")

        glReport.ID = 6
        glReport.Sort = glRepSSP(glReport.ID).Sort
        GetSSReport()

        HTMLSSTeamPlRepDB(sW, 0)

        HTMLPrint("</table>")
        'End Master Table

        HTMLPrint("</body>")
        HTMLPrint("</html>")


        ' CloseHTMLFile ends the page. TeamHTML is then cleared so later output is not treated as
        ' part of a team page.
        CloseHTMLFile()

        glGlobal.TeamHTML = False
    End Sub
    '------------------------------------------SUBROUTINES--------------------------------------------
    ''' <summary>
    ''' Fills glSortNo with the glPStats rows whose team column equals glReport.Filter, sorted on
    ''' glReport.Sort, qualified players first. The layouts come from cRep (glRepSSP by default);
    ''' a negative sort reads the player's real stats.
    ''' </summary>
    Public Sub GetSSReport(Optional ByVal cRep As System.Collections.ObjectModel.ObservableCollection(Of c_Rep) = Nothing)
        ' Without an argument, the season summary layouts are used; glReport.ID picks the layout
        ' within whichever collection is in use.
        If cRep Is Nothing Then cRep = glRepSSP

        Dim sPoints As Integer
        Dim sW As Integer
        Dim sNo As Integer
        Dim bAdd As Boolean
        Dim sQual As Integer
        Dim sData As Single

        ' ClearSort runs first so each table starts from an empty sort list, filled only by the
        ' AddSort calls below.
        ClearSort()
        ' Row 0 is skipped. Data(0) holds the player number used to index glUIDDB, and Data(1)
        ' holds the team or group compared with Filter; rows with no player number are ignored.
        For sNo = 1 To glPStats.Count - 1
            'LEAGUE SUMMARY, or must be on the same team as user
            If glPStats(sNo).Data(1) = glReport.Filter And glPStats(sNo).Data(0) <> 0 Then
                ' A Qualify above zero names one stat column, while -1, -2 and -3 add up fixed
                ' groups of columns. Any other value leaves sPoints at zero, which drops the
                ' player.
                sW = cRep(glReport.ID).Qualify

                sPoints = 0
                'Qualify on a certain stat
                If sW > 0 Then
                    sPoints = glPStats(sNo).Data(cRep(glReport.ID).Qualify)

                Else
                    Select Case sW
                        'Qualify on ALL OFF
                        Case -1
                            ' For -1, seven offense columns are summed. A player with 3 in one of
                            ' them and 0 in the rest has 3 points and passes the check below.
                            sPoints = glPStats(sNo).Data(20)
                            sPoints = sPoints + glPStats(sNo).Data(24)
                            sPoints = sPoints + glPStats(sNo).Data(28)
                            sPoints = sPoints + glPStats(sNo).Data(30)
                            sPoints = sPoints + glPStats(sNo).Data(31)
                            sPoints = sPoints + glPStats(sNo).Data(32)
                            sPoints = sPoints + glPStats(sNo).Data(35)
                            'Qualify on ALL RUN
                        Case -2
                            sPoints = glPStats(sNo).Data(36)
                            sPoints = sPoints + glPStats(sNo).Data(48)
                            'Qualify on ANY SST
                        Case -3
                            sPoints = glPStats(sNo).Data(15)
                            sPoints = sPoints + glPStats(sNo).Data(16)
                            sPoints = sPoints + glPStats(sNo).Data(17)
                            sPoints = sPoints + glPStats(sNo).Data(18)
                            sPoints = sPoints + glPStats(sNo).Data(19)
                            sPoints = sPoints + glPStats(sNo).Data(20)
                            sPoints = sPoints + glPStats(sNo).Data(90)
                    End Select

                End If
                'If you didn't record a stat on this category, don't add them to the list!


                If sPoints > 0 Then
                    ' Only players with a value in the qualifying stats reach this point. sQual
                    ' adds stat 1 of glTStatsO for each of the player's stat-team slots 0 to 5
                    ' whose StatTeamID is positive, and it serves as the divisor for the
                    ' thresholds below.
                    sQual = 0
                    Dim Id As Integer
                    Dim sCount As Integer = 0
                    Id = glPStats(sNo).Data(0)
                    While sCount <= 5
                        If glUIDDB(Id).StatTeamID(sCount) > 0 Then
                            Dim sTeam As Integer = glUIDDB(Id).StatTeam(sCount)
                            sQual = sQual + glTStatsO(1, sTeam)
                        End If
                        sCount = sCount + 1
                    End While

                    bAdd = False

                    ' bAdd marks a qualified player and is set only for the Qualify and Sort pairs
                    ' listed. For any other pair, or when sQual is 0, the player is still added
                    ' but unqualified.
                    If sQual > 0 Then
                        Select Case cRep(glReport.ID).Qualify
                            Case -2
                                Select Case glReport.Sort
                                    Case -55, 105
                                        If (glPStats(sNo).Data(36) / sQual) >= 1 Then bAdd = True
                                    Case -56, 106
                                        If (glPStats(sNo).Data(48) / sQual) >= 1 Then bAdd = True
                                End Select
                            Case 2
                                Select Case glReport.Sort
                                    Case -11, -4, 91 To 98
                                        If glSeasonOpt.GamesPT > 14 Then
                                            ' Example: Qualify 2, sort 95, Data(2) = 200 and sQual
                                            ' = 16 give 200 / 16 = 12.5. That is below the limit
                                            ' of 14 used when GamesPT exceeds 14, so the player
                                            ' does not qualify. With GamesPT of 14 or less the
                                            ' limit is 10 and the player qualifies.
                                            If (glPStats(sNo).Data(2) / sQual) >= 14 Then bAdd = True
                                        Else
                                            If (glPStats(sNo).Data(2) / sQual) >= 10 Then bAdd = True
                                        End If
                                End Select
                            Case 10
                                Select Case glReport.Sort
                                    Case -14, 99 To 101
                                        If (glPStats(sNo).Data(10) / sQual) >= 6.25 Then bAdd = True
                                End Select
                            Case 20, 24
                                ' Qualify 20 and 24 mark every player with a positive sQual as
                                ' qualified, whatever the sort.
                                bAdd = True
                            Case 59 'RET YDS G
                                Select Case glReport.Sort
                                    Case -30, 109
                                        If glSeasonOpt.GamesPT > 14 Then
                                            ' The ratio limit rises from 1 to 1.5 when GamesPT
                                            ' exceeds 14; the punt column below uses the same
                                            ' pattern.
                                            If (glPStats(sNo).Data(59) / sQual) >= 1.5 Then bAdd = True
                                        Else
                                            If (glPStats(sNo).Data(59) / sQual) >= 1 Then bAdd = True
                                        End If

                                End Select
                            Case 63 'PUNT YDS G
                                Select Case glReport.Sort
                                    Case -24, 110
                                        If glSeasonOpt.GamesPT > 14 Then
                                            If (glPStats(sNo).Data(63) / sQual) >= 1.5 Then bAdd = True
                                        Else
                                            If (glPStats(sNo).Data(63) / sQual) >= 1 Then bAdd = True
                                        End If

                                End Select
                            Case 68 'TFL G
                                Select Case glReport.Sort
                                    Case -40, -39, 107, 108
                                        ' Data(68) = 30 with sQual = 12 gives 2.5, exactly the
                                        ' limit, so the player qualifies.
                                        If (glPStats(sNo).Data(68) / sQual) >= 2.5 Then bAdd = True

                                End Select
                            Case 78 'SCK G
                                Select Case glReport.Sort
                                    Case -19, 102, 103
                                        If (glPStats(sNo).Data(78) / sQual) >= 1.5 Then bAdd = True

                                End Select

                        End Select

                    End If
                    ' A negative sort selects a column of the player's real stats, so Sort -55
                    ' reads rStats(55) as filled by GetRealPlayerStats. A positive sort reads that
                    ' column of glPStats directly.
                    If glReport.Sort < 0 Then
                        Dim rStats() As Single = Nothing
                        GetRealPlayerStats(Id, rStats)
                        sData = rStats(-glReport.Sort)
                    Else
                        sData = glPStats(sNo).Data(glReport.Sort)
                    End If
                    ' In college play, rows are kept only when the team column is within FreeTeams
                    ' or above 200, the range used for conference filters. Outside college play,
                    ' every row is kept.
                    If glUserOpt.College = False Or (glUserOpt.College = True And (glPStats(sNo).Data(1) <= glSeasonOpt.FreeTeams Or (glPStats(sNo).Data(1) > 200))) Then
                        AddSort(sNo, sData, bAdd)
                    End If
                End If
            End If
        Next sNo

        ' SortIt orders glSortNo from the AddSort entries, and HTMLSSTeamPlRepDB reads it next.
        SortIt()

    End Sub

    '------------------------------------------SUBROUTINES--------------------------------------------
    Public Sub HTMLSSTStats()

        'TEAM STATISTICS STARTING WITH PASSING OFFENSE
        'TOTALS IN SECTION WITH OPPONENTS
        Dim sHeading As String

        ' The heading labels the first value column with the team nickname and the second with
        ' "Opp.".
        HTMLPrint("<table class=sat cellpadding=2>")
        HTMLPrint(glTRBlue)
        HTMLPrint("<td align=center COLSPAN=4>" & glFontW & "<B>Team Statistics</B></FONT></td>")
        HTMLPrint("<tr>")
        HTMLPrint("<td COLSPAN=3 align=right><B>" & Trim(glTeamDB(glGlobal.Team).Nickname) & "</B></FONT></td>")
        HTMLPrint("<td align=right COLSPAN=2><B>Opp.</B></FONT></td>")
        HTMLPrint("</tr>")

        ' In the regular season, a team with no games gets only the heading; the caller closes the
        ' open table.
        If glSeasonOpt.Playoff = False Then
            If glStandingsDB(glGlobal.Team).Games = 0 Then Exit Sub
        End If

        Dim sN As Integer
        Dim s2 As Integer
        Dim s3 As Integer
        Dim sLine As String
        Dim sHeaderNo As Integer
        Dim sLineNo As Integer
        Dim gP As Integer
        Dim gP2 As Integer
        Dim sStat As Single
        Dim sStatO As Single

        'ACTUAL OFFENSE STATS
        For sHeaderNo = 1 To UBound(glTables.TSRepTeam)
            ' Each TSRepTeam entry is fixed-width text. Characters 1-30 are the label, 31-33 and
            ' 34-36 are two stat numbers, 37 is the bold flag, 38 is the number format and 39 is
            ' the format of the second number. For example, "Total" padded to 30, then "012",
            ' "013", "1", "1", "0", shows stat 12 in one decimal followed by stat 13.
            sLine = Microsoft.VisualBasic.Left(glTables.TSRepTeam(sHeaderNo), 30)
            sHeading = Trim(sLine)

            gP = Val(Mid(glTables.TSRepTeam(sHeaderNo), 37, 1)) 'Bold
            sLineNo = Val(Mid(glTables.TSRepTeam(sHeaderNo), 38, 1))
            sN = Val(Mid(glTables.TSRepTeam(sHeaderNo), 39, 1))
            s2 = Val(Mid(glTables.TSRepTeam(sHeaderNo), 31, 3)) 'No
            s3 = Val(Mid(glTables.TSRepTeam(sHeaderNo), 34, 3)) 'No
            ' Rows whose bold flag is 0 are indented by two spaces.
            If gP = 0 Then sHeading = "  " & sHeading
            HTMLPrint("<td COLSPAN=2>" & sHeading & "</td>")

            'Start Season Total Stat
            For gP2 = 0 To 1
                ' Pass 0 reads the team's own totals from glTStatsO and pass 1 reads the
                ' opponents' totals from glTStatsD, giving two value cells per row.
                If gP2 = 0 Then
                    sStat = glTStatsO(s2, glGlobal.Team)
                    sStatO = glTStatsO(s3, glGlobal.Team)
                Else
                    sStat = glTStatsD(s2, glGlobal.Team)
                    sStatO = glTStatsD(s3, glGlobal.Team)
                End If

                ' Stat 119 is printed as minutes and seconds: 1865 gives Int(1865 / 60) = 31 and
                ' 1865 - 1860 = 5, so "31:05".
                If s2 = 119 Then
                    sHeading = Format(Int(sStat / 60), "#0")
                    sHeading = sHeading & ":"
                    sHeading = sHeading & Format(sStat - (Int(sStat / 60) * 60), "00")
                Else
                    'Default format, unless overridden (average, percents, etc.)
                    If sLineNo = 1 Then
                        ' Format code 1 shows one decimal, and code 2 turns a fraction into a
                        ' percent with one decimal, so 0.625 gives "62.5". Any other code uses
                        ' default formatting.
                        sHeading = Format(sStat, "##0.0")
                    ElseIf sLineNo = 2 Then
                        sHeading = Format(sStat * 100, "##0.0")
                    Else
                        sHeading = Format(sStat, "")
                    End If

                    ' A second stat, when present, is appended after a hyphen, as in "22-35". It
                    ' is shown with one decimal when the flag at position 39 is 1.
                    If s3 > 0 Then
                        If sN = 1 Then
                            sHeading = sHeading & "-" & Format(sStatO, "##0.0")
                        Else
                            sHeading = sHeading & "-" & Format(sStatO, "")
                        End If
                    End If
                End If

                HTMLPrint("<td align=right>" & sHeading & "</td>")

            Next gP2

            HTMLPrint("</tr>")
            'End Season Total Stat
        Next sHeaderNo

    End Sub

    ''' <summary>
    ''' Returns a title suffix that starts with spaces: " - Final" once fSeasonOver is true,
    ''' otherwise " - Thru " followed by the playoff round name or by "Week" and the week number. A
    ''' blank round name becomes "Pre-Season".
    ''' </summary>
    Public Function fGetStatTitle() As String
        fGetStatTitle = " "
        If fSeasonOver() Then
            fGetStatTitle = fGetStatTitle & " - Final"
        Else
            If glSeasonOpt.Playoff Then
                Dim sRound As String

                If glSeasonOpt.Tourney Then


                    ' Tournament round names come from fGetRound; other playoffs use the
                    ' Playoff_Round name stored for the week.
                    sRound = Trim(fGetRound(fGetThisWeek))
                    If sRound = "" Then sRound = "Pre-Season"
                    fGetStatTitle = fGetStatTitle & " - Thru " & sRound
                Else

                    sRound = Trim(glSeasonOpt.Playoff_Round(fGetThisWeek))
                    If sRound = "" Then sRound = "Pre-Season"
                    fGetStatTitle = fGetStatTitle & " - Thru " & sRound
                End If
            Else
                fGetStatTitle = fGetStatTitle & " - Thru Week " & Format(fGetThisWeek, "")
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the week of the last archived fixture in schedule order, or 1 if none is archived.
    ''' With weeks 1 to 3 archived and week 4 not, it returns 3. It takes the last archived entry by
    ''' index, not the highest week.
    ''' </summary>
    Public Function fGetThisWeek() As Integer
        fGetThisWeek = 1
        For i As Integer = 1 To glScheduleDB.Count - 1
            If glScheduleDB(i).Archived Then fGetThisWeek = glScheduleDB(i).Week
        Next i
    End Function

    '------------------------------------------SUBROUTINES--------------------------------------------
    Public Sub HTMLSSTeamPlRepDB(ByVal sW As Integer, ByVal sCol As Integer)

        Dim s2 As Integer
        Dim s1 As Integer

        Dim sReports() As String
        Dim sNo As Integer

        Dim sData As Single

        Dim sExtra As String
        ' Prints one leader table from glSortNo for layout glRepSSP(glReport.ID). The table has a
        ' heading row, up to ten player rows on league pages or all of the team's rows on team
        ' pages, and on team pages two total rows.
        HTMLPrint("<table align=top class=sat cellpadding=2 width=" & Chr(34) & "100%" & Chr(34) & " >")

        'Start First Row (Headings)
        HTMLPrint("<tr>")
        Dim sLeagueFilter As String
        sLeagueFilter = ""
        ' The conference suffix makes the heading link point to the conference version of the full
        ' report.
        If glGlobal.ConfFilter > 0 Then
            sLeagueFilter = "_" & Trim(LCase(glConfDB(glGlobal.ConfFilter).Name))
            sLeagueFilter = Replace(sLeagueFilter, " ", "_")
        End If

        Dim sFilename As String
        ' A full report page is named from the layout title, lowercased with spaces turned into
        ' underscores: title "Pass Leaders" with conference "West Hills" gives
        ' "pass_leaders_west_hills.html".
        If System.IO.File.Exists(glUserPath & fGetHTMLDir() & LCase(glGlobal.Year) & "\" & LCase(Replace(glRepSSP(glReport.ID).Title, " ", "_")) & sLeagueFilter & ".html") = True Then
            sFilename = LCase(Replace(glRepSSP(glReport.ID).Title, " ", "_")) & sLeagueFilter & ".html"
        Else
            sFilename = ""
        End If

        'Start Headings
        If sFilename = "" Or sW = 1 Then
            ' Team pages, and reports with no full page, get a plain blue heading; otherwise the
            ' heading is a link on white.
            HTMLPrint("<td BGCOLOR=" & glBlue & ">" & glFontW & "<B>" & UCase(glRepSSP(glReport.ID).Title) & "</B></FONT></td>")
        Else
            HTMLPrint("<td BGCOLOR=" & glWhite & "><B><A HREF=" & sFilename & ">" & UCase(glRepSSP(glReport.ID).Title) & "</A></B></FONT></td>")
        End If
        ' Header(1) holds one label per column, separated by "*", and Stats holds three digits per
        ' column. The column count is therefore Len(Stats) / 3, and a blank label gives an empty
        ' heading cell.
        sReports = Split(glRepSSP(glReport.ID).Header(1), "*")

        'Start Columns

        '----------------------------------------COL INFO----------------------------------------------

        For s2 = 1 To Len(glRepSSP(glReport.ID).Stats) / 3

            If Trim(sReports(s2 - 1)) <> "" Then
                HTMLPrint("<td align=right BGCOLOR=" & glBlue & ">" & glFontW & "<B>" & sReports(s2 - 1) & "</B></FONT></td>")
            Else
                HTMLPrint("<td></td>")
            End If

        Next s2
        'Close row
        HTMLPrint("</tr>")

        'Start Individual Rows
        Dim sStat As Long
        Dim sExtra2 As Integer
        Dim sID As Integer
        Dim sG As Integer
        Dim sNo2 As Integer

        '----------------------------------------NO OF PLAYERS------------------------------------------
        sNo2 = 10
        ' League pages show the top 10. Team pages walk the whole sorted list and filter by team.
        ' Either way, the count is capped at the list's upper bound.
        If sW = 1 Then
            sNo2 = UBound(glSortNo)
        End If

        If sNo2 > UBound(glSortNo) Then sNo2 = UBound(glSortNo)

        sExtra = ""

        '----------------------------------------ROW EXTENT----------------------------------------------
        For sG = 1 To sNo2

            'Start Row for individual
            sNo = glSortNo(sG)

            ' On team pages, rows of other teams are skipped; striping still follows sG, the
            ' position in the sorted list.
            If (sW = 1 And glPStats(sNo).Data(1) = glGlobal.Team) Or sW = 0 Then
                If sG Mod 2 = 1 Then
                    HTMLPrint("<tr class=satbody>")
                Else
                    HTMLPrint("<tr class=satbody2>")
                End If

                'Start Individual Name
                If glGlobal.Team > 0 Then
                    ' In college play, the row whose player number equals the team's Franchise is
                    ' shown as "TEAM". Other rows show the name plus fGetPYear.
                    If glPStats(sNo).Data(0) = glTeamDB(glGlobal.Team).Franchise And glUserOpt.College = True Then
                        sExtra = "TEAM"
                    Else
                        sExtra = Trim(glUIDDB(glPStats(sNo).Data(0)).Name) & fGetPYear(glPStats(sNo).Data(0), False)
                    End If
                Else
                    sExtra = Trim(glUIDDB(glPStats(sNo).Data(0)).Name) & fGetPYear(glPStats(sNo).Data(0), False)
                End If

                ' On league pages, the team text from fGetTeamP is checked for hyphens. With none
                ' it is appended as is, with exactly one it is replaced by "(2TM)", and with more
                ' than one nothing is appended.
                If sW = 0 Then
                    Dim sTPos As String
                    Dim sStr As String
                    Dim sCount As Integer

                    Dim sX As Integer
                    sTPos = " (" & fGetTeamP(glPStats(sNo).Data(0)) & ")"
                    sCount = 1
                    For sX = 1 To Len(sTPos)
                        sStr = Mid(sTPos, sX, 1)
                        If sStr = "-" Then
                            sCount = sCount + 1
                        End If
                    Next sX

                    Select Case sCount
                        Case 1
                            sExtra = sExtra & sTPos
                        Case 2
                            sExtra = sExtra & " (" & Format(sCount, "") & "TM)"
                    End Select

                End If

                HTMLPrint("<td>" & sExtra & "</TD>")

                'Start Stat Row
                '----------------------------------------STAT EXTENT----------------------------------------------
                For s2 = 1 To Len(glRepSSP(glReport.ID).Stats) / 3

                    ' Column s2 reads characters (s2 - 1) * 3 + 1 to (s2 - 1) * 3 + 3 of Stats as
                    ' a stat number and character s2 of DP as its format. Stats "020021" with DP
                    ' "02" gives stat 20 as a whole number and stat 21 as a pair.
                    s1 = Val(Mid(glRepSSP(glReport.ID).Stats, 1 + ((s2 - 1) * 3), 3))
                    sExtra2 = Val(Mid(glRepSSP(glReport.ID).DP, s2, 1))

                    sData = glPStats(sNo).Data(s1)

                    ' Format codes: 0 is a whole number, 1 is one decimal and 5 is a fraction
                    ' shown as a percent. Codes 2, 3 and 4 print "value/other", where the other
                    ' stat is s1 - 1, s1 + 1 or s1 - 5; code 2 with s1 = 21 prints Data(21), a
                    ' slash, then Data(20).
                    Select Case sExtra2

                        Case 1
                            sExtra = Format(sData, "#,###,###0.0")
                        Case 5
                            sExtra = Format(sData * 100, "#,###,###0.0")
                        Case 0
                            sExtra = Format(sData, "#,###,###0")

                        Case 2
                            sExtra = Format(sData, "#,###,###0") & "/" & Format(glPStats(sNo).Data(s1 - 1), "#,###,###0")
                        Case 3
                            sExtra = Format(sData, "#,###,###0") & "/" & Format(glPStats(sNo).Data(s1 + 1), "#,###,###0")
                        Case 4
                            sExtra = Format(sData, "#,###,###0") & "/" & Format(glPStats(sNo).Data(s1 - 5), "#,###,###0")
                    End Select
                    HTMLPrint("<td Align=right>" & sExtra & "</TD>")
                Next s2

                HTMLPrint("</tr>")
                'End Individual Row

            End If

        Next sG


        'End Individual Report

        If sW = 1 Then
            ' Team pages add two total rows, the team from glTStatsO and the opponents from
            ' glTStatsD. These rows use TStats, which lists team stat numbers in the same
            ' three-digit layout as Stats.
            For sID = 1 To 2
                HTMLPrint(glTRGrey)

                'Start Individual Name
                If sID = 1 Then
                    HTMLPrint("<td align=left><B>" & Trim(glTeamDB(glGlobal.Team).Nickname) & "</B></FONT></td>")
                End If
                If sID = 2 Then
                    HTMLPrint("<td align=left><B>Opponents</B></FONT></td>")
                End If

                For s2 = 1 To Len(glRepSSP(glReport.ID).Stats) / 3
                    s1 = Val(Mid(glRepSSP(glReport.ID).TStats, 1 + ((s2 - 1) * 3), 3))
                    sExtra2 = Val(Mid(glRepSSP(glReport.ID).DP, s2, 1))

                    If sID = 1 Then
                        sData = glTStatsO(s1, glGlobal.Team)
                        ' sStat holds the second value of a pair format and is read only for codes
                        ' 2, 3 and 4.
                        Select Case sExtra2
                            Case 2
                                sStat = glTStatsO(s1 - 1, glGlobal.Team)
                            Case 3
                                sStat = glTStatsO(s1 + 1, glGlobal.Team)
                            Case 4
                                sStat = glTStatsO(s1 - 5, glGlobal.Team)
                        End Select
                    Else
                        sData = glTStatsD(s1, glGlobal.Team)
                        Select Case sExtra2
                            Case 2
                                sStat = glTStatsD(s1 - 1, glGlobal.Team)
                            Case 3
                                sStat = glTStatsD(s1 + 1, glGlobal.Team)
                            Case 4
                                sStat = glTStatsD(s1 - 5, glGlobal.Team)
                        End Select
                    End If


                    Select Case sExtra2

                        Case 1
                            sExtra = Format(sData, "#,###,###0.0")

                        Case 0
                            sExtra = Format(sData, "#,###,###0")

                        Case 2, 3, 4
                            sExtra = Format(sData, "#,###,###0") & "/" & Format(sStat, "#,###,###0")

                        Case 5
                            ' Percent code 5 multiplies by 100 before formatting with one decimal,
                            ' as the player rows do.
                            sData = sData * 100
                            sExtra = Format(sData, "#,##0.0")
                    End Select
                    HTMLPrint("<td Align=right>" & sExtra & "</TD>")
                Next s2

                HTMLPrint("</tr>")
            Next sID


        End If
        HTMLPrint("</table>")

    End Sub
    '------------------------------------------SUBROUTINES--------------------------------------------
    Public Sub HTMLSSStandings()

        'LEAGUE STANDINGS
        'DISPLAYS BY CONFERENCE AND DIVISION
        '
        'STARTS WITH CONFERENCE, THEN DIVISION
        'TEAM RECORD IS IN ORDER W-L-T

        Dim ts As Integer
        ' Prints standings grouped by conference and then by division, giving each team's W, L, T
        ' and Pct in a five-column table that is left open for the caller to close.
        Dim sDivName As String
        Dim s As Integer
        Dim sTeamName As String
        Dim t As Integer

        Dim sFilename As String

        'Start Master Table
        'Start Heading
        HTMLPrint("<table class=sat cellpadding=2 width=" & Chr(34) & "100%" & Chr(34) & " >")

        HTMLPrint(glTRBlue)
        HTMLPrint("<td COLSPAN=5 align=center>" & glFontW & "<B>" & "Standings" & "</B></FONT></td>")
        HTMLPrint("</tr>")
        'End Heading


        For ts = 1 To glConfDB.Count - 1
            ' With a conference filter set, only that conference is listed.
            If glGlobal.ConfFilter = 0 Or glGlobal.ConfFilter = ts Then
                sDivName = Trim(glConfDB(ts).Name)
                'Start Conference
                HTMLPrint(glTRBlue)
                HTMLPrint("<td COLSPAN=5 align=center> " & glFontW & "<B>" & sDivName & "</B></FONT></td>")
                HTMLPrint("</tr>")
                'End Conference

                For s = 1 To glDivDB.Count - 1
                    'FILTERS BY CONFERENCE

                    If glDivDB(s).Conf = ts Then
                        ' A division belongs to a conference through its Conf field, and its
                        ' glDivDB index is matched against each team's Div.
                        sDivName = Trim(glDivDB(s).Name)
                        'Start Division
                        HTMLPrint(glTRBlue)
                        HTMLPrint("<td>" & glFontW & "<B>" & sDivName & "</B></FONT></td>")
                        HTMLPrint("<td align=right>" & glFontW & "<B>W</B></FONT></td>")
                        HTMLPrint("<td align=right>" & glFontW & "<B>L</B></FONT></td>")
                        HTMLPrint("<td align=right>" & glFontW & "<B>T</B></FONT></td>")
                        HTMLPrint("<td align=right>" & glFontW & "<B>PCT</B></FONT></td>")
                        HTMLPrint("</tr>")
                        'End Division Heading

                        For t = 1 To glLS.Count - 1
                            'FILTERS BY SPECIFIC CONFERENCE
                            If glLS(t).Conf = ts And glLS(t).Div = s Then
                                'Start individual
                                With glStandingsDB(glLS(t).id)
                                    ' glLS supplies the order of teams: its id picks the standings
                                    ' record, and that record's id picks the team. Outside Year1
                                    ' seasons, non-draft teams get an apostrophe and
                                    ' fGetYearRight(Year, 2, -1) before the name.
                                    sTeamName = Trim(glTeamDB(.id).AKA)
                                    If glSeasonOpt.Year1 = False And glTeamDB(.id).Draft = False Then
                                        sTeamName = "'" & fGetYearRight(glTeamDB(.id).Year, 2, -1) & " " & sTeamName
                                    End If

                                    'Start Team Link
                                    If glSeasonOpt.Year1 = True Or glTeamDB(.id).Draft = True Then
                                        ' The file name follows the same rule HTMLSS uses for team
                                        ' pages, so the link targets that team's page when it
                                        ' exists.
                                        sFilename = LCase(Trim(glTeamDB(.id).Name)) & "_" & LCase(Trim(glTeamDB(.id).Nickname))
                                    Else
                                        sFilename = fGetYear(glTeamDB(.id).Year, -1) & "_" & LCase(Trim(glTeamDB(.id).Name)) & "_" & LCase(Trim(glTeamDB(.id).Nickname))
                                    End If
                                    sFilename = Replace(sFilename, " ", "_")
                                    If System.IO.File.Exists(glUserPath & fGetHTMLDir() & LCase(glGlobal.Year) & "\" & sFilename & ".html") = True Then
                                        sFilename = sFilename & ".html"
                                    Else
                                        sFilename = ""
                                    End If
                                    'End Team Link

                                    If t Mod 2 = 0 Then
                                        ' Striping follows the parity of the glLS index, so it
                                        ' need not alternate within a division.
                                        HTMLPrint("<tr class=satbody>")
                                    Else
                                        HTMLPrint("<tr class=satbody2>")
                                    End If

                                    If sFilename <> "" Then
                                        HTMLPrint("<td><A HREF=" & Chr(34) & sFilename & Chr(34) & ">" & sTeamName & "</A></TD>")
                                    Else
                                        HTMLPrint("<td>" & sTeamName & "</TD>")
                                    End If
                                    HTMLPrint("<td align=right>" & Format(.W, "") & "</TD>")
                                    HTMLPrint("<td align=right>" & Format(.L, "") & "</TD>")
                                    HTMLPrint("<td align=right>" & Format(.t, "") & "</TD>")
                                    ' Pct is shown with three decimals and no leading zero, so
                                    ' 0.75 shows as ".750".
                                    HTMLPrint("<td align=right>" & Format(.Pct, "#.000") & "</TD>")
                                    HTMLPrint("</tr>")


                                End With
                                'End Individual
                            End If

                            'END FILTER BY DIVISION

                        Next t

                        'Start Spacer
                        HTMLPrint("<td> </TD>")
                        'End Spacer
                    End If
                    'END FILTER BY CONFERENCE

                Next s

            End If
        Next ts

        '------------------------------------------SUBROUTINES--------------------------------------------
    End Sub
    ''' <summary>
    ''' With bFull False, only glGlobal.Team's games are listed; with bFull True, every fixture with
    ''' at least one team is listed.
    ''' </summary>
    Public Sub HTMLSSSchedule(ByVal bFull As Boolean)
        Dim Record As String
        Dim g As Integer
        Dim i As Integer

        Dim sTeamName As String
        Dim GameNo As Integer

        HTMLPrint("<table class=sat cellpadding=2>")

        If bFull Then
            sTeamName = ""
        Else
            If glSeasonOpt.Year1 = False And glTeamDB(glGlobal.Team).Draft = False Then
                sTeamName = fGetYear(glTeamDB(glGlobal.Team).Year, -1) & " " & Trim(glTeamDB(glGlobal.Team).AKA)
            Else
                sTeamName = Trim(glTeamDB(glGlobal.Team).AKA)
            End If

        End If

        If glSeasonOpt.Playoff = False Then

            'Start Record

            Record = "Record (" & Format(glStandingsDB(glGlobal.Team).W, "") & "-" & Format(glStandingsDB(glGlobal.Team).L, "")
            ' The tie count appears only when there are ties: "Record (10-5-1)" versus "Record
            ' (10-6)".
            If glStandingsDB(glGlobal.Team).t > 0 Then Record = Record & "-" & Format(glStandingsDB(glGlobal.Team).t, "")
            Record = Record & ")"

            HTMLPrint(glTRBlue)
            HTMLPrint("<td align=center COLSPAN=4>" & glFontW & "<B>" & Record & "</B></FONT></td>")
            HTMLPrint("</tr>")

            'End Record

        End If

        'Start Header
        HTMLPrint(glTRBlue)
        'Start Week
        HTMLPrint("<td align=center>" & glFontW & "<B>Wk</B></FONT></td>")
        'Start Result
        HTMLPrint("<td align=center COLSPAN=2>" & glFontW & "<B>Result</B></FONT></td>")
        'Start Opponent
        HTMLPrint("<td>" & glFontW & "<B>Opponent</B></FONT></td>")
        HTMLPrint("</tr>")
        'End Header

        Dim sName As String
        Dim sRes As String

        Dim sPrevWeek As Integer
        Dim FileName As String
        Dim FileName2 As String

        For GameNo = 1 To glScheduleDB.Count - 1
            If glScheduleDB(GameNo).t(0) = glGlobal.Team Or glScheduleDB(GameNo).t(1) = glGlobal.Team Or (bFull = True And (glScheduleDB(GameNo).t(0) > 0 Or glScheduleDB(GameNo).t(1) > 0)) Then
                ' fGetGame with a third argument of False, then True, gives two candidate box
                ' score files. The first one that exists in the year folder is linked.
                FileName = fGetGame(GameNo, True, False)
                FileName2 = fGetGame(GameNo, True, True)

                With glScheduleDB(GameNo)
                    ' g counts printed rows for striping; in playoff mode, printing a round cell
                    ' also increments it.
                    g = g + 1
                    If g Mod 2 = 0 Then
                        HTMLPrint("<tr class=satbody>")
                    Else
                        HTMLPrint("<tr class=satbody2>")
                    End If
                    'TEAMS
                    i = 2
                    ' i picks a letter from "WLT": 2 (loss) by default, 3 for a tie, and 1 when
                    ' this side scored more. With the team in t(0), a 24-17 score gives "W" and
                    ' "24-17".
                    If .SBQ(0, 0) = .SBQ(0, 1) Then i = 3
                    Dim sScore As String
                    ' When the team is t(0), or all games are listed, t(0)'s score comes first and
                    ' the opponent is t(1), shown with "at" except in week 5 of playoff mode.
                    ' Otherwise the team is t(1), the scores are swapped, and t(0) is shown
                    ' without "at".
                    If .t(0) = glGlobal.Team Or bFull = True Then

                        sScore = Format(.SBQ(0, 0), "")
                        sRes = Format(.SBQ(0, 1), "")
                        If .SBQ(0, 0) > .SBQ(0, 1) Then
                            'My Team won
                            i = 1

                        End If
                        ' A zero team slot shows "N/A".
                        If (.t(1)) = 0 Then
                            sName = "N/A"
                        Else

                            'If opponent is at home show the VS, not AT.
                            If .Week = 5 And glSeasonOpt.Playoff = True Then
                                sName = Trim(glTeamDB(.t(1)).AKA)
                            Else
                                sName = "at " & Trim(glTeamDB(.t(1)).AKA)
                            End If

                        End If
                    Else
                        sScore = Format(.SBQ(0, 1), "")
                        sRes = Format(.SBQ(0, 0), "")
                        If .SBQ(0, 1) > .SBQ(0, 0) Then i = 1
                        If (.t(0)) = 0 Then
                            sName = "N/A"
                        Else

                            sName = Trim(glTeamDB(.t(0)).AKA)
                        End If
                    End If

                    If .OT = True Then
                        sName = sName & " (OT)"
                    End If

                    'CHECK

                    If System.IO.File.Exists(glUserPath & fGetHTMLDir() & LCase(glGlobal.Year) & "\" & FileName) = False Then
                        ' Falls back to the second name; if neither file exists, the score is
                        ' printed without a link.
                        FileName = ""
                        If System.IO.File.Exists(glUserPath & fGetHTMLDir() & LCase(glGlobal.Year) & "\" & FileName2) = True Then
                            FileName = FileName2
                        End If
                    End If

                    If glSeasonOpt.Playoff Then
                        ' With bFull False, the round name is printed in every row. With bFull
                        ' True, it is printed only in the first row of each week.
                        If Not bFull Or (bFull And sPrevWeek <> .Week) Then

                            If glSeasonOpt.Tourney Then
                                Record = fGetRound(.Week)
                            Else
                                Record = Trim(glSeasonOpt.Playoff_Round(.Week))
                            End If
                            HTMLPrint("<td align=center>" & Record & "</TD>")
                            g = g + 1
                            sPrevWeek = .Week
                        End If
                        If bFull = False Then
                            HTMLPrint("<td align=center>" & Format(.Week, "") & "</TD>")

                            If .Archived Then
                                HTMLPrint("<td align=center>" & Mid("WLT", i, 1) & "</TD>")
                                If FileName = "" Then
                                    HTMLPrint("<td align=center>" & sScore & "-" & sRes & "</TD>")
                                Else
                                    HTMLPrint("<td align=center><A HREF=" & FileName & ">" & sScore & "-" & sRes & "</A></TD>")
                                End If
                            Else
                                ' Unplayed fixtures call HTMLBlankR(2) in place of the result and
                                ' score cells.
                                HTMLBlankR(2)
                            End If
                        Else
                            HTMLPrint("<td align=center>" & Format(.Week, "") & "</TD>")

                            If .Archived Then
                                HTMLPrint("<td align=center>" & Mid("WLT", i, 1) & "</TD>")
                                If FileName = "" Then
                                    HTMLPrint("<td align=center>" & sScore & "-" & sRes & "</TD>")
                                Else
                                    HTMLPrint("<td align=center><A HREF=" & FileName & ">" & sScore & "-" & sRes & "</A></TD>")
                                End If
                            Else
                                HTMLBlankR(2)
                            End If

                        End If

                    Else
                        'Start Week
                        HTMLPrint("<td align=center>" & Format(.Week, "") & "</TD>")

                        'Start Result
                        If .Archived Then
                            HTMLPrint("<td align=center>" & Mid("WLT", i, 1) & "</TD>")
                            If FileName = "" Then
                                HTMLPrint("<td align=center>" & sScore & "-" & sRes & "</TD>")
                            Else
                                HTMLPrint("<td align=center><A HREF=" & FileName & ">" & sScore & "-" & sRes & "</A></TD>")
                            End If
                        Else
                            HTMLBlankR(2)
                        End If
                        'End Result


                        HTMLPrint("<td align=left>" & sName & "</TD>")
                    End If

                    'End Teams

                    HTMLPrint("</tr>")
                End With
            End If
        Next GameNo

        'Close Table

        HTMLPrint("</table>")

        '------------------------------------------SUBROUTINES--------------------------------------------
    End Sub
    Public Sub HTMLSSPOLL()

        'COLLEGE TOP 40 POLL

        HTMLPrint("<table class=sat cellpadding=2 width=" & Chr(34) & "100%" & Chr(34) & " >")

        'BUILD TOP 40 FOR TEAMS
        HTMLPrint(glTRBlue)
        ' Seven-column table with rank, team, W, L, T, Pct and points, left open for the caller to
        ' close.
        HTMLPrint("<td COLSPAN=7 align=center>" & glFontW & "<B>" & "Top 40 Poll" & "</B></FONT></td>")
        HTMLPrint("</tr>")

        HTMLPrint(glTRBlue)
        HTMLPrint("<td align=center>" & glFontW & "<B>Rank</B></FONT></td>")
        HTMLPrint("<td align=left>" & glFontW & "<B></B></FONT></td>")
        HTMLPrint("<td align=right>" & glFontW & "<B>W</B></FONT></td>")
        HTMLPrint("<td align=right>" & glFontW & "<B>L</B></FONT></td>")
        HTMLPrint("<td align=right>" & glFontW & "<B>T</B></FONT></td>")
        HTMLPrint("<td align=right>" & glFontW & "<B>Pct</B></FONT></td>")
        HTMLPrint("<td align=right>" & glFontW & "<B>Pts</B></FONT></td>")
        HTMLPrint("</tr>")

        Dim s As Integer
        Dim sTeamName As String
        Dim sFilename As String

        Dim sFlag As Boolean
        Dim sQual As Integer
        Dim sTeam As Integer
        Dim sX As Integer

        ' Bubble sort of glPoll positions 1 to FreeTeams by glCollPoll(team, 0), highest first.
        ' Passes repeat until one makes no swap, and because only a strictly smaller value
        ' triggers a swap, ties keep their order. Values 3 then 5 are swapped to 5 then 3.
        Do
            sFlag = True
            For sTeam = 1 To glSeasonOpt.FreeTeams - 1
                If glCollPoll(glPoll(sTeam), 0) < glCollPoll(glPoll(sTeam + 1), 0) Then
                    sX = glPoll(sTeam)
                    glPoll(sTeam) = glPoll(sTeam + 1)
                    glPoll(sTeam + 1) = sX
                    sFlag = False
                End If
            Next sTeam
        Loop Until sFlag = True

        ' At most 40 rows are shown, fewer when glPoll's upper bound is lower.
        sQual = 40
        'Start Team Loop
        If UBound(glPoll) < 40 Then sQual = UBound(glPoll)
        For s = 1 To sQual
            ' Teams with no points are skipped. Rank numbers come from the list position s.
            If glCollPoll(glPoll(s), 0) > 0 Then
                HTMLPrint("<tr class=satbody>")

                ' Poll entries are team numbers, used directly as glStandingsDB indexes.
                With glStandingsDB(glPoll(s))
                    'Calculate Filename
                    sTeamName = Trim(glTeamDB(.id).AKA)
                    If glSeasonOpt.Year1 = False And glTeamDB(.id).Draft = False Then
                        sTeamName = "'" & fGetYearRight(glTeamDB(.id).Year, 2, -1) & " " & sTeamName
                    End If

                    'Start Rank
                    HTMLPrint("<td align=center>" & "#" & Format(s, "") & "</td>")
                    If glSeasonOpt.Year1 = True Or glTeamDB(.id).Draft = True Then
                        sFilename = LCase(Trim(glTeamDB(.id).Name)) & "_" & LCase(Trim(glTeamDB(.id).Nickname))
                    Else
                        sFilename = fGetYear(glTeamDB(.id).Year, -1) & "_" & LCase(Trim(glTeamDB(.id).Name)) & "_" & LCase(Trim(glTeamDB(.id).Nickname))
                    End If
                    sFilename = Replace(sFilename, " ", "_")
                    If System.IO.File.Exists(glUserPath & fGetHTMLDir() & LCase(glGlobal.Year) & "\" & sFilename & ".html") = True Then
                        sFilename = sFilename & ".html"
                    Else
                        sFilename = ""
                    End If

                    If sFilename <> "" Then
                        HTMLPrint("<td align=left><a href=" & sFilename & ">" & sTeamName & "</a></td>")
                    Else
                        HTMLPrint("<td align=left>" & sTeamName & "</td>")
                    End If

                    'Start W
                    HTMLPrint("<td align=right>" & Format(.W, "") & "</td>")
                    'Start L
                    HTMLPrint("<td align=right>" & Format(.L, "") & "</td>")
                    'Start t
                    HTMLPrint("<td align=right>" & Format(.t, "") & "</td>")
                    'Start PCT
                    HTMLPrint("<td align=right>" & Format(.Pct, "#.000") & "</td>")
                    'Start Pts
                    HTMLPrint("<td align=right>" & Format(glCollPoll(glPoll(s), 0) * 1000, "####") & "</td>")

                    HTMLPrint("</tr>")
                End With
            End If
        Next s


        '------------------------------------------SUBROUTINES--------------------------------------------
    End Sub
    Public Sub HTMLSSPOFix(ByVal iT As Integer)

        'SCHEDULE FOR TOURNAMENT
        Dim sPrevWeek As Integer
        Dim sTeamNo As Integer
        Dim sScreenNo As Integer

        ' Lists fixtures under a header row for each round, seven columns wide, and leaves the
        ' table open for the caller. iT of 0 lists all fixtures; otherwise only fixtures involving
        ' team iT are listed.
        HTMLPrint("<table class=sat cellpadding=2 width=" & Chr(34) & "100%" & Chr(34) & " >")

        HTMLPrint(glTRBlue)
        HTMLPrint("<td COLSPAN=7 align=center>" & glFontW & "<B>" & "Schedule" & "</B></FONT></td>")
        HTMLPrint("</tr>")

        For i As Integer = 1 To glScheduleDB.Count - 1
            ' Fixtures with neither team set are skipped.
            If glScheduleDB(i).t(0) > 0 Or glScheduleDB(i).t(1) > 0 Then
                If iT = 0 Or glScheduleDB(i).t(0) = iT Or glScheduleDB(i).t(1) = iT Then
                    ' A header is printed when the week differs from that of the previous listed
                    ' fixture, so fixtures must be grouped by week to get one header per round.
                    ' sPrevWeek starts at 0, so the first listed fixture gets a header unless its
                    ' week is 0.
                    If glScheduleDB(i).Week <> sPrevWeek Then
                        sPrevWeek = glScheduleDB(i).Week
                        Dim sRound As String
                        If glSeasonOpt.Tourney Then
                            sRound = fGetRound(glScheduleDB(i).Week)

                        Else

                            sRound = Trim(glSeasonOpt.Playoff_Round(sPrevWeek))
                        End If

                        HTMLPrint(glTRBlue)
                        HTMLPrint("<td COLSPAN=7 align=center>" & glFontW & "<B>" & sRound & "</B></FONT></td>")
                        HTMLPrint("</tr>")

                    End If

                    ' Both counters rise together and are passed on for each printed fixture.
                    sTeamNo = sTeamNo + 1
                    sScreenNo = sScreenNo + 1

                    HTMLSSPOFixTOP(i, sScreenNo, sTeamNo)

                End If
            End If

        Next i


    End Sub
    '------------------------------------------SUBROUTINES--------------------------------------------
    Public Sub HTMLSSPOFixTOP(ByVal sFixtureNo As Integer, ByVal sScreenNo As Integer, ByVal sTeamNo As Integer)
        'Start Game:
        Dim sT As String
        Dim sn As String


        sT = ""
        ' sT builds the link target and sn the label; a missing home team shows as a cell holding
        ' a single space.
        sn = " "


        If glScheduleDB(sFixtureNo).t(0) > 0 Then
            With glTeamDB(glScheduleDB(sFixtureNo).t(0))
                sn = Trim(.AKA)
                ' Outside Year1 seasons, the label adds an apostrophe and fGetYearRight(Year, 2,
                ' -1). Unlike the file name, this label does not check the Draft flag.
                If glSeasonOpt.Year1 = False Then sn = Trim(.AKA) & " '" & fGetYearRight(.Year, 2, -1)
            End With
        End If
        HTMLPrint("<tr class=satbody>")
        If glScheduleDB(sFixtureNo).t(0) > 0 Then
            With glTeamDB(glScheduleDB(sFixtureNo).t(0))

                ' Same file name rule as HTMLSS uses for team pages, so the link matches a written
                ' team page.
                If glSeasonOpt.Year1 = True Or .Draft = True Then
                    sT = LCase(Trim(.Name)) & "_" & LCase(Trim(.Nickname))
                Else
                    sT = fGetYear(.Year, -1) & "_" & LCase(Trim(.Name)) & "_" & LCase(Trim(.Nickname))
                End If
            End With
        End If
        sT = Replace(sT, " ", "_")
        If System.IO.File.Exists(glUserPath & fGetHTMLDir() & LCase(glGlobal.Year) & "\" & sT & ".html") = True Then
            sT = sT & ".html"
        Else
            sT = ""
        End If

        If sT <> "" Then
            HTMLPrint("<td align=left><a href=" & sT & ">" & sn & "</a></td>")
        Else
            HTMLPrint("<td align=left>" & sn & "</td>")
        End If


        'Start Opponent
        sn = ""

        If glScheduleDB(sFixtureNo).t(1) > 0 Then
            With glTeamDB(glScheduleDB(sFixtureNo).t(1))
                sn = Trim(.AKA)
                If glSeasonOpt.Year1 = False Then sn = Trim(.AKA) & " '" & fGetYearRight(.Year, 2, -1)

            End With
        End If

        ' Neutral fixtures show "vs" and all others show "at".
        If glScheduleDB(sFixtureNo).Neutral = True Then
            HTMLPrint("<td>vs</td>")
        Else
            HTMLPrint("<td>at</td>")
        End If
        sT = ""
        If glScheduleDB(sFixtureNo).t(1) > 0 Then
            With glTeamDB(glScheduleDB(sFixtureNo).t(1))

                If glSeasonOpt.Year1 = True Or .Draft = True Then
                    sT = LCase(Trim(.Name)) & "_" & LCase(Trim(.Nickname))
                Else
                    sT = fGetYear(.Year, -1) & "_" & LCase(Trim(.Name)) & "_" & LCase(Trim(.Nickname))
                End If
                sT = Replace(sT, " ", "_")
                If System.IO.File.Exists(glUserPath & fGetHTMLDir() & LCase(glGlobal.Year) & "\" & sT & ".html") = True Then
                    sT = sT & ".html"
                Else
                    sT = ""
                End If
            End With
        End If

        If sT <> "" Then
            HTMLPrint("<td align=left><a href=" & sT & ">" & sn & "</a></td>")
        Else
            HTMLPrint("<td align=left>" & sn & "</td>")
        End If
        'End Team Name
        'End Opponent

        If glScheduleDB(sFixtureNo).Archived Then
            Dim sHead As String
            ' The box score link uses fGetGame with False and falls back to True when the first
            ' returns an empty string. Unlike HTMLSSSchedule, it does not check whether the file
            ' exists.
            sHead = fGetGame(sFixtureNo, True, False)
            If sHead = "" Then
                sHead = fGetGame(sFixtureNo, True, True)
            End If

            'Start Score (Home)
            If sHead = "" Then
                ' SBQ(0, 0) is t(0)'s score and SBQ(0, 1) is t(1)'s; both link to the same box
                ' score.
                HTMLPrint("<td align=right>" & Format(glScheduleDB(sFixtureNo).SBQ(0, 0), "") & "</td>")
            Else
                HTMLPrint("<td align=right><A HREF=" & sHead & ">" & Format(glScheduleDB(sFixtureNo).SBQ(0, 0), "") & "</A></TD>")
            End If
            'End Score (Home)
            'Start Spacer
            HTMLPrint("<td>-</td>")
            'End Spacer

            'Start Score (Opponent)
            If sHead = "" Then
                HTMLPrint("<td align=right>" & Format(glScheduleDB(sFixtureNo).SBQ(0, 1), "") & "</td>")
            Else
                HTMLPrint("<td align=right><A HREF=" & sHead & ">" & Format(glScheduleDB(sFixtureNo).SBQ(0, 1), "") & "</A></TD>")
            End If
            'End Score (Opponent)
            'Start OT
            If glScheduleDB(sFixtureNo).OT = True Then
                HTMLPrint("<td>ot</td>")
            Else
                ' An empty cell keeps the OT column, so played rows stay seven cells wide.
                HTMLPrint("<td></td>")
            End If
            'End OT
        Else

            'Close for no scores and OT
            HTMLPrint("<td></td><td></td><td></td><td></td>")
        End If

        ' Each row has seven cells: team, vs/at, opponent, score, dash, score and OT. Unplayed
        ' fixtures fill the last four with empty cells.
        HTMLPrint("</tr>")

    End Sub
End Module
