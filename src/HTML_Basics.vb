''' <summary>
''' Writes the program's HTML report pages to disk through one shared writer held in glGlobal.htmlFS
''' and glGlobal.htmlSW. Each Open routine builds a lowercase file name with underscores and calls
''' CheckHTML so the season folder exists. It then creates the file, replacing any old copy, and
''' writes the page head and opening body tag. Callers add rows and cells through HTMLPrint and the
''' small tag helpers, then must finish with CloseHTMLFile or CloseHTMlGameFile, which close and
''' clear the shared writer, so pages are written one at a time. Link helpers return a file name
''' only when the target page already exists, and fGetQBRate computes passer rating under college or
''' pro rules.
''' </summary>
Module HTML_Basics
    Sub OpenHTMLPReportFile(ByVal sFile As String)
        Dim sName As String

        sName = sFile
        ' The file name is lowercased with spaces as underscores, so "Team Stats" becomes
        ' "team_stats.html", while the page title keeps the caller's original text.
        sName = LCase(Replace(sName, " ", "_"))

        ' CheckHTML must run before the FileStream is built, because creating a file inside a
        ' missing year folder fails.
        CheckHTML()

        ' The path is user path + "HTML\" or "HTML_C\" + year + "\" + name + ".html".
        ' FileMode.Create overwrites any existing page of the same name.
        glGlobal.htmlFS = New System.IO.FileStream(glUserPath & fGetHTMLDir() & glGlobal.Year & "\" & sName & ".html", IO.FileMode.Create)
        glGlobal.htmlSW = New System.IO.StreamWriter(glGlobal.htmlFS)

        HTMLPrint("<html>")
        HTMLPrint("<head>")
        HTMLPrint("<title>SAT V10 - " & sFile & "</title>")
        HTMLPrint("</head>")
        ' The relative stylesheet link resolves to the sat.css copy that CheckHTML places in the
        ' same year folder.
        HTMLPrint("<link rel=""stylesheet"" type=""text/css"" href=""SAT.css"">")
        ' The body is left open; the caller writes the content and closes it with
        ' CloseHTMlGameFile.
        HTMLPrint("<body bgcolor=""#ffffff"" LINK=" & glBlue & " ALINK=" & glBlue & " VLINK=" & glBlue & ">")
    End Sub
    Sub OpenHTMLBestTeamsFile()
        Dim sName As String

        sName = "BestTeams"
        ' The constant has no spaces, so only the lowercasing has an effect, giving
        ' "bestteams.html".
        sName = LCase(Replace(sName, " ", "_"))

        CheckHTML()

        glGlobal.htmlFS = New System.IO.FileStream(glUserPath & fGetHTMLDir() & glGlobal.Year & "\" & sName & ".html", IO.FileMode.Create)
        glGlobal.htmlSW = New System.IO.StreamWriter(glGlobal.htmlFS)

        HTMLPrint("<html>")
        HTMLPrint("<head>")
        HTMLPrint("<title>SAT V10 - " & sName & "</title>")
        HTMLPrint("</head>")
        HTMLPrint("<link rel=""stylesheet"" type=""text/css"" href=""SAT.css"">")
        HTMLPrint("<body bgcolor=""#ffffff"" LINK=" & glBlue & " ALINK=" & glBlue & " VLINK=" & glBlue & ">")
    End Sub
    Sub OpenHTMLBestGamesFile()
        Dim sName As String

        sName = "BestGames"
        sName = LCase(Replace(sName, " ", "_"))

        CheckHTML()

        glGlobal.htmlFS = New System.IO.FileStream(glUserPath & fGetHTMLDir() & glGlobal.Year & "\" & sName & ".html", IO.FileMode.Create)
        glGlobal.htmlSW = New System.IO.StreamWriter(glGlobal.htmlFS)

        HTMLPrint("<html>")
        HTMLPrint("<head>")
        HTMLPrint("<title>SAT V8 - " & sName & "</title>")
        HTMLPrint("</head>")
        HTMLPrint("<link rel=""stylesheet"" type=""text/css"" href=""SAT.css"">")
        HTMLPrint("<body bgcolor=""#ffffff"" LINK=" & glBlue & " ALINK=" & glBlue & " VLINK=" & glBlue & ">")

        ' Writes a one-cell title banner with the year, "Game Highlights" and the fGetStatTitle
        ' suffix. It closes the table at once so callers start their own tables below it.
        HTMLPrint("<table class=sat cellpadding=2 width=600>")
        HTMLPrint("<td BGCOLOR=" & glBlue & " align=center><FONT Size=4 color=" & glWhite & "><B>" & glGlobal.Year & " - Game Highlights" & fGetStatTitle() & "</B></FONT></td>")
        HTMLTRE()
        HTMLTABLEE()

    End Sub
    Sub OpenHTMLBestPlaysFile()
        Dim sName As String

        sName = "BestPlays"
        sName = LCase(Replace(sName, " ", "_"))

        CheckHTML()

        glGlobal.htmlFS = New System.IO.FileStream(glUserPath & fGetHTMLDir() & glGlobal.Year & "\" & sName & ".html", IO.FileMode.Create)
        glGlobal.htmlSW = New System.IO.StreamWriter(glGlobal.htmlFS)

        HTMLPrint("<html>")
        HTMLPrint("<head>")
        HTMLPrint("<title>SAT V8 - " & sName & "</title>")
        HTMLPrint("</head>")
        HTMLPrint("<link rel=""stylesheet"" type=""text/css"" href=""SAT.css"">")
        HTMLPrint("<body bgcolor=""#ffffff"" LINK=" & glBlue & " ALINK=" & glBlue & " VLINK=" & glBlue & ">")

        ' Same banner as the best-games page, but 650 wide.
        HTMLPrint("<table class=sat cellpadding=2 width=650>")
        HTMLPrint("<td BGCOLOR=" & glBlue & " align=center><FONT Size=4 color=" & glWhite & "><B>" & glGlobal.Year & " - Game Highlights" & fGetStatTitle() & "</B></FONT></td>")
        HTMLTRE()
        HTMLTABLEE()

    End Sub
    Sub OpenHTMLBestPlayersFile()
        Dim sName As String

        sName = "BestPlayers"
        sName = LCase(Replace(sName, " ", "_"))

        CheckHTML()

        glGlobal.htmlFS = New System.IO.FileStream(glUserPath & fGetHTMLDir() & glGlobal.Year & "\" & sName & ".html", IO.FileMode.Create)
        glGlobal.htmlSW = New System.IO.StreamWriter(glGlobal.htmlFS)

        HTMLPrint("<html>")
        HTMLPrint("<head>")
        HTMLPrint("<title>SAT V8 - " & sName & "</title>")
        HTMLPrint("</head>")
        HTMLPrint("<link rel=""stylesheet"" type=""text/css"" href=""SAT.css"">")
        HTMLPrint("<body bgcolor=""#ffffff"" LINK=" & glBlue & " ALINK=" & glBlue & " VLINK=" & glBlue & ">")

    End Sub
    ''' <summary>
    ''' Returns the team page file name only if that page has already been written, else "".
    ''' Year-one and draft teams have no year prefix. For example, Name "Lake City" and Nickname
    ''' "Hawks" gives "lake_city_hawks.html". Other teams get the fGetYear(Year, -1) text plus an
    ''' underscore in front.
    ''' </summary>
    Function fGetTeamLink(ByVal sID As Integer) As String
        Dim sLink As String

        If glSeasonOpt.Year1 Or glTeamDB(sID).Draft Then
            sLink = LCase(Trim(glTeamDB(sID).Name)) & "_" & LCase(Trim(glTeamDB(sID).Nickname))
        Else
            sLink = fGetYear(glTeamDB(sID).Year, -1) & "_" & LCase(Trim(glTeamDB(sID).Name)) & "_" & LCase(Trim(glTeamDB(sID).Nickname))
        End If
        sLink = Replace(sLink, " ", "_")

        ' The existence check looks in the same year folder the Open routines write to, so a link
        ' is only offered to a page already on disk.
        If System.IO.File.Exists(glUserPath & fGetHTMLDir() & LCase(glGlobal.Year) & "\" & sLink & ".html") Then
            sLink = sLink & ".html"
        Else
            sLink = ""
        End If

        Return sLink
    End Function
    ''' <summary>
    ''' The file is "teamoffense" or "teamdefense", chosen by glReport.Off. A conference suffix is
    ''' added when ConfFilter is above zero; for example, conference "Big East" gives
    ''' "teamdefense_big_east.html".
    ''' </summary>
    Sub OpenHTMLTReportFile()
        Dim sFile As String
        Dim sName As String

        CheckHTML()

        sFile = "teamoffense"
        If Not glReport.Off Then
            sFile = "teamdefense"
        End If
        If glGlobal.ConfFilter > 0 Then
            sFile = sFile & "_" & LCase(Trim(glConfDB(glGlobal.ConfFilter).Name))
            ' The underscore replacement runs after lowercasing, so a conference name with spaces
            ' still gives a single-token file name.
            sFile = Replace(sFile, " ", "_")
        End If

        glGlobal.htmlFS = New System.IO.FileStream(glUserPath & fGetHTMLDir() & glGlobal.Year & "\" & sFile & ".html", System.IO.FileMode.Create)
        glGlobal.htmlSW = New System.IO.StreamWriter(glGlobal.htmlFS)


        ' The visible title mirrors the file-name choice, adding the conference name and stat
        ' suffix in readable form.
        sName = "Team Offensive Statistics"
        If Not glReport.Off Then sName = "Team Defensive Statistics"
        If glGlobal.ConfFilter > 0 Then
            sName = sName & ", " & Trim(glConfDB(glGlobal.ConfFilter).Name)
        End If
        sName = sName & fGetStatTitle()

        HTMLPrint("<html>")
        HTMLPrint("<head>")
        HTMLPrint("<title>SAT V10 - " & sName & "</title>")
        HTMLPrint("</head>")
        HTMLPrint("<link rel=""stylesheet"" type=""text/css"" href=""SAT.css"">")
        HTMLPrint("<body bgcolor=""#ffffff"" LINK=" & glBlue & " ALINK=" & glBlue & " VLINK=" & glBlue & ">")

        HTMLPrint("<table class=sat cellpadding=2 width=750>")
        HTMLTRBlue()
        HTMLPrint("<td align=center><FONT size=4 color=" & glWhite & "><B>" & glGlobal.Year & " " & sName & "</B></FONT></td>")
        HTMLTRE()
        HTMLTABLEE()

        HTMLPrint("<table class=sat cellpadding=2 width=750>")
        ' These jump links point to in-page anchors such as #Total. The tenth link is Turnovers
        ' for offense and Defense otherwise, so it matches the report type.
        HTMLPrint("<tr><TD align=center><A HREF=""#Total"">Total</A></TD>")
        HTMLPrint("<TD align=center><A HREF=""#Passing"">Passing</A></TD>")
        HTMLPrint("<TD align=center><A HREF=""#Rushing"">Rushing</A></TD>")
        HTMLPrint("<TD align=center><A HREF=""#Receiving"">Receiving</A></TD>")
        HTMLPrint("<TD align=center><A HREF=""#Kicking"">Kicking</A></TD>")
        HTMLPrint("<TD align=center><A HREF=""#Returns"">Returns</A></TD>")
        HTMLPrint("<TD align=center><A HREF=""#Scoring"">Scoring</A></TD>")
        HTMLPrint("<TD align=center><A HREF=""#Punting"">Punting</A></TD>")
        HTMLPrint("<TD align=center><A HREF=""#Field Goal"">Field Goal</A></TD>")
        If glReport.Off Then
            HTMLPrint("<TD align=center><A HREF=""#Turnovers"">Turnovers</A></TD>")
        Else
            HTMLPrint("<TD align=center><A HREF=""#Defense"">Defense</A></TD>")
        End If
        HTMLPrint("<TD align=center><A HREF=""#Efficiency"">Efficiency</A></TD>")

        HTMLTRE()
        HTMLTABLEE()

    End Sub
    Sub OpenHTMLInjuryReportFile()
        Dim sName As String

        ' glGlobal.Team must index a valid team; AKA "Hawks" gives "hawks_injuries.html".
        sName = Trim(glTeamDB(glGlobal.Team).AKA) & " Injuries"
        sName = LCase(Replace(sName, " ", "_"))

        CheckHTML()

        glGlobal.htmlFS = New System.IO.FileStream(glUserPath & fGetHTMLDir() & glGlobal.Year & "\" & sName & ".html", IO.FileMode.Create)
        glGlobal.htmlSW = New System.IO.StreamWriter(glGlobal.htmlFS)

        HTMLPrint("<html>")
        HTMLPrint("<head>")
        HTMLPrint("<title>SAT V10 - " & Trim(glTeamDB(glGlobal.Team).AKA) & " Injuries</title>")
        HTMLPrint("</head>")
        HTMLPrint("<link rel=""stylesheet"" type=""text/css"" href=""SAT.css"">")
        HTMLPrint("<body bgcolor=""#ffffff"" LINK=" & glBlue & " ALINK=" & glBlue & " VLINK=" & glBlue & ">")

    End Sub
    ''' <summary>
    ''' HT is inserted before ".html", so one game can produce several separate files that differ
    ''' only by suffix.
    ''' </summary>
    Sub OpenHTMLGameFile(Optional ByVal HT As String = "")
        Dim sName As String

        ' With sBlank and sOLD both False, fGetGame returns the bare, already lowercased name
        ' without checking the disk, so the Replace here changes nothing further.
        sName = fGetGame(glGA(0).id, False, False)
        sName = LCase(Replace(sName, " ", "_"))

        CheckHTML()

        glGlobal.htmlFS = New System.IO.FileStream(glUserPath & fGetHTMLDir() & glGlobal.Year & "\" & sName & HT & ".html", IO.FileMode.Create)
        glGlobal.htmlSW = New System.IO.StreamWriter(glGlobal.htmlFS)

        HTMLPrint("<html>")
        HTMLPrint("<head>")
        HTMLPrint("<title>SAT V10 - " & fGetGameHeader() & "</title>")
        HTMLPrint("</head>")
        HTMLPrint("<link rel=""stylesheet"" type=""text/css"" href=""SAT.css"">")
        HTMLPrint("<body bgcolor=""#ffffff"" LINK=" & glBlue & " ALINK=" & glBlue & " VLINK=" & glBlue & ">")

    End Sub
    ''' <summary>
    ''' Always starts with "year - ". A round name or week number follows only when the Playoff
    ''' option is set: fGetRound for tourney play, otherwise "Week n".
    ''' </summary>
    Function fGetGameHeader()
        Dim sName

        sName = glGlobal.Year & " - "
        If glSeasonOpt.Playoff Then
            If glSeasonOpt.Tourney Then
                sName = sName & fGetRound(glScheduleDB(glGA(0).id).Week)
            Else
                sName = sName & "Week " & Format(glScheduleDB(glGA(0).id).Week)
            End If
        End If
        Return sName

    End Function

    ''' <summary>
    ''' Returns "" when either team index is zero or negative. Team t(0) is written "at" team t(1),
    ''' each with a year prefix unless it is year one or a draft team. The game id is added as four
    ''' digits: hawks at bears, id 57, gives "hawks_at_bears_0057". sOLD keeps the spaces and case.
    ''' With sBlank set, the result is name + ".html" if that file exists, or "" if it does not.
    ''' </summary>
    Function fGetGame(ByVal sID As Integer, ByVal sBlank As Boolean, ByVal sOLD As Boolean) As String
        Dim sName As String
        sName = ""

        If glScheduleDB(sID).t(0) <= 0 Or glScheduleDB(sID).t(1) <= 0 Then Return ""

        If Not glSeasonOpt.Year1 And Not glTeamDB(glScheduleDB(sID).t(0)).Draft Then
            sName = fGetYear(glTeamDB(glScheduleDB(sID).t(0)).Year, -1) & " " & Trim(glTeamDB(glScheduleDB(sID).t(0)).AKA) & " at "
        Else
            sName = Trim(glTeamDB(glScheduleDB(sID).t(0)).AKA) & " at "
        End If
        If Not glSeasonOpt.Year1 And Not glTeamDB(glScheduleDB(sID).t(1)).Draft Then
            sName = sName & fGetYear(glTeamDB(glScheduleDB(sID).t(1)).Year, -1) & " " & Trim(glTeamDB(glScheduleDB(sID).t(1)).AKA)
        Else
            sName = sName & Trim(glTeamDB(glScheduleDB(sID).t(1)).AKA)
        End If


        ' Right keeps only the last four characters, so id 12345 yields "2345".
        sName = sName & "_" & Right("0000" & Format(sID), 4)
        If Not sOLD Then
            sName = LCase(Replace(sName, " ", "_"))
        End If

        ' The existence test uses sName as built, so with sOLD set it looks for the spaced,
        ' mixed-case name.
        If Not System.IO.File.Exists(glUserPath & fGetHTMLDir() & glGlobal.Year & "\" & sName & ".html") And sBlank Then
            sName = ""
        Else
            If sBlank Then
                sName = sName & ".html"
            End If
        End If

        Return sName

    End Function
    ''' <summary>
    ''' Closes the body and html tags opened by the Open routines, then releases the file.
    ''' </summary>
    Sub CloseHTMlGameFile()

        HTMLPrint("</body>")
        HTMLPrint("</html>")
        CloseHTMLFile()

    End Sub
    Sub CloseHTMLFile()

        ' The writer is closed first so its buffered text is flushed into the stream before the
        ' stream itself closes. Calling this with no page open fails because both references are
        ' Nothing.
        glGlobal.htmlSW.Close()
        glGlobal.htmlFS.Close()

        ' Clearing the references keeps a closed writer from being reused by a later HTMLPrint.
        glGlobal.htmlSW = Nothing
        glGlobal.htmlFS = Nothing

    End Sub


    ''' <summary>
    ''' Creates the base and year folders and copies sat.css and shim.gif from the program's
    ''' data\html folder, but only when the year folder is missing; an existing folder is left as
    ''' is. The "Update" folder gets the same setup separately. The base folder is created before
    ''' each subfolder.
    ''' </summary>
    Sub CheckHTML()

        If Not System.IO.Directory.Exists(glUserPath & fGetHTMLDir() & glGlobal.Year) Then
            CreateDir(glUserPath & fGetHTMLDir())
            CreateDir(glUserPath & fGetHTMLDir() & glGlobal.Year & "\")
            FileCopy(glPath & "data\html\sat.css", glUserPath & fGetHTMLDir() & glGlobal.Year & "\sat.css")
            FileCopy(glPath & "data\html\shim.gif", glUserPath & fGetHTMLDir() & glGlobal.Year & "\shim.gif")

        End If
        If Not System.IO.Directory.Exists(glUserPath & fGetHTMLDir() & "Update") Then
            CreateDir(glUserPath & fGetHTMLDir())
            CreateDir(glUserPath & fGetHTMLDir() & "Update\")
            FileCopy(glPath & "data\html\sat.css", glUserPath & fGetHTMLDir() & "Update\sat.css")
            FileCopy(glPath & "data\html\shim.gif", glUserPath & fGetHTMLDir() & "Update\shim.gif")
        End If
    End Sub
    ''' <summary>
    ''' Every page write goes through here, so an Open routine must have set glGlobal.htmlSW first.
    ''' </summary>
    Sub HTMLPrint(ByVal sText As String)
        glGlobal.htmlSW.WriteLine(sText)
    End Sub
    Function fGetHTMLDir() As String

        ' The trailing backslash lets callers append the year folder name directly.
        Dim sPath As String = "HTML\"
        If glUserOpt.College Then sPath = "HTML_C\"
        Return sPath
    End Function
    Sub HTMLTRE()
        HTMLPrint("</tr>")
    End Sub

    Sub HTMLTABLEE()
        HTMLPrint("</table>")
    End Sub

    Sub HTMLTABLE()
        HTMLPrint("<table>")
    End Sub

    Sub HTMLTR()
        HTMLPrint("<tr>")
    End Sub

    Function fHTMLBC(ByVal sT As Integer) As String
        Dim Value1 As Long

        ' The team is picked from the game at glGlobal.RTSGame by side index sT, and its first
        ' back colour is converted.
        Value1 = glTeamDB(glGA(glGlobal.RTSGame).TeamID(sT)).BColour(1)

        Dim k, j, i As Long
        ' The integer colour is split into bytes: i is the high byte, j the middle and k the low.
        ' They are emitted low byte first, so 255 becomes "#FF0000" and 65280 becomes "#00FF00".
        i = Int(Value1 / 65536)
        j = Int((Value1 - i * 65536) / 256)
        k = Value1 - i * 65536 - j * 256

        ' Right("00" & Hex, 2) pads single-digit bytes, so 10 becomes "0A". The surrounding quotes
        ' are included so the result drops straight into an attribute.
        Return """#" & Right("00" & Hex(k), 2) & Right("00" & Hex(j), 2) & Right("00" & Hex(i), 2) & """"

    End Function
    Function fHTMLFC(ByVal sT As Integer) As String
        Dim Value1 As Long

        ' Same byte split and hex output as fHTMLBC, applied to the team's first foreground
        ' colour.
        Value1 = glTeamDB(glGA(glGlobal.RTSGame).TeamID(sT)).FColour(1)

        Dim k, j, i As Long
        i = Int(Value1 / 65536)
        j = Int((Value1 - i * 65536) / 256)
        k = Value1 - i * 65536 - j * 256

        Return """#" & Right("00" & Hex(k), 2) & Right("00" & Hex(j), 2) & Right("00" & Hex(i), 2) & """"

    End Function

    Sub HTMLBlankR(ByVal sNo As Integer)
        Dim cNo As Integer

        ' Writes sNo empty cells; zero or a negative count writes none.
        For cNo = 1 To sNo
            HTMLPrint("<td></td>")
        Next
    End Sub

    Sub HTMLTRBody()
        HTMLPrint("<tr class=satbody>")
    End Sub
    Sub HTMLTRBody2()
        HTMLPrint("<tr class=satbody2>")
    End Sub
    Sub HTMLTRBody4()
        HTMLPrint("<tr class=satbody4>")
    End Sub
    Sub HTMLTRBlue()
        ' The row-opening markup comes from the global glTRBlue, so its colour is set outside this
        ' module.
        HTMLPrint(glTRBlue)
    End Sub
    Sub HTMLTRGrey()
        HTMLPrint(glTRGrey)
    End Sub
    Sub HTMLTextC(ByVal sT As String)
        HTMLPrint("<td align=center>" & sT & "</td>")
    End Sub
    Sub HTMLTextL(ByVal sT As String)
        HTMLPrint("<td align=left>" & sT & "</td>")
    End Sub

    Sub HTMLTextRSilver(ByVal sT As String)
        HTMLPrint("<td align=right BGCOLOR=silver>" & sT & "</td>")
    End Sub
    Sub HTMLTextR(ByVal sT As String)
        HTMLPrint("<td align=right>" & sT & "</td>")
    End Sub

    Sub HTMLShim()
        ' Inserts the spacer image copied by CheckHTML, 10 pixels tall.
        HTMLPrint("<img src=""shim.gif""Height = 10>")
    End Sub

    Public Function fGetQBRate(ByVal iAtt As Single, ByVal iCmp As Single, ByVal iYds As Single, ByVal iInt As Single, ByVal iTD As Single)
        Dim Rating(4) As Single

        ' Zero attempts returns 0, which avoids dividing by zero.
        If iAtt > 0 Then
            If glUserOpt.College Then

                'College
                Rating(1) = iCmp / iAtt * 100
                ' Rating(1) is the completion percentage, Rating(2) the touchdown percentage,
                ' Rating(3) the interception percentage and Rating(4) yards per attempt. For 20 of
                ' 30, 250 yards, 2 TD and 1 INT: 66.67 + 3.3×6.67 − 2×3.33 + 8.4×8.33 ≈ 152.0.
                Rating(4) = iYds / iAtt
                Rating(2) = iTD / iAtt * 100
                Rating(3) = iInt * 100 / iAtt
                Return Rating(1) + Rating(2) * 3.3 - 2 * Rating(3) + 8.4 * Rating(4)
            Else
                'Pro
                Rating(1) = (iCmp / iAtt * 100 - 30) * 0.05
                If Rating(1) < 0 Then Rating(1) = 0
                If Rating(1) > 2.375 Then Rating(1) = 2.375
                Rating(2) = (iYds / iAtt - 3) * 0.25
                If Rating(2) < 0 Then Rating(2) = 0
                If Rating(2) > 2.375 Then Rating(2) = 2.375
                Rating(3) = iTD / iAtt * 100 * 0.2
                If Rating(3) < 0 Then Rating(3) = 0
                If Rating(3) > 2.375 Then Rating(3) = 2.375
                ' The interception term starts at the maximum and falls as interceptions rise; an
                ' interception rate of 9.5% or more drives it to 0.
                Rating(4) = 2.375 - iInt * 100 / iAtt * 0.25
                If Rating(4) < 0 Then Rating(4) = 0
                If Rating(4) > 2.375 Then Rating(4) = 2.375

                Return (Rating(1) + Rating(2) + Rating(3) + Rating(4)) / 6 * 100
            End If
        Else
            Return 0
        End If
    End Function

End Module
