''' <summary>
''' Writes the HTML box score for the game selected by glGlobal.RTSGame, reading everything from
''' that game's glGA record and its schedule entry and emitting markup through HTMLPrint and the row
''' and cell helpers. HTMLMatchScoringSummaryDB builds the header, line score, scoring plays, MVP,
''' unavailable and injured lists, weather and surface. HTMLMatchDriveChartsDB, HTMLMatchTeamStatsDB
''' and HTMLIndOffense add the drive, team and per-player tables, and HTMLShowPBP lists every play.
''' Index 0 and 1 mean the first and second team of the game throughout; GAStats records 0 and 1
''' hold team totals, and player records start at 2. Table and row opening and closing calls are
''' spread across the helpers, so the order of calls decides which row or table a cell lands in.
''' </summary>
Module HTML_Boxscore

    ''' <summary>
    ''' boxscore.htm
    ''' </summary>
    Public Sub HTMLMatchScoringSummaryDB(Optional ByVal bHalf As Boolean = False)
        'bHalf - Half
        Dim sText As String, iT As Integer, i As Integer, k As Integer
        ' Builds the top part of the box score in a fixed order: week title, matchup banner,
        ' venue, date and attendance, optional write-up, line score, scoring plays, MVP,
        ' unavailable and injured players, weather and surface. With bHalf set, the banner gets "
        ' - Half Time"; every other part reads whatever the game record holds when the call is
        ' made.
        Dim lOldQ As Integer, lCurQ As Integer, sQ As String
        Dim i1 As Integer, sW As String, sPlay() As String, lState As Integer, lPos As Integer
        Dim sWS As String = "", sSurface As Integer
        Dim bDome As Boolean = False
        Dim sStadium As String = ""

        ' Stadium name, surface code and dome flag come from the college or the pro stadium table,
        ' chosen by glUserOpt.College. Both tables are indexed by the schedule entry's Stadium
        ' field, so that index must be valid for whichever table is chosen.
        If (glUserOpt.College) Then
            sStadium = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Name
            sSurface = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Surface
            bDome = (glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Dome <> 0)
        Else
            sStadium = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Name
            sSurface = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Surface
            bDome = (glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Dome <> 0)
        End If

        lState = 105
        lPos = 500

        lPos = 11

        ' The weather sentence is built only when the season uses weather. Otherwise sWS stays
        ' empty, and the weather table near the end is skipped by the same flag.
        If (glSeasonOpt.Weather) Then
            With glScheduleDB(glGA(glGlobal.RTSGame).id).Weather
                ' Outdoors the sentence is the temperature, the sky and any rain or snow wording.
                ' Codes outside the listed cases add nothing, so a rain or snow level of 0 or 1
                ' gives no precipitation text. Example: Temp 41, Cloud 2 and Rain 4 give "Temp:
                ' 41°. Cloudy with Steady Rain".
                If (bDome = False) Then
                    sWS = "Temp: " & Format(.Temp, "") & "°."
                    Select Case .Cloud
                        Case 0 : sWS = sWS & " Clear Skies"
                        Case 1 : sWS = sWS & " Partly Cloudy"
                        Case 2 : sWS = sWS & " Cloudy"
                    End Select
                    Select Case .Rain
                        Case 2 : sWS = sWS & " with Drizzle"
                        Case 3 : sWS = sWS & " with Light Rain"
                        Case 4 : sWS = sWS & " with Steady Rain"
                        Case 5 : sWS = sWS & " with Rain"
                        Case 6 : sWS = sWS & " with Heavy Rain"
                        Case 7 : sWS = sWS & " with a Downpour"
                    End Select
                    Select Case .sNoW
                        Case 2 : sWS = sWS & " with Snow Flakes"
                        Case 3 : sWS = sWS & " with Light Snow"
                        Case 4 : sWS = sWS & " with Steady Snow"
                        Case 5 : sWS = sWS & " with Snow"
                        Case 6 : sWS = sWS & " with Heavy Snow"
                        Case 7 : sWS = sWS & " with a White Out"
                    End Select
                Else
                    ' Under a stadium dome, only the inside and outside temperatures are reported.
                    sWS = "Temp: " & Format(.Temp, "") & "°"
                    sWS = sWS & " in the Dome. Outside Temp " & Format(.OutTemp, "") & "°."
                End If

                ' Wind is keyed off the weather record's own Dome field, not the stadium flag
                ' tested above. Odd direction codes give a slight crosswind, 4 and 8 a crosswind,
                ' and 2 and 6 a head or tail wind; any other code leaves only the speed.
                If (.Dome = 0) Then
                    If (.WindS = 0) Then
                        sWS = sWS & ". No Wind"
                    Else
                        sWS = sWS & ". Wind " & Format(.WindS, "") & " mph"
                        Select Case .WindD
                            Case 1, 3, 5, 7 : sWS = sWS & " (Slight Crosswind)."
                            Case 4, 8 : sWS = sWS & " (Crosswind)."
                            Case 2, 6 : sWS = sWS & " (Head/Tailwind)."
                        End Select
                    End If
                End If
            End With
        End If

        ' Banner text is the first team, then "vs" at a neutral site or "at" otherwise, then the
        ' second team. When the site is not neutral, TeamID(1) is therefore presented as the host.
        sText = fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(0))
        If (glScheduleDB(glGA(glGlobal.RTSGame).id).Neutral) Then
            sText = sText & " vs " & fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(1))
        Else
            sText = sText & " at " & fGetYearTeam(glGA(glGlobal.RTSGame).TeamID(1))
        End If

        If bHalf Then
            sText &= " - Half Time"
        End If

        HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")

        HTMLTR()

        ' Tourney playoffs name the round through fGetRound. Other playoffs use the round label
        ' stored for that week number, and the regular season prints "Week" plus the number.
        If (glSeasonOpt.Playoff) Then
            If glSeasonOpt.Tourney Then
                sW = glGlobal.Year & " - " & fGetRound(glScheduleDB(glGA(glGlobal.RTSGame).id).Week)
            Else
                sW = glGlobal.Year & " - " & Trim(glSeasonOpt.Playoff_Round(glScheduleDB(glGA(glGlobal.RTSGame).id).Week))
            End If
        Else
            sW = glGlobal.Year & " - Week " & Format(glScheduleDB(glGA(glGlobal.RTSGame).id).Week, "")
        End If
        HTMLPrint("<TD align=center width=""100%""><FONT size=3><B>" & sW & "</B></FONT></TD>")

        HTMLTRE()
        HTMLTABLEE()

        HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")
        HTMLTRBlue()
        HTMLPrint("<td align=center><FONT color=" & glWhite & " size=4>" & sText & "</FONT></td>")
        HTMLTRE()
        HTMLTABLEE()

        HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")
        HTMLTR()
        ' Starts with "A" so that appending "t " gives "At <stadium>". A named game instead builds
        ' "<name> a" + "t ", which reads "<name> at <stadium>".
        sW = "A"
        If (Trim(glScheduleDB(glGA(glGlobal.RTSGame).id).Name) <> "") Then sW = Trim(glScheduleDB(glGA(glGlobal.RTSGame).id).Name) & " a"
        sW = sW & "t " & Trim(sStadium)
        HTMLPrint("<TD align=left width=""30%""><FONT size=3><B>" & sW & "</B></FONT></TD>")

        ' The middle cell naming both internet players appears only for archived internet games.
        ' Otherwise the row holds just the left venue cell and the right date cell.
        If (glScheduleDB(glGA(glGlobal.RTSGame).id).Archived) Then
            If (glGA(glGlobal.RTSGame).Internet) Then
                sText = "Internet game played between "
                sText = sText & Trim(glGA(glGlobal.RTSGame).InternetCN(0)) & " " & Trim(glGA(glGlobal.RTSGame).InternetSN(0))
                sText = sText & " and " & Trim(glGA(glGlobal.RTSGame).InternetCN(1)) & " " & Trim(glGA(glGlobal.RTSGame).InternetSN(1)) & "."
                HTMLPrint("<TD align=center width=""40%""><FONT size=2><B>" & sText & "</B></FONT></TD>")
            End If
        End If

        ' The date line is built from the weekday and month names plus the day of the month of the
        ' schedule date. " (N)" is appended for night games.
        Dim d1 As Date = fGetScheduleDate(glGA(glGlobal.RTSGame).id)
        sW = fGetDayName(d1.DayOfWeek) & ", " & fGetMonthName(d1.Month) & " " & Format(d1.Day, "")
        If glScheduleDB(glGA(glGlobal.RTSGame).id).Night Then sW &= " (N)"

        HTMLPrint("<TD align=right width=""30%""><FONT size=3><B>" & sW & "</B></FONT></TD>")

        HTMLTRE()

        ' Zero attendance prints a single space instead of "Attendance: 0", so the row is still
        ' written but looks empty. Example: 68512 formats as "68,512".
        sText = "Attendance: " & Format(glGA(glGlobal.RTSGame).Attendance, "###,##0")
        If glGA(glGlobal.RTSGame).Attendance = 0 Then sText = " "

        HTMLTR()
        HTMLPrint("<TD align=left><FONT size=2><B>" & sText & "</B></FONT></TD>")
        HTMLTRE()

        HTMLTABLEE()

        HTMLShim()

        sText = "Team"
        ' The optional write-up goes between the venue block and the line score. sText was set
        ' just before the call and is used for the header cell that follows.
        AddWriteUp()

        HTMLPrint("<table align=center class=sat cellpadding=2 width=500>")
        HTMLTRBlue()
        HTMLPrint("<td align=left width=200>" & glFontW & "<B>" & sText & "</B></FONT></td>")
        ' Line score header. The "OT" entry at index 4 is skipped unless the game went to
        ' overtime, so the header row has five or six stat cells after the team cell.
        sText = "1*2*3*4*OT*Total"
        sPlay = Split(sText, "*")
        For i = 0 To 5
            If (i <> 4) Or (glGA(glGlobal.RTSGame).OT) Then
                HTMLPrint("<td align=center width=50>" & glFontW & "<B>" & sPlay(i) & "</B></FONT></td>")
            End If
        Next i
        HTMLTRE()

        For iT = 0 To +1
            HTMLTR()
            HTMLPrint("<td align=left width=200><B>" & fGetYearName(glGA(glGlobal.RTSGame).TeamID(iT)) & "</B></td>")
            ' In Visual Basic, True converts to -1. The upper bound is therefore 4 - (-1) = 5 with
            ' overtime and 4 - 0 = 4 without. Pts(1..4 or 5, team) holds the period scores, and
            ' Pts(0, team) is the total printed last.
            For i = 1 To 4 - (glGA(glGlobal.RTSGame).OT = True)
                HTMLPrint("<td align=center width=50><B>" & Format(glGA(glGlobal.RTSGame).Pts(i, iT), "") & "</B></td>")
            Next i
            HTMLPrint("<td align=right width=50><B>" & Format(glGA(glGlobal.RTSGame).Pts(0, iT), "") & "</B></td>")
            HTMLTRE()
        Next iT

        HTMLTABLEE()

        HTMLShim()

        HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")

        HTMLTRBlue()
        HTMLPrint("<td align=center colspan=3><FONT color=" & glWhite & "><B>Scoring Plays</B></FONT></td>")

        HTMLPrint("<td align=right><FONT color=" & glWhite & "><B>" & fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(0)) & "</B></FONT></td>")
        HTMLPrint("<td align=right><FONT color=" & glWhite & "><B>" & fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(1)) & "</B></FONT></td>")
        HTMLTRE()

        ' Scoring plays start at GAScoreline index 1. lOldQ holds the last quarter that got a
        ' heading, so a blue heading row appears each time Qtr rises. Any Qtr above 4 is labelled
        ' "Overtime", and each later overtime period gets its own heading.
        lOldQ = 0
        i1 = 1
        k = glGA(glGlobal.RTSGame).GAScoreline.Count - 1

        For i = i1 To k
            If (glGA(glGlobal.RTSGame).GAScoreline(i).Qtr > lOldQ) Then
                lOldQ = glGA(glGlobal.RTSGame).GAScoreline(i).Qtr

                sQ = fGetTH(lOldQ) & " Quarter"
                If (lOldQ > 4) Then sQ = "Overtime"

                HTMLTRBlue()
                HTMLPrint("<td align=left COLSPAN=1>" & glFontW & "<B>" & sQ & "</B></FONT></td>")
                HTMLTRE()

            End If

            With glGA(glGlobal.RTSGame).GAScoreline(i)
                sText = .Desc
                ' InStr returns 0 when the text is not found, and 0 equals False. The test
                ' therefore passes only when the description contains none of "safety", "blocked"
                ' or "return", in any letter case. Plays that fail it keep their bare description.
                If InStr(LCase(sText), "safety") = False And InStr(LCase(sText), "blocked") = False And InStr(LCase(sText), "return") = False Then
                    If (.Plays > 0) Or (InStr(sText, "kickoff return") <> 0) Then
                        ' The drive summary is appended as "( plays-yards, m:ss )", using the
                        ' scoring drive's time DTime. Example: Plays 8, Yds 75 and DTime 272 give
                        ' " ( 8-75, 4:32 )", because Int(272/60) = 4 and 272 - 240 = 32.
                        If (.Plays > 0) Then
                            sText = sText & " ( " & Format(.Plays, "") & "-" & Format(.Yds, "") & ", "
                        Else

                            If Not (glUserOpt.College And .Qtr > 4) Then sText &= " ( "

                        End If

                        ' In college overtime the drive time is left out, and every ", " in the
                        ' text becomes ")". That turns "( 8-75, " into "( 8-75)".
                        If Not (glUserOpt.College And .Qtr > 4) Then
                            sText &= Format(Int(.DTime / 60#), "#0")
                            sText &= ":"
                            sText = sText & Format(.DTime - (Int(.DTime / 60#) * 60#), "00") & " )"
                        Else
                            sText = Replace(sText, ", ", ")")
                        End If

                    End If
                End If
            End With

            ' HTMLScoreDet writes the whole table row for this scoring line. It takes the team,
            ' clock and running score from GAScoreline(i) itself; only the description comes from
            ' here.
            HTMLScoreDet(sText, i)

        Next i

        HTMLTRE()
        HTMLTABLEE()

        ' The MVP block appears only when the schedule entry has an MVP id above 0. Name and
        ' position come from glUIDDB, and the nickname comes from the team that MVP.MVPTeam
        ' selects within this game.
        If (glScheduleDB(glGA(glGlobal.RTSGame).id).MVP > 0) Then
            sText = "MVP: " & fGetPlayerNameY(glScheduleDB(glGA(glGlobal.RTSGame).id).MVP)
            sText = sText & " " & Trim(glUIDDB(glScheduleDB(glGA(glGlobal.RTSGame).id).MVP).Pos)
            sText = sText & " (" & Trim(glTeamDB(glGA(glGlobal.RTSGame).TeamID(glGA(glGlobal.RTSGame).MVP.MVPTeam)).AKA) & ")"

            HTMLPrint("<P></P>")
            HTMLPrint("<P></P>")

            HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")
            HTMLTR()
            HTMLPrint("<td align=left><FONT SIZE=2><B>" & sText & "</B></FONT></td>")
            HTMLTRE()

            ' The second MVP row joins the fGetMVPString text with the fGetGAArchiveScore text
            ' into a single cell.
            sText = fGetMVPString(glGA(glGlobal.RTSGame).id)
            sText &= fGetGAArchiveScore()

            HTMLTR()
            HTMLPrint("<td align=left>" & sText & "</FONT></td>")
            HTMLTRE()

            HTMLTABLEE()
        End If

        ' Heading for the pre-game unavailable list. HTMLUnavailable then adds one row per team
        ' under it.
        sText = "Unavailable"

        HTMLPrint("<P></P>")
        HTMLPrint("<P></P>")

        HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")
        HTMLTR()
        HTMLPrint("<td align=left ><FONT SIZE=2><B>" & sText & "</B></FONT></td>") 'Was font 3 in 2004
        HTMLTRE()

        For i1 = 0 To +1
            HTMLUnavailable(i1)
        Next i1

        ' Heading for injuries suffered during this game. HTMLUNNew then adds one row per team
        ' under it.
        sText = "In-Game Injuries"

        HTMLPrint("<P></P>")
        HTMLPrint("<P></P>")

        HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")
        HTMLTR()
        HTMLPrint("<td align=left ><FONT SIZE=2><B>" & sText & "</B></FONT></td>") 'Was font 3 in 2004
        HTMLTRE()

        For i1 = 0 To +1
            HTMLUNNew(i1)
        Next i1

        If glSeasonOpt.Weather Then
            HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")
            HTMLTR()
            HTMLPrint("<td align=center><B>" & sWS & "</B></td>")
            HTMLTRE()
            HTMLTABLEE()
        End If

        ' Surface code 1 prints "Grass" and code 2 prints "Turf".
        Select Case sSurface
            Case 1 : sText = "Grass"
            Case 2 : sText = "Turf"
        End Select
        HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")
        HTMLTR()
        HTMLPrint("<td align=center><B>Surface: " & sText & "</B></td>")
        HTMLTRE()

        HTMLTABLEE()

        HTMLTABLEE()

    End Sub

    ''' <summary>
    ''' Lists the players who missed the game for team iT (0 or 1). Inj_PreGame(iT) is read as
    ''' back-to-back four-character player ids, and each id indexes glUIDDB. A player's position is
    ''' found by matching the team id against his six offensive cross slots, then his six defensive
    ''' ones.
    ''' </summary>
    Sub HTMLUnavailable(ByVal iT As Integer)
        Dim sText As String = ""
        Dim iCount As Integer = 0
        Dim o As Integer = 0
        Dim sCross As String = ""

        Dim p As Integer = 0

        Dim g As c_GA
        g = glGA(glGlobal.RTSGame)
        Dim lInj() As Integer
        ReDim lInj(0)

        sText = fGetYearNameS(g.TeamID(iT)) & ":"
        ' Len / 4 is a floating division used as the loop bound, so a 12-character string gives
        ' three ids and a 13-character string still gives three. Val turns "0012" into 12. lInj is
        ' kept 1-based so that lInj(p) lines up with p in the second loop.
        For p = 1 To Len(g.Inj_PreGame(iT)) / 4
            o = Val(Mid(g.Inj_PreGame(iT), 1 + ((p - 1) * 4), 4))
            iCount = iCount + 1
            ReDim Preserve lInj(iCount)
            lInj(iCount) = o
        Next
        If iCount = 0 Then
            sText &= "None"
        Else
            ' get name and pos
            For p = 1 To iCount
                o = 0
                sCross = ""
                ' Offensive slots are searched first. The CrossDT slots are tried only when none
                ' of the six CrossOT entries matches this team. If neither matches, o stays 0 and
                ' sCross stays empty, so that player contributes only the separating comma.
                For i As Integer = 0 To 5
                    If glUIDDB(lInj(p)).CrossOT(i) = g.TeamID(iT) Then
                        o = glUIDDB(lInj(p)).CrossOP(i)
                        sCross = Trim(glUIDDB(lInj(p)).Name) & " (" & fGetPosStringO(o) & ")"
                        Exit For
                    End If
                Next
                If o = 0 Then
                    For i As Integer = 0 To 5
                        If glUIDDB(lInj(p)).CrossDT(i) = g.TeamID(iT) Then
                            o = glUIDDB(lInj(p)).CrossDP(i)
                            sCross = Trim(glUIDDB(lInj(p)).Name) & " (" & fGetPosStringD(o) & ")"
                            Exit For
                        End If
                    Next
                End If
                ' Every entry after the first gets a leading ", ", so the row reads "Team:Name
                ' (Pos), Name (Pos)".
                If p > 1 Then sCross = ", " & sCross
                sText &= sCross
            Next
        End If

        g = Nothing
        sText = Trim(sText)

        ' A trailing comma is stripped before output. A row is written only when text remains, and
        ' because the team name and colon are always present, each call writes one row.
        If sText <> "" Then
            If Right(sText, 1) = "," Then
                sText = Left(sText, Len(sText) - 1)
            End If
        End If

        If Trim(sText) <> "" Then
            HTMLTR()
            HTMLPrint("<td align=left>" & sText & "</FONT></td>")
            HTMLTRE()
        End If

    End Sub

    ''' <summary>
    ''' Lists the players hurt during the game for team iT. Inj_Game(iT) is a run of seven-character
    ''' records: characters 1–4 hold the glUIDDB player id, 5–6 a two-digit value and 7 a flag. Only
    ''' records whose flag is 1 are listed. Example: "0045031" gives id 45, value 3 and flag 1.
    ''' </summary>
    Sub HTMLUNNew(ByVal iT As Integer)
        Dim sText As String = ""
        Dim sImp As String = ""
        Dim iPos As Integer = 0
        Dim iCount As Integer = 0
        Dim o As Integer = 0
        Dim p As Integer = 0
        Dim i As Integer = 0
        Dim k As Integer = 0

        Dim g As c_GA
        Dim bFirst As Boolean

        g = glGA(glGlobal.RTSGame)
        bFirst = False

        sText = fGetYearNameS(g.TeamID(iT)) & ": "

        For p = 1 To Len(g.Inj_Game(iT)) / 7
            o = Val(Mid(g.Inj_Game(iT), 1 + ((p - 1) * 7), 4))
            i = Val(Mid(g.Inj_Game(iT), 5 + ((p - 1) * 7), 2))
            k = Val(Mid(g.Inj_Game(iT), 7 + ((p - 1) * 7), 1))


            ' Position lookup mirrors HTMLUnavailable. Offensive cross slots are searched first,
            ' and defensive slots only when no offensive slot belongs to this team.
            If k = 1 Then

                iPos = 0
                sImp = ""
                For i1 As Integer = 0 To 5
                    If glUIDDB(o).CrossOT(i1) = g.TeamID(iT) Then
                        iPos = glUIDDB(o).CrossOP(i1)
                        sImp = Trim(glUIDDB(o).Name) & " (" & fGetPosStringO(iPos) & ")"
                        Exit For
                    End If
                Next i1

                If (iPos = 0) Then
                    For i1 As Integer = 0 To 5
                        If glUIDDB(o).CrossDT(i1) = g.TeamID(iT) Then
                            iPos = glUIDDB(o).CrossDP(i1)
                            sImp = Trim(glUIDDB(o).Name) & " (" & fGetPosStringD(iPos) & ")"
                            Exit For
                        End If
                    Next i1
                End If

                ' bFirst becomes True after the first listed player, so later names get a leading
                ' ", ". A team with no flag-1 records shows "None".
                If bFirst Then sImp = ", " & sImp
                sText &= sImp
                bFirst = True
            End If
        Next

        If bFirst = False Then sText &= "None"
        If iT = 0 Then sText &= ", "
        g = Nothing

        sText = Trim(sText)

        If sText <> "" Then
            If Right(sText, 1) = "," Then
                sText = Left(sText, Len(sText) - 1)
            End If
        End If

        If Trim(sText) <> "" Then
            HTMLTR()
            HTMLPrint("<td align=left>" & sText & "</FONT></td>")
            HTMLTRE()
        End If

    End Sub

    ''' <summary>
    ''' Writes the game's write-up table, returning at once when both header and body are empty. The
    ''' header becomes one large bold row. The body is split into one row per piece, each followed
    ''' by an empty paragraph cell, and a spacer row ends the table.
    ''' </summary>
    Sub AddWriteUp()

        If glGA(glGlobal.RTSGame).Writeup_Body = "" And _
            glGA(glGlobal.RTSGame).Writeup_Header = "" Then Exit Sub

        Dim i As Integer, sText() As String

#If CONFIG = "VS2004" Then
        HTMLPrint("<table align=center class=sat cellpadding=2 width=100%>")
#Else
        HTMLPrint("<table align=center class=sat cellpadding=2 width=100%>")
#End If

        If glGA(glGlobal.RTSGame).Writeup_Header <> "" Then
            HTMLTR()
            HTMLPrint("<td align=left><FONT SIZE=4><B>" & glGA(glGlobal.RTSGame).Writeup_Header & "</B></FONT></td>")
            HTMLTRE()
        End If

        If glGA(glGlobal.RTSGame).Writeup_Body <> "" Then
            ' The body is split on vbCr only. With CR LF line ends, the LF stays at the start of
            ' each following piece.
            sText = Split(glGA(glGlobal.RTSGame).Writeup_Body, vbCr)
            For i = 0 To UBound(sText)
                HTMLTR()
                HTMLPrint("<td align=left><FONT SIZE=2>" & sText(i) & "</FONT></td>")
                HTMLPrint("<td align=left><P></td>")
                HTMLTRE()
            Next i
        End If

        HTMLTR()
        HTMLPrint("<td align=left><FONT SIZE=2><B><P></B></FONT></td>")
        HTMLTRE()

        HTMLTABLEE()

    End Sub

    ''' <summary>
    ''' Writes one scoring-play row: the team's short name, the clock, the description, then each
    ''' team's score after the play. sW is the GAScoreline index, not text.
    ''' </summary>
    Sub HTMLScoreDet(ByVal sText As String, ByVal sW As Integer)
        Dim sTime As String, i As Integer, sT As String, bCut As Boolean
        Dim X As Integer, sArray(2) As String

        HTMLPrint("<tr class=satbody2><td align=left>" & fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(glGA(glGlobal.RTSGame).GAScoreline(sW).Team)) & "</td>")
        ' QTime seconds become m:ss. For example, 754 gives Int(754/60) = 12 and 754 - 720 = 34,
        ' so "12:34".
        sTime = Format(Int(glGA(glGlobal.RTSGame).GAScoreline(sW).QTime / 60#), "#0")
        sTime = sTime & ":"
        sTime = sTime & Format(glGA(glGlobal.RTSGame).GAScoreline(sW).QTime - Int(glGA(glGlobal.RTSGame).GAScoreline(sW).QTime / 60#) * 60#, "00")

        HTMLPrint("<td align=right>" & sTime & "</td>")

        ' A description longer than 90 characters is split once, at a space. The search starts at
        ' position 90 and moves back 10 characters per pass until InStr finds a space at or after
        ' the start point. The two halves are trimmed and joined with vbCr. Example: a
        ' 120-character text whose first space past 90 is at 95 splits into characters 1–95 and
        ' 96–120.
        X = 90
        i = X + 10
        If Len(sText) > X Then

            'Step back from position X until a space is found
            bCut = False
            While bCut = False
                i = i - 10
                X = InStr(i, sText, " ")
                If X > 0 Then
                    sT = Trim(Left(sText, X)) & vbCr & Trim(Right(sText, Len(sText) - X))
                    HTMLPrint("<td align=left>" & sT & "</td>")
                    bCut = True
                End If
            End While
        Else
            HTMLPrint("<td align=left>" & sText & "</td>")
        End If

        HTMLPrint("<td align=right>" & Format(glGA(glGlobal.RTSGame).GAScoreline(sW).Score(0), "") & "</td>")
        HTMLPrint("<td align=right>" & Format(glGA(glGlobal.RTSGame).GAScoreline(sW).Score(1), "") & "</td></tr>")

    End Sub
    ''' <summary>
    ''' Writes the drive chart, with both teams side by side in six columns each and one drive per
    ''' team per row. A totals row and a time-of-possession-by-quarter table follow. Drives are
    ''' first bucketed per team, so row n pairs each team's n-th drive.
    ''' </summary>
    Sub HTMLMatchDriveChartsDB()
        Dim iCount(1) As Integer
        Dim iTeamTotal(4, 1) As Integer
        Dim lRow As Integer
        Dim sHeader() As String = Nothing
        Dim iTeamLine(,) As Integer
        Dim iTeam(1) As Integer
        Dim iCol(1) As Integer
        Dim sText As String
        Dim i As Integer
        Dim j As Integer

        sText = "Drive Charts"

        HTMLShim()
        HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")
        HTMLTRBlue()
        HTMLPrint("<td align=center colspan=12><FONT color=" & glWhite & "><B>" & sText & "</B></FONT></td>")
        HTMLTRE()
        HTMLTRBlue()
        'Fill Top Row

        For i = 0 To 1
            ' Top row: team names in team colours from fHTMLBC and fHTMLFC, each spanning that
            ' team's six columns.
            sText = Trim(fGetYearName(glGA(glGlobal.RTSGame).TeamID(i)))
            HTMLPrint("<td align=center colspan=6 BGCOLOR=" & fHTMLBC(i) & " ><FONT color=" & fHTMLFC(i) & "><B>" & sText & "</B></FONT></td>")
        Next i

        HTMLTRE()
        ' The two header rows stack into labels such as "Start / Time", "Time / Poss" and "Drive /
        ' Began". The first row has five labels plus an empty sixth cell per team, so both rows
        ' have six cells per team.
        sText = "Start*Time*Drive*# of*Yards"
        sHeader = Split(sText, "*")

        HTMLTRBlue()
        For i = 0 To 1
            For j = 0 To 4
                HTMLPrint("<td align=right><FONT color=" & glWhite & "><B>" & sHeader(j) & "</B></FONT></td>")
                If (j = 4) Then
                    HTMLPrint("<td align=right><FONT color=" & glWhite & "><B></B></FONT></td>")
                End If
            Next j
        Next i
        HTMLTRE()

        'Fill Header
        sText = "Time*Poss*Began*Plays*Gained*Result"
        sHeader = Split(sText, "*")

        HTMLTRBlue()
        For i = 0 To +1
            For j = 0 To 5
                HTMLPrint("<td align=right><FONT color=" & glWhite & "><B>" & sHeader(j) & "</B></FONT></td>")
            Next j
        Next i
        HTMLTRE()

        ' iTeamLine(team, n) holds the GADrive index of that team's n-th drive, with room for
        ' indexes up to 1000. GADrive index 0 is never stored, so an entry of 0 means no drive.
        ' The walk below stops at the first row where neither team has one.
        ReDim iTeamLine(1, 1000)

        For j = 1 To glGA(glGlobal.RTSGame).GADrive.Count - 1
            With glGA(glGlobal.RTSGame).GADrive(j)
                iCol(.Team) = iCol(.Team) + 1
                iTeamLine(.Team, iCol(.Team)) = j
            End With
        Next

        iCol(0) = 0 : iCol(1) = 0
        For i = 1 To UBound(iTeamLine, 2)
            If iTeamLine(0, i) = 0 And iTeamLine(1, i) = 0 Then Exit For

            ' Odd rows open with HTMLTRBody and even rows with HTMLTRBody2, alternating the row
            ' style.
            If i Mod 2 <> 0 Then
                HTMLTRBody()
            Else
                HTMLTRBody2()
            End If

            For j = 0 To 1
                If iTeamLine(j, i) > 0 Then
                    With glGA(glGlobal.RTSGame).GADrive(iTeamLine(j, i))
                        iCol(.Team) = iCol(.Team) + 1

                        'Time
                        If Not (glUserOpt.College And .Qtr > 4) Then
                            ' Start time and possession time print as m:ss, except in college
                            ' overtime, where both cells are left empty.
                            sText = Format(Int(.StartTime / 60#), "#0")
                            sText = sText & ":"
                            sText = sText & Format(.StartTime - (Int(.StartTime / 60#) * 60#), "00")
                        Else
                            sText = ""
                        End If

                        HTMLPrint("<td align=right>" & sText & "</td>")

                        'Poss & Yard Line
                        lRow = .TimePoss
                        ' Running totals per team: slot 1 is possession seconds, slot 3 plays and
                        ' slot 4 yards. Slot 2 sums the starting spots, and iTeam counts only
                        ' drives with DriveBegan above 0, so the average below ignores drives
                        ' without a starting spot.
                        iCount(.Team) = iCount(.Team) + 1
                        iTeamTotal(1, .Team) = iTeamTotal(1, .Team) + lRow
                        iTeamTotal(3, .Team) = iTeamTotal(3, .Team) + .NoOfPlays
                        iTeamTotal(4, .Team) = iTeamTotal(4, .Team) + .YardsGained
                        If (.DriveBegan > 0) Then
                            iTeamTotal(2, .Team) = iTeamTotal(2, .Team) + .DriveBegan
                            iTeam(.Team) = iTeam(.Team) + 1
                        End If

                        If Not (glUserOpt.College And .Qtr > 4) Then
                            sText = Format(Int(lRow / 60#), "#0")
                            sText = sText & ":"
                            sText = sText & Format(lRow - (Int(lRow / 60#) * 60#), "00")
                        Else
                            sText = ""
                        End If


                        HTMLTextR(sText)
                        ' A drive without a starting spot (DriveBegan 0 or less) gets blank began,
                        ' plays and yards cells. fGetDriveYL turns the spot into a yard-line label
                        ' as seen by the driving team.
                        If (.DriveBegan > 0) Then
                            sText = fGetDriveYL(.Team, .DriveBegan)
                            HTMLTextR(sText)
                        Else
                            HTMLTextR("")
                        End If


                        If (.DriveBegan > 0) Then
                            'plays
                            HTMLTextR(Format(.NoOfPlays, ""))
                            'yards
                            HTMLTextR(Format(.YardsGained, ""))
                        Else
                            HTMLBlankR(2)
                        End If

                        'Result
                        sText = "TurnoverTD* *Touchdown*Field Goal*Missed FG*Interception*Fumble*Punt*End of Half*End of Game*Safety*Downs*Ret-Fumble*End of Reg.*End of Game*Blocked Punt*Blocked FG*OSK Lost*Return-TD"
                        sHeader = Split(sText, "*")
                        HTMLTextR(sHeader(.Result + 1))

                    End With
                Else
                    ' When a team has no drive in this row, six blank cells keep the other team's
                    ' columns aligned.
                    HTMLBlankR(6)
                End If
            Next
        Next

        HTMLTRE()


        HTMLTR()

        ' The totals row has no Result cell, and the leading blanks make up for it. The first team
        ' gets one blank for its start column. The second team gets two: one for the first team's
        ' Result column and one for its own start column.
        For j = 0 To +1

            HTMLBlankR(1 + j)
            sText = Format(Int(iTeamTotal(1, j) / 60#), "#0")
            sText = sText & ":"
            sText = sText & Format(iTeamTotal(1, j) - (Int(iTeamTotal(1, j) / 60#) * 60#), "00")
            HTMLTextRSilver(sText)
            If (iTeam(j) <> 0) Then
                ' The average starting spot is stored back into an Integer and so rounded. For
                ' example, spots 20, 25 and 35 give 80 / 3 = 26.67, stored as 27. The cell is
                ' written only when the team had a drive with a spot and the average is above 0.
                iTeamTotal(2, j) = iTeamTotal(2, j) / iTeam(j)
                If (iTeamTotal(2, j) > 0) Then
                    sText = fGetDriveYL(j, iTeamTotal(2, j))
                    HTMLTextRSilver(sText)
                End If
            End If

            HTMLTextRSilver(Format(iTeamTotal(3, j), ""))
            HTMLTextRSilver(Format(iTeamTotal(4, j), ""))

        Next


        HTMLTRE()

        HTMLTABLEE()
        HTMLShim()

        HTMLPrint("<table align=center class=sat cellpadding=2 width=550>")
        HTMLTRBlue()

        sText = "Time of Possession by Quarter"


        HTMLPrint("<td align=left width=250><FONT color=" & glWhite & "><B>" & sText & "</B></FONT></td>")

        sText = "1st*2nd*3rd*4th*OT*Total"
        sHeader = Split(sText, "*")


        For j = 0 To 5

            HTMLPrint("<td align=right width=50><FONT color=" & glWhite & "><B>" & sHeader(j) & "</B></FONT></td>")
        Next j

        HTMLTRE()

        For i = 0 To +1
            HTMLTR()
            HTMLPrint("<td align=left width=250>" & fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(i)) & "</td>")
            For j = 1 To 5
                ' Quarter possession times come from GATeam rows 2 to 6 (1 + j for j = 1 to 5),
                ' lined up with the headings 1st to OT, and a zero quarter shows a blank cell. The
                ' total comes from GATeam row 21 and is always printed.
                If (glGA(glGlobal.RTSGame).GATeam(1 + j, i) > 0) Then
                    sText = Format(Int(glGA(glGlobal.RTSGame).GATeam(1 + j, i) / 60#), "#0")
                    sText = sText & ":"
                    sText = sText & Format(glGA(glGlobal.RTSGame).GATeam(1 + j, i) - (Int(glGA(glGlobal.RTSGame).GATeam(1 + j, i) / 60#) * 60#), "00")
                    HTMLPrint("<td align=right width=50>" & sText & "</td>")
                Else
                    HTMLBlankR(1)
                End If
            Next j
            sText = Format(Int(glGA(glGlobal.RTSGame).GATeam(21, i) / 60#), "#0")
            sText = sText & ":"
            sText = sText & Format(glGA(glGlobal.RTSGame).GATeam(21, i) - (Int(glGA(glGlobal.RTSGame).GATeam(21, i) / 60#) * 60#), "00")
            HTMLPrint("<td align=right width=50>" & sText & "</td>")
            HTMLTRE()
        Next i
        HTMLTABLEE()

    End Sub

    ''' <summary>
    ''' Writes the 30-line team statistics table, one row per glTables.TSRep entry, with a value for
    ''' each team. Each entry is fixed-width: characters 1–30 hold the label, 31–33 the first GATeam
    ''' row number, 34–36 an optional second row number and 38 a format code.
    ''' </summary>
    Sub HTMLMatchTeamStatsDB()

        Dim sText As String, iT As Integer
        Dim fTemp1 As Single, fTemp2 As Single
        Dim iVT As Integer
        Dim i As Integer, y As Integer

        HTMLShim()

        HTMLPrint("<table align=center class=sat cellpadding=2 width=550>")
        HTMLTRBlue()
        HTMLPrint("<td align=left width=250><FONT color=" & glWhite & "><B>Team Statistics</B></FONT></td>")
        For i = 0 To +1
            HTMLPrint("<td align=right width=150 BGCOLOR=" & fHTMLBC(i) & " ><FONT color=" & fHTMLFC(i) & "><B>" & fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(i)) & "</B></FONT></td>")
        Next i

        For y = 1 To 30
            ' On the first pass, this HTMLTRE closes the team-name header row that was opened
            ' before the loop.
            HTMLTRE()
            sText = Trim(Left$(glTables.TSRep(y), 30))
            iT = Val(Mid$(glTables.TSRep(y), 37, 1))
            'RghtAlign
            iVT = Val(Mid$(glTables.TSRep(y), 38, 1))
            fTemp1 = Val(Mid$(glTables.TSRep(y), 31, 3))
            fTemp2 = Val(Mid$(glTables.TSRep(y), 34, 3))

            If y Mod 2 <> 0 Then
                HTMLTRBody()
            Else
                HTMLTRBody2()
            End If

            Dim sTempTest As Single = 0
            Dim sTempTest2 As Single = 0

            HTMLPrint("<td align=left width=250>" & sText & "</td>")
            For i = 0 To 1

                ' The first row number decides how the value is built. 0 prints GATeam rows 164
                ' and 161 as "a-b". 21 prints a m:ss time. 30, 125, 121 and 32 are ratios from the
                ' team total record GAStats(i), left blank when the divisor is 0. Any other number
                ' is a plain GATeam lookup.
                If (fTemp1 = 0) Then
                    sText = Format(glGA(glGlobal.RTSGame).GATeam(164, i), "") & "-" & Format(glGA(glGlobal.RTSGame).GATeam(161, i), "")
                Else
                    If (fTemp1 = 21) Then
                        sText = Format(Int(glGA(glGlobal.RTSGame).GATeam(fTemp1, i) / 60#), "#0")
                        sText = sText & ":"
                        sText = sText & Format(glGA(glGlobal.RTSGame).GATeam(fTemp1, i) - (Int(glGA(glGlobal.RTSGame).GATeam(fTemp1, i) / 60#) * 60#), "00")

                    ElseIf (fTemp1 = 30) Then

                        ' For 30, the ratio is (Data 4 + Data 11 - Data 9) over (Data 2 + Data 8 +
                        ' Data 10), with one decimal. Example: 230 over 60 gives "3.8". The
                        ' "#,###.0" format prints values under 1 without a leading zero, such as
                        ' ".5".
                        sTempTest = glGA(glGlobal.RTSGame).GAStats(i).Data(2) + _
                                glGA(glGlobal.RTSGame).GAStats(i).Data(8) + glGA(glGlobal.RTSGame).GAStats(i).Data(10)

                        sTempTest2 = glGA(glGlobal.RTSGame).GAStats(i).Data(4) + _
                                glGA(glGlobal.RTSGame).GAStats(i).Data(11) - glGA(glGlobal.RTSGame).GAStats(i).Data(9)

                        If (sTempTest > 0) Then
                            sText = Format(CSng(sTempTest2 / sTempTest), "#,###.0")
                        Else
                            sText = ""
                        End If

                    ElseIf (fTemp1 = 125) Then

                        sTempTest = glGA(glGlobal.RTSGame).GAStats(i).Data(10)
                        sTempTest2 = glGA(glGlobal.RTSGame).GAStats(i).Data(11)
                        If (sTempTest > 0) Then
                            sText = Format(CSng(sTempTest2 / sTempTest), "#,###.0")
                        Else
                            sText = ""
                        End If

                    ElseIf (fTemp1 = 121) Then


                        sTempTest = glGA(glGlobal.RTSGame).GAStats(i).Data(2)
                        sTempTest2 = glGA(glGlobal.RTSGame).GAStats(i).Data(3)
                        If (sTempTest > 0) Then
                            ' Row 121 shows Data 3 as a percentage of Data 2. For example, 18 of
                            ' 30 gives "60.0".
                            sText = Format(CSng(sTempTest2 / sTempTest) * 100, "#,###.0")
                        Else
                            sText = ""
                        End If
                    Else

                        If (fTemp1 = 32) Then

                            sTempTest = glGA(glGlobal.RTSGame).GAStats(i).Data(3)
                            sTempTest2 = glGA(glGlobal.RTSGame).GAStats(i).Data(4)

                            If (sTempTest > 0) Then
                                sText = Format(CSng(sTempTest2 / sTempTest), "#,###.0")
                            Else
                                sText = ""
                            End If

                        Else

                            ' Format code 1 prints one decimal, and code 2 multiplies by 100
                            ' before printing one decimal; any other code prints the raw value. A
                            ' second row number above 0 appends "-" and that row's value, as in
                            ' "5-12".
                            If (iVT = 1) Then
                                sText = Format(glGA(glGlobal.RTSGame).GATeam(fTemp1, i), "##0.0")
                            ElseIf (iVT = 2) Then
                                sText = Format(glGA(glGlobal.RTSGame).GATeam(fTemp1, i) * 100, "##0.0")
                            Else
                                sText = Format(glGA(glGlobal.RTSGame).GATeam(fTemp1, i), "")
                            End If
                            If (fTemp2 > 0) Then
                                sText = sText & "-" & Format(glGA(glGlobal.RTSGame).GATeam(fTemp2, i), "")
                            End If

                        End If
                    End If

                End If
                HTMLPrint("<td align=right width=150>" & sText & "</td>")

            Next i

            HTMLTRE()

        Next y

    End Sub

    ''' <summary>
    ''' Writes the per-player section: a banner with both team names, then one table for each
    ''' category 1–4 and 6–10, built by HTMLStatsStuff. Category 5 is skipped; neither
    ''' HTMLStatsStuff nor HTMLStatsLine has a case for it.
    ''' </summary>
    Sub HTMLIndOffense()

        HTMLShim()

        HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")

        HTMLTR()
        HTMLPrint("<td align=center width=""50%""BGCOLOR=" & fHTMLBC(0) & " ><FONT color=" & fHTMLFC(0) & "><B>" & fGetYearName(glGA(glGlobal.RTSGame).TeamID(0)) & "</B></FONT></td>")
        HTMLPrint("<td align=center width=""50%""BGCOLOR=" & fHTMLBC(1) & " ><FONT color=" & fHTMLFC(1) & "><B>" & fGetYearName(glGA(glGlobal.RTSGame).TeamID(1)) & "</B></FONT></td>")
        HTMLTRE()

        HTMLTABLEE()

        For i As Integer = 1 To 10
            If i <> 5 Then
                HTMLShim()

                HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")

                HTMLStatsStuff(i)

                HTMLTABLEE()
            End If
        Next i

    End Sub


    ''' <summary>
    ''' Builds one category table with both teams side by side. For each team it collects the player
    ''' records (GAStats from index 2) with activity in that category, sorts them through ClearSort,
    ''' AddSort and SortIt, and copies the result into iLeaders. Body rows then pair the n-th listed
    ''' player of each team.
    ''' </summary>
    Sub HTMLStatsStuff(ByVal sWS As Integer)
        Dim sText As String = ""
        Dim iTeam As Integer, R As Integer, sHeader As String = ""
        Dim iLeaders(,) As Integer
        Dim i As Integer, j As Integer, lX As Integer
        Dim bFound As Boolean
        Dim sPlay() As String

        ReDim iLeaders(1, 0)

        HTMLTRBlue()

        sPlay = Split("", "*")

        'One pass through the game stats for each column (team)
        For iTeam = 0 To 1

            ' ClearSort must run before each team's AddSort calls, because glSortNo is shared
            ' between the two passes. AddSort gets the record index and a sort key, which in every
            ' case is the Data field shown in that category's first column.
            ClearSort()
            Select Case sWS
                Case 1
                    sHeader = "Att*Yds*Avg*LG*TD"
                    sText = "Rushing"
                    For i = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        If glGA(glGlobal.RTSGame).GAStats(i).Data(1) = iTeam And (glGA(glGlobal.RTSGame).GAStats(i).Data(10) <> 0 Or glGA(glGlobal.RTSGame).GAStats(i).Data(11) <> 0) Then AddSort(i, glGA(glGlobal.RTSGame).GAStats(i).Data(10))
                    Next
                Case 2
                    sHeader = "Att*Cm*Yds*Sk*Yds*TD*LG*IN*RT"
                    sText = "Passing"
                    For i = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        If glGA(glGlobal.RTSGame).GAStats(i).Data(1) = iTeam And glGA(glGlobal.RTSGame).GAStats(i).Data(2) > 0 Then AddSort(i, glGA(glGlobal.RTSGame).GAStats(i).Data(2))
                    Next
                Case 3
                    sHeader = "Rec*Yds*Avg*LG*TD"
                    sText = "Receiving"
                    For i = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        If glGA(glGlobal.RTSGame).GAStats(i).Data(1) = iTeam And (glGA(glGlobal.RTSGame).GAStats(i).Data(78) <> 0 Or glGA(glGlobal.RTSGame).GAStats(i).Data(79) <> 0) Then AddSort(i, glGA(glGlobal.RTSGame).GAStats(i).Data(78))
                    Next
                Case 4
                    sHeader = "Tkl*Int*Yds*TD*Sck*Stf*Hur*PD*FF"
                    sText = "Defense"
                    For i = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        If glGA(glGlobal.RTSGame).GAStats(i).Data(1) = iTeam Then

                            bFound = False

                            ' A defender is listed when any of Data 20, 24, 29, 30, 31, 33 or 35
                            ' is above 0. Indices 32 and 34 fall in the scanned range but have an
                            ' empty case, so they never qualify a player.
                            For j = 20 To 35
                                Select Case j
                                    Case 20, 24, 29, 30, 31, 33, 35
                                        If (glGA(glGlobal.RTSGame).GAStats(i).Data(j) > 0) Then bFound = True : Exit For
                                    Case 32, 34
                                End Select
                            Next j

                            If bFound Then AddSort(i, glGA(glGlobal.RTSGame).GAStats(i).Data(33))
                        End If
                    Next
                Case 6
                    sHeader = "No*Lost*Rec*OPRec*Yds"
                    sText = "Fumbles"
                    For i = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        If glGA(glGlobal.RTSGame).GAStats(i).Data(1) = iTeam Then

                            bFound = False
                            For j = 15 To 19
                                If (glGA(glGlobal.RTSGame).GAStats(i).Data(j) > 0) Then
                                    bFound = True
                                    Exit For
                                End If
                            Next j

                            If bFound Then AddSort(i, glGA(glGlobal.RTSGame).GAStats(i).Data(15))

                        End If
                    Next
                Case 7
                    sHeader = "No*Yds*Avg*TB*In20*LG"
                    sText = "Punting"
                    For i = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        ' Data(68) is combined with And as a number here, so it acts as a nonzero
                        ' test. The punt-return and kicking tests below treat Data 63 and Data 36
                        ' the same way.
                        If (glGA(glGlobal.RTSGame).GAStats(i).Data(1) = iTeam) And (glGA(glGlobal.RTSGame).GAStats(i).Data(68)) Then AddSort(i, glGA(glGlobal.RTSGame).GAStats(i).Data(68))
                    Next
                Case 8
                    sHeader = "No*Yds*Avg*FC*LG*TD"
                    sText = "Punt Returns"
                    For i = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        If (glGA(glGlobal.RTSGame).GAStats(i).Data(1) = iTeam) And ((glGA(glGlobal.RTSGame).GAStats(i).Data(63)) Or (glGA(glGlobal.RTSGame).GAStats(i).Data(64) > 0) Or (glGA(glGlobal.RTSGame).GAStats(i).Data(67) > 0)) Then AddSort(i, glGA(glGlobal.RTSGame).GAStats(i).Data(63))
                    Next
                Case 9
                    sHeader = "No*Yds*Avg*LG*TD"
                    sText = "Kickoff Returns"
                    For i = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        If glGA(glGlobal.RTSGame).GAStats(i).Data(1) = iTeam And glGA(glGlobal.RTSGame).GAStats(i).Data(59) + glGA(glGlobal.RTSGame).GAStats(i).Data(60) > 0 Then AddSort(i, glGA(glGlobal.RTSGame).GAStats(i).Data(59))
                    Next
                Case 10
                    sHeader = "FGA*FGM*LG*XPA*XPM"
                    sText = "Kicking"
                    For i = 2 To glGA(glGlobal.RTSGame).GAStats.Count - 1
                        If (glGA(glGlobal.RTSGame).GAStats(i).Data(1) = iTeam) And ((glGA(glGlobal.RTSGame).GAStats(i).Data(36)) Or (glGA(glGlobal.RTSGame).GAStats(i).Data(48) > 0)) Then AddSort(i, glGA(glGlobal.RTSGame).GAStats(i).Data(36))
                    Next

            End Select
            SortIt()

            ' iLeaders grows to fit the longer of the two team lists. The shorter team's missing
            ' slots stay 0 and print as blank cells.
            If UBound(glSortNo) > UBound(iLeaders, 2) Then
                ReDim Preserve iLeaders(1, UBound(glSortNo))
            End If

            For lX = 1 To UBound(glSortNo)
                iLeaders(iTeam, lX) = glSortNo(lX)
            Next lX

            sPlay = Split(sHeader, "*")

            ' The name column takes 46% minus 4% per extra stat column, so each team's half totals
            ' 50%. With five headers, UBound is 4: 46 - 16 = 30%, plus 5 × 4% = 20%. Nine headers
            ' give 14% plus 36%.
            R = 46 - (UBound(sPlay) * 4)

            HTMLPrint("<td align=left width=""" & Format(R, "") & "%""><FONT color=" & glWhite & "><B>" & sText & "</B></FONT></td>")
            For i = 0 To UBound(sPlay)
                If sWS = 2 Then
                    HTMLPrint("<td align=right width=""4%""><FONT color=" & glWhite & "><B>" & sPlay(i) & "</B></FONT></td>")
                ElseIf sWS = 4 Then
                    HTMLPrint("<td align=right width=""4%""><FONT color=" & glWhite & "><B>" & sPlay(i) & "</B></FONT></td>")
                Else
                    HTMLPrint("<td align=right width=""4%""><FONT color=" & glWhite & "><B>" & sPlay(i) & "</B></FONT></td>")
                End If
            Next i


        Next iTeam

        HTMLTRE()

        For j = 1 To UBound(iLeaders, 2)
            If j Mod 2 = 1 Then
                HTMLTRBody()
            Else
                HTMLTRBody2()
            End If

            For iTeam = 0 To 1

                If iLeaders(iTeam, j) > 0 Then
                    HTMLStatsLine(sWS, iLeaders(iTeam, j), iTeam)
                Else
                    ' The blank count is the name cell plus one cell per stat column (UBound + 1),
                    ' matching what HTMLStatsLine writes for a player.
                    HTMLBlankR(2 + UBound(sPlay))
                End If

            Next iTeam

            HTMLTRE()

        Next j

        HTMLTRBody4()

        ' The totals row uses GAStats records 0 and 1, which HTMLStatsLine labels "Totals".
        HTMLStatsLine(sWS, 0, 0)
        HTMLStatsLine(sWS, 1, 1)

        HTMLTRE()

    End Sub

    ''' <summary>
    ''' Writes one team's half of a row: a name cell, then the stat cells. sSort is the GAStats
    ''' index. It is 0 or 1 for team totals; otherwise it is a player record whose Data(0) holds the
    ''' glUIDDB id.
    ''' </summary>
    Sub HTMLStatsLine(ByVal sWS As Integer, ByVal sSort As Integer, ByVal sTeam As Integer)
        Dim i As Integer, j As Integer, k As Integer, sText As String, sTx As String
        Dim lGA As Integer, sF As String, fTemp3 As Single

        sText = ""

        If sSort < 2 Then
            sTx = "Totals"
        Else
            k = CInt(glGA(glGlobal.RTSGame).GAStats(sSort).Data(0))
            sTx = Trim(glUIDDB(k).cName) & " "
            sTx = sTx & Trim(glUIDDB(k).sName)
            ' When the record's id equals the team's Franchise value, the name is replaced with
            ' "TEAM".
            If k = glTeamDB(glGA(glGlobal.RTSGame).TeamID(sTeam)).Franchise Then sTx = "TEAM"
        End If

        ' Each code string is read two digits at a time. Each pair is a Data index, except 94 to
        ' 99, which select ratios computed below. Example: "1011991213" gives Data 10, Data 11,
        ' the 99 ratio, Data 12 and Data 13, the five values under the five rushing headings.
        Select Case sWS
            Case 1
                sText = "1011991213"
            Case 2
                sText = "020304080906050798"
            Case 3
                sText = "7879978081"
            Case 4
                sText = "332021222429303135"
            Case 6
                sText = "1516179018"
            Case 7
                sText = "686996737571"
            Case 8
                sText = "636495676665"
            Case 9
                sText = "5960946261"
            Case 10
                sText = "3637504849"
        End Select

        HTMLTextL(sTx)

        'Only for used i's
        lGA = CInt(Len(sText) / 2 - 1)
        ' Len / 2 - 1 is the index of the last pair, so a 10-digit string loops i = 0 to 4.
        For i = 0 To lGA

            ' Columns marked "##0.0" print one decimal. In the passing table the marked column,
            ' code 98, is switched back to "##0" below, so it shows as a whole number. All other
            ' columns use general formatting.
            sF = "##0"
            If sWS = 1 And i = 2 Then sF = "##0.0"

            If sWS = 2 And i = 8 Then sF = "##0.0"
            If sWS = 3 And i = 2 Then sF = "##0.0"
            If sWS = 5 And i = 2 Then sF = "##0.0"
            If sWS = 7 And i = 2 Then sF = "##0.0"
            If sWS = 8 And i = 2 Then sF = "##0.0"
            If sWS = 9 And i = 2 Then sF = "##0.0"

            j = Val(Mid$(sText, 1 + (i * 2), 2))
            fTemp3 = 0

            With glGA(glGlobal.RTSGame).GAStats(sSort)
                Select Case j
                    Case 99
                        ' Code 99 divides Data 11 by Data 10 and stays 0 when Data 10 is 0. The
                        ' other ratio codes below guard their divisor the same way.
                        If (.Data(10) > 0) Then fTemp3 = .Data(11) / .Data(10)

                    Case 98
                        ' Code 98 passes Data 2, 3, 4, 7 and 6 to fGetQBRate in that order.
                        fTemp3 = fGetQBRate(.Data(2), .Data(3), .Data(4), .Data(7), .Data(6))
                    Case 97
                        If (.Data(78) > 0) Then fTemp3 = CSng(.Data(79) / .Data(78)) 'yards per catch

                    Case 96
                        If (.Data(68) > 0) Then fTemp3 = CSng(.Data(69) / .Data(68)) 'yards per punt

                    Case 95
                        If (.Data(63) > 0) Then fTemp3 = CSng(.Data(64) / .Data(63)) 'yards per punt return

                    Case 94
                        If (.Data(59) > 0) Then fTemp3 = CSng(.Data(60) / .Data(59)) 'yards per kickoff return

                    Case Else
                        fTemp3 = .Data(j)


                End Select
            End With
            If sF = "##0.0" Then
                If sWS = 2 Then sF = "##0"
                sTx = Format(fTemp3, sF)
            Else
                sTx = Format(fTemp3, "")
            End If

            ' In the defense table, a zero shows as "-".
            If sWS = 4 And fTemp3 = 0 Then sTx = "-"

            If sWS = 2 Then
                HTMLTextR(sTx)
            ElseIf sWS = 4 Then
                HTMLTextR(sTx)
            Else
                HTMLTextR(sTx)
            End If

        Next i

    End Sub

    ''' <summary>
    ''' Writes every play from GAPBP index 1 to Count - 1 into one table, passing each play the team
    ''' that had the ball on the line before. Starting at -1 forces a team banner before the first
    ''' play, and an OSKR play resets it to -1 so the next play gets a banner too. With a Count of 1
    ''' or less, nothing is listed.
    ''' </summary>
    Sub HTMLShowPBP()
        'shows each play by play on seperate lines
        Dim i As Integer, lOldTeam As Integer
        Dim iCount As Integer = 0
        Dim j As Integer

        lOldTeam = 0
        iCount = 1
        j = glGA(glGlobal.RTSGame).GAPBP.Count - 1
        lOldTeam = -1

        HTMLPrint("<P>&nbsp;<P>")
        HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")

        If j > 0 Then
            Do
                HTMLPBPDetail(iCount, lOldTeam)
                lOldTeam = glGA(glGlobal.RTSGame).GAPBP(iCount).Team
                If glGA(glGlobal.RTSGame).GAPBP(iCount).OSKR Then lOldTeam = -1
                iCount = iCount + 1
            Loop Until iCount > j
        End If

    End Sub

    ''' <summary>
    ''' Writes one play: an optional team banner, the clock and down cells from HTMLPBPDown, the
    ''' play description, and the score after a scoring play. Fumble and penalty follow-up rows come
    ''' after these.
    ''' </summary>
    Sub HTMLPBPDetail(ByVal sPBPNo As Integer, ByVal sOldTeam As Integer)
        'sPBPNo    Line of pbp to fill
        'sOldTeam  Team on offence one play earlier

        Dim sText As String = "", lF As Long
        Dim sTeam As Integer, lYardage As Integer, sDown As String
        Dim bCont As Boolean

        Dim s2 As Boolean
        Dim iCount As Integer = 0
        Dim sAdjustText As String, sAdjust As String

        With glGA(glGlobal.RTSGame).GAPBP(sPBPNo)
            sTeam = .Team
            lYardage = .Yards

            ' s2 is set when the previous play counted and was code 14, 15, 16, 9 or 38. The
            ' dispatch below sends those codes to the kickoff, fPBPOSK, punt and pooch-punt
            ' builders, so the play after such a kick always gets a fresh team banner.
            If sPBPNo > 1 Then
                If glGA(glGlobal.RTSGame).GAPBP(sPBPNo - 1).NoPlay = False Then
                    If glGA(glGlobal.RTSGame).GAPBP(sPBPNo - 1).Play = 14 Then s2 = True
                    If glGA(glGlobal.RTSGame).GAPBP(sPBPNo - 1).Play = 16 Then s2 = True
                    If glGA(glGlobal.RTSGame).GAPBP(sPBPNo - 1).Play = 15 Then s2 = True
                    If glGA(glGlobal.RTSGame).GAPBP(sPBPNo - 1).Play = 9 Then s2 = True
                    If glGA(glGlobal.RTSGame).GAPBP(sPBPNo - 1).Play = 38 Then s2 = True
                End If
            End If

            sDown = "R"

            ' A banner in the offense's colours spans all ten columns. It appears on a change of
            ' team, on the first play of overtime, or after a kick.
            If sOldTeam <> sTeam Or bCont Or .OT1stPlay Or s2 Then
                sText = Trim(fGetYearName(glGA(glGlobal.RTSGame).TeamID(sTeam)))
                If bCont And sOldTeam = sTeam And Not (.Time = GetQuarterLength(.Qtr) And ((.Qtr Mod 2) = 1)) Then
                    sText = sText & " (cont)"
                End If

                HTMLTR()

                HTMLPrint("<td align=left colspan=10 BGCOLOR=" & fHTMLBC(sTeam) & " ><FONT color=" & fHTMLFC(sTeam) & "><B>" & sText & "</B></FONT></td>")
                HTMLTRE()
            End If

            sText = ""

            HTMLPBPDown(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))

            ' A flea-flicker puts its own opening sentence before the main play text.
            If .Flea > 0 Then
                sText = sText & fGetQB(glGA(glGlobal.RTSGame).GAPBP(sPBPNo)) & " handoff to "
                sText = sText & fGetFlea(glGA(glGlobal.RTSGame).GAPBP(sPBPNo)) & " who laterals it back."
            End If

            ' NoPlay1 replaces everything built so far, including any flea-flicker text, with
            ' "Play Flagged Dead".
            If .NoPlay1 Then
                sText = "Play Flagged Dead"
            Else
                ' A fumbled snap gets a fixed sentence, except on codes 17, 7, 9, 38 and 10, which
                ' go through their normal builders. For play 9, the punt case then picks
                ' fPBPFumblePunt.
                If .FumbledSnap And
                    (.Play <> 17 And .Play <> 7 And .Play <> 9 And .Play <> 38 And .Play <> 10) Then
                    sText = sText & fGetQB(glGA(glGlobal.RTSGame).GAPBP(sPBPNo)) & " drops the snap."
                Else

                    ' Each play code has its own text builder; a code with no case adds no text.
                    Select Case .Play
                        Case 14, 15, 27
                            sText = sText & fPBPKickoff(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 28
                            sText = sText & fPBPFakePuntPC(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 32
                            sText = sText & fPBPFakeFGPC(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 30
                            sText = sText & fPBPFakePuntRB(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 29
                            sText = sText & fPBPFakePuntPI(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 33
                            sText = sText & fPBPFakeFGPI(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 16
                            sText = sText & fPBPOSK(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))

                        Case 1
                            sText = sText & fPBPRun(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 11
                            sText = sText & fPBPEAR(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 10
                            sText = sText & fPBPFakePunt(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 21
                            sText = sText & fPBPFakeFG(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 36
                            sText = sText & fPBPFakeFGN(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 22
                            sText = sText & fPBPFGPunt(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 13
                            sText = sText & fPBPKneel(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 12
                            sText = sText & fPBPSneak(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 17
                            sText = sText & fPBPQBRun(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 6
                            sText = sText & fPBPQBScramble(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 2
                            sText = sText & fPBPComplete(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                            sDown = "P"
                        Case 5
                            sText = sText & fPBPSack(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 7
                            sText = sText & fPBPFG(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 3
                            sText = sText & fPBPIncomplete(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 23
                            sText = sText & fPBPQBPass(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 24
                            sText = sText & fPBPOLPass(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 25
                            sText = sText & fPBPPuntIS()

                        ' Interceptions that do not end in a touchback are split over two lines.
                        ' The first part is closed with "." in its own row. A new
                        ' alternating-style row then opens with five blank cells under the clock
                        ' and down columns, and fPBPIntercepted2 supplies the rest.
                        Case 4, 31, 35
                            sText = sText & fPBPIntercepted1(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                            If Not .TB Then
                                sText = sText & "."

                                HTMLTextL(sText)
                                iCount = iCount + 1
                                HTMLTRE()
                                If iCount Mod 2 = 0 Then
                                    HTMLTRBody()
                                Else
                                    HTMLTRBody2()
                                End If
                                HTMLBlankR(5)
                                sText = fPBPIntercepted2(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                            End If

                        Case 9
                            If .FumbledSnap Then
                                sText = sText & fPBPFumblePunt(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                            Else
                                sText = sText & fPBPPunt(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                            End If
                        Case 38
                            sText = sText & fPBPPoochPunt(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))

                        Case 18
                            sText = sText & fPBPBlockedPunt(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                        Case 39
                            sText = sText & fPBPBlockedPoochPunt(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))

                        Case 8
                            sText = sText & fPBPXP(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))

                        Case 19
                            sText = sText & fPBPBlockedFG(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
                    End Select

                End If
            End If

            sAdjust = ""
            sAdjustText = ""

            ' Injury types 1–3 add "Injured" and types 4–6 add "Shaken Up" after the player name
            ' from fGetInjPBP; other values add nothing.
            If .InjuryType > 0 And .InjuryType < 7 Then
                If .InjuryType > 3 Then
                    sText = sText & " (" & fGetInjPBP(glGA(glGlobal.RTSGame).GAPBP(sPBPNo)) & " Shaken Up) "
                Else
                    sText = sText & " (" & fGetInjPBP(glGA(glGlobal.RTSGame).GAPBP(sPBPNo)) & " Injured) "
                End If
            End If

            ' A fumble on a lateral during a kickoff return, an interception or a pass reads
            ' "FUMBLED". A plain fumble reads "FUMBLE", unless it was a snap, handoff or
            ' flea-flicker fumble already described above.
            If .Fumble Then
                If .LateralKOR > 0 Or .LateralInt > 0 Or .LateralWR > 0 Then
                    sText = sText & " FUMBLED"
                Else
                    If .FumbledSnap = False And .FumbledHandOff = False And .Flea <= 0 Then sText = sText & " FUMBLE"
                End If


                ' The play line is closed here, and the recovery line from HTMLPBPFumble goes into
                ' a new row after five blank cells. The score cell for that row is written after
                ' HTMLPBPFumble returns.
                HTMLTextL(sText)
                HTMLTRE()
                If iCount Mod 2 = 0 Then
                    HTMLTRBody()
                Else
                    HTMLTRBody2()
                End If
                HTMLBlankR(5)
                If .TD Or .SAF Or .ReturnTD Or .FumbleTD Or
                    (.Play = 7 And .Good) Or (.Play = 8 And .Good) Or (.PT2 And .Good) Then
                    ' For scoring plays, the score after the play is shown as "offense - defense".
                    ' It appears only when the play was not flagged or the penalty number is 10 or
                    ' 4.
                    If (.Flag = False) Or (.PenNo = 10) Or (.PenNo = 4) Then
                        lF = &HC0FFC0
                        sAdjustText = Format(.OffScoreAfter, "") & " - " & Format(.DefScoreAfter, "")
                    End If
                End If
                HTMLPBPFumble(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))
            Else

                ' The same scoring test for plays without a fumble, which here also counts
                ' interception touchdowns.
                If .TD Or .IntTD Or _
                    .SAF Or _
                    .ReturnTD Or _
                    .FumbleTD Or _
                    (.Play = 7 And .Good) Or (.Play = 8 And .Good) Or _
                    (.PT2 And .Good) _
                    Then
                    If (.Flag = False) Or (.PenNo = 10) Or (.PenNo = 4) Then
                        sAdjustText = Format(.OffScoreAfter, "") & " - " & Format(.DefScoreAfter, "")
                    End If
                End If

                ' A Timeout above 0 names team Timeout - 1, and -3 is an injury timeout with no
                ' team. Any other negative value names team -Timeout - 1, so -1 is the first team
                ' and -2 the second.
                If (.Timeout > 0) Then
                    sText = sText & " TIMEOUT " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(.Timeout - 1))
                ElseIf (.Timeout = -3) Then
                    sText = sText & " INJURY TIMEOUT"
                ElseIf (.Timeout < 0) Then
                    sText = sText & " INJURY TIMEOUT " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(-.Timeout - 1))
                End If

                HTMLTextL(sText)

            End If

            ' The score cell comes next, then a second cell that is always empty here, then any
            ' penalty line.
            HTMLTextC(sAdjustText)
            HTMLTextC(sAdjust)

            ' HTMLPBPPen closes this row itself and writes the penalty into a new row, which the
            ' HTMLTRE below then closes.
            If .PenNo > 0 Then HTMLPBPPen(glGA(glGlobal.RTSGame).GAPBP(sPBPNo))

            iCount = iCount + 1
            HTMLTRE()

        End With

    End Sub

    ''' <summary>
    ''' Writes the penalty line for a play: the penalised team, the name of the foul, and how it was
    ''' enforced, declined or carried over.
    ''' </summary>
    Private Sub HTMLPBPPen(ByVal mPBP As c_PBP)
        Dim sText As String = "", sTextP As String = "", lF As Long
        lF = &HC0FFFF

        sText = "PENALTY on " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(mPBP.PenTeam)) & ", "

        Select Case mPBP.PenNo
            Case 1 : sTextP = "Encroachment"
            Case 2 : sTextP = "False start"
            Case 3, 4 : sTextP = "Holding"
            Case 5, 6 : sTextP = "Pass interference"
            Case 7 : sTextP = "12 men on field"
            Case 8 : sTextP = "Illegal receiver downfield"
            Case 9 : sTextP = "Roughing the passer"
            Case 10 : sTextP = "Intentional grounding"
            Case 11 : sTextP = "Face mask"
            Case 12 : sTextP = "Flagrant face mask"
            Case 13 : sTextP = "Running into kicker"
            Case 14 : sTextP = "Roughing the kicker"
            Case 15, 16 : sTextP = "Personal foul"
            Case 17 : sTextP = "Illegal block"
            Case 18 : sTextP = "Illegal man downfield"
            Case 19 : sTextP = "Offsetting penalties"
            Case 20 : sTextP = "Illegal forward pass"
            Case 21 : sTextP = "Delay of game"
            Case 22 : sTextP = "Kick did not go 10 yards"
            Case 23 : sTextP = "Personal Foul and Unsportsmanlike conduct"
            Case 24 : sTextP = "Roughing the Passer and Unsportsmanlike conduct"
            Case 25 : sTextP = "Kick Out of Bounds"
            Case 26 : sTextP = "Climbing on Teammate"
            Case 27 : sTextP = "Excessive Celebration, 15 yards"
            Case 28 : sTextP = "Illegal Contact"
        End Select
        ' An accepted penalty 4 on a safety, whose spot lands exactly on 0 (YardLine + PenLength =
        ' 0), is reported as enforced in the end zone. For example, YardLine 8 and PenLength -8.
        If (mPBP.Flag And mPBP.PenNo = 4) And (mPBP.SAF) And (mPBP.YardLine + mPBP.PenLength = 0) Then
            sTextP = sTextP & " enforced in the end-zone. SAFETY"

            sText = sText & sTextP

        Else
            ' PenRet 1 marks a foul during the return, and 2 marks one assessed from the end of
            ' the return.
            If mPBP.PenRet = 1 Then sTextP = sTextP & " on the return"
            If mPBP.PenRet = 2 Then sTextP = sTextP & " assessed from the end of the return"
            sText = sText & sTextP
            ' An unaccepted flag is either carried over (PenKO) or declined. A carried-over
            ' penalty goes to the next possession in college overtime, to the try when KO2024
            ' rules are on, and to the kickoff otherwise.
            If mPBP.Flag = False Then
                If (mPBP.PenKO) Then
                    If (mPBP.Qtr > 4) And glUserOpt.College Then
                        sText = sText & ". Enforced on the next possession"
                    Else
                        If (glSeasonRules.KO2024) Then
                            sText = sText & ". Enforced on the point after try"
                        Else
                            sText = sText & ". Enforced on the kickoff"
                        End If
                    End If
                Else
                    sText = sText & ". Declined"
                End If
            Else
                ' Accepted penalties show the distance as a positive number, followed by the
                ' enforcement spot. fPBPYL's side flag is True when exactly one of "during a
                ' return" and "fumble lost" holds.
                sText = sText & ", " & Format(Math.Abs(mPBP.PenLength), "") & " yards"
                sText = sText & ", enforced"

                If mPBP.PenRet > 0 Then
                    If mPBP.FumbleLost Then
                        sText &= fPBPYL(mPBP.PenEnforced, " at ", False, mPBP)
                    Else
                        sText &= fPBPYL(mPBP.PenEnforced, " at ", True, mPBP)
                    End If
                Else
                    If mPBP.FumbleLost Then
                        sText &= fPBPYL(mPBP.PenEnforced, " at ", True, mPBP)
                    Else
                        sText &= fPBPYL(mPBP.PenEnforced, " at ", False, mPBP)
                    End If
                End If


                ' When the play is wiped out, college intentional grounding reads as a sack for
                ' the play's yardage. Otherwise ", No play." is added, unless it was grounding on
                ' a safety.
                If mPBP.NoPlay = True Then
                    If mPBP.PenNo = 10 And glUserOpt.College Then
                        sText = sText & ", Sacked for " & Format(Math.Abs(mPBP.Yards), "") & " yards."
                    Else
                        If Not ((mPBP.PenNo = 10) And mPBP.SAF) Then sText = sText & ", No play."
                    End If
                Else
                    sText = sText & "."
                End If
            End If

        End If
        ' The play row is closed and a new one opened with five blank cells, so the penalty text
        ' sits in the description column.
        HTMLTRE()
        HTMLTR()
        HTMLBlankR(5)
        HTMLTextL(sText)

    End Sub

    ''' <summary>
    ''' Writes the fumble recovery line: who recovered, where, any return and its yardage, then any
    ''' safety and timeout. iTeam ends up as the recovering side; it is the fumbling team, flipped
    ''' when the fumble was lost.
    ''' </summary>
    Sub HTMLPBPFumble(ByVal mPBP As c_PBP)

        If mPBP.Slapped = True Then Exit Sub 'Slapped ball changed possession and play continued

        Dim sText As String, sTextP As String, iTeam As Integer, iYardPoint As Integer, i As Integer
        sText = ""

        iTeam = mPBP.FumbleTeam
        If mPBP.FumbleLost Then iTeam = 1 - iTeam

        sTextP = " to "
        ' FumblePlayerRec 0 credits the team, and -1 means the ball went out of bounds, so the
        ' spot reads " at " instead of " to ". Any other value names the player through fGetFumbR.
        If mPBP.FumblePlayerRec = 0 Then
            sText = "Recovered by " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(iTeam))
        ElseIf mPBP.FumblePlayerRec = -1 Then
            sText = "Fumble went Out of Bounds"
            sTextP = " at "
        Else
            sText = "Recovered by " & fGetFumbR(mPBP) & " (" & fGetYearName(glGA(glGlobal.RTSGame).TeamID(iTeam)) & ")"
        End If


        ' College only: the recovery spot is added, using 100 minus the spot when the other side's
        ' view is needed. Example: a lost fumble on a kick or interception play, with FumbleSpot
        ' 30 and adjust 2, gives 100 - 30 + 2 = 72.
        If glUserOpt.College Then
            Select Case mPBP.Play
                Case 4, 9, 14, 15, 16, 27, 38
                    If mPBP.Play = 9 And mPBP.FumbledSnap Then
                        iYardPoint = 100 - mPBP.FumbleSpot + mPBP.FumbleYardsAdjust
                        sText = sText & fPBPYL(iYardPoint, " at ", True, mPBP)
                    ElseIf mPBP.FumbleLost = False Then
                        iYardPoint = mPBP.FumbleSpot + mPBP.FumbleYardsAdjust
                        sText = sText & fPBPYL(iYardPoint, " at ", True, mPBP)
                    Else
                        iYardPoint = 100 - mPBP.FumbleSpot + mPBP.FumbleYardsAdjust
                        sText = sText & fPBPYL(iYardPoint, " at ", False, mPBP)
                    End If

                Case Else
                    If iTeam = mPBP.Team And Not (mPBP.Play = 9) And Not (mPBP.Play = 38) Then
                        iYardPoint = mPBP.FumbleSpot + mPBP.FumbleYardsAdjust
                        sText = sText & fPBPYL(iYardPoint, " at ", False, mPBP)
                    ElseIf iTeam <> mPBP.Team And (mPBP.Play = 14 Or mPBP.Play = 27 Or mPBP.Play = 15 Or mPBP.Play = 16 _
                        Or mPBP.Play = 4) _
                        Then
                        iYardPoint = mPBP.FumbleSpot + mPBP.FumbleYardsAdjust
                        sText = sText & fPBPYL(iYardPoint, " at ", True, mPBP)
                    Else
                        iYardPoint = 100 - (mPBP.FumbleSpot + mPBP.FumbleYardsAdjust)
                        sText = sText & fPBPYL(iYardPoint, " at ", True, mPBP)
                    End If
            End Select
        End If

        ' Return yardage: college adds FumbleYardsAdjust when the fumble was lost and subtracts it
        ' otherwise. Other rules use FumbleYds as it stands.
        If mPBP.FumbleTD Then
            If glUserOpt.College Then
                If mPBP.FumbleLost Then
                    i = mPBP.FumbleYds + mPBP.FumbleYardsAdjust
                Else
                    i = mPBP.FumbleYds - mPBP.FumbleYardsAdjust
                End If
            Else
                i = mPBP.FumbleYds
            End If

            sText = sText & ", Returned for " & Format(i, "") & " yards. TOUCHDOWN"
        Else
            If glUserOpt.College Then
                If mPBP.FumbleLost Then
                    i = mPBP.FumbleYds + mPBP.FumbleYardsAdjust
                Else

                    If mPBP.FumblePlayerRec <> mPBP.FumblePlayer Then
                        i = mPBP.FumbleYds - mPBP.FumbleYardsAdjust
                    Else
                        i = mPBP.FumbleYds - mPBP.FumbleYardsAdjust
                    End If

                End If
            Else
                i = mPBP.FumbleYds
            End If

            ' And binds tighter than Or in Visual Basic. The return part therefore appears when
            ' the yardage is nonzero, or for a non-college fumble that went out of bounds;
            ' otherwise the line just ends with ".".
            If (i <> 0) Or (glUserOpt.College = False And (mPBP.FumblePlayerRec = -1)) And Not (glUserOpt.College And (mPBP.FumblePlayerRec = -1)) Then
                If mPBP.FumblePlayerRec > 0 Then sText = sText & ", Returned"
                Select Case mPBP.Play
                    Case 4, 9, 14, 15, 16, 27, 38
                        If mPBP.Play = 9 And mPBP.FumbledSnap Then
                            iYardPoint = 100 - mPBP.FumbleSpot + mPBP.FumbleYds
                            sText = sText & fPBPYL(iYardPoint, sTextP, True, mPBP)
                        ElseIf mPBP.FumbleLost = False Then
                            If (glUserOpt.College) Then iYardPoint = mPBP.FumbleSpot + mPBP.FumbleYds Else iYardPoint = mPBP.FumbleSpot + mPBP.FumbleYds
                            sText = sText & fPBPYL(iYardPoint, sTextP, True, mPBP)
                        Else
                            If (glUserOpt.College) Then iYardPoint = 100 - mPBP.FumbleSpot + mPBP.FumbleYds Else iYardPoint = 100 - mPBP.FumbleSpot + mPBP.FumbleYds
                            sText = sText & fPBPYL(iYardPoint, sTextP, False, mPBP)
                        End If
                        If Not (mPBP.FumblePlayerRec = -1) Then
                            ' "yard" is singular for exactly 1 and plural otherwise. An
                            ' out-of-bounds fumble gets only the spot, with no yardage.
                            If i = 1 Then
                                sText = sText & " for " & Format(i, "") & " yard."
                            Else
                                sText = sText & " for " & Format(i, "") & " yards."
                            End If
                        End If

                    Case Else
                        If iTeam = mPBP.Team And Not (mPBP.Play = 9) And Not (mPBP.Play = 38) Then
                            If (glUserOpt.College) Then iYardPoint = mPBP.FumbleSpot + mPBP.FumbleYds Else iYardPoint = mPBP.FumbleSpot + mPBP.FumbleYds
                            sText = sText & fPBPYL(iYardPoint, sTextP, False, mPBP)
                        ElseIf iTeam <> mPBP.Team And (mPBP.Play = 14 Or mPBP.Play = 27 Or mPBP.Play = 15 Or mPBP.Play = 16 Or mPBP.Play = 4) Then
                            If (glUserOpt.College) Then iYardPoint = mPBP.FumbleSpot + mPBP.FumbleYds Else iYardPoint = mPBP.FumbleSpot + mPBP.FumbleYds
                            sText = sText & fPBPYL(iYardPoint, sTextP, True, mPBP)
                        Else
                            If (glUserOpt.College) Then iYardPoint = 100 - mPBP.FumbleSpot + mPBP.FumbleYds Else iYardPoint = 100 - mPBP.FumbleSpot + mPBP.FumbleYds
                            sText = sText & fPBPYL(iYardPoint, sTextP, True, mPBP)
                        End If
                        If Not (mPBP.FumblePlayerRec = -1) Then
                            If i = 1 Then
                                sText = sText & " for " & Format(i, "") & " yard."
                            Else
                                sText = sText & " for " & Format(i, "") & " yards."
                            End If
                        End If
                End Select
            Else
                sText = sText & "."
            End If
        End If

        If mPBP.FumbleSaf Then
            sText = sText & " SAFETY"
        End If

        If mPBP.Timeout > 0 Then sText = sText & " TIMEOUT " & fGetYearName(glGA(glGlobal.RTSGame).TeamID(-1 + mPBP.Timeout))

        HTMLTextL(sText)

    End Sub
    ''' <summary>
    ''' Opens the play row and writes its first five cells: clock, down, "&amp;", distance and ball
    ''' spot. Codes 14, 15, 27, 16 and 8 get three blanks instead of down and distance. The other
    ''' listed codes have empty cases and behave like unlisted ones.
    ''' </summary>
    Sub HTMLPBPDown(ByVal mPBP As c_PBP)
        Dim sText As String, bNT As Boolean

        Select Case mPBP.Play
            Case 14, 27
                bNT = True
            Case 16
                bNT = True
            Case 15
                bNT = True
            Case 8
                bNT = True
            Case 7

            Case 9

            Case 18

            Case 19

            Case 22

            Case 38

            Case 10

            Case 11

            Case 12

            Case 13

            Case 17

            Case 20

            Case 21

        End Select

        sText = Format(Int(mPBP.Time / 60#), "#0")
        sText = sText & ":"
        sText = sText & Format(mPBP.Time - (Int(mPBP.Time / 60#) * 60#), "00")

        HTMLTRBody()
        HTMLTextR(sText)

        If Not bNT Then
            HTMLTextR(Format(mPBP.Down, ""))
            HTMLTextR("&")

            ' Distance shows "GL" when the first-down spot is the goal line, for example YardLine
            ' 95 with ToGo 5.
            If (mPBP.ToGo + mPBP.YardLine) = 100 Then
                sText = "GL"
            Else
                sText = Format(mPBP.ToGo, "")
            End If
            HTMLTextL(sText)

        Else
            HTMLBlankR(3)
        End If

        ' YardLine counts from the offense's own goal. Below 50, the spot is labelled with the
        ' offense's short name; above 50, with the opponent's name and 100 - YardLine, so 63
        ' becomes opponent 37. When both teams share a short name, "Own" and "OPP" are used
        ' instead.
        If mPBP.YardLine = 50 Then
            sText = "50"
        ElseIf mPBP.YardLine < 50 Then
            If fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(0)) = fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(1)) Then
                sText = "Own " & Format(mPBP.YardLine, "")
            Else
                sText = fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(mPBP.Team)) & " " & Format(mPBP.YardLine, "")
            End If
        Else
            If fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(0)) = fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(1)) Then
                sText = "OPP " & Format(100 - mPBP.YardLine, "")
            Else
                sText = fGetYearNameS(glGA(glGlobal.RTSGame).TeamID(1 - mPBP.Team)) & " " & Format(100 - mPBP.YardLine, "")
            End If
        End If

        HTMLTextR(sText)

    End Sub


End Module
