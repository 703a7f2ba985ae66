' Rolls a league into a new season. Player records are copied from a chosen player year into the
' new year's folder and loaded, then merged and pruned. They are reassigned to teams by matching
' them against a base year's rosters, and the season is then reset and summarized in two HTML
' reports: base-year roster players who could not be placed, and the free-agent pool. RollSeason
' fixes the order of these steps. PortPlayers writes to the folder for glGlobal.Year,
' DeletePlayers_League sets every team to 0 before ModelMe hands teams back through fFindPlayer,
' and Close_League lists whoever is still at team 0. Every loop here runs from index 1 to Count -
' 1, so slot 0 of each collection is never visited.
Imports System.Collections.ObjectModel

Module Draft_RollSeason
    Dim msg As New w_message
    Sub RollSeason(sBaseYear As String, sNewYear As String, sPlayerYear As String)
        glGlobal.V9Msg.Text = "Loading New Season"
        glGlobal.V9Msg.Refresh()
        'Load Existing player data
        glGlobal.Year = sNewYear
        ' glGlobal.Year must already hold the new year, because PortPlayers saves the copied files
        ' into the folder named by it.
        PortPlayers(sPlayerYear)
        LoadSaveSeason(True, False)
        'take all the IN playyers and move them to the team / remove draft players(if they did not make it)
        glGlobal.V9Msg.Text = "Combining Players"
        glGlobal.V9Msg.Refresh()
        CombinePlayers_League()
        AdjustRatings_League()
        glGlobal.V9Msg.Text = "Deleting Duplicate Players"
        glGlobal.V9Msg.Refresh()
        ' This has to run before ModelMe, since it sets every remaining Team to 0 and ModelMe then
        ' restores teams only for players found on base-year rosters.
        DeletePlayers_League()
        ModelMe(sBaseYear)
        'Close out the League
        glGlobal.V9Msg.Text = "Resetting Season"
        glGlobal.V9Msg.Refresh()
        Close_League()
    End Sub
    ''' <summary>
    ''' Works on local copies of the base year's files. Only the global records get new teams,
    ''' through fFindPlayer, and a local record set to Team 0 counts as placed. For example, a
    ''' base-year player on team 3 with GOut 0 and no name match in glPlayersDB or glDefDB stays on
    ''' team 3 and is printed under that team in the report.
    ''' </summary>
    Sub ModelMe(sYear As String)
        'bring in Player Data for new year
        Dim T As Integer
        Dim Done As Boolean
        Dim Don2 As Boolean
        Dim tTeamDB As New Collection(Of c_TeamDB)
        Dim tPlayersDB As New Collection(Of c_PlayersDB)
        Dim tDefDB As New Collection(Of c_PlayersDefDB)
        Dim sPath As String = glUserPath & fSeasonDir() & "\" & sYear
        'Load from base year
        LSBinary(tTeamDB, sPath & "\team.s10", True)
        LSBinary(tPlayersDB, sPath & "\player.s10", True)
        LSBinary(tDefDB, sPath & "\def.s10", True)
        'Find players to see if they are still on team
        glGlobal.V9Msg.Text = "Updating SkillPlayers"
        glGlobal.V9Msg.Refresh()
        For T = 1 To tPlayersDB.Count - 1
            With tPlayersDB(T)
                If .Team > 0 And .GOut = 0 Then
                    ' tTeamDB(.Team) supplies the base-year team's name and nickname, which
                    ' fFindTeam maps to the current team index, so team numbers may differ between
                    ' the two years.
                    If fFindPlayer(.cName, .sName, tTeamDB(.Team).Name, tTeamDB(.Team).Nickname) Then
                        .Team = 0
                    End If
                End If
            End With
        Next
        glGlobal.V9Msg.Text = "Updating Defensive Players"
        glGlobal.V9Msg.Refresh()
        For T = 1 To tDefDB.Count - 1
            With tDefDB(T)
                If .Team > 0 And .GOut = 0 Then
                    If fFindPlayer(.cName, .sName, tTeamDB(.Team).Name, tTeamDB(.Team).Nickname) Then
                        .Team = 0

                    End If
                End If
            End With
        Next
        'Make a report
        OpenHTMLPReportFile("model_missing_players")
        HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")
        For j As Integer = 1 To tTeamDB.Count - 1
            ' Done prints the team heading once, and only for teams with at least one unplaced
            ' player. Don2 does the same for each section heading and is cleared again before the
            ' defensive loop.
            Done = False
            Don2 = False
            For T = 1 To tPlayersDB.Count - 1
                With tPlayersDB(T)
                    If .Team = j And .GOut = 0 Then
                        If Done = False Then
                            HTMLTR()
                            HTMLPrint("<td align=left><B>" & Trim(tTeamDB(j).Name) & " " & Trim(tTeamDB(j).Nickname) & "</B></td>")
                            HTMLTRE()
                            Done = True
                        End If
                        If Don2 = False Then
                            HTMLTR()
                            HTMLPrint("<td align=left><U>Skill Players</U></td>")
                            HTMLTRE()
                            Don2 = True
                        End If
                        HTMLTR()
                        HTMLTextL(.cName & " " & .sName)
                        HTMLTRE()
                    End If
                End With
            Next
            Don2 = False
            For T = 1 To tDefDB.Count - 1
                With tDefDB(T)
                    If .Team = j And .GOut = 0 Then
                        If Done = False Then
                            HTMLTR()
                            HTMLPrint("<td align=left><B>" & Trim(tTeamDB(j).Name) & " " & Trim(tTeamDB(j).Nickname) & "</B></td>")
                            HTMLTRE()
                            Done = True
                        End If
                        If Don2 = False Then
                            HTMLTR()
                            HTMLPrint("<td align=left><U>Defensive Players</U></td>")
                            HTMLTRE()
                            Don2 = True
                        End If
                        HTMLTR()
                        HTMLTextL(.cName & " " & .sName)
                        HTMLTRE()
                    End If
                End With
            Next
        Next
        HTMLTABLEE()
        HTMLPrint("</body>")
        HTMLPrint("</html>")
        CloseHTMLFile()
    End Sub
    ''' <summary>
    ''' First and last names compare case-insensitively. The defensive search runs even after a
    ''' skill match, so one name can be placed in both lists, and the result is True if either
    ''' search placed it. A name match whose team lookup gives 0 still has its Team set to 0, and
    ''' the search moves on to the next record.
    ''' </summary>
    Function fFindPlayer(sC As String, sS As String, sTN As String, sTNN As String) As Boolean
        fFindPlayer = False
        For T As Integer = 1 To glPlayersDB.Count - 1
            With glPlayersDB(T)
                If LCase(.cName) = LCase(sC) Then
                    If LCase(.sName) = LCase(sS) Then
                        .Team = fFindTeam(sTN, sTNN)
                        If .Team > 0 Then
                            glGlobal.V9Msg.Text = "" & sC & " " & sS & " to " & Trim(glTeamDB(.Team).AKA)
                            glGlobal.V9Msg.Refresh()
                            fFindPlayer = True
                            Exit For
                        End If
                    End If
                End If
            End With
        Next
        For T As Integer = 1 To glDefDB.Count - 1
            With glDefDB(T)
                If LCase(.cName) = LCase(sC) Then
                    If LCase(.sName) = LCase(sS) Then
                        .Team = fFindTeam(sTN, sTNN)
                        If .Team > 0 Then
                            glGlobal.V9Msg.Text = "" & sC & " " & sS & " to " & Trim(glTeamDB(.Team).AKA)
                            glGlobal.V9Msg.Refresh()
                            fFindPlayer = True
                            Exit For
                        End If
                    End If
                End If
            End With
        Next
    End Function
    Function fFindTeam(sTN As String, sTNN As String) As Integer
        ' Both sides are trimmed before they are compared: the current team's name and nickname,
        ' and sTN and sTNN as passed. The match is case-sensitive.
        For T As Integer = 1 To glTeamDB.Count - 1
            If Trim(glTeamDB(T).Name) = Trim(sTN) Then
                If Trim(glTeamDB(T).Nickname) = Trim(sTNN) Then
                    fFindTeam = T
                    Exit Function
                End If
            End If
        Next
        ' 0 is the not-found value; callers test for Team > 0 to detect success.
        fFindTeam = 0
    End Function
    Sub Close_League()
        Dim T As Integer
        Dim Done As Boolean
        glGlobal.V9Msg.Text = "Determining Key Players"
        glGlobal.V9Msg.Refresh()
        GetKeyDefDraft(True, False, 0, False)

        'Add Cross to every UID
        glGlobal.V9Msg.Text = "Resetting Season"
        glGlobal.V9Msg.Refresh()
        ResetUIDFull()
        CrossUID()
        DisplayUID()
        'Find all the defensive players and make a cross link to skill players
        For T = 1 To glDefDB.Count - 1
            ' After the UID reset, each defensive record gets its skill cross index recomputed,
            ' replacing the links set in DeletePlayers_League.
            glDefDB(T).CrossSkill = CInt(CrossSkill(T, False))
        Next
        'Update Everything
        ResetSeason(False, False, False, False, False)
        ' Ids are reset to match list positions, because the deletions made earlier in the roll
        ' shifted records down.
        For T = 1 To glPlayersDB.Count - 1
            glPlayersDB(T).id = T
        Next
        For T = 1 To glDefDB.Count - 1
            glDefDB(T).id = T
        Next
        TeamTypeDraft()
        LoadSaveSeason(False, False)
        'Make a report
        OpenHTMLPReportFile("model_free_agency")
        HTMLPrint("<table class=sat cellpadding=2 width=""100%"" >")
        Done = False
        For T = 1 To glPlayersDB.Count - 1
            With glPlayersDB(T)
                If .Team = 0 Then
                    If Done = False Then
                        HTMLTR()
                        HTMLPrint("<td align=left><B>Skill Players</B></td>")
                        HTMLTRE()
                        Done = True
                    End If
                    HTMLTR()
                    ' Skill players are passed to fGetPlayerPos as T, whereas defensive players
                    ' below are passed as -T.
                    HTMLTextL(.cName & " " & .sName & " (" & fGetPlayerPos(T) & ")")
                    HTMLTRE()
                End If
            End With
        Next
        Done = False
        For T = 1 To glDefDB.Count - 1
            With glDefDB(T)
                If .Team = 0 Then
                    If Done = False Then
                        HTMLTR()
                        HTMLPrint("<td align=left><B>Defensive Players</B></td>")
                        HTMLTRE()
                        Done = True
                    End If
                    HTMLTR()
                    HTMLTextL(.cName & " " & .sName & " (" & fGetPlayerPos(-T) & ")")
                    HTMLTRE()
                End If
            End With
        Next
        HTMLTABLEE()
        HTMLPrint("</body>")
        HTMLPrint("</html>")
        CloseHTMLFile()
    End Sub
    Sub CombinePlayers_League()
        'Need to read in player DB and take all the Team = -1
        'Make Team = 0
        CombineINOUT()

    End Sub
    Sub DeletePlayers_League()
        Dim Done As Boolean
        Dim lX As Integer
        Dim lY As Integer
        Dim lZ As Integer
        Done = True
        'Delete all the players with a team of -1
        'Need to repeat while records have been deleted
        Do
            Done = True

            ' After each RemoveAt the later records shift down one index, so the For exits and the
            ' Do starts over from index 1 until a full pass finds no Team of -1. For example, with
            ' -1 at indexes 2 and 3, the first pass removes 2 and the second finds the former 3
            ' now at 2.
            For lX = 1 To glPlayersDB.Count - 1
                If glPlayersDB(lX).Team = -1 Then
                    glPlayersDB.RemoveAt(lX)
                    Done = False
                    Exit For
                End If
            Next
        Loop Until Done = True

        Do
            Done = True

            For lX = 1 To glDefDB.Count - 1
                If glDefDB(lX).Team = -1 Then
                    glDefDB.RemoveAt(lX)
                    Done = False
                    Exit For
                End If
            Next
        Loop Until Done = True
        'Need to go through and set all the team values to zero
        For lY = 1 To glPlayersDB.Count - 1
            ' Every survivor becomes teamless here; ModelMe later gives teams back only to players
            ' it finds on base-year rosters.
            glPlayersDB(lY).Team = 0
        Next
        For lY = 1 To glDefDB.Count - 1
            glDefDB(lY).Team = 0
        Next
        'Now make sure all cross players also match
        lZ = 0
        ' Pairs each defensive record with the first skill record sharing both its UID and
        ' DraftYear, and writes the index link on both sides. A record without a partner keeps
        ' whatever cross value it already had.
        For lY = 1 To glDefDB.Count - 1
            For lX = 1 To glPlayersDB.Count - 1
                If glDefDB(lY).UID = glPlayersDB(lX).UID Then
                    If glDefDB(lY).DraftYear = glPlayersDB(lX).DraftYear Then
                        glPlayersDB(lX).CrossDef = lY
                        glDefDB(lY).CrossSkill = lX
                        Exit For
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Reads the player, defensive and UID files from the player-year folder into the globals, then
    ''' writes the same three collections into the folder for glGlobal.Year.
    ''' </summary>
    Sub PortPlayers(sPlayerYear As String)
        Dim sPath As String = glUserPath & fSeasonDir() & "\" & sPlayerYear
        'LOad player data from us
        LSBinary(glPlayersDB, sPath & "\player.s10", True)
        LSBinary(glDefDB, sPath & "\def.s10", True)
        LSBinary(glUIDDB, sPath & "\uid.s10", True)
        sPath = glUserPath & fSeasonDir() & "\" & glGlobal.Year
        'And then save them to the new year
        LSBinary(glPlayersDB, sPath & "\player.s10", False)
        LSBinary(glDefDB, sPath & "\def.s10", False)
        LSBinary(glUIDDB, sPath & "\uid.s10", False)
    End Sub
End Module
