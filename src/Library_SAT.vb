''' <summary>
''' Shared helpers for a football game simulation. They turn player, team, stadium, date, clock and
''' field-position data into display text, compute per-game averages and passer ratings from the
''' current game's stat lines, and adjust dice and play values during a game. Nearly every routine
''' reads global tables rather than its arguments. glGlobal.RTSGame picks the current game in both
''' glGame and glGA, and glUserOpt.College switches data sets, folders and formulas between college
''' and pro mode. Some helpers build on each other. fGetPlayerPos joins the output of fGetPlayerPosO
''' and fGetPlayerPosD, which both call fGetPosShort. fGetYDS produces the sign-code strings that
''' fGetYPM reads. The year-tagged names use fGetYearRight.
''' </summary>
Module Library_SAT
    ''' <summary>
    ''' Returns the player folder for the active mode, with a separate folder for college mode. The
    ''' return type is implicit, so the String comes back as an Object.
    ''' </summary>
    Function fGetPlayerDir()
        If glUserOpt.College Then Return "playersc" Else Return "players"
    End Function

    ''' <summary>
    ''' A positive iP indexes the offensive record in glPlayersDB, and any defensive record named by
    ''' CrossDef is appended. A zero or negative iP is the negated index into glDefDB, and any
    ''' offensive record named by CrossSkill is appended.
    ''' </summary>
    Function fGetPlayerPos(ByVal iP As Integer) As String
        Select Case iP
            Case Is > 0
                fGetPlayerPos = fGetPlayerPosO(iP)
                If glPlayersDB(iP).CrossDef > 0 Then
                    fGetPlayerPos = fGetPlayerPos & "/" & fGetPlayerPosD(glPlayersDB(iP).CrossDef)
                End If
            Case Else
                fGetPlayerPos = fGetPlayerPosD(-iP)
                If glDefDB(-iP).CrossSkill > 0 Then
                    fGetPlayerPos = fGetPlayerPos & "/" & fGetPlayerPosO(glDefDB(-iP).CrossSkill)
                End If
        End Select
        ' When the primary record gives no positions, the text starts with the separator: "" & "/"
        ' & "LB" gives "/LB", which becomes "LB" here. A trailing slash cannot occur because both
        ' helpers trim their own.
        If Left(fGetPlayerPos, 1) = "/" Then fGetPlayerPos = Right(fGetPlayerPos, Len(fGetPlayerPos) - 1)
    End Function

    ''' <summary>
    ''' Adds each role the record qualifies for, each followed by "/", in a fixed order: QB, running
    ''' position, receiving position, K, P, KR, PR. For example, a quarterback with return attempts
    ''' gives "QB/KR/", which is then trimmed to "QB/KR".
    ''' </summary>
    Function fGetPlayerPosO(ByVal ip As Integer) As String

        fGetPlayerPosO = ""
        With glPlayersDB(ip)
            If .QB.IsQB Then fGetPlayerPosO = fGetPlayerPosO & "QB/"
            ' fGetPosShort gets team 0, so the default abbreviations are used whatever the team's
            ' style flag; the result is uppercased.
            If .RB.Pos > 0 Then fGetPlayerPosO = fGetPlayerPosO & UCase(fGetPosShort(.RB.Pos, 0)) & "/"
            If .Rec.Pos > 0 Then fGetPlayerPosO = fGetPlayerPosO & UCase(fGetPosShort(.Rec.Pos, 0)) & "/"
            ' A kicker qualifies when field-goal, kickoff and extra-point attempts add up to more
            ' than zero. The return roles below test for nonzero rather than positive.
            If .K.BaseFG_Att + .K.BaseKO_Att + .K.BaseXP_Att > 0 Then fGetPlayerPosO = fGetPlayerPosO & "K/"
            If .P.BaseP_Att > 0 Then fGetPlayerPosO = fGetPlayerPosO & "P/"
            If .KR.BaseKR_Att <> 0 Then fGetPlayerPosO = fGetPlayerPosO & "KR/"
            If .PR.BasePR_Att <> 0 Then fGetPlayerPosO = fGetPlayerPosO & "PR/"
            ' Removes the final separator. An empty result is left alone, so Left never gets a
            ' negative length.
            If fGetPlayerPosO <> "" Then fGetPlayerPosO = Left(fGetPlayerPosO, Len(fGetPlayerPosO) - 1)
        End With
    End Function
    ''' <summary>
    ''' Same pattern for a defensive record: offensive position first, then defensive position,
    ''' joined by "/". The result is empty when both are zero.
    ''' </summary>
    Function fGetPlayerPosD(ByVal ip As Integer) As String

        fGetPlayerPosD = ""
        With glDefDB(ip)
            If .Def.OffPos > 0 Then fGetPlayerPosD = fGetPlayerPosD & UCase(fGetPosShort(.Def.OffPos, 0)) & "/"
            If .Def.DefPos > 0 Then fGetPlayerPosD = fGetPlayerPosD & UCase(fGetPosShort(.Def.DefPos, 0)) & "/"
            If fGetPlayerPosD <> "" Then fGetPlayerPosD = Left(fGetPlayerPosD, Len(fGetPlayerPosD) - 1)
        End With
    End Function

    ''' <summary>
    ''' Formats a scheduled game's date as "Weekday, Month Day, Year". With no argument, the current
    ''' game's schedule id comes from glGA.
    ''' </summary>
    Function fgetDateGA(Optional ByVal iSched As Integer = 0) As String
        If iSched = 0 Then iSched = glGA(glGlobal.RTSGame).id
        Dim sDate As String = ""
        Dim sMonth As String = ""
        Dim Tmp As String
        With glScheduleDB(iSched)
            ' A month outside 1 to 12 leaves sMonth empty, so the text given to Weekday has no
            ' month in it.
            Select Case .Month
                Case 1 : sMonth = "January "
                Case 2 : sMonth = "February "
                Case 3 : sMonth = "March "
                Case 4 : sMonth = "April "
                Case 5 : sMonth = "May "
                Case 6 : sMonth = "June "
                Case 7 : sMonth = "July "
                Case 8 : sMonth = "August "
                Case 9 : sMonth = "September "
                Case 10 : sMonth = "October "
                Case 11 : sMonth = "November "
                Case 12 : sMonth = "December "
            End Select
            Tmp = Format(.Day, "") & "/" & Format(.Month, "") & "/" & Format(.Year, "")
            ' Weekday converts this "Month Day,Year" text to a date with the current culture's
            ' parsing. Because the week is declared to start on Sunday, it returns 1 for Sunday
            ' through 7 for Saturday.
            Tmp = sMonth & Format(.Day, "") & "," & Format(.Year, "")

            Select Case Weekday(Tmp, FirstDayOfWeek.Sunday)
                Case 1 : sDate = "Sunday, "
                Case 2 : sDate = "Monday, "
                Case 3 : sDate = "Tuesday, "
                Case 4 : sDate = "Wednesday, "
                Case 5 : sDate = "Thursday, "
                Case 6 : sDate = "Friday, "
                Case 7 : sDate = "Saturday, "
            End Select
            sDate = sDate & sMonth
            sDate = sDate & Format(.Day, "") & ", " & Format(.Year, "")
        End With
        Return sDate
    End Function

    ''' <summary>
    ''' In VB, And binds tighter than Or. The plain AKA is returned when Year1 is on and sForce is
    ''' off, or when the team is a draft team, and in both cases only if OverRide is off. Otherwise
    ''' an apostrophe and the last two digits of Year come first, so OverRide always forces the
    ''' prefix.
    ''' </summary>
    Function fGetYearTeam(ByVal sT As Integer, Optional ByVal sForce As Boolean = False, Optional OverRide As Boolean = False) As String
        If (glSeasonOpt.Year1 = True And sForce = False Or glTeamDB(sT).Draft = True) And OverRide = False Then
            Return Trim(glTeamDB(sT).AKA)
        Else
            Return "'" & Right(Format(glTeamDB(sT).Year, ""), 2) & " " & Trim(glTeamDB(sT).AKA)
        End If
    End Function
    ''' <summary>
    ''' Player version: first and last name, with the two-digit DraftYear prefix unless Year1 is on
    ''' and neither sForce nor OverRide is set. Unlike the team versions, the Draft flag plays no
    ''' part.
    ''' </summary>
    Function fGetYearPlayer(ByVal UID As Integer, Optional ByVal sForce As Boolean = False, Optional OverRide As Boolean = False) As String
        Dim sR As String = glUIDDB(UID).cName & " " & glUIDDB(UID).sName
        If glSeasonOpt.Year1 = True And sForce = False And OverRide = False Then
            Return sR
        Else
            Return "'" & Right(Format(glUIDDB(UID).DraftYear, ""), 2) & " " & sR
        End If
    End Function
    ''' <summary>
    ''' Same rule as fGetYearTeam, with Name and Nickname as the body.
    ''' </summary>
    Function fGetYearTeamFull(ByVal sT As Integer, Optional ByVal sForce As Boolean = False, Optional OverRide As Boolean = False) As String
        If (glSeasonOpt.Year1 = True And sForce = False Or glTeamDB(sT).Draft = True) And OverRide = False Then
            Return Trim(glTeamDB(sT).Name) & " " & Trim(glTeamDB(sT).Nickname)
        Else
            Return "'" & Right(Format(glTeamDB(sT).Year, ""), 2) & " " & Trim(glTeamDB(sT).Name) & " " & Trim(glTeamDB(sT).Nickname)
        End If
    End Function
    ''' <summary>
    ''' Same rule as fGetYearTeam, with only the Nickname as the body.
    ''' </summary>
    Function fGetYearTeamN(ByVal sT As Integer, Optional ByVal sForce As Boolean = False, Optional OverRide As Boolean = False) As String
        If (glSeasonOpt.Year1 = True And sForce = False Or glTeamDB(sT).Draft = True) And OverRide = False Then
            Return Trim(glTeamDB(sT).Nickname)
        Else
            Return "'" & Right(Format(glTeamDB(sT).Year, ""), 2) & " " & Trim(glTeamDB(sT).Nickname)
        End If
    End Function
    ''' <summary>
    ''' Maps a yardage adjustment level to its marker: -1 gives "-", 1 gives "+", 2 gives "++". Any
    ''' other value, including 0, gives "".
    ''' </summary>
    Function fGetYdsPM(ByVal sY As Integer) As String
        fGetYdsPM = ""
        Select Case sY
            Case -1 : fGetYdsPM = "-"
            Case 1 : fGetYdsPM = "+"
            Case 2 : fGetYdsPM = "++"
        End Select
    End Function

    ''' <summary>
    ''' Builds "place, name (years) - surface". College mode reads glStadiumsCDB and starts with
    ''' Team; pro mode reads glStadiumsPDB and starts with City.
    ''' </summary>
    Function GetStadiumName(ByVal Stad As Integer) As String
        If glUserOpt.College = True Then
            With glStadiumsCDB(Stad)
                GetStadiumName = .Team & ", " & .Name
                GetStadiumName = GetStadiumName & " (" & .Years & ") - "
                ' A nonzero Dome flag takes precedence over the surface. A surface other than 1 or
                ' 2 leaves the text ending in " - ".
                If .Dome <> 0 Then
                    GetStadiumName = GetStadiumName & "Dome"
                Else
                    Select Case .Surface
                        Case 1 : GetStadiumName = GetStadiumName & "Grass"
                        Case 2 : GetStadiumName = GetStadiumName & "Turf"
                    End Select
                End If
            End With
        Else
            With glStadiumsPDB(Stad)
                GetStadiumName = .City & ", " & .Name
                GetStadiumName = GetStadiumName & " (" & .Years & ") - "
                If .Dome <> 0 Then
                    GetStadiumName = GetStadiumName & "Dome"
                Else
                    Select Case .Surface
                        Case 1 : GetStadiumName = GetStadiumName & "Grass"
                        Case 2 : GetStadiumName = GetStadiumName & "Turf"
                    End Select
                End If
            End With
        End If
        Return GetStadiumName
    End Function
    ''' <summary>
    ''' Decides whether a player whose weeks run from sIN to sOUT is inactive for the next scheduled
    ''' game. When the schedule holds only the unused slot 0, the player counts as active.
    ''' </summary>
    Function fInactive(ByVal sIN As Integer, ByVal sOUT As Integer) As Boolean
        fInactive = False
        If glScheduleDB.Count - 1 <= 0 Then Exit Function
        If glSeasonOpt.Playoff = True Then
            ' In playoffs, any positive out-week marks the player inactive.
            If sOUT > 0 Then fInactive = True
        Else
            ' Inactive when the start week is after the next game's week, or when an out-week is
            ' set and falls before it. For example, with next week 5: sIN 3 and sOUT 4 is
            ' inactive, sIN 3 and sOUT 0 is active, and sIN 6 is inactive.
            fInactive = sIN > glScheduleDB(glSeasonOpt.NextGame).Week Or sOUT <> 0 And sOUT < glScheduleDB(glSeasonOpt.NextGame).Week
        End If
    End Function
    Function fGetSeasonDir() As String
        If glUserOpt.College Then Return "Seasons_C" Else Return "Seasons"
    End Function
    ''' <summary>
    ''' In pro mode OutRun depends only on the global option. In college mode the season's
    ''' OptionPlay flag also turns it on.
    ''' </summary>
    Function fOutRun() As Boolean
        If glGlobalOpt.OutRun = True And glUserOpt.College = False Then
            Return True
        ElseIf (glGlobalOpt.OutRun = True Or glSeasonOpt.OptionPlay = True) And glUserOpt.College = True Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Searches team sT's QB list in the current game for this UID and returns that player's
    ''' CalledRuns, or -1 if the UID is absent. Slot 0 of QBNos is skipped, so the list is 1-based.
    ''' </summary>
    Function fGetQBCalled(ByVal sUID As Integer, ByVal sT As Integer) As Integer
        fGetQBCalled = -1
        For X As Integer = 1 To glGame(glGlobal.RTSGame).Teams(sT).QBNos.Count - 1
            With glGame(glGlobal.RTSGame).Players(sT).Players(glGame(glGlobal.RTSGame).Teams(sT).QBNos(X))
                If .UID = sUID Then
                    Return .CalledRuns
                End If
            End With
        Next
    End Function
    ''' <summary>
    ''' Maps a tendency code 1 to 5, from the strongest pass lean to the strongest run lean, to its
    ''' label. Any other code gives "".
    ''' </summary>
    Function fGetTT(ByVal sTT As Integer) As String
        fGetTT = ""
        Select Case sTT
            Case 1 : fGetTT = "PASS 2"
            Case 2 : fGetTT = "PASS 1"
            Case 3 : fGetTT = "EVEN"
            Case 4 : fGetTT = "RUN 1"
            Case 5 : fGetTT = "RUN 2"
        End Select
        fGetTT = fGetTT
    End Function
    ''' <summary>
    ''' Fills glGlobal.TeamSort with team indexes ordered by AKA, and by Year when AKAs match.
    ''' glTeamDB itself is not reordered, and slot 0 stays 0.
    ''' </summary>
    Public Sub SortTeamNames()
        ReDim glGlobal.TeamSort(glTeamDB.Count - 1)
        For X As Integer = 1 To glTeamDB.Count - 1
            glGlobal.TeamSort(X) = X
        Next
        Dim bSorted As Boolean
        Dim iTemp As Integer
        Dim doSwap As Boolean
        ' Bubble sort: passes repeat until one makes no swap. With zero or one team the inner loop
        ' never runs, so the first pass ends it.
        Do

            bSorted = True
            For X As Integer = 1 To glTeamDB.Count - 2
                doSwap = False
                ' Comparison follows the module's Option Compare setting. Equal AKA and Year cause
                ' no swap, so such ties keep their index order.
                If glTeamDB(glGlobal.TeamSort(X)).AKA > glTeamDB(glGlobal.TeamSort(X + 1)).AKA Then doSwap = True
                If glTeamDB(glGlobal.TeamSort(X)).AKA = glTeamDB(glGlobal.TeamSort(X + 1)).AKA Then
                    If glTeamDB(glGlobal.TeamSort(X)).Year > glTeamDB(glGlobal.TeamSort(X + 1)).Year Then doSwap = True
                End If
                If doSwap = True Then
                    iTemp = glGlobal.TeamSort(X)
                    glGlobal.TeamSort(X) = glGlobal.TeamSort(X + 1)
                    glGlobal.TeamSort(X + 1) = iTemp
                    bSorted = False
                End If
            Next
        Loop Until bSorted
    End Sub
    ''' <summary>
    ''' Adds up the "+" and "-" marks that follow the digit sDist in the opposing team's Ratings.Yds
    ''' string, so sTeam must be 0 or 1. For Yds "4+5--", sDist 5 gives -2 and sDist 4 gives +1.
    ''' Every occurrence of the digit counts, and a missing digit gives 0.
    ''' </summary>
    Function fGetYPM(ByVal sDist As Integer, ByVal sTeam As Integer)
        Dim str As String
        fGetYPM = 0
        str = glGame(glGlobal.RTSGame).Teams(1 - sTeam).Ratings.Yds
        Dim X As Integer = 0
        Do
            X = X + 1
            If Val(Mid(str, X, 1)) = sDist Then
                ' Moves forward one character at a time and stops before the first character that
                ' is not a sign, so the outer loop continues from there. Mid past the end returns
                ' "", which also stops it.
                Do
                    X = X + 1
                    If Mid(str, X, 1) = "+" Then fGetYPM += 1
                    If Mid(str, X, 1) = "-" Then fGetYPM -= 1
                Loop Until Mid(str, X + 1, 1) <> "+" And Mid(str, X + 1, 1) <> "-"
            End If
        Loop Until X >= Len(str)
    End Function
    ''' <summary>
    ''' Adds the team's OffRun rating divided by 6.5 and rounds to one decimal, using Math.Round's
    ''' half-to-even rule. For example, sRun 3 with OffRun 13 gives 5.0. Team 0 and team 999 are
    ''' returned unchanged.
    ''' </summary>
    Function fGetRun(ByVal sRun As Single, ByVal sT As Integer) As Single

        If sT = 0 Or sT = 999 Then
            Return sRun
        Else
            Return Math.Round(sRun + glTeamDB(sT).OffRun / 6.5, 1)
        End If


    End Function
    ''' <summary>
    ''' Sets YearGame when both teams in the current game share Name and Nickname. Sharing only Name
    ''' sets NickAll on both teams.
    ''' </summary>
    Public Sub SetYearGame()
        With glGame(glGlobal.RTSGame)
            .YearGame = False
            If glTeamDB(.Teams(0).ID).Name = glTeamDB(.Teams(1).ID).Name And
                glTeamDB(.Teams(0).ID).Nickname = glTeamDB(.Teams(1).ID).Nickname Then
                .YearGame = True
            Else
                If glTeamDB(.Teams(0).ID).Name = glTeamDB(.Teams(1).ID).Name Then
                    .Teams(0).NickAll = True
                    .Teams(1).NickAll = True
                End If
            End If
            ' A team whose AKA already contains its nickname also gets NickAll. This routine only
            ' sets NickAll and never clears it, so an earlier True remains.
            If InStr(Trim(glTeamDB(.Teams(0).ID).AKA), Trim(glTeamDB(.Teams(0).ID).Nickname)) > 0 Then .Teams(0).NickAll = True
            If InStr(Trim(glTeamDB(.Teams(1).ID).AKA), Trim(glTeamDB(.Teams(1).ID).Nickname)) > 0 Then .Teams(1).NickAll = True
        End With
    End Sub
    ''' <summary>
    ''' When sT is 0 or 1, the year comes from that team's YearString in the current game; Val turns
    ''' non-numeric text into 0. Year 0 and year 9999 both print "ATG".
    ''' </summary>
    Function fGetYear(ByVal sYear As Integer, Optional ByVal sT As Integer = -1) As String
        If sT > -1 And sT < 2 Then
            sYear = Val(glGame(glGlobal.RTSGame).Teams(sT).YearString)
        End If
        Select Case sYear
            Case 0 : Return "ATG"
            Case 9999 : Return "ATG"
            Case Else : Return Format(sYear, "")
        End Select
    End Function
    ''' <summary>
    ''' Same rule, but Right turns the integer into text and keeps its last two characters, so 1234
    ''' gives "34".
    ''' </summary>
    Function fGetYearRight(ByVal sYear As Integer, ByVal sR As Integer,
                           Optional ByVal sT As Integer = -1) As String
        If sT > -1 And sT < 2 Then
            sYear = Val(glGame(glGlobal.RTSGame).Teams(sT).YearString)
        End If
        Select Case sYear
            Case 0 : Return "ATG"
            Case 9999 : Return "ATG"
            Case Else : Return Right(sYear, 2)
        End Select
    End Function
    Function fGetPPos(ByVal iUID As Integer, ByVal iT As Integer) As String
        Return "POS"
    End Function
    ''' <summary>
    ''' Like fGetRun, but uses the current game's Game_OffRun for team slot sT, with no exemption
    ''' for 0 or 999.
    ''' </summary>
    Function fGetRunGame(ByVal sRun As Single, ByVal sT As Integer) As Single
        Return Math.Round(sRun + glGame(glGlobal.RTSGame).Teams(sT).Game_OffRun / 6.5, 1)
    End Function
    ''' <summary>
    ''' Reduces a yard value to a step of -1, 0 or 1. The magnitude is rounded and the sign put
    ''' back, so 2.5 and -2.5 behave alike. For example, 4.6 gives 1 and -2.4 gives 0. Values beyond
    ''' ±20 match no case and give 0.
    ''' </summary>
    Function fGetMLPD(ByVal sLPD As Single) As Integer
        fGetMLPD = 0
        Dim X As Integer
        If sLPD > 0 Then
            X = Math.Round(sLPD, 0)
        Else
            X = -Math.Round(-sLPD, 0)
        End If
        Select Case X
            Case -20 To -11 : fGetMLPD = -1
            Case -10 To -7 : fGetMLPD = -1
            Case -6 To -3 : fGetMLPD = -1
            Case -2 To 2 : fGetMLPD = 0
            Case 3 To 6 : fGetMLPD = 1
            Case 7 To 10 : fGetMLPD = 1
            Case 11 To 20 : fGetMLPD = 1
        End Select
    End Function
    ''' <summary>
    ''' Turns a yard value into a code of the kind fGetYPM reads. For example, 7 gives "4+5+", which
    ''' fGetYPM scores +1 for both 4 and 5. Values from -1 to 1, and values outside -15 to 16, give
    ''' "".
    ''' </summary>
    Function fGetYDS(ByVal sLPD As Single) As String
        Dim X As Integer
        fGetYDS = ""
        If sLPD > 0 Then
            X = Math.Round(sLPD, 0)
        Else
            X = -Math.Round(-sLPD, 0)
        End If
        Select Case X
            Case -15 To -10 : fGetYDS = "4-5--"
            Case -9 To -6 : fGetYDS = "4-5-"
            Case -5 To -2 : fGetYDS = "5-"
            Case -1 To 1 : fGetYDS = ""
            Case 2 To 5 : fGetYDS = "5+"
            Case 6 To 9 : fGetYDS = "4+5+"
            Case 10 To 16 : fGetYDS = "4+5++"
        End Select
    End Function

    ''' <summary>
    ''' ID 0 means the current game's schedule entry.
    ''' </summary>
    Function fGetGameWeather(Optional ByVal ID As Integer = 0) As c_Weather
        If ID = 0 Then ID = glGA(glGlobal.RTSGame).id
        Return glScheduleDB(ID).Weather
    End Function


    ''' <summary>
    ''' Returns game iG's position among team iT's games and adds the team's total game count to
    ''' MaxGames. MaxGames is added to rather than reset, so the caller must pass 0.
    ''' </summary>
    Function fGetThisGameNumber(ByVal iT As Integer, ByVal iG As Integer, ByRef MaxGames As Integer) As Integer
        Dim iCount As Integer = 0
        Dim Z As Integer
        Rem ***
        Rem *** This iCount will count the number of games for this team.
        Rem ***
        For Z = 1 To glScheduleDB.Count - 1
            ' The first pass follows glScheduleNos order and counts up to and including iG. If iG
            ' never appears, the full count is returned. A team on both sides of one game is
            ' counted twice.
            With glScheduleDB(glScheduleNos(Z))
                If .t(0) = iT Then iCount += 1
                If .t(1) = iT Then iCount += 1
            End With
            If glScheduleNos(Z) = iG Then Exit For
        Next Z
        Rem ***
        Rem *** Now, go through the schedule and count all of the games
        Rem ***
        For Z = 1 To glScheduleDB.Count - 1
            ' The second pass follows raw index order, which does not matter for a total.
            With glScheduleDB(Z)
                If .t(0) = iT Then MaxGames += 1
                If .t(1) = iT Then MaxGames += 1
            End With
        Next Z
        If MaxGames > 20 Then MaxGames = 20
        If iCount > 20 Then iCount = 20

        Dim sWeek As Integer
        ' In non-tourney playoffs the length becomes 6 minus the week of the first game with any
        ' team set; week 3 gives 3.
        If glSeasonOpt.Playoff = True And glSeasonOpt.Tourney = False Then
            For Z = 1 To glScheduleDB.Count - 1
                If glScheduleDB(glScheduleNos(Z)).t(0) > 0 Or glScheduleDB(glScheduleNos(Z)).t(1) > 0 Then
                    sWeek = glScheduleDB(glScheduleNos(Z)).Week
                    Exit For
                End If
            Next Z
            MaxGames = 6 - sWeek
        End If

        ' In tourney mode the length is the smallest n for which 2^n covers the team count
        ' (glTeamDB.Count - 1). For example, 12 teams give 4 and 33 give 6. More than 64 teams, or
        ' none, gives 7.
        If glSeasonOpt.Tourney = True Then
            Select Case glTeamDB.Count - 1
                Case 1 To 2 : MaxGames = 1
                Case 3 To 4 : MaxGames = 2
                Case 5 To 8 : MaxGames = 3
                Case 9 To 16 : MaxGames = 4
                Case 17 To 32 : MaxGames = 5
                Case 33 To 64 : MaxGames = 6
                Case Else : MaxGames = 7
            End Select
        End If
        Return iCount
    End Function
    ''' <summary>
    ''' Starts from the global option. The OFF override is applied last, so it wins when both
    ''' overrides are set.
    ''' </summary>
    Function fOverrideHFA() As Boolean
        Dim lHFA As Boolean = glGlobalOpt.HFA
        If glSeasonOpt.OverRideHFA_ON = True Then lHFA = True
        If glSeasonOpt.OverRideHFA_OFF = True Then lHFA = False
        Return lHFA
    End Function
    ''' <summary>
    ''' Same override rule for injuries.
    ''' </summary>
    Function fOverrideInj() As Boolean
        Dim lInj As Boolean = glGlobalOpt.Injury
        If glSeasonOpt.OverRideINJ_ON = True Then lInj = True
        If glSeasonOpt.OverRideINJ_OFF = True Then lInj = False
        Return lInj
    End Function
    ''' <summary>
    ''' Like fGetThisGameNumber, but the current position is the number of the team's archived games
    ''' plus one. Both ByRef counts are added to, so callers must start them at 0.
    ''' </summary>
    Public Sub GetTeamGames(ByRef sThisGame As Integer, ByRef sMaxGames As Integer, ByVal sTeam As Integer, ByVal Test As Integer)
        Dim Z As Integer
        Rem ***
        Rem *** Now, go through the schedule and count all of the games that ARCHIVED
        Rem *** The actual game will be archived
        Rem ***
        For Z = 1 To glScheduleDB.Count - 1
            With glScheduleDB(Z)
                If .t(0) = sTeam Then
                    sMaxGames += 1
                    If .Archived = True Then sThisGame += 1
                End If
                If .t(1) = sTeam Then
                    sMaxGames += 1
                    If .Archived = True Then sThisGame += 1
                End If
            End With
        Next
        sThisGame += 1				'Need to adjust becuase the game has not been archived yet.
        If sMaxGames > 20 Then sMaxGames = 20
        If sThisGame > 20 Then sThisGame = 20
        Dim sWeek As Integer
        ' The playoff search here uses glScheduleDB index order, not glScheduleNos.
        If glSeasonOpt.Playoff = True And glSeasonOpt.Tourney = False Then
            For Z = 1 To glScheduleDB.Count - 1
                If glScheduleDB(Z).t(0) > 0 Or glScheduleDB(Z).t(1) > 0 Then
                    sWeek = glScheduleDB(Z).Week
                    Exit For
                End If
            Next Z
            sMaxGames = 6 - sWeek
        End If
        If glSeasonOpt.Tourney = True Then
            Select Case glTeamDB.Count - 1
                Case 1 To 2 : sMaxGames = 1
                Case 3 To 4 : sMaxGames = 2
                Case 5 To 8 : sMaxGames = 3
                Case 9 To 16 : sMaxGames = 4
                Case 17 To 32 : sMaxGames = 5
                Case 33 To 64 : sMaxGames = 6
                Case Else : sMaxGames = 7
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Divides Data(11) by Data(10) on the player's current-game stat line and returns 0 when
    ''' Data(10) is 0.
    ''' </summary>
    Function GetRushAvg(ByVal iP As Integer) As Single
        GetRushAvg = 0
        With glGA(glGlobal.RTSGame).GAStats(iP)
            If .Data(10) > 0 Then
                GetRushAvg = .Data(11) / .Data(10)
            End If
        End With
    End Function
    ''' <summary>
    ''' Data(79) over Data(78), or 0 when Data(78) is 0.
    ''' </summary>
    Function GetRecAvg(ByVal iP As Integer) As Single
        GetRecAvg = 0
        With glGA(glGlobal.RTSGame).GAStats(iP)
            If .Data(78) > 0 Then
                GetRecAvg = .Data(79) / .Data(78)
            End If
        End With
    End Function
    ''' <summary>
    ''' Data(60) over Data(59), or 0 when Data(59) is 0.
    ''' </summary>
    Function GetKRAvg(ByVal iP As Integer) As Single
        GetKRAvg = 0
        With glGA(glGlobal.RTSGame).GAStats(iP)
            If .Data(59) > 0 Then
                GetKRAvg = .Data(60) / .Data(59)
            End If
        End With
    End Function
    ''' <summary>
    ''' Data(64) over Data(63), or 0 when Data(63) is 0.
    ''' </summary>
    Function GetPRAvg(ByVal iP As Integer) As Single
        GetPRAvg = 0
        With glGA(glGlobal.RTSGame).GAStats(iP)
            If .Data(63) > 0 Then
                GetPRAvg = .Data(64) / .Data(63)
            End If
        End With
    End Function
    ''' <summary>
    ''' fRGB_R, fRGB_G and fRGB_B split team colour slot iW into channels. Every call creates a new
    ''' brush.
    ''' </summary>
    Function GetTeamBrushF(ByVal iT As Integer, ByVal iW As Integer) As Windows.Media.Brush
        Return New Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(fRGB_R(glTeamDB(iT).FColour(iW)), fRGB_G(glTeamDB(iT).FColour(iW)), fRGB_B(glTeamDB(iT).FColour(iW))))
    End Function
    ''' <summary>
    ''' Same as GetTeamBrushF, using BColour.
    ''' </summary>
    Function GetTeamBrushB(ByVal iT As Integer, ByVal iW As Integer) As Windows.Media.Brush
        Return New Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(fRGB_R(glTeamDB(iT).BColour(iW)), fRGB_G(glTeamDB(iT).BColour(iW)), fRGB_B(glTeamDB(iT).BColour(iW))))
    End Function
    ''' <summary>
    ''' Same as GetTeamBrushF, using HColour.
    ''' </summary>
    Function GetTeamBrushH(ByVal iT As Integer, ByVal iW As Integer) As Windows.Media.Brush
        Return New Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(fRGB_R(glTeamDB(iT).HColour(iW)), fRGB_G(glTeamDB(iT).HColour(iW)), fRGB_B(glTeamDB(iT).HColour(iW))))
    End Function

    ''' <summary>
    ''' Returns 0 when there are no attempts. College mode uses the efficiency sum: completion
    ''' percent + 3.3 × TD percent − 2 × INT percent + 8.4 × yards per attempt.
    ''' </summary>
    Function GetQBRating(ByVal iP As Integer) As Single

        Dim P(4) As Single
        GetQBRating = 0

        With glGA(glGlobal.RTSGame).GAStats(iP)
            If .Data(2) > 0 Then	'.Data(2) = ATTEMPTS
                If glUserOpt.College Then
                    P(1) = .Data(3) / .Data(2) * 100			'.Data(3) = COMPLETE (COMP PCT)
                    P(4) = .Data(4) / .Data(2)				'.Data(4) = YDS
                    P(2) = .Data(6) / .Data(2) * 100			'.Data(6) = TD - Touchdowns
                    P(3) = .Data(7) * 100 / .Data(2)			'.Data(7) = INT - Interceptions
                    GetQBRating = P(1) + P(2) * 3.3 - 2 * P(3) + 8.4 * P(4)
                Else
                    ' Pro mode clamps each of four parts to 0..2.375 and returns their sum divided
                    ' by 6 and times 100, so the result runs from 0 to about 158.3. For example,
                    ' 20 of 30 for 250 yards with 2 TD and 1 INT gives 1.833 + 1.333 + 1.333 +
                    ' 1.542, about 100.7.
                    P(1) = (.Data(3) / .Data(2) * 100 - 30) * 0.05
                    If P(1) < 0 Then P(1) = 0
                    If P(1) > 2.375 Then P(1) = 2.375
                    P(2) = (.Data(4) / .Data(2) - 3) * 0.25
                    If P(2) < 0 Then P(2) = 0
                    If P(2) > 2.375 Then P(2) = 2.375
                    P(3) = .Data(6) / .Data(2) * 100 * 0.2
                    If P(3) < 0 Then P(3) = 0
                    If P(3) > 2.375 Then P(3) = 2.375
                    P(4) = 2.375 - .Data(7) * 100 / .Data(2) * 0.25
                    If P(4) < 0 Then P(4) = 0
                    If P(4) > 2.375 Then P(4) = 2.375
                    GetQBRating = (P(1) + P(2) + P(3) + P(4)) / 6 * 100
                End If
            End If
        End With
    End Function

    Function GetKPts(ByVal iP As Integer) As Single
        GetKPts = 0
        With glGA(glGlobal.RTSGame).GAStats(iP)
            ' Three points per field goal made, plus Data(49).
            GetKPts = .Data(37) * 3 + .Data(49)			'FGM = .Data(37)
        End With
    End Function

    Function GetPGAvg(ByVal iP As Integer) As Single
        GetPGAvg = 0
        With glGA(glGlobal.RTSGame).GAStats(iP)
            If .Data(68) > 0 Then
                GetPGAvg = .Data(69) / .Data(68)
            End If
        End With
    End Function

    ''' <summary>
    ''' When the second character of cName is ".", the names are joined without a space: "A." and
    ''' "Bee" give "A.Bee".
    ''' </summary>
    Function fGetNameP(ByVal iUID As Integer) As String
        fGetNameP = ""
        With glUIDDB(iUID)
            If Mid(.cName, 2, 1) = "." Then
                fGetNameP = .cName & .sName
            Else
                fGetNameP = .cName & " " & .sName
            End If
        End With
    End Function

    'Return the index of the LAST team played for
    Function fGetTeamPF(ByVal iUID As Integer) As Integer
        ' Returns StatTeam from the lowest-numbered slot, 0 to 5, whose StatTeamID is positive, or
        ' 0 when there is none.
        fGetTeamPF = 0
        Dim B As Integer = 0
        Do
            If glUIDDB(iUID).StatTeamID(B) > 0 Then
                fGetTeamPF = glUIDDB(iUID).StatTeam(B)
                Exit Do
            End If
            B += 1
        Loop Until B > 5
    End Function

    ''' <summary>
    ''' Joins with "-" every team the player has stats for, using fGetYearNameS. Parts may begin
    ''' with a space.
    ''' </summary>
    Function fGetTeamP(ByVal iUID As Integer) As String
        fGetTeamP = ""
        Dim B As Integer = 0
        Do
            If glUIDDB(iUID).StatTeamID(B) > 0 Then
                Dim X As Integer = glUIDDB(iUID).StatTeam(B)
                If fGetTeamP <> "" Then fGetTeamP = fGetTeamP & "-"
                fGetTeamP = fGetTeamP & fGetYearNameS(X)
            End If
            B += 1
        Loop Until B > 5
        ' With no stat slots, it falls back to each defensive record for this UID that has a team,
        ' in glDefDB order.
        If fGetTeamP = "" Then
            For X As Integer = 1 To glDefDB.Count - 1
                If glDefDB(X).UID = iUID Then
                    If glDefDB(X).Team > 0 Then
                        If fGetTeamP <> "" Then fGetTeamP = fGetTeamP & "-"
                        fGetTeamP = fGetTeamP & fGetYearNameS(glDefDB(X).Team)
                    End If
                End If
            Next
        End If
    End Function
    Function fGetYearName(ByVal iT As Integer) As String
        fGetYearName = Trim(glTeamDB(iT).AKA)
        ' Adds " 'YY " in front when Year1 is off and the team is not a draft team. Year 0 or 9999
        ' gives "ATG" through fGetYearRight.
        If glSeasonOpt.Year1 = False And glTeamDB(iT).Draft = False Then
            fGetYearName = " '" & fGetYearRight(glTeamDB(iT).Year, 2) & " " & Trim(fGetYearName)
        End If
    End Function
    Function fGetYearNameS(ByVal iT As Integer) As String
        fGetYearNameS = Trim(glTeamDB(iT).sName)
        ' Same rule for the short name.
        If glSeasonOpt.Year1 = False And glTeamDB(iT).Draft = False Then
            fGetYearNameS = " '" & fGetYearRight(glTeamDB(iT).Year, 2) & " " & Trim(fGetYearNameS)
        End If
    End Function
    ''' <summary>
    ''' Adds the team's OffPR and AllS_OffPR. Teams 0 and 999 are exempt, as in fGetRun.
    ''' </summary>
    Function fGetQBHUR(ByVal sHUR As Single, ByVal sT As Integer) As Single
        If sT = 0 Or sT = 999 Then
            Return sHUR
        Else
            Return sHUR + glTeamDB(sT).OffPR + glTeamDB(sT).AllS_OffPR
        End If
    End Function
    ''' <summary>
    ''' Several codes share one label: 9–11, 12–14, 18–20, 22–24 and 25–27. Codes outside 1 to 27
    ''' give "".
    ''' </summary>
    Function fGetPosShort(ByVal sPos As Integer, ByVal iT As Integer) As String
        fGetPosShort = ""
        Select Case sPos
            Case 1 : fGetPosShort = "bb"
            Case 2 : fGetPosShort = "fb"
            Case 3 : fGetPosShort = "rb"
            Case 4 : fGetPosShort = "hb"
            ' For a real team (iT > 0) with Y50 set, codes 5 and 6 give "E" and "fl". Team 0
            ' always gets "te" and "wr".
            Case 5 : fGetPosShort = If(iT > 0, If(glTeamDB(iT).Y50, "E", "te"), "te")
            Case 6 : fGetPosShort = If(iT > 0, If(glTeamDB(iT).Y50, "fl", "wr"), "wr")
            Case 7 : fGetPosShort = "ol"
            Case 8 : fGetPosShort = "c"
            Case 9 To 11 : fGetPosShort = "g"
            Case 12 To 14 : fGetPosShort = "t"
            Case 15 : fGetPosShort = "dl"
            Case 16 : fGetPosShort = "de"
            Case 17 : fGetPosShort = "dt"

            Case 18 To 20 : fGetPosShort = "lb"
            Case 21 : fGetPosShort = "db"
            Case 22 To 24 : fGetPosShort = "cb"
            Case 25 To 27 : fGetPosShort = "s"
        End Select
    End Function
    Function fGetPlayerNameY(ByVal UID As Integer) As String
        fGetPlayerNameY = glUIDDB(UID).cName & " " & glUIDDB(UID).sName
        ' This join tests the last character of cName, while fGetNameP tests the second.
        If Right(glUIDDB(UID).cName, 1) = "." Then fGetPlayerNameY = glUIDDB(UID).cName & glUIDDB(UID).sName
        fGetPlayerNameY = fGetPlayerNameY & fGetPYear(UID, glSeasonOpt.Draft)
    End Function
    ''' <summary>
    ''' Draft mode always adds " 'YY" from DraftYear. Otherwise the tag is added only when the
    ''' season UID option is on, the mode is not college, and another UID has the same trimmed
    ''' names, so namesakes can be told apart.
    ''' </summary>
    Function fGetPYear(ByVal UID As Integer, Optional ByVal sDraft As Boolean = False) As String
        If (glSeasonOpt.UID = False Or glUserOpt.College) And sDraft = False Then
            fGetPYear = ""
        Else
            Dim X As Integer
            fGetPYear = ""
            If sDraft = True Then
                fGetPYear = " '" & Trim(Right(glUIDDB(UID).DraftYear, 2))
            Else
                For X = 1 To glUIDDB.Count - 1
                    If X <> UID Then
                        If Trim(glUIDDB(X).cName) = Trim(glUIDDB(UID).cName) Then
                            If Trim(glUIDDB(X).sName) = Trim(glUIDDB(UID).sName) Then
                                fGetPYear = " '" & Trim(Right(glUIDDB(UID).DraftYear, 2))
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Function
    ''' <summary>
    ''' Seconds to m:ss: 125 gives "2:05". Int floors the floating-point division.
    ''' </summary>
    Function fGetThisTime(ByVal sTime As Integer) As String
        Dim twk As String
        twk = Format(Int(sTime / 60), "#0")
        twk = twk & ":"
        twk = twk & Format(sTime - Int(sTime / 60) * 60, "00")
        Return twk
    End Function
    ''' <summary>
    ''' Scales team sT's Ratings.YPP by a YPPPct percentage. At the 90-yard line or beyond, sWhich 1
    ''' uses slot 1 and any other value uses slot 3. From 80 to 89 the slots are 2 and 4. Below 80
    ''' the result is 0.
    ''' </summary>
    Function fGetYPP(ByVal sT As Integer, ByVal sWhich As Integer) As Single
        fGetYPP = 0
        With glGame(glGlobal.RTSGame)
            If .YardLine > 89 Then					'HARD CODED: 90+
                If sWhich = 1 Then
                    fGetYPP = .Teams(sT).Ratings.YPP * glOptions.YPPPct(1) / 100
                Else
                    fGetYPP = .Teams(sT).Ratings.YPP * glOptions.YPPPct(3) / 100
                End If
                ' For example, YPP 10 at 50 percent gives 5; with YPPAdj on and sWhich 1 it drops
                ' to -1.
                If glSeasonOpt.YPPAdj = True And sWhich = 1 Then		'Only one for the opp, the other for our offense.
                    fGetYPP -= 6
                End If
            ElseIf .YardLine > 79 Then				'HARD CODED: 80-89
                If sWhich = 1 Then
                    fGetYPP = .Teams(sT).Ratings.YPP * glOptions.YPPPct(2) / 100
                Else
                    fGetYPP = .Teams(sT).Ratings.YPP * glOptions.YPPPct(4) / 100
                End If
                If glSeasonOpt.YPPAdj = True And sWhich = 1 Then 	'Only one for the opp, the other for our offense.
                    fGetYPP -= 3
                End If
            End If
            ' Rounds the magnitude and restores the sign, so negative values round the same way as
            ' positive ones.
            If fGetYPP < 0 Then
                fGetYPP = -fRoundMe1(-fGetYPP)
            Else
                fGetYPP = fRoundMe1(fGetYPP)
            End If
        End With

    End Function
    Function fGetCGF(ByVal sT As Integer, ByVal sWhich As Integer) As Single
        'This function returns the YPP temporary difference for the clutch game factor
        Dim fTemp As Single
        fGetCGF = 0
        With glGame(glGlobal.RTSGame)
            ' Nonzero only in a clutch situation. With CGF on, ClutchDiff is positive when the
            ' clutch team opposes sT and negative otherwise. With CGF off, fTemp stays 0.
            If .Clutch Then
                If glGlobalOpt.CGF Then
                    If .ClutchTeam = 1 - sT Then
                        fTemp = .ClutchDiff
                    Else
                        fTemp = -.ClutchDiff
                    End If
                End If
                ' sWhich 1 doubles the value and sWhich 2 keeps it as is. For example, ClutchDiff
                ' 1.5 with sWhich 1 gives 3.
                fTemp = fTemp * (3 - sWhich)
                If fTemp < 0 Then
                    fTemp = -fRoundMe1(-fTemp)
                Else
                    fTemp = fRoundMe1(fTemp)
                End If
                fGetCGF = fTemp
            End If
        End With
    End Function

    ''' <summary>
    ''' Rec.CPG minus the catches already made in this game; a player with StatID 0 keeps the full
    ''' CPG. For example, 6 minus 2 gives 4, and the result can go negative.
    ''' </summary>
    Function fGetAdjustedCPG(ByVal sP As Integer, ByVal sT As Integer) As Integer
        Dim X As Integer
        Dim I As Integer
        With glGame(glGlobal.RTSGame).Players(sT).Players(sP)
            If .StatID > 0 Then
                I = glGA(glGlobal.RTSGame).GAStats(.StatID).Data(78)		'Catches
            End If
            X = .Rec.CPG - I
        End With
        Return X
    End Function
    ''' <summary>
    ''' The current game's clock, with the same arithmetic as fGetThisTime.
    ''' </summary>
    Function fGetTime() As String
        Dim twk As String
        With glGame(glGlobal.RTSGame)
            twk = Format(Int(.Seconds / 60), "#0")
            twk = twk & ":"
            twk = twk & Format(.Seconds - Int(.Seconds / 60) * 60, "00")
        End With
        Return twk
    End Function
    ''' <summary>
    ''' Overload that takes seconds directly.
    ''' </summary>
    Function fGetTime(ByVal iSec As Integer) As String
        Dim twk As String
        twk = Format(Int(iSec / 60), "#0")
        twk = twk & ":"
        twk = twk & Format(iSec - Int(iSec / 60) * 60, "00")
        Return twk
    End Function
    ''' <summary>
    ''' sY is measured from the possessing team's goal. Below 50 the text names the possessor's
    ''' side; above 50 it names the opponent's side with 100 - sY yards. For example, team 0 in
    ''' possession at 65 gives team 1's name and "35".
    ''' </summary>
    Function fGetYL(ByVal sY As Object) As String
        Dim sT(1) As String
        sT(0) = glTeamDB(glGA(glGlobal.RTSGame).TeamID(0)).sName
        sT(1) = glTeamDB(glGA(glGlobal.RTSGame).TeamID(1)).sName


        'This is a cheesy way to handle "On Opponents Territory"
        If sT(0) = sT(1) Then
            'This code is not compatible if there are multiple teams...
            'I'd have to replace the OPP by the exact team and not the generic "OPP"
            If sY < 50 Then
                ' Shared short names cannot tell the two halves apart, so OWN and OPP are used.
                sT(0) = "OWN"
                sT(1) = "OWN"
            End If
            If sY > 50 Then
                sT(0) = "OPP"
                sT(1) = "OPP"
            End If
        End If
        ' Midfield shows just "50". sY is an Object, so these comparisons are late-bound.
        If sY = 50 Then
            Return "50"
        ElseIf sY < 50 Then
            Return Trim(sT(glGame(glGlobal.RTSGame).Poss)) & " " & Format(sY, "")
        Else
            Return Trim(sT(1 - glGame(glGlobal.RTSGame).Poss)) & " " & Format(100 - sY, "")
        End If
    End Function
    ''' <summary>
    ''' Places the possessing team's score margin, from glGA's Pts(0, …), in a band from -6 to 6
    ''' using steps of 3 and of TDValue. With TDValue 7, being down 8 gives -3, being up 10 gives 3,
    ''' and a tie gives 0.
    ''' </summary>
    Function GetSituation() As Integer
        GetSituation = 0
        Dim iScoreDiff As Integer = glGA(glGlobal.RTSGame).Pts(0, glGame(glGlobal.RTSGame).Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - glGame(glGlobal.RTSGame).Poss)
        ' Deficits use a strict < and leads use <=, so being down exactly 3 gives -1 while being
        ' up exactly 3 gives 1.
        If iScoreDiff < -(3 + glGame(glGlobal.RTSGame).TDValue * 2) Then
            GetSituation = -6
        ElseIf iScoreDiff < -(glGame(glGlobal.RTSGame).TDValue * 2) Then
            GetSituation = -5
        ElseIf iScoreDiff < -(3 + glGame(glGlobal.RTSGame).TDValue) Then
            GetSituation = -4
        ElseIf iScoreDiff < -(glGame(glGlobal.RTSGame).TDValue) Then
            GetSituation = -3
        ElseIf iScoreDiff < -3 Then
            GetSituation = -2
        ElseIf iScoreDiff < 0 Then
            GetSituation = -1
        ElseIf iScoreDiff = 0 Then
            GetSituation = 0
        ElseIf iScoreDiff <= 3 Then
            GetSituation = 1
        ElseIf iScoreDiff <= glGame(glGlobal.RTSGame).TDValue Then
            GetSituation = 2
        ElseIf iScoreDiff <= (3 + glGame(glGlobal.RTSGame).TDValue) Then
            GetSituation = 3
        ElseIf iScoreDiff <= (glGame(glGlobal.RTSGame).TDValue * 2) Then
            GetSituation = 4
        ElseIf iScoreDiff <= (3 + glGame(glGlobal.RTSGame).TDValue * 2) Then
            GetSituation = 5
        Else
            GetSituation = 6
        End If
    End Function
    ''' <summary>
    ''' Changes the current play's ReturnYds by code: "+", "*", "$", "%" and "#" add one to five
    ''' times sD, and "-" subtracts sD. An unknown code changes nothing.
    ''' </summary>
    Public Sub SetRAdd(ByVal sRAdd As String, ByVal sD As Integer, ByVal sD1 As Integer)
        With glGame(glGlobal.RTSGame).Play
            Select Case sRAdd
                Case "+" : .ReturnYds += sD
                Case "*" : .ReturnYds += sD * 2
                Case "$" : .ReturnYds += sD * 3
                Case "%" : .ReturnYds += sD * 4
                Case "#" : .ReturnYds += sD * 5
                ' For sD 5, "H" adds 3 and "M" subtracts 2, because Int floors 2.5.
                Case "H" : .ReturnYds += sD - Int(sD / 2)
                Case "M" : .ReturnYds += -Int(sD / 2)
                Case "-" : .ReturnYds += -sD
                ' Adds 1 only when sD1 is odd and positive, because Mod keeps the sign of a
                ' negative value.
                Case "1" : If sD1 Mod 2 = 1 Then .ReturnYds += 1
                ' After adding sD, the total is capped at -1 for "Y" or at 0 for "Z".
                Case "Y" : .ReturnYds += sD : If .ReturnYds > -1 Then .ReturnYds = -1
                Case "Z" : .ReturnYds += sD : If .ReturnYds > 0 Then .ReturnYds = 0
            End Select
        End With
    End Sub
    Public Sub AdjLGSOS(ByVal sWhich As Integer)
        If glUserOpt.College = False Then Exit Sub
        With glGame(glGlobal.RTSGame)
            Dim sVal As Integer
            If .SOSDiff > 10 Then
                .SOSDiff = .SOSDiff
            End If
            ' College only. This applies when the SOS team is not in possession and die 1 is 10 or
            ' less.
            If .Poss = 1 - .SOSTeam And .Dice(1) <= 10 Then
                ' For example, SOSDiff 14 gives 8, so a DiceH of 8 or less adds 50. A difference
                ' of 10 or less does nothing.
                sVal = (.SOSDiff - 10) * 2
                If sVal > 0 Then
                    glGlobal.RollDiceTitle = "SOS(" & Format(sVal, "") & ")+50"
                    ' The roll must come before .DiceH is read below; a success is also written to
                    ' DiceLines(4).
                    RollDiceH()
                    ShowDice(glGlobal.RollDiceTitle, True)
                    If .DiceH <= sVal Then
                        .Dice(1) += 50
                        glGlobal.DiceLines(4) += "LG +50 ¦ "
                    End If
                End If
            End If
        End With
    End Sub

    Public Sub ThrowFlagOnField()
        With glGame(glGlobal.RTSGame)
            ' Shows the flag once when one is due at stage 2, unless auto-play runs unwatched.
            ' Setting NewFlagThrown to -1 prevents a repeat; if nothing is shown it stays 0.
            If .Play.NewFlagWhen = 2 And .Play.NewFlagThrown = 0 Then
                If .AutoPlay = False Or .Viewing = True Or glSeasonOpt.GameFilm Then
                    ShowComm("penalty\Flag", "Flag", "", False, False)
                    .Play.NewFlagThrown = -1
                End If
            End If
        End With
    End Sub
    Public Sub SetFilmColor(ByVal iW As Integer)
        ' When game film is on and this is not a preview, the newest film entry also gets colour
        ' iW.
        If glSeasonOpt.GameFilm And glGlobal.Preview = False Then
            glGA(glGlobal.RTSGame).FilmComm(glGA(glGlobal.RTSGame).FilmComm.Count - 1).GF_Colour = iW
        End If
        ' An empty commentary list is left untouched.
        If glGame(glGlobal.RTSGame).Comm.Count = 0 Then Exit Sub
        glGame(glGlobal.RTSGame).Comm(glGame(glGlobal.RTSGame).Comm.Count - 1).Colour = iW
    End Sub

    Public Sub AddtoPlaybyPlay()
        If glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Play = 0 Then
            glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).Play = 0
        End If
        ' The newest play-by-play record gets these values, so this must run after that play's
        ' record has been added.
        glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).FinalYL = glGame(glGlobal.RTSGame).YardLine
        glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).ProperReturn = glGame(glGlobal.RTSGame).HoldRetYds
    End Sub
    Function fGetRound(ByVal sWeek) As String
        fGetRound = ""
        ' Rounds are counted back from the Week of the last schedule entry. For example, last week
        ' 6 and sWeek 4 give "The Last Eight".
        Dim LastWeek As Integer = glScheduleDB(glScheduleDB.Count - 1).Week
        ' One named championship season uses its own labels.
        If glGlobal.Year = "2019 FCS Championship" Then
            Select Case LastWeek - sWeek
                Case 0 : fGetRound = "The National Championship"
                Case 1 : fGetRound = "Semifinals"
                Case 2 : fGetRound = "Quarterfinals"
                Case 3 : fGetRound = "Second Round"
                ' Earlier weeks are named by absolute week 1 to 3; other weeks give "". sWeek is
                ' untyped, so this arithmetic is late-bound.
                Case Else
                    If sWeek = 1 Then
                        fGetRound = "First Round"
                    ElseIf sWeek = 2 Then
                        fGetRound = "Second Round"
                    ElseIf sWeek = 3 Then
                        fGetRound = "First Round"
                    End If
            End Select
        Else
            Select Case LastWeek - sWeek
                Case 0 : fGetRound = "The Championship Game"
                Case 1 : fGetRound = "The Final Four"
                Case 2 : fGetRound = "The Last Eight"
                Case 3 : fGetRound = "The Last Sixteen"
                Case Else
                    If sWeek = 1 Then
                        fGetRound = "The First Round"
                    ElseIf sWeek = 2 Then
                        fGetRound = "The Second Round"
                    ElseIf sWeek = 3 Then
                        fGetRound = "The Third Round"
                    End If
            End Select
        End If
    End Function
End Module
