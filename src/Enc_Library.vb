''' <summary>
''' Lookups shared by the encyclopedia screens: games by their season game number, and the names
''' and teams shown beside players and coaches. Index 0 of every encyclopedia list is a
''' placeholder, so 0 is returned or shown as "nothing found".
''' </summary>
Module Enc_Library

    ''' <summary>
    ''' Returns the glEncGames index of regular-season game iGame (its schedule number) of year
    ''' index iYear, or 0 when that game was not archived.
    ''' </summary>
    Public Function FindEncGame(ByVal iGame As Integer, ByVal iYear As Integer) As Integer
        For i As Integer = 1 To glEncGames.Count - 1
            If glEncGames(i).GameID = iGame And glEncGames(i).Year = iYear Then Return i
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Same as FindEncGame, over the playoff games in glEncGamesP.
    ''' </summary>
    Public Function FindEncGamePO(ByVal iGame As Integer, ByVal iYear As Integer) As Integer
        For i As Integer = 1 To glEncGamesP.Count - 1
            If glEncGamesP(i).GameID = iGame And glEncGamesP(i).Year = iYear Then Return i
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Full name of encyclopedia player ID, e.g. "John Smith".
    ''' </summary>
    Public Function fGetEncNameP(ByVal ID As Long) As String
        If ID < 1 Or ID > glEncPlayers.Count - 1 Then Return ""
        Return Trim(Trim(glEncPlayers(ID).cName) & " " & Trim(glEncPlayers(ID).sName))
    End Function

    ''' <summary>
    ''' Initial and surname, e.g. "J. Smith".
    ''' </summary>
    Public Function fGetEncNamePShort(ByVal ID As Long) As String
        If ID < 1 Or ID > glEncPlayers.Count - 1 Then Return ""
        If Trim(glEncPlayers(ID).cName) = "" Then Return Trim(glEncPlayers(ID).sName)
        Return Left(Trim(glEncPlayers(ID).cName), 1) & ". " & Trim(glEncPlayers(ID).sName)
    End Function

    Public Function fGetEncCoachName(ByVal ID As Long) As String
        If ID < 1 Or ID > glEncCoaches.Count - 1 Then Return ""
        Return Trim(Trim(glEncCoaches(ID).cName) & " " & Trim(glEncCoaches(ID).sName))
    End Function

    Public Function fGetEncCoachNameShort(ByVal ID As Long) As String
        If ID < 1 Or ID > glEncCoaches.Count - 1 Then Return ""
        If Trim(glEncCoaches(ID).cName) = "" Then Return Trim(glEncCoaches(ID).sName)
        Return Left(Trim(glEncCoaches(ID).cName), 1) & ". " & Trim(glEncCoaches(ID).sName)
    End Function

    ''' <summary>
    ''' Team text for player stat line iStat, from glEncPlayerStatsPO when iShowing is 1 and from
    ''' glEncPlayerStats otherwise. A line with a team names that team; a career line lists the
    ''' franchises the player's franchise lines belong to, e.g. "Riv, Lak".
    ''' </summary>
    Public Function fGetEncPlayerTeam(ByVal iStat As Long, ByVal iShowing As Integer) As String
        Dim cStats = If(iShowing = 1, glEncPlayerStatsPO, glEncPlayerStats)
        If iStat < 1 Or iStat > cStats.Count - 1 Then Return ""
        With cStats(iStat)
            If .Year > 0 And .Team > 0 Then Return Trim(glEncTeams(.Team).Name & " " & glEncTeams(.Team).Nickname)
            If .Franchise > 0 Then Return Trim(glEncFranchises(.Franchise).Name & " " & glEncFranchises(.Franchise).Nickname)
            If .ID < 1 Or .ID > glEncPlayers.Count - 1 Then Return ""
            Dim cIDs = If(iShowing = 1, glEncPlayers(.ID).StatsIDPO, glEncPlayers(.ID).StatsID)
            Dim sList As String = ""
            For Each l As Long In cIDs
                With cStats(l)
                    ' A season total (Year set, no team) names the teams of that season instead.
                    If (.Year = 0 And cStats(iStat).Year = 0 And .Franchise > 0) Or _
                       (.Year = cStats(iStat).Year And cStats(iStat).Year > 0 And .Team > 0) Then
                        Dim s As String = glEncFranchises(.Franchise).AKA
                        If cStats(iStat).Year > 0 Then s = glEncTeams(.Team).AKA
                        If InStr(", " & sList & ",", ", " & s & ",") = 0 Then
                            If sList <> "" Then sList &= ", "
                            sList &= s
                        End If
                    End If
                End With
            Next
            Return sList
        End With
    End Function

    ''' <summary>
    ''' Team text for coach stat line iStat. A line with a franchise names it; a season line names
    ''' the teams the coach led that year, and a career line the franchises he led.
    ''' </summary>
    Public Function fGetEncCoachTeam(ByVal iStat As Long) As String
        If iStat < 1 Or iStat > glEncCoachStats.Count - 1 Then Return ""
        With glEncCoachStats(iStat)
            If .TID > 0 Then Return Trim(glEncTeams(.TID).Name & " " & glEncTeams(.TID).Nickname)
            If .FID > 0 Then Return Trim(glEncFranchises(.FID).Name & " " & glEncFranchises(.FID).Nickname)
            If .CID < 1 Or .CID > glEncCoaches.Count - 1 Then Return ""
            Dim sList As String = ""
            For Each l As Long In glEncCoaches(.CID).StatsID
                With glEncCoachStats(l)
                    If .FID > 0 And .Opp = 0 And .TID = 0 And .Year = glEncCoachStats(iStat).Year Then
                        Dim s As String = glEncFranchises(.FID).AKA
                        If InStr(", " & sList & ",", ", " & s & ",") = 0 Then
                            If sList <> "" Then sList &= ", "
                            sList &= s
                        End If
                    End If
                End With
            Next
            Return sList
        End With
    End Function

End Module
