Imports System.IO
Imports System.Net

Module Game_InternetUpdate
    Private request As FtpWebRequest
    Private mFileN As String = ""
    Private mFont As String = ""

    ''' <summary>
    ''' Builds the local page path and the upload request, writes a bare page that holds only the
    ''' opening markup and the closing tags, and uploads it at once. It also sets the font prefix
    ''' that every later table cell depends on. It must run before autoUpdate, because autoUpdate
    ''' does nothing until InternetUpdate is set at the end of this routine.
    ''' </summary>
    Public Sub SetupInternetUpdate()
        ' The prefix is left open so that callers can append either ">" or " color=..." before
        ' closing the tag.
        mFont = "<font face=""Tahoma"" size=""2"""
        Dim sYear As String
        sYear = glGlobal.Year
        ' The year becomes part of both the local and the remote file name. For example, "2010
        ' Season" becomes "2010_season", giving "2010_season.html".
        sYear = LCase(Replace(sYear, " ", "_"))
        ' This path matches the one OpenHTMLUpdateFile creates, so the bytes read below are the
        ' page just written. UploadInternetUpdate reuses this module field, so that routine
        ' depends on this one running first.
        mFileN = glUserPath & fGetHTMLDir() & "update\" & sYear & ".html"

        request = WebRequest.Create("ftp://ftp.sportsgames.example/public_html/secondandtencom/live/" & sYear & ".html")
        request.Credentials = New NetworkCredential("FTP_USER", "FTP_PASSWORD")
        ' UploadFile replaces the remote page on each call rather than appending to it. UsePassive
        ' False puts the transfer in active FTP mode.
        request.Method = WebRequestMethods.Ftp.UploadFile
        request.ConnectionGroupName = "LiveUpdates"
        request.UsePassive = False
        ' Opening the page writes its head and body start, and adding the closing tags gives a
        ' valid empty page. The file has to be closed before ReadAllBytes so that the buffered
        ' text reaches the disk.
        OpenHTMLUpdateFile()

        HTMLPrint("</body>")
        HTMLPrint("</html>")
        CloseHTMLFile()
        Dim fileContents() As Byte = File.ReadAllBytes(mFileN)

        ' The whole file is written in one go. Fetching the response afterwards completes the
        ' transfer, and any FTP failure surfaces there as an exception.
        Using requestStream As System.IO.Stream = request.GetRequestStream()
            requestStream.Write(fileContents, 0, fileContents.Length)
            requestStream.Close()
        End Using
        request.GetResponse().Close()

        RooMessage("Connected", "", "", 2, True)

        ' This flag is what later lets autoUpdate refresh the page. If an exception occurs earlier
        ' in this routine, the flag stays False.
        glGame(glGlobal.RTSGame).InternetUpdate = True
    End Sub

    ''' <summary>
    ''' Re-uploads whatever the page at mFileN currently holds. An FtpWebRequest cannot be sent
    ''' twice, so a fresh request with the same settings is built on every call.
    ''' </summary>
    Public Sub UploadInternetUpdate()
        Dim sYear As String
        sYear = glGlobal.Year
        sYear = LCase(Replace(sYear, " ", "_"))
        request = WebRequest.Create("ftp://ftp.sportsgames.example/public_html/secondandtencom/live/" & sYear & ".html")
        request.Credentials = New NetworkCredential("FTP_USER", "FTP_PASSWORD")
        request.Method = WebRequestMethods.Ftp.UploadFile
        request.ConnectionGroupName = "LiveUpdates"
        request.UsePassive = False

        Dim fileContents() As Byte = File.ReadAllBytes(mFileN)

        Using requestStream As System.IO.Stream = request.GetRequestStream()
            requestStream.Write(fileContents, 0, fileContents.Length)
            requestStream.Close()
        End Using
        request.GetResponse().Close()

    End Sub

    ''' <summary>
    ''' Rebuilds the live page from the current game state and uploads it. It returns early when
    ''' updates were never set up, and also during auto-play. The steps run in order: open the file,
    ''' write the header and the three-column body, close the markup and the file, then upload.
    ''' </summary>
    Public Sub autoUpdate()
        If glGame(glGlobal.RTSGame).InternetUpdate = False Then Exit Sub
        If glGame(glGlobal.RTSGame).AutoPlay = True Then Exit Sub

        OpenHTMLUpdateFile()
        ShowGameHeader_Update()

        ShowIndOffense_Update()

        HTMLPrint("</body>")
        HTMLPrint("</html>")

        CloseHTMLFile()
        UploadInternetUpdate()

    End Sub

    ''' <summary>
    ''' Writes the main three-column table: team 0's summary and leaders on the left, the scoreboard
    ''' and commentary in the middle, and team 1's summary and leaders on the right. GAStats entries
    ''' 0 and 1 are read here as the two teams' totals.
    ''' </summary>
    Public Sub ShowIndOffense_Update()
        Dim sTemp As String
        Dim offTBC(1) As Integer
        Dim tYards(1) As Integer
        Dim tYardsP(1) As Integer

        Dim iTeam As Integer
        Dim iWS As Integer
        Dim iGA As Integer
        Dim gGA As c_GA
        iGA = glGlobal.RTSGame

        gGA = glGA(iGA)

        For iTeam = 0 To 1
            ' In pro mode, Data(9) is subtracted from Data(4) before Data(11) is added for Total
            ' Net Yards. In college mode it is not subtracted. For example, with 150, 20 and 200,
            ' pro shows 330 and college shows 350.
            offTBC(iTeam) = gGA.GAStats(iTeam).Data(9)
            If glUserOpt.College = True Then
                tYards(iTeam) = gGA.GAStats(iTeam).Data(4)
            Else
                tYards(iTeam) = gGA.GAStats(iTeam).Data(4) - offTBC(iTeam)
            End If
            tYardsP(iTeam) = gGA.GAStats(iTeam).Data(11)
        Next iTeam

        HTMLPrint("<table align=top valign=top cellpadding=2 width=""100%"" >")
        HTMLPrint("<td align=top valign=top width=33%>")
        HTMLPrint("<table align=top cellpadding=2 width=""100%"" >") ' left menu 

        HTMLTR()
        Dim sRecord As String
        ' The record is only appended in regular-season games. The tie count is added only when it
        ' is positive, so a team shows "(9-6)" or "(9-6-1)".
        sRecord = fGetYearTeam(gGA.TeamID(0), False, False)

        If glSeasonOpt.Exhibition = False Then
            If glSeasonOpt.Playoff = False Then
                sRecord = sRecord & " (" & Format(glStandingsDB(gGA.TeamID(0)).W, "")
                sRecord = sRecord & "-" & Format(glStandingsDB(gGA.TeamID(0)).L, "")
                If glStandingsDB(gGA.TeamID(0)).t > 0 Then
                    sRecord = sRecord & "-" & Format(glStandingsDB(gGA.TeamID(0)).t, "")
                End If
                sRecord = sRecord & ")"
            End If
        End If

        HTMLPrint("<td align=center width=""100%""BGCOLOR=" & fHTMLBC(0) & " >" & mFont & " color=" & fHTMLFC(0) & "><B>" & sRecord & "</B></FONT></td>")

        HTMLTRE()
        HTMLTABLEE()

        HTMLPrint("<table align=top cellpadding=2 width=""100%"" >") ' left menu 

        'HEADERS
        HTMLTR()
        HTMLPrint("<td align=Left width=""60%"">" & mFont & ">Total Net Yards</FONT></td>")
        HTMLPrint("<td align=center width=""40%"">" & mFont & ">" & Format((tYards(0) + tYardsP(0)), "") & "</FONT></td>")
        HTMLTRE()

        HTMLTR()
        HTMLPrint("<td align=Left width=""60%"">" & mFont & ">Penalties - Yards</FONT></td>")
        HTMLPrint("<td align=center width=""40%"">" & mFont & ">" & Format(gGA.GATeam(19, 0), "") & "-" & Format(gGA.GATeam(20, 0), "") & "</FONT></td>")
        HTMLTRE()

        HTMLTR()
        HTMLPrint("<td align=Left width=""60%"">" & mFont & ">Time of Possession</FONT></td>")
        ' GATeam(21, team) is shown as minutes:seconds. For example, 1845 gives Int(30.75) = 30
        ' and 1845 - 1800 = 45, which displays as "30:45".
        sTemp = Format(Int(gGA.GATeam(21, 0) / 60), "#0")
        sTemp = sTemp & ":" & Format((gGA.GATeam(21, 0) - (Int(gGA.GATeam(21, 0) / 60) * 60)), "00")
        HTMLPrint("<td align=center width=""40%"">" & mFont & ">" & sTemp & "</FONT></td>")
        HTMLTRE()

        HTMLTR()
        HTMLPrint("<td align=Left width=""60%"">" & mFont & ">Total Turnovers</FONT></td>")
        ' Each side's turnover total adds its own Data(16) to the opponent's Data(20). The
        ' right-hand column mirrors this with the indices swapped.
        HTMLPrint("<td align=center width=""40%"">" & mFont & ">" + Format((gGA.GAStats(0).Data(16) + gGA.GAStats(1).Data(20)), "") & "</FONT></td>")
        HTMLTRE()

        HTMLTABLEE()

        ' Sections 1 to 5 select passing, rushing, receiving, defense and kicking in
        ' PrintStatsStuff_Update. Each section gets its own inner table.
        For iWS = 1 To 5
            HTMLPrint("<table cellpadding=0 width=""100%"" >")
            PrintStatsStuff_Update(iWS, 0)
            HTMLTABLEE()
        Next iWS
        HTMLPrint("</td>")
        HTMLPrint("<td align=top valign=top width=33%>")

        HTMLPrint("<table align=top  cellpadding=0 width=""100%"" >") 'mid menu
        HTMLTR()
        HTMLPrint("<td align=center valign=top width=50%><FONT size=5><B>" & fGetYearTeam(gGA.TeamID(0), False, False) & "</B></FONT></td>")
        HTMLPrint("<td align=center valign=top width=50%><FONT size=5><B>" & fGetYearTeam(gGA.TeamID(1), False, False) & "</B></FONT></td>")
        HTMLTRE()

        'team
        HTMLTR()
        ' OldPoss 0 places the Possession label under team 0. Any other value places it under team
        ' 1.
        If glGame(glGlobal.RTSGame).OldPoss = 0 Then
            HTMLPrint("<td align=center valign=top width=50%><FONT size=2><I>Possession</I></FONT></td>")
            HTMLPrint("<td align=center valign=top width=50%> </td>")
        Else
            HTMLPrint("<td align=center valign=top width=50%> </td>")
            HTMLPrint("<td align=center valign=top width=50%><FONT size=2><I>Possession</I></FONT></td>")
        End If
        HTMLTRE()

        HTMLTR()
        HTMLPrint("<td align=center valign=top width=50%><FONT size=8><B>" & Format(glLUD.Score(0), "") & "</B></FONT></td>")
        HTMLPrint("<td align=center valign=top width=50%><FONT size=8><B>" & Format(glLUD.Score(1), "") & "</B></FONT></td>")
        HTMLTRE()

        HTMLTR()
        HTMLPrint("<td align=center valign=top width=50%>TO: " & Format(glLUD.Timeout(0), "") & "</td>")
        HTMLPrint("<td align=center valign=top width=50%>TO: " & Format(glLUD.Timeout(1), "") & "</td>")
        HTMLTRE()

        HTMLTR()
        HTMLPrint("<td COLSPAN=2 align=center valign=top width=100%><FONT size=5><B>" & glLUD.TimeString & "</B></FONT></td>")
        HTMLTRE()

        HTMLTR()
        HTMLPrint("<td COLSPAN=2 align=center valign=top width=100%><FONT size=5><B>" & glLUD.DownString & "</B></FONT></td>")
        HTMLTRE()

        HTMLTR()
        HTMLPrint("<td COLSPAN=2 align=left valign=top width=100%><FONT size=1><B>__________________</B></FONT></td>")
        HTMLTRE()

        ' The commentary loop starts at index 1, so the entry at index 0 is never printed. Each
        ' entry's Store text is written as-is, without HTML encoding.
        For iWS = 1 To glGame(glGlobal.RTSGame).Comm.Count - 1
            HTMLTR()
            HTMLPrint("<td colspan=2 align=left >" & mFont & ">" & glGame(glGlobal.RTSGame).Comm(iWS).Store & "</Font></td>")
            HTMLTRE()
        Next iWS
        HTMLTABLEE()
        HTMLPrint("</td>")

        HTMLPrint("<td align=top valign=top width=33%>")

        HTMLPrint("<table align=top cellpadding=2 width=""100%"" >")

        HTMLTR()
        sRecord = fGetYearTeam(gGA.TeamID(1), False, False)
        If glSeasonOpt.Exhibition = False Then
            If glSeasonOpt.Playoff = False Then
                sRecord = sRecord & " (" & Format(glStandingsDB(gGA.TeamID(1)).W, "")
                sRecord = sRecord & "-" & Format(glStandingsDB(gGA.TeamID(1)).L, "")
                If glStandingsDB(gGA.TeamID(1)).t > 0 Then
                    sRecord = sRecord & "-" & Format(glStandingsDB(gGA.TeamID(1)).t, "")
                End If
                sRecord = sRecord & ")"
            End If
        End If

        HTMLPrint("<td align=center width=""100%""BGCOLOR=" & fHTMLBC(1) & " >" & mFont & " color=" & fHTMLFC(1) & "><B>" & sRecord & "</B></FONT></td>")

        HTMLTRE()
        HTMLTABLEE()

        HTMLPrint("<table align=top cellpadding=2 width=""100%"" >")
        HTMLTR()
        HTMLPrint("<td align=Left width=""60%"">" & mFont & ">Total Net Yards</FONT></td>")
        HTMLPrint("<td align=center width=""40%"">" + mFont + ">" + Format((tYards(1) + tYardsP(1)), "") + "</FONT></td>")
        HTMLTRE()

        HTMLTR()
        HTMLPrint("<td align=Left width=""60%"">" & mFont & ">Penalties - Yards</FONT></td>")
        HTMLPrint("<td align=center width=""40%"">" & mFont & ">" + Format(gGA.GATeam(19, 1), "") + "-" + Format(gGA.GATeam(20, 1), "") & "</FONT></td>")
        HTMLTRE()

        HTMLTR()
        HTMLPrint("<td align=Left width=""60%"">" & mFont & ">Time of Possession</FONT></td>")
        sTemp = Format(Int(gGA.GATeam(21, 1) / 60), "#0")
        sTemp = sTemp + ":" + Format((gGA.GATeam(21, 1) - (Int(gGA.GATeam(21, 1) / 60) * 60)), "00")
        HTMLPrint("<td align=center width=""40%"">" + mFont + ">" + sTemp + "</FONT></td>")
        HTMLTRE()

        HTMLTR()
        HTMLPrint("<td align=Left width=""60%"">" & mFont & ">Total Turnovers</FONT></td>")
        HTMLPrint("<td align=center width=""40%"">" + mFont + ">" + Format((gGA.GAStats(1).Data(16) + gGA.GAStats(0).Data(20)), "") + "</FONT></td>")
        HTMLTRE()

        HTMLTABLEE()

        For iWS = 1 To 5

            HTMLPrint("<table cellpadding=0 width=""100%"" >")
            PrintStatsStuff_Update(iWS, 1)
            HTMLTABLEE()
        Next iWS

        ' This closes the inner table of the right column, the right-hand cell, and then the outer
        ' three-column table opened at the top.
        HTMLTABLEE()
        HTMLPrint("</td>")

        HTMLTABLEE()

        gGA = Nothing
    End Sub

    ''' <summary>
    ''' Writes one leader table for one team and one stat section. Qualifying players are gathered
    ''' through the shared sort helpers, the sort is run, and one row is printed per sorted slot.
    ''' ClearSort must come first, or rows left over from the previous section or team would be
    ''' mixed in.
    ''' </summary>
    Public Sub PrintStatsStuff_Update(ByVal sWS As Integer, ByVal sTeam As Integer)
        Dim i As Integer
        Dim iLoop As Integer
        Dim sTitle As String = ""
        Dim sCols As String = ""
        Dim iData(1, 0) As Integer

        Dim sTitles() As String
        Dim gGA As c_GA

        ClearSort()

        gGA = glGA(glGlobal.RTSGame)

        Select Case sWS
            Case 1 ' passing

                sCols = "C/A*YDS*TD*INT"
                sTitle = "Passing"

                ' The loop starts at 2 because entries 0 and 1 hold team totals. Data(1) must
                ' equal sTeam, so only that side's players are listed.
                For iLoop = 2 To gGA.GAStats.Count - 1
                    If gGA.GAStats(iLoop).Data(2) > 0 And gGA.GAStats(iLoop).Data(1) = sTeam Then
                        AddSort(iLoop, gGA.GAStats(iLoop).Data(2), False)
                    End If
                Next iLoop
            Case 2 ' Rushing

                sCols = "ATT*YDS*TD*LG"
                sTitle = "Rushing"

                For iLoop = 2 To gGA.GAStats.Count - 1
                    If gGA.GAStats(iLoop).Data(10) > 0 And gGA.GAStats(iLoop).Data(1) = sTeam Then
                        AddSort(iLoop, gGA.GAStats(iLoop).Data(10), False)
                    End If
                Next iLoop
            Case 3 ' receiving

                sCols = "REC*YDS*TD*LG"
                sTitle = "Receiving"

                For iLoop = 2 To gGA.GAStats.Count - 1
                    If gGA.GAStats(iLoop).Data(78) > 0 And gGA.GAStats(iLoop).Data(1) = sTeam Then
                        AddSort(iLoop, gGA.GAStats(iLoop).Data(78), False)
                    End If
                Next iLoop
            Case 4 ' defense

                sCols = "T-A*SCK*INT*FF"
                sTitle = "Defense"

                For iLoop = 2 To gGA.GAStats.Count - 1
                    Dim tTotal As Integer
                    ' A player qualifies for the defense table if any of five counters is nonzero,
                    ' but the ordering uses Data(33) alone. A player with only a sack can
                    ' therefore appear with a sort value of 0.
                    tTotal = gGA.GAStats(iLoop).Data(33) + gGA.GAStats(iLoop).Data(32) + gGA.GAStats(iLoop).Data(24) + gGA.GAStats(iLoop).Data(20) + gGA.GAStats(iLoop).Data(35)
                    If tTotal > 0 And gGA.GAStats(iLoop).Data(1) = sTeam Then
                        AddSort(iLoop, gGA.GAStats(iLoop).Data(33), False)
                    End If
                Next iLoop
            Case 5 ' kicking

                sCols = "FG*LG*XP*PTS"
                sTitle = "Kicking"

                For iLoop = 2 To gGA.GAStats.Count - 1
                    Dim tTotal As Integer
                    tTotal = gGA.GAStats(iLoop).Data(37) + gGA.GAStats(iLoop).Data(49)
                    If tTotal > 0 And gGA.GAStats(iLoop).Data(1) = sTeam Then
                        ' Kickers qualify on Data(37) or Data(49), and the ordering uses Data(36).
                        AddSort(iLoop, gGA.GAStats(iLoop).Data(36), False)
                    End If
                Next iLoop
        End Select
        SortIt()
        If UBound(glSortNo) > UBound(iData, 2) Then
            ReDim Preserve iData(1, UBound(glSortNo))
        End If

        ' The column headers come from the star-separated list. For example, "C/A*YDS*TD*INT"
        ' gives four headers, so UBound is 3.
        sTitles = Split(sCols, "*")


        HTMLTR()
        HTMLPrint("<td align=left width=40% BGCOLOR=""#bebebe"">" & mFont & " ><B>" & sTitle & "</B></Font></td>")

        For i = 0 To UBound(sTitles)
            HTMLPrint("<td align=right width=15% BGCOLOR=""#bebebe"">" & mFont & " ><B>" & sTitles(i) & "</B></Font></td>")
        Next i

        HTMLTRE()
        ' Rows alternate between two body styles by odd and even position. A slot holding 0 or
        ' less prints blank cells instead of a player, and 2 + UBound(sTitles) covers the name
        ' cell plus the four stat cells.
        For i = 1 To UBound(glSortNo)
            If i Mod 2 = 1 Then
                HTMLTRBody()
            Else
                HTMLTRBody2()
            End If


            If glSortNo(i) > 0 Then
                PrintStatsLine_Update(sWS, glSortNo(i), sTeam)
            Else
                HTMLBlankR(2 + UBound(sTitles))
            End If

            HTMLTRE()
        Next i
        gGA = Nothing
    End Sub

    ''' <summary>
    ''' Prints one row for a GAStats entry. Indices below 2 are labelled "Totals" in bold. Otherwise
    ''' the name is looked up through Data(0), and it is replaced with "TEAM" when that id equals
    ''' the team's franchise id.
    ''' </summary>
    Public Sub PrintStatsLine_Update(ByVal sWS As Integer, ByVal sSort As Integer, ByVal sTeam As Integer)
        Dim sStr As String
        Dim iGA As Integer
        Dim sTemp As String = ""
        Dim i As Integer
        Dim iLen As Integer
        Dim iU As Integer
        Dim gGA As c_GA
        iGA = glGlobal.RTSGame
        gGA = glGA(iGA)

        If sSort < 2 Then
            sStr = "Totals"
        Else
            iU = gGA.GAStats(sSort).Data(0)
            sStr = Trim(glUIDDB(iU).cName) & " "
            sStr = sStr & Trim(glUIDDB(iU).sName)
            If iU = glTeamDB(gGA.TeamID(sTeam)).Franchise Then sStr = "TEAM"
        End If

        Select Case sWS
            Case 1 ' passing:

                ' Each string packs four two-digit Data indices, one per column. Mid extracts a
                ' pair and Val converts it, so "03040607" reads Data(3), Data(4), Data(6) and
                ' Data(7).
                sTemp = "03040607"
            Case 2 ' rushing
                sTemp = "10111312"
            Case 3 ' receiving
                sTemp = "78798180"
            Case 4 ' defense:

                sTemp = "33242035"
            Case 5 ' Kicking

                sTemp = "37504949"
        End Select

        If sSort < 2 Then
            HTMLPrint("<td align=left>" & mFont & "><B>" & sStr & "</B></Font></td>")
        Else
            HTMLPrint("<td align=left>" & mFont & ">" & sStr & "</Font></td>")
        End If

        ' Eight characters give iLen = 3, so the loop covers columns 0 to 3. Each value is shown
        ' as its absolute value.
        iLen = Len(sTemp) / 2 - 1
        For i = 0 To iLen
            iU = Math.Abs(gGA.GAStats(sSort).Data(Val(Mid(sTemp, 1 + i * 2, 2))))
            sStr = Format(iU, "")

            'add C/A to yards stuff
            If sWS = 1 And i = 0 Then
                sStr = sStr & "/" & Format(gGA.GAStats(sSort).Data(2), "")
            End If

            'add assists to tackles
            If sWS = 4 And i = 0 Then
                sStr = sStr & "-" & Format(gGA.GAStats(sSort).Data(32), "")
            End If

            ' For kicking, column 0 becomes Data(37)/Data(36), column 2 becomes Data(49)/Data(48),
            ' and column 3 is replaced entirely.
            If sWS = 5 And i = 0 Then
                sStr = sStr & "/" & Format(gGA.GAStats(sSort).Data(36), "")
            End If

            If sWS = 5 And i = 2 Then
                sStr = sStr & "/" & Format(gGA.GAStats(sSort).Data(48), "")
            End If

            If sWS = 5 And i = 3 Then
                ' The points column is recomputed rather than read. For example, 2 and 3 give 2 *
                ' 3 + 3 = 9.
                sStr = Format(gGA.GAStats(sSort).Data(37) * 3 + gGA.GAStats(sSort).Data(49), "")
            End If

            If sSort < 2 Then
                HTMLPrint("<td align=right>" + mFont + "><B>" + sStr + "</B></Font></td>")
            Else
                HTMLPrint("<td align=right>" + mFont + ">" + sStr + "</Font></td>")
            End If


        Next i

        gGA = Nothing
    End Sub

    ''' <summary>
    ''' Creates, or truncates, the year-named page and stores the stream and writer in glGlobal,
    ''' where the HTML print helpers and CloseHTMLFile are called after this. It then writes the
    ''' head and body start that every later writer appends to.
    ''' </summary>
    Public Sub OpenHTMLUpdateFile()
        Dim sYear As String
        sYear = glGlobal.Year
        sYear = LCase(Replace(sYear, " ", "_"))
        CheckHTML()
        glGlobal.htmlFS = New FileStream(glUserPath & fGetHTMLDir() & "update\" & sYear & ".html", FileMode.Create)
        glGlobal.htmlSW = New StreamWriter(glGlobal.htmlFS)

        HTMLPrint("<html>")
        HTMLPrint("<head>")
        ' The refresh meta tag asks viewers' browsers to reload the page every 10 seconds, so
        ' repeated uploads show up without user action.
        HTMLPrint("<meta http-equiv=" & vbCr & "refresh" & vbCr & " content=" & vbCr & "10" & vbCr & " > ")
        HTMLPrint("<title>SAT V10 - " & sYear & "</title>")
        HTMLPrint("</head>")
        HTMLPrint("<link rel=""stylesheet"" type=""text/css"" href=""SAT.css"">")

        HTMLPrint("<body bgcolor=""#ffffff"" LINK=" & glBlue & " ALINK=" & glBlue & " VLINK=" & glBlue & ">")
        HTMLPrint("<body background=liveback.jpg>")
    End Sub

    ''' <summary>
    ''' Writes the banner tables above the scoreboard. These are the season context line, the
    ''' matchup line, and a location and date line, optionally followed by a line naming the
    ''' internet players.
    ''' </summary>
    Public Sub ShowGameHeader_Update()
        Dim sTitle As String
        Dim sHeader As String
        Dim sDate As String

        sHeader = fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(0), False, False)

        ' Exhibitions always use "at". Scheduled games use "vs" when the schedule marks a neutral
        ' site, and "at" otherwise.
        If glSeasonOpt.Exhibition Then
            sHeader = sHeader & " at " & fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(1), False, False)
        Else
            If glScheduleDB(glGA(glGlobal.RTSGame).id).Neutral Then
                sHeader = sHeader & " vs " & fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(1), False, False)
            Else
                sHeader = sHeader & " at " & fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(1), False, False)
            End If
        End If

        ' Month 0 in the schedule leaves the date blank, so the line ends with "on " and nothing
        ' after it.
        If glScheduleDB(glGA(glGlobal.RTSGame).id).Month = 0 Then
            sDate = ""
        Else
            sDate = fgetDateGA(0)
        End If

        If glSeasonOpt.Exhibition Then
            HTMLPrint("<table class=sat cellpadding=0 width=""100%"" >")
            HTMLTR()
            HTMLPrint("<TD align=center><FONT size=3><B>Exhibition Game</B></FONT></TD>")
            HTMLTRE()
            HTMLTABLEE()
        Else
            HTMLPrint("<table class=sat cellpadding=0 width=""100%"" >")
            HTMLTR()
            If glSeasonOpt.Playoff Then

                ' Tournament playoffs take their round name from fGetRound. Other playoffs index
                ' Playoff_Round by the schedule week, and the regular season shows "Week n".
                If glSeasonOpt.Tourney Then
                    sTitle = glGlobal.Year & " - " & fGetRound(glScheduleDB(glGA(glGlobal.RTSGame).id).Week)
                Else
                    sTitle = glGlobal.Year & " - " & Trim(glSeasonOpt.Playoff_Round(glScheduleDB(glGA(glGlobal.RTSGame).id).Week))
                End If

            Else
                sTitle = glGlobal.Year & " - Week " & Format(glScheduleDB(glGA(glGlobal.RTSGame).id).Week, "")
            End If
            HTMLPrint("<TD align=center width=""100%""><FONT size=3><B>" & sTitle & "</B></FONT></TD>")
            HTMLTRE()
            HTMLTABLEE()
        End If


        HTMLPrint("<table class=sat cellpadding=0 width=""100%"" >")
        HTMLTR()
        HTMLPrint("<td align=center><FONT size=5><B>" & sHeader & "</B></FONT></td>")
        HTMLTRE()
        HTMLTABLEE()


        HTMLPrint("<table class=sat cellpadding=0 width=""100%"" >")
        HTMLTR()

        Dim sArena As String = ""
        Dim bDome As Boolean = False
        Dim iSurface As Integer

        If glUserOpt.College Then
            sArena = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Name
            iSurface = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Surface
            ' Any nonzero Dome value counts as a dome. Stadium data comes from the college or pro
            ' table according to the college option.
            bDome = (glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Dome <> 0)

        Else
            sArena = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Name
            iSurface = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Surface
            bDome = (glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Dome <> 0)

        End If

        If glSeasonOpt.Exhibition Then
            sTitle = "Played at " & sArena
        Else
            ' "Played a" and "t " are split so that a scheduled game name can be inserted. The
            ' result is either "Played at Arena" or "Name at Arena".
            sTitle = "Played a"
            If Trim(glScheduleDB(glGA(glGlobal.RTSGame).id).Name) <> "" Then sTitle = Trim(glScheduleDB(glGA(glGlobal.RTSGame).id).Name) & " a"
            sTitle = sTitle & "t " & sArena
        End If
        sTitle = sTitle & " on " & sDate
        HTMLPrint("<TD align=center width=""100%""><FONT size=3><B>" & sTitle & "</B></FONT></TD>")
        If glSeasonOpt.Exhibition = False Then
            ' In scheduled games, the player line appears only for archived internet games, using
            ' the names stored with the game.
            If glScheduleDB(glGA(glGlobal.RTSGame).id).Archived Then
                If glGame(glGlobal.RTSGame).Internet.Internet Then
                    sHeader = "Internet game played between "
                    sHeader = sHeader & Trim(glGame(glGlobal.RTSGame).Internet.cName(0)) & " " & Trim(glGame(glGlobal.RTSGame).Internet.sName(0))
                    sHeader = sHeader & " and " & Trim(glGame(glGlobal.RTSGame).Internet.cName(1)) & " " & Trim(glGame(glGlobal.RTSGame).Internet.sName(1)) & "."
                    ' The row is closed and reopened so that the player line gets its own row.
                    ' Names are HTML-encoded before output.
                    HTMLTRE()
                    HTMLTR()
                    HTMLPrint("<TD align=center width=""100%""><FONT size=2><B>" & WebUtility.HtmlEncode(sHeader) & "</B></FONT></TD>")
                End If
            End If
        Else
            If glGame(glGlobal.RTSGame).Internet.Internet Then
                sHeader = "Internet game played between "
                sHeader = sHeader & Trim(glGame(glGlobal.RTSGame).Internet.cName(0)) & " " & Trim(glGame(glGlobal.RTSGame).Internet.sName(0))
                sHeader = sHeader & " and " & Trim(glGame(glGlobal.RTSGame).Internet.cName(1)) & " " & Trim(glGame(glGlobal.RTSGame).Internet.sName(1)) & "."
                HTMLTRE()
                HTMLTR()
                HTMLPrint("<TD align=center width=""100%""><FONT size=2><B>" & WebUtility.HtmlEncode(sHeader) & "</B></FONT></TD>")
            ElseIf glInternet.Connected Then
                sHeader = "Internet game played between "
                If glInternet.ServerTeam = 1 Then
                    sHeader = sHeader & Trim(glInternet.ClientcName) & " " & Trim(glInternet.ClientsName)
                    sHeader = sHeader & " and " & Trim(glInternet.ServercName) & " " & Trim(glInternet.ServersName) & "."
                Else
                    sHeader = sHeader & Trim(glInternet.ServercName) & " " & Trim(glInternet.ServersName)
                    sHeader = sHeader & " and " & Trim(glInternet.ClientcName) & " " & Trim(glInternet.ClientsName) & "."
                End If

                HTMLTRE()
                HTMLTR()
                HTMLPrint("<TD align=center width=""100%""><FONT size=2><B>" & WebUtility.HtmlEncode(sHeader) & "</B></FONT></TD>")
            End If

        End If
        ' This closes the last open row and table whichever branch ran. When no player line was
        ' added, it closes the location row.
        HTMLTRE()
        HTMLTABLEE()
    End Sub
End Module
