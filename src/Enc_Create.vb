''' <summary>
''' Builds an encyclopedia from completed seasons. Every glEnc* list keeps a placeholder at index
''' 0, and rows are told apart by their keys:
''' standings - season (Year, FID, TID), franchise career (Year 0, FID, Opp 0), head to head
''' (Year 0, FID, Opp);
''' players - season and team (Year, Team, Franchise), season total (Year, no team), franchise
''' career (Year 0, Franchise, last Team), career (all 0);
''' coaches - season (Year, FID 0), season with a franchise (Year, FID), franchise career (Year 0,
''' FID), career (all 0), head to head (Opp). TID stays 0 on coach rows.
''' </summary>
Module Enc_Create

    ''' <summary>
    ''' Lower-case team key "name_nickname" to its franchise key, read by fFFOK from the franchise
    ''' definition file. Each line of that file lists team keys separated by commas; the first
    ''' names the franchise, e.g. "Riverton_Otters,Lakeside_Otters".
    ''' Teams not listed are franchises of their own.
    ''' </summary>
    Private mFranchiseMap As New Dictionary(Of String, String)
    ''' <summary>
    ''' For the season loaded now: glTeamDB index to glEncTeams index (0 = not in the encyclopedia).
    ''' </summary>
    Private mTeam() As Integer
    ''' <summary>
    ''' Games each coach slot (0 to 2) of a season team led, and that coach's glEncCoaches index.
    ''' </summary>
    Private mCoachG(,) As Integer
    Private mCoachID(,) As Integer
    ''' <summary>
    ''' Players by "cname|sname" (the first of a name, so players of one name are matched in the
    ''' same order on each pass), and the season's player UIDs already matched to them.
    ''' </summary>
    Private mPlayerKey As New Dictionary(Of String, Integer)
    Private mUIDPlayer As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' "UID_team" to the glPlayersDB and glDefDB records, for the real statistics.
    ''' </summary>
    Private mOffDB As New Dictionary(Of String, Integer)
    Private mDefDB As New Dictionary(Of String, Integer)

#Region "Create"
    ''' <summary>
    ''' Checks the name, the seasons picked (iSeasons counts the placeholder too) and the
    ''' franchise file, makes the folder and empties every encyclopedia list. False leaves nothing
    ''' changed on disk.
    ''' </summary>
    Public Function fCreateEncyclopedia(ByVal iSeasons As Integer) As Boolean
        Dim sName As String = Trim(glGlobal.Enc)
        If iSeasons < 2 Then
            RooMessage("Encyclopedia Creation", "You need to select at least one season", "")
            Return False
        End If
        If sName = "" Then
            RooMessage("Encyclopedia Creation", "Ensure encyclopedia name has been entered", "Please enter new name")
            Return False
        End If
        If IsInvalidDir(sName) = True Then
            RooMessage("Encyclopedia Creation", "Invalid Encyclopedia Name (<>:" & Chr(34) & "/\|?*$@)", "Please enter new name")
            Return False
        End If
        Dim sPath As String = glUserPath & "Encyclopedia\" & sName
        If IO.Directory.Exists(sPath) Then
            RooMessage("Encyclopedia Creation", "Encyclopedia already exists", "Overwrite?", 1)
            If glGlobal.MessageReturn = 2 Then Return False
        End If
        If Not fFFOK() Then Return False
        Try
            If IO.Directory.Exists(sPath) Then IO.Directory.Delete(sPath, True)
            IO.Directory.CreateDirectory(sPath)
        Catch
            RooMessage("Encyclopedia Creation", "Unable to create the encyclopedia folder", sName)
            Return False
        End Try
        glGlobal.Enc = sName
        ClearEnc()
        Return True
    End Function

    Public Sub ClearEnc()
        glEncFranchises.Clear() : glEncFranchises.Add(NewEncFranchise())
        glEncTeams.Clear() : glEncTeams.Add(New c_EncTeam)
        glEncPlayers.Clear() : glEncPlayers.Add(New c_EncPlayer)
        glEncCoaches.Clear() : glEncCoaches.Add(New c_EncCoach)
        glEncYear.Clear() : glEncYear.Add(New c_EncYear)
        glEncTeamStats.Clear() : glEncTeamStats.Add(New c_EncTeamStats)
        glEncTeamStatsPO.Clear() : glEncTeamStatsPO.Add(New c_EncTeamStats)
        glEncPlayerStats.Clear() : glEncPlayerStats.Add(New c_EncPlayerStats)
        glEncPlayerStatsPO.Clear() : glEncPlayerStatsPO.Add(New c_EncPlayerStats)
        glEncCoachStats.Clear() : glEncCoachStats.Add(New c_EncCoachStats)
        glEncStandings.Clear() : glEncStandings.Add(New c_EncStandings)
        glEncGames.Clear() : glEncGames.Add(New c_EncGames)
        glEncGamesP.Clear() : glEncGamesP.Add(New c_EncGames)
        For Each l As IList(Of c_EncGameRec) In {glEncTeamHigh, glEncTeamHighPO, glEncTeamHighChamp, glEncIndHigh, glEncIndHighPO, glEncIndHighChamp}
            l.Clear() : l.Add(New c_EncGameRec)
        Next
    End Sub

    ''' <summary>
    ''' A franchise with its team game records (slots 1 to 50) and individual ones (1 to 45) ready.
    ''' </summary>
    Private Function NewEncFranchise() As c_EncFranchise
        Dim ef As New c_EncFranchise
        SizeEncIndRecords(ef)
        Return ef
    End Function

    Public Sub SizeEncIndRecords(ByVal ef As c_EncFranchise)
        ' The six team books are filled together, as ArchiveEncGame expects, so the record
        ' screens find slots 1 to 50 even before a box score has been archived.
        Do While ef.GameRecOff.Count < 51
            ef.GameRecOff.Add(New c_EncTR)
            ef.GameRecOffPO.Add(New c_EncTR)
            ef.GameRecDef.Add(New c_EncTR)
            ef.GameRecDefPO.Add(New c_EncTR)
            ef.GameRecDefChamp.Add(New c_EncTR)
            ef.GameRecOffChamp.Add(New c_EncTR)
        Loop
        Do While ef.GameRecInd.Count < 46
            ef.GameRecInd.Add(New c_EncTRP)
            ef.GameRecIndPO.Add(New c_EncTRP)
            ef.GameRecIndChamp.Add(New c_EncTRP)
        Loop
    End Sub

    ''' <summary>
    ''' True when the encyclopedia is not by franchise, or its franchise file reads into at least
    ''' one definition.
    ''' </summary>
    Public Function fFFOK() As Boolean
        mFranchiseMap.Clear()
        If glEnc.Franchise = False Then Return True
        Dim sFile As String = glUserPath & "Data\Franchises\" & glEnc.FranchiseFile & ".txt"
        If Not IO.File.Exists(sFile) Then
            RooMessage("Encyclopedia", "Franchise definitions not found", glEnc.FranchiseFile)
            Return False
        End If
        Try
            For Each sLine As String In IO.File.ReadAllLines(sFile)
                Dim s() As String = Split(sLine, ",")
                If Trim(s(0)) = "" Or Left(Trim(s(0)), 1) = "'" Then Continue For
                For i As Integer = 0 To UBound(s)
                    If Trim(s(i)) <> "" Then mFranchiseMap(LCase(Trim(s(i)))) = Trim(s(0))
                Next
            Next
        Catch
            mFranchiseMap.Clear()
        End Try
        If mFranchiseMap.Count = 0 Then
            RooMessage("Encyclopedia", "Unable to read the franchise definitions", glEnc.FranchiseFile)
            Return False
        End If
        Return True
    End Function
#End Region

#Region "Seasons"
    ''' <summary>
    ''' Adds completed regular season sSeason, and its playoffs when "sSeason Playoffs" is a
    ''' completed pro playoff season. SetEncQual, the save and the sort follow in the caller.
    ''' </summary>
    Public Sub AddEncSeason(ByVal sSeason As String)
        glGlobal.Year = sSeason
        LoadSaveSeason(True)
        glGlobal.Year = sSeason
        Dim ey As New c_EncYear
        ey.Name = sSeason
        ey.Year = fGetSeasonYear(sSeason)
        glEncYear.Add(ey)
        Dim iY As Integer = glEncYear.Count - 1

        ' Teams that played at least one archived game enter the encyclopedia.
        ReDim mTeam(glTeamDB.Count - 1)
        ReDim mCoachG(glTeamDB.Count - 1, 2)
        ReDim mCoachID(glTeamDB.Count - 1, 2)
        For i As Integer = 1 To glScheduleDB.Count - 1
            With glScheduleDB(i)
                If .Archived And .t(0) > 0 And .t(1) > 0 Then
                    For s As Integer = 0 To 1
                        If mTeam(.t(s)) = 0 Then mTeam(.t(s)) = fAddEncTeam(.t(s), iY)
                    Next
                End If
            End With
        Next

        AddEncSeasonStats(iY, False)
        AddEncSeasonStandings(iY)

        ' iG counts each team's games so far, which picks the coach slot in charge.
        Dim iG(glTeamDB.Count - 1) As Integer
        For i As Integer = 1 To glScheduleDB.Count - 1
            With glScheduleDB(i)
                If .Archived And .t(0) > 0 And .t(1) > 0 Then
                    iG(.t(0)) += 1
                    iG(.t(1)) += 1
                    Dim C0 As Integer = fGetSeasonCoach(.t(0), iG(.t(0)))
                    Dim C1 As Integer = fGetSeasonCoach(.t(1), iG(.t(1)))
                    Dim T0 As Integer = mTeam(.t(0)), T1 As Integer = mTeam(.t(1))
                    ArchiveEncGame(i, glEncTeams(T0).Franchise, glEncTeams(T1).Franchise, T0, T1, iY, False, False)
                    AddEncGameRecord(i, iY, False, False, C0, C1)
                End If
            End With
        Next

        ' The coach who led a team in most games is its head coach for the season.
        For t As Integer = 1 To UBound(mTeam)
            If mTeam(t) > 0 Then
                Dim iBest As Integer = -1
                For c As Integer = 0 To 2
                    If mCoachID(t, c) > 0 AndAlso (iBest < 0 OrElse mCoachG(t, c) > mCoachG(t, iBest)) Then iBest = c
                Next
                If iBest >= 0 Then
                    With glEncStandings(fGetEncStandRow(glEncTeams(mTeam(t)).Franchise, mTeam(t), iY, 0))
                        .CoachID = mCoachID(t, iBest)
                        .CoachG = mCoachG(t, iBest)
                    End With
                End If
            End If
        Next

        For j As Integer = 1 To glSeasons.Count - 1
            With glSeasons(j)
                If .Pro And .playoff And .Tourney = False And .Comp And .Name = sSeason & " Playoffs" Then
                    UpdateEncPlayoff(sSeason)
                    Exit For
                End If
            End With
        Next
        SetEncTotals()
    End Sub

    ''' <summary>
    ''' Adds the playoffs of encyclopedia year sYear from season "sYear Playoffs". Its last
    ''' scheduled game is the championship.
    ''' </summary>
    Public Sub UpdateEncPlayoff(ByVal sYear As String)
        Dim iY As Integer = 0
        For i As Integer = 1 To glEncYear.Count - 1
            If glEncYear(i).Name = sYear Then iY = i
        Next
        If iY = 0 Or glEncYear(iY).PlayoffImported Then Exit Sub

        glGlobal.Year = sYear & " Playoffs"
        LoadSaveSeason(True)
        glGlobal.Year = sYear & " Playoffs"

        ' Playoff teams are the season's teams, matched by name and nickname.
        ReDim mTeam(glTeamDB.Count - 1)
        For t As Integer = 1 To glTeamDB.Count - 1
            For e As Integer = 1 To glEncTeams.Count - 1
                If glEncTeams(e).Year = iY AndAlso LCase(Trim(glEncTeams(e).Name)) = LCase(Trim(glTeamDB(t).Name)) _
                    AndAlso LCase(Trim(glEncTeams(e).Nickname)) = LCase(Trim(glTeamDB(t).Nickname)) Then
                    mTeam(t) = e
                    Exit For
                End If
            Next
        Next

        AddEncSeasonStats(iY, True)

        Dim iLast As Integer = 0
        For i As Integer = 1 To glScheduleDB.Count - 1
            With glScheduleDB(i)
                If .Archived And .t(0) > 0 And .t(1) > 0 Then iLast = i
            End With
        Next
        For i As Integer = 1 To glScheduleDB.Count - 1
            With glScheduleDB(i)
                If .Archived And .t(0) > 0 And .t(1) > 0 AndAlso mTeam(.t(0)) > 0 AndAlso mTeam(.t(1)) > 0 Then
                    Dim bChamp As Boolean = (i = iLast)
                    Dim T(1) As Integer, S(1) As Integer, C(1) As Integer
                    For s1 As Integer = 0 To 1
                        T(s1) = mTeam(.t(s1))
                        S(s1) = fGetEncStandRow(glEncTeams(T(s1)).Franchise, T(s1), iY, 0)
                        C(s1) = CInt(glEncStandings(S(s1)).CoachID)
                    Next
                    ArchiveEncGame(i, glEncTeams(T(0)).Franchise, glEncTeams(T(1)).Franchise, T(0), T(1), iY, Not bChamp, bChamp)
                    Dim g As Integer = AddEncGameRecord(i, iY, True, bChamp, C(0), C(1))
                    Dim sRound As String = Trim(glEncGamesP(g).Name)
                    If sRound = "" Then sRound = If(bChamp, "Championship", "Playoffs")
                    For s1 As Integer = 0 To 1
                        With glEncStandings(S(s1))
                            ' A playoff team that did not win its division came in as a wildcard.
                            If .PlayoffPos(1) = 0 Then .PlayoffPos(0) = 1
                            Dim iFor As Integer = glEncGamesP(g).Score(s1), iAgainst As Integer = glEncGamesP(g).Score(1 - s1)
                            If iFor > iAgainst Then .PORecord(0) += 1
                            If iFor < iAgainst Then
                                .PORecord(1) += 1
                                .POString = "Lost " & sRound
                            End If
                            If bChamp Then
                                .PlayoffPos(2) = 1
                                .ChampionshipGame = sRound
                                .ChampID = g
                                If iFor > iAgainst Then
                                    .PlayoffPos(3) = 1
                                    .POString = "Won " & sRound
                                    glEncYear(iY).ChampT = T(s1)
                                    glEncYear(iY).ChampName = Trim(glEncTeams(T(s1)).Name & " " & glEncTeams(T(s1)).Nickname)
                                End If
                            End If
                        End With
                    Next
                End If
            End With
        Next
        glEncYear(iY).PlayoffImported = True
        SetEncTotals()
    End Sub

    ''' <summary>
    ''' The season's year: the teams' year, else a number in the season name, else the first game's.
    ''' </summary>
    Private Function fGetSeasonYear(ByVal sSeason As String) As Integer
        For t As Integer = 1 To glTeamDB.Count - 1
            If Val(glTeamDB(t).Year) > 0 Then Return CInt(Val(glTeamDB(t).Year))
        Next
        If Val(sSeason) > 0 Then Return CInt(Val(sSeason))
        If glScheduleDB.Count > 1 Then Return glScheduleDB(1).Year
        Return 0
    End Function

    Private Function fAddEncTeam(ByVal t As Integer, ByVal iY As Integer) As Integer
        Dim et As New c_EncTeam
        With glTeamDB(t)
            et.Name = Trim(.Name)
            et.Nickname = Trim(.Nickname)
            et.AKA = Trim(.AKA)
            If et.AKA = "" Then et.AKA = et.Name
            et.SName = Trim(.sName)
        End With
        et.Year = iY
        et.Franchise = fGetEncFranchise(t)
        glEncTeams.Add(et)
        Return glEncTeams.Count - 1
    End Function

    ''' <summary>
    ''' The franchise of season team t, created on first sight. Its key is kept in LogoName, which
    ''' is also the base name of its logo file.
    ''' </summary>
    Private Function fGetEncFranchise(ByVal t As Integer) As Integer
        Dim sKey As String = Trim(glTeamDB(t).Name) & "_" & Trim(glTeamDB(t).Nickname)
        Dim sFKey As String = sKey
        If glEnc.Franchise AndAlso mFranchiseMap.ContainsKey(LCase(sKey)) Then sFKey = mFranchiseMap(LCase(sKey))
        Dim iFr As Integer = 0
        For f As Integer = 1 To glEncFranchises.Count - 1
            If LCase(glEncFranchises(f).LogoName) = LCase(sFKey) Then iFr = f : Exit For
        Next
        If iFr = 0 Then
            Dim ef As c_EncFranchise = NewEncFranchise()
            Dim i As Integer = InStr(sFKey, "_")
            ef.Name = If(i > 0, Left(sFKey, i - 1), sFKey)
            ef.Nickname = If(i > 0, Mid(sFKey, i + 1), "")
            ef.AKA = ef.Name
            ef.LogoName = sFKey
            glEncFranchises.Add(ef)
            iFr = glEncFranchises.Count - 1
        End If
        ' The team that carries the franchise's own name sets its short name and colours.
        If LCase(sKey) = LCase(sFKey) Or glEncFranchises(iFr).BColour = 0 Then
            With glEncFranchises(iFr)
                If LCase(sKey) = LCase(sFKey) And Trim(glTeamDB(t).AKA) <> "" Then .AKA = Trim(glTeamDB(t).AKA)
                .BColour = glTeamDB(t).BColour(0)
                .FColour = glTeamDB(t).FColour(0)
                .HColour = glTeamDB(t).HColour(0)
            End With
        End If
        Return iFr
    End Function

    ''' <summary>
    ''' The glEncCoaches index of the coach of season team t in its game d, as the commentary picks
    ''' him: the first slot whose games IN to OUT (0 = to the end) hold d. 0 when no slot has a name.
    ''' </summary>
    Private Function fGetSeasonCoach(ByVal t As Integer, ByVal d As Integer) As Integer
        For c As Integer = 0 To 2
            With glTeamDB(t)
                If .CoachIN(c) <= d And (.CoachOUT(c) = 0 Or .CoachOUT(c) >= d) And Trim(.CoachS(c) & .CoachC(c)) <> "" Then
                    If mCoachID(t, c) = 0 Then mCoachID(t, c) = fGetEncCoach(.CoachC(c), .CoachS(c))
                    mCoachG(t, c) += 1
                    Return mCoachID(t, c)
                End If
            End With
        Next
        Return 0
    End Function

    Private Function fGetEncCoach(ByVal cName As String, ByVal sName As String) As Integer
        For i As Integer = 1 To glEncCoaches.Count - 1
            If LCase(Trim(glEncCoaches(i).cName)) = LCase(Trim(cName)) And LCase(Trim(glEncCoaches(i).sName)) = LCase(Trim(sName)) Then Return i
        Next
        Dim ec As New c_EncCoach
        ec.cName = Trim(cName)
        ec.sName = Trim(sName)
        glEncCoaches.Add(ec)
        Return glEncCoaches.Count - 1
    End Function

    ''' <summary>
    ''' The encyclopedia player for UID of the season loaded now, matched across seasons by name and
    ''' added when new. A player already matched to another UID of this season is not matched
    ''' again: another player of that name not yet matched is taken, else a new one added.
    ''' </summary>
    Public Function fGetEncPlayerByUID(ByVal UID As Integer) As Integer
        If mUIDPlayer.ContainsKey(UID) Then Return mUIDPlayer(UID)
        If mPlayerKey.Count = 0 Then
            For i As Integer = 1 To glEncPlayers.Count - 1
                Dim k As String = LCase(Trim(glEncPlayers(i).cName)) & "|" & LCase(Trim(glEncPlayers(i).sName))
                If Not mPlayerKey.ContainsKey(k) Then mPlayerKey(k) = i
            Next
        End If
        Dim sKey As String = LCase(Trim(glUIDDB(UID).cName)) & "|" & LCase(Trim(glUIDDB(UID).sName))
        Dim P As Integer = 0
        If mPlayerKey.ContainsKey(sKey) Then P = mPlayerKey(sKey)
        If P > 0 AndAlso mUIDPlayer.ContainsValue(P) Then
            P = 0
            For i As Integer = 1 To glEncPlayers.Count - 1
                If P = 0 AndAlso LCase(Trim(glEncPlayers(i).cName)) & "|" & LCase(Trim(glEncPlayers(i).sName)) = sKey AndAlso Not mUIDPlayer.ContainsValue(i) Then P = i
            Next
        End If
        If P = 0 Then
            Dim ep As New c_EncPlayer
            ep.cName = Trim(glUIDDB(UID).cName)
            ep.sName = Trim(glUIDDB(UID).sName)
            glEncPlayers.Add(ep)
            P = glEncPlayers.Count - 1
            If Not mPlayerKey.ContainsKey(sKey) Then mPlayerKey(sKey) = P
        End If
        ' The seasons a player is listed in: first and last year, and their names.
        Dim iY As Integer = glEncYear.Count - 1
        For i As Integer = 1 To glEncYear.Count - 1
            If glEncYear(i).Name = Replace(glGlobal.Year, " Playoffs", "") Then iY = i
        Next
        With glEncPlayers(P)
            If .YearStart = "" OrElse Val(.YearStart) > glEncYear(iY).Year Then
                .YearStart = Format(glEncYear(iY).Year)
                .Year = glEncYear(iY).Name
            End If
            If .YearEnd = "" OrElse Val(.YearEnd) < glEncYear(iY).Year Then
                .YearEnd = Format(glEncYear(iY).Year)
                .LastYear = glEncYear(iY).Name
            End If
        End With
        mUIDPlayer(UID) = P
        Return P
    End Function
#End Region

#Region "Stats"
    ''' <summary>
    ''' Team and player statistics of the season loaded now, into the regular or playoff lists.
    ''' </summary>
    Private Sub AddEncSeasonStats(ByVal iY As Integer, ByVal bPO As Boolean)
        Dim lTeam = If(bPO, glEncTeamStatsPO, glEncTeamStats)
        Dim lPlayer = If(bPO, glEncPlayerStatsPO, glEncPlayerStats)

        For t As Integer = 1 To UBound(mTeam)
            If mTeam(t) > 0 Then
                Dim ts As New c_EncTeamStats
                ts.Year = iY
                ts.Team = mTeam(t)
                ts.Franchise = glEncTeams(mTeam(t)).Franchise
                If glTStatsO IsNot Nothing AndAlso UBound(glTStatsO, 2) >= t Then
                    For k As Integer = 0 To Math.Min(180, UBound(glTStatsO, 1))
                        ts.DataO(k) = glTStatsO(k, t)
                    Next
                End If
                If glTStatsD IsNot Nothing AndAlso UBound(glTStatsD, 2) >= t Then
                    For k As Integer = 0 To Math.Min(180, UBound(glTStatsD, 1))
                        ts.DataD(k) = glTStatsD(k, t)
                    Next
                End If
                ' The record cards read 159 to 179 as per game figures (slot 1 is games) and as the
                ' interception, sack and catch rates, where the season rows hold red zone counts.
                For Each d As Single() In {ts.DataO, ts.DataD}
                    Dim a() As Single = {d(19), d(35), d(40), d(41), d(46), d(115), d(61), d(62), d(93), d(97), d(152), d(153), d(156), d(50), d(51), d(84), d(85), d(88), d(89), d(39), d(36)}
                    Dim n() As Single = {d(1), d(1), d(34), d(34) + d(41), d(1), d(1), d(1), d(1), d(1), d(1), d(1), d(1), d(1), d(1), d(1), d(1), d(1), d(1), d(1), d(1), d(35)}
                    For k As Integer = 0 To 20
                        d(159 + k) = 0
                        If n(k) > 0 Then d(159 + k) = a(k) / n(k)
                    Next
                Next
                For k As Integer = 0 To 90
                    ts.RealStatsO(k) = glTeamDB(t).StatsO(k)
                    ts.RealStatsD(k) = glTeamDB(t).StatsD(k)
                Next
                lTeam.Add(ts)
                Dim sIdx As String = Format(lTeam.Count - 1, "00000")
                If bPO Then
                    glEncFranchises(ts.Franchise).StatsYPO &= sIdx
                Else
                    glEncTeams(mTeam(t)).StatsID = lTeam.Count - 1
                    glEncTeams(mTeam(t)).StatsY &= sIdx
                    glEncFranchises(ts.Franchise).StatsY &= sIdx
                End If
            End If
        Next

        ' Season UIDs are new each season, so the matches start again, and the name map is built
        ' again from the encyclopedia open now.
        mUIDPlayer.Clear()
        mPlayerKey.Clear()
        mOffDB.Clear()
        mDefDB.Clear()
        For i As Integer = 1 To glPlayersDB.Count - 1
            mOffDB(glPlayersDB(i).UID & "_" & glPlayersDB(i).Team) = i
            mOffDB(glPlayersDB(i).UID & "_0") = i
        Next
        For i As Integer = 1 To glDefDB.Count - 1
            mDefDB(glDefDB(i).UID & "_" & glDefDB(i).Team) = i
            mDefDB(glDefDB(i).UID & "_0") = i
        Next

        ' Player rows: Data(0) is the UID and Data(1) the team (0 for the season total, 200 and up
        ' for the conference rows, which the encyclopedia leaves out).
        For r As Integer = 1 To glPStats.Count - 1
            Dim iUID As Integer = CInt(glPStats(r).Data(0))
            Dim iT As Integer = CInt(glPStats(r).Data(1))
            If iUID < 1 Or iUID > glUIDDB.Count - 1 Or iT < 0 Or iT >= 200 Then Continue For
            If iT > 0 AndAlso (iT > UBound(mTeam) OrElse mTeam(iT) = 0) Then Continue For
            Dim P As Integer = fGetEncPlayerByUID(iUID)
            Dim es As New c_EncPlayerStats
            es.ID = P
            es.Year = iY
            For k As Integer = 0 To Math.Min(114, UBound(glPStats(r).Data))
                es.Data(k) = glPStats(r).Data(k)
            Next
            If iT > 0 Then
                es.Team = mTeam(iT)
                es.Franchise = glEncTeams(es.Team).Franchise
            End If
            If Not bPO Then SetEncRealStats(es.RealStats, iUID, iT)
            lPlayer.Add(es)
            If bPO Then glEncPlayers(P).StatsIDPO.Add(lPlayer.Count - 1) Else glEncPlayers(P).StatsID.Add(lPlayer.Count - 1)

            ' Totals: a team line adds to the franchise career line, a season total to the career.
            Dim iTot As Integer = fGetEncPlayerRow(P, 0, es.Franchise, bPO)
            With lPlayer(iTot)
                If es.Team > 0 Then .Team = es.Team
                AddEncPlayerData(lPlayer(iTot), es)
            End With
        Next
    End Sub

    Private Sub SetEncRealStats(ByVal R() As Single, ByVal iUID As Integer, ByVal iT As Integer)
        Dim sKey As String = iUID & "_" & iT
        Dim o As Integer = 0, d As Integer = 0
        If mOffDB.ContainsKey(sKey) Then o = mOffDB(sKey)
        If mDefDB.ContainsKey(sKey) Then d = mDefDB(sKey)
        For k As Integer = 0 To 70
            Dim v As Single = 0
            If o > 0 Then v = If(iT > 0, glPlayersDB(o).RealStatsT(k), glPlayersDB(o).RealStatsS(k))
            If v = 0 And d > 0 Then v = If(iT > 0, glDefDB(d).RealStatsT(k), glDefDB(d).RealStatsS(k))
            R(k) = v
        Next
    End Sub

    ''' <summary>
    ''' The total line of player P for year iY (0 = career) and franchise iFr (0 = all).
    ''' </summary>
    Private Function fGetEncPlayerRow(ByVal P As Integer, ByVal iY As Integer, ByVal iFr As Integer, ByVal bPO As Boolean) As Integer
        Dim lPlayer = If(bPO, glEncPlayerStatsPO, glEncPlayerStats)
        Dim lIDs = If(bPO, glEncPlayers(P).StatsIDPO, glEncPlayers(P).StatsID)
        For Each l As Long In lIDs
            With lPlayer(l)
                If .Year = iY And .Franchise = iFr And (iFr > 0 Or .Team = 0) Then Return CInt(l)
            End With
        Next
        Dim es As New c_EncPlayerStats
        es.ID = P
        es.Year = iY
        es.Franchise = iFr
        lPlayer.Add(es)
        lIDs.Add(lPlayer.Count - 1)
        Return lPlayer.Count - 1
    End Function

    ''' <summary>
    ''' Adds src to the total dst the way season totals are kept: single-game bests are kept as
    ''' the highest, counts are summed, and the rates are worked out again from the sums.
    ''' </summary>
    Private Sub AddEncPlayerData(ByVal dst As c_EncPlayerStats, ByVal src As c_EncPlayerStats)
        For k As Integer = 2 To 90
            Select Case k
                Case 5, 12, 23, 50, 62, 66, 71, 80
                    If src.Data(k) > dst.Data(k) Then dst.Data(k) = src.Data(k)
                Case Else
                    dst.Data(k) += src.Data(k)
            End Select
        Next
        Dim t As New c_Stats1_COL(150)
        For k As Integer = 0 To 114
            t.Data(k) = dst.Data(k)
        Next
        AddStats(t, t, True)
        For k As Integer = 91 To 114
            dst.Data(k) = t.Data(k)
        Next

        ' Real figures: rating and net punt average are weighted by attempts, longs kept as the
        ' highest, the other ratios worked out again.
        Dim R() As Single = dst.RealStats, S() As Single = src.RealStats
        If R(2) + S(2) > 0 Then R(11) = (R(11) * R(2) + S(11) * S(2)) / (R(2) + S(2))
        If R(33) + S(33) > 0 Then R(39) = (R(39) * R(33) + S(39) * S(33)) / (R(33) + S(33))
        For k As Integer = 0 To 70
            Select Case k
                Case 11, 39
                Case 16, 21, 26, 31, 35, 41, 50
                    If S(k) > R(k) Then R(k) = S(k)
                Case Else
                    R(k) += S(k)
            End Select
        Next
        Dim sRatio() As String = Split("4:3:2*6:5:2*14:13:12*19:18:17*24:23:22*30:29:28*40:34:33*55:42:43*56:44:45", "*")
        For Each sR As String In sRatio
            Dim a() As String = Split(sR, ":")
            R(Val(a(0))) = 0
            If R(Val(a(2))) > 0 Then R(Val(a(0))) = R(Val(a(1))) / R(Val(a(2)))
        Next
    End Sub
#End Region

#Region "Standings and games"
    ''' <summary>
    ''' Season standings lines from the season's standings, the franchise career lines, the
    ''' offense and defense ranks (points for and against) and the division winners.
    ''' </summary>
    Private Sub AddEncSeasonStandings(ByVal iY As Integer)
        Dim lRows As New List(Of Integer)
        For t As Integer = 1 To UBound(mTeam)
            If mTeam(t) > 0 And t <= glStandingsDB.Count - 1 Then
                Dim iFr As Integer = glEncTeams(mTeam(t)).Franchise
                Dim iSt As Integer = fGetEncStandRow(iFr, mTeam(t), iY, 0)
                lRows.Add(iSt)
                With glEncStandings(iSt)
                    Dim sd As c_StandingsDB = glStandingsDB(t)
                    .Data(0) = sd.W : .Data(1) = sd.L : .Data(2) = sd.t
                    .Data(3) = sd.HW : .Data(4) = sd.HL : .Data(5) = sd.HT
                    .Data(6) = sd.RW : .Data(7) = sd.RL : .Data(8) = sd.RT
                    .Data(9) = sd.PF : .Data(10) = sd.PA
                    .Data(15) = sd.W + sd.L + sd.t
                    SetEncPct(.Data)
                    Dim iDiv As Integer = glTeamDB(t).Div, iConf As Integer = glTeamDB(t).Conf
                    If iDiv > 0 And iDiv <= glDivDB.Count - 1 Then .DivString = Trim(glDivDB(iDiv).Name)
                    If iConf > 0 And iConf <= glConfDB.Count - 1 Then .ConfString = Trim(glConfDB(iConf).Name)
                    Dim iC As Integer = fGetEncStandRow(iFr, 0, 0, 0)
                    For k As Integer = 0 To 15
                        glEncStandings(iC).Data(k) += .Data(k)
                    Next
                    SetEncPct(glEncStandings(iC).Data)
                End With
            End If
        Next

        For Each iSt As Integer In lRows
            With glEncStandings(iSt)
                .Data(16) = 1 : .Data(17) = 1
                Dim bWin As Boolean = (.DivString <> "")
                For Each iO As Integer In lRows
                    If glEncStandings(iO).Data(9) > .Data(9) Then .Data(16) += 1
                    If glEncStandings(iO).Data(10) < .Data(10) Then .Data(17) += 1
                    ' Division title: best percentage, then best points difference.
                    If iO <> iSt And .DivString <> "" And glEncStandings(iO).DivString = .DivString And glEncStandings(iO).ConfString = .ConfString Then
                        Dim o As c_EncStandings = glEncStandings(iO)
                        If o.Data(20) > .Data(20) Or (o.Data(20) = .Data(20) And o.Data(9) - o.Data(10) > .Data(9) - .Data(10)) Or _
                           (o.Data(20) = .Data(20) And o.Data(9) - o.Data(10) = .Data(9) - .Data(10) And iO < iSt) Then bWin = False
                    End If
                Next
                If bWin Then
                    .PlayoffPos(1) = 1
                    .POString = "Division Winner"
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Percentage times 100, ties counting half: 9-6-1 gives 59.375.
    ''' </summary>
    Private Sub SetEncPct(ByVal D() As Single)
        D(20) = 0
        If D(0) + D(1) + D(2) > 0 Then D(20) = (D(0) + D(2) / 2) / (D(0) + D(1) + D(2)) * 100
    End Sub

    ''' <summary>
    ''' Adds one game, iFor points against iAgainst, to a standings-style record. iHome is 1 at
    ''' home, 0 on the road and -1 on neutral ground.
    ''' </summary>
    Private Sub AddEncGameData(ByVal D() As Single, ByVal iFor As Integer, ByVal iAgainst As Integer, ByVal iHome As Integer)
        Dim r As Integer = 2
        If iFor > iAgainst Then r = 0
        If iFor < iAgainst Then r = 1
        D(r) += 1
        If iHome = 1 Then D(3 + r) += 1
        If iHome = 0 Then D(6 + r) += 1
        D(9) += iFor
        D(10) += iAgainst
        D(15) += 1
        SetEncPct(D)
    End Sub

    Private Function fGetEncStandRow(ByVal iFr As Integer, ByVal iT As Integer, ByVal iY As Integer, ByVal iO As Integer) As Integer
        For i As Integer = 1 To glEncStandings.Count - 1
            With glEncStandings(i)
                If .FID = iFr And .TID = iT And .Year = iY And .Opp = iO Then Return i
            End With
        Next
        Dim es As New c_EncStandings
        es.FID = iFr : es.TID = iT : es.Year = iY : es.Opp = iO
        glEncStandings.Add(es)
        Return glEncStandings.Count - 1
    End Function

    Private Function fGetEncCoachRow(ByVal C As Integer, ByVal iY As Integer, ByVal iFr As Integer, ByVal iO As Integer) As Integer
        For Each l As Long In glEncCoaches(C).StatsID
            With glEncCoachStats(l)
                If .Year = iY And .FID = iFr And .Opp = iO And .TID = 0 Then Return CInt(l)
            End With
        Next
        Dim ec As New c_EncCoachStats
        ec.CID = C : ec.Year = iY : ec.FID = iFr : ec.Opp = iO
        glEncCoachStats.Add(ec)
        glEncCoaches(C).StatsID.Add(glEncCoachStats.Count - 1)
        Return glEncCoachStats.Count - 1
    End Function

    ''' <summary>
    ''' Records schedule game i of the season loaded now in glEncGames (or glEncGamesP) and files it
    ''' under both franchises and coaches, their top games, the head-to-head and coach lines and the
    ''' team game highlights. Returns its index.
    ''' </summary>
    Private Function AddEncGameRecord(ByVal i As Integer, ByVal iY As Integer, ByVal bPlayoff As Boolean, ByVal bChamp As Boolean, ByVal C0 As Integer, ByVal C1 As Integer) As Integer
        Dim eg As New c_EncGames
        Dim bBox As Boolean = glGA.Count > 0 AndAlso glGA(0).id = i AndAlso glGA(0).TeamID(0) = glScheduleDB(i).t(0) AndAlso glGA(0).TeamID(1) = glScheduleDB(i).t(1)
        With glScheduleDB(i)
            For s As Integer = 0 To 1
                eg.Teams(s) = mTeam(.t(s))
                If bBox Then
                    ' Quarters 1 to 4, then whatever the final exceeds them by in slot 5.
                    eg.Score(s) = glGA(0).Pts(0, s)
                    eg.SBQ(0, s) = eg.Score(s)
                    eg.SBQ(5, s) = eg.Score(s)
                    For q As Integer = 1 To 4
                        eg.SBQ(q, s) = glGA(0).Pts(q, s)
                        eg.SBQ(5, s) -= eg.SBQ(q, s)
                    Next
                Else
                    For q As Integer = 0 To 5
                        eg.SBQ(q, s) = .SBQ(q, s)
                    Next
                    eg.Score(s) = .SBQ(0, s)
                End If
            Next
            eg.Coach(0) = C0
            eg.Coach(1) = C1
            eg.OT = .OT Or eg.SBQ(5, 0) + eg.SBQ(5, 1) > 0
            eg.Stadium = .Stadium
            If eg.Stadium = 0 Then eg.Stadium = glTeamDB(.t(1)).Stadium
            eg.Year = iY
            eg.iDate(0) = .Day
            eg.iDate(1) = .Month
            eg.iDate(2) = .Year
            eg.iDate(3) = .Week
            eg.GameID = i
            eg.Neutral = .Neutral
            eg.Name = If(.Name, "")
        End With

        Dim g As Integer
        Dim F(1) As Integer
        F(0) = glEncTeams(eg.Teams(0)).Franchise
        F(1) = glEncTeams(eg.Teams(1)).Franchise
        If bPlayoff Or bChamp Then
            glEncGamesP.Add(eg)
            g = glEncGamesP.Count - 1
            For s As Integer = 0 To 1
                If s = 0 Or F(1) <> F(0) Then
                    glEncFranchises(F(s)).GameLogPO.Add(g)
                    SetEncTopGames(glEncFranchises(F(s)).TopGamesPO, g, eg.Score(s), eg.Score(1 - s))
                End If
                ' Franchise 0 keeps the league's top games.
                SetEncTopGames(glEncFranchises(0).TopGamesPO, g, eg.Score(s), eg.Score(1 - s))
            Next
            AddEncTeamHighlights(glEncTeamHighPO, eg, i)
            If bChamp Then AddEncTeamHighlights(glEncTeamHighChamp, eg, i)
            Return g
        End If

        glEncGames.Add(eg)
        g = glEncGames.Count - 1
        Dim C(1) As Integer
        C(0) = C0 : C(1) = C1
        For s As Integer = 0 To 1
            Dim iFor As Integer = eg.Score(s), iAgainst As Integer = eg.Score(1 - s)
            Dim iHome As Integer = s
            If eg.Neutral Then iHome = -1
            If s = 0 Or F(1) <> F(0) Then
                glEncFranchises(F(s)).GameLog.Add(g)
                SetEncTopGames(glEncFranchises(F(s)).TopGames, g, iFor, iAgainst)
            End If
            SetEncTopGames(glEncFranchises(0).TopGames, g, iFor, iAgainst)
            If F(1) <> F(0) Then AddEncGameData(glEncStandings(fGetEncStandRow(F(s), 0, 0, F(1 - s))).Data, iFor, iAgainst, iHome)
            If C(s) > 0 Then
                glEncCoaches(C(s)).GameLog.Add(g)
                SetEncTopGames(glEncCoaches(C(s)).TopGames, g, iFor, iAgainst)
                AddEncGameData(glEncCoachStats(fGetEncCoachRow(C(s), iY, 0, 0)).Data, iFor, iAgainst, iHome)
                AddEncGameData(glEncCoachStats(fGetEncCoachRow(C(s), iY, F(s), 0)).Data, iFor, iAgainst, iHome)
                AddEncGameData(glEncCoachStats(fGetEncCoachRow(C(s), 0, F(s), 0)).Data, iFor, iAgainst, iHome)
                AddEncGameData(glEncCoachStats(fGetEncCoachRow(C(s), 0, 0, 0)).Data, iFor, iAgainst, iHome)
                If F(1) <> F(0) Then AddEncGameData(glEncCoachStats(fGetEncCoachRow(C(s), 0, 0, F(1 - s))).Data, iFor, iAgainst, iHome)
            End If
        Next
        AddEncTeamHighlights(glEncTeamHigh, eg, i)
        Return g
    End Function

    ''' <summary>
    ''' Top games (game, value): 0 most points scored, 1 largest winning margin, 2 most points
    ''' allowed, 3 largest losing margin. The first game keeps a tie.
    ''' </summary>
    Private Sub SetEncTopGames(ByVal TG(,) As Long, ByVal g As Integer, ByVal iFor As Integer, ByVal iAgainst As Integer)
        Dim v() As Integer = {iFor, iFor - iAgainst, iAgainst, iAgainst - iFor}
        For x As Integer = 0 To 3
            If v(x) > 0 And (TG(x, 0) = 0 Or v(x) > TG(x, 1)) Then
                TG(x, 0) = g
                TG(x, 1) = v(x)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Team game highlights: 1 points, 2 combined points, 3 fewest combined points, 4 winning
    ''' margin, 5 fewest points, 6 points in a half, 7 combined in a half, 8 points in a quarter, 9
    ''' combined in a quarter, 10 comeback. Stats(0) is the value; Stats(1) the half or quarter,
    ''' or for 3 and 5 the value negated, which SortNo 1 ranks on so the fewest come first.
    ''' A game is kept when it passes the loosest of the three minimums.
    ''' </summary>
    Private Sub AddEncTeamHighlights(ByVal lHigh As IList(Of c_EncGameRec), ByVal eg As c_EncGames, ByVal iSched As Integer)
        Dim T0 As Integer = eg.Teams(0), T1 As Integer = eg.Teams(1)
        Dim iTot As Integer = eg.Score(0) + eg.Score(1)
        AddEncTeamHigh(lHigh, eg, iSched, 2, T0, T0, T1, iTot, 0)
        AddEncTeamHigh(lHigh, eg, iSched, 3, T0, T0, T1, iTot, 0)
        For s As Integer = 0 To 1
            Dim Ts As Integer = eg.Teams(s), To1 As Integer = eg.Teams(1 - s)
            AddEncTeamHigh(lHigh, eg, iSched, 1, Ts, Ts, To1, eg.Score(s), 0)
            AddEncTeamHigh(lHigh, eg, iSched, 5, Ts, Ts, To1, eg.Score(s), 0)
            If eg.Score(s) > eg.Score(1 - s) Then AddEncTeamHigh(lHigh, eg, iSched, 4, Ts, Ts, To1, eg.Score(s) - eg.Score(1 - s), 0)
            Dim h1 As Integer = eg.SBQ(1, s) + eg.SBQ(2, s), h2 As Integer = eg.SBQ(3, s) + eg.SBQ(4, s)
            AddEncTeamHigh(lHigh, eg, iSched, 6, Ts, Ts, To1, Math.Max(h1, h2), If(h2 > h1, 2, 1))
            Dim q As Integer = 1
            For q1 As Integer = 2 To 4
                If eg.SBQ(q1, s) > eg.SBQ(q, s) Then q = q1
            Next
            AddEncTeamHigh(lHigh, eg, iSched, 8, Ts, Ts, To1, eg.SBQ(q, s), q)
        Next
        Dim c1 As Integer = eg.SBQ(1, 0) + eg.SBQ(2, 0) + eg.SBQ(1, 1) + eg.SBQ(2, 1)
        Dim c2 As Integer = eg.SBQ(3, 0) + eg.SBQ(4, 0) + eg.SBQ(3, 1) + eg.SBQ(4, 1)
        AddEncTeamHigh(lHigh, eg, iSched, 7, T0, T0, T1, Math.Max(c1, c2), If(c2 > c1, 2, 1))
        Dim qc As Integer = 1
        For q1 As Integer = 2 To 4
            If eg.SBQ(q1, 0) + eg.SBQ(q1, 1) > eg.SBQ(qc, 0) + eg.SBQ(qc, 1) Then qc = q1
        Next
        AddEncTeamHigh(lHigh, eg, iSched, 9, T0, T0, T1, eg.SBQ(qc, 0) + eg.SBQ(qc, 1), qc)

        ' Comeback: the largest deficit the winner trailed by, from the box score's scoring lines.
        If eg.Score(0) <> eg.Score(1) AndAlso glGA.Count > 0 AndAlso glGA(0).id = iSched Then
            Dim w As Integer = If(eg.Score(1) > eg.Score(0), 1, 0)
            Dim iDef As Integer = 0, iQtr As Integer = 0, iTime As Integer = 0
            For k As Integer = 1 To glGA(0).GAScoreline.Count - 1
                With glGA(0).GAScoreline(k)
                    If .Score(1 - w) - .Score(w) > iDef Then
                        iDef = .Score(1 - w) - .Score(w)
                        iQtr = .Qtr
                        iTime = .QTime
                    End If
                End With
            Next
            If iDef > 0 Then
                Dim rec As c_EncGameRec = AddEncTeamHigh(lHigh, eg, iSched, 10, eg.Teams(w), eg.Teams(w), eg.Teams(1 - w), iDef, iTime)
                If rec IsNot Nothing Then rec.Stats(2) = iQtr
            End If
        End If
    End Sub

    Private Function AddEncTeamHigh(ByVal lHigh As IList(Of c_EncGameRec), ByVal eg As c_EncGames, ByVal iSched As Integer, ByVal id As Integer, ByVal iTeam As Integer, ByVal iFor As Integer, ByVal iAgainst As Integer, ByVal v As Single, ByVal v1 As Single) As c_EncGameRec
        Dim lo As Single = Math.Min(glEncTeamMin(id, 0), Math.Min(glEncTeamMin(id, 1), glEncTeamMin(id, 2)))
        Dim hi As Single = Math.Max(glEncTeamMin(id, 0), Math.Max(glEncTeamMin(id, 1), glEncTeamMin(id, 2)))
        Select Case id
            Case 3, 5
                If v > hi Then Return Nothing
            Case 10
                If v <= 0 Then Return Nothing
            Case Else
                If v <= lo Then Return Nothing
        End Select
        Dim rec As New c_EncGameRec
        rec.Year = eg.Year
        rec.Game = iSched
        rec.Team = iTeam
        rec.ForT = iFor
        rec.AgainstT = iAgainst
        rec.id = id
        rec.SortNo = 0
        rec.Stats(0) = v
        rec.Stats(1) = v1
        If id = 3 Or id = 5 Then rec.SortNo = 1 : rec.Stats(1) = -v
        lHigh.Add(rec)
        Return rec
    End Function
#End Region

#Region "Totals"
    ''' <summary>
    ''' Work out again everything that sums the season lines: franchise and coach playoff records
    ''' and titles, the coaches' season honours, the career coach of each franchise and the
    ''' passing, rushing and receiving leaders of every standings line.
    ''' </summary>
    Private Sub SetEncTotals()
        ' Franchise career lines: playoff record and titles from the season lines.
        For Each es As c_EncStandings In glEncStandings
            If es.Year = 0 And es.Opp = 0 And es.FID > 0 Then
                ReDim es.PORecord(1)
                ReDim es.PlayoffPos(3)
            End If
        Next
        ' fGetEncStandRow can add a career line, so the loop runs over a copy of the list.
        For Each es As c_EncStandings In glEncStandings.ToList
            If es.Year > 0 And es.Opp = 0 And es.FID > 0 Then
                With glEncStandings(fGetEncStandRow(es.FID, 0, 0, 0))
                    For k As Integer = 0 To 1 : .PORecord(k) += es.PORecord(k) : Next
                    For k As Integer = 0 To 3 : .PlayoffPos(k) += es.PlayoffPos(k) : Next
                End With
            End If
        Next

        ' Coaches: each head coach's season lines take the team's honours, and the career lines
        ' add them up.
        For Each ec As c_EncCoachStats In glEncCoachStats
            If ec.Year = 0 And ec.Opp = 0 Then
                ReDim ec.PORecord(1)
                ReDim ec.PlayoffPos(3)
            End If
        Next
        For Each es As c_EncStandings In glEncStandings
            If es.Year > 0 And es.Opp = 0 And es.CoachID > 0 Then
                Dim C As Integer = CInt(es.CoachID)
                For Each iFr As Integer In {0, es.FID}
                    With glEncCoachStats(fGetEncCoachRow(C, es.Year, iFr, 0))
                        .Data(16) = es.Data(16)
                        .Data(17) = es.Data(17)
                        .PORecord = CType(es.PORecord.Clone, Integer())
                        .PlayoffPos = CType(es.PlayoffPos.Clone, Integer())
                        .POString = es.POString
                        .ConfString = es.ConfString
                        .DivString = es.DivString
                        .ChampionshipGame = es.ChampionshipGame
                        .ChampID = es.ChampID
                    End With
                    With glEncCoachStats(fGetEncCoachRow(C, 0, iFr, 0))
                        For k As Integer = 0 To 1 : .PORecord(k) += es.PORecord(k) : Next
                        For k As Integer = 0 To 3 : .PlayoffPos(k) += es.PlayoffPos(k) : Next
                    End With
                Next
            End If
        Next
        ' The franchise's career coach is the one with most games for it.
        For Each es As c_EncStandings In glEncStandings
            If es.Year = 0 And es.Opp = 0 And es.FID > 0 Then
                Dim iBest As Single = 0
                For Each ec As c_EncCoachStats In glEncCoachStats
                    If ec.Year = 0 And ec.Opp = 0 And ec.FID = es.FID And ec.Data(15) > iBest Then
                        iBest = ec.Data(15)
                        es.CoachID = ec.CID
                        es.CoachG = CInt(ec.Data(15))
                    End If
                Next
            End If
        Next

        ' Leaders by passing, rushing and receiving yards: season lines from the team's season,
        ' career lines from the franchise career lines.
        For Each bPO As Boolean In {False, True}
            Dim lPlayer = If(bPO, glEncPlayerStatsPO, glEncPlayerStats)
            Dim dBest As New Dictionary(Of String, Single())
            For r As Integer = 1 To lPlayer.Count - 1
                With lPlayer(r)
                    Dim sKey As String = ""
                    If .Year > 0 And .Team > 0 Then sKey = "T" & .Team
                    If .Year = 0 And .Franchise > 0 Then sKey = "F" & .Franchise
                    If sKey = "" Then Continue For
                    If Not dBest.ContainsKey(sKey) Then dBest(sKey) = New Single(6) {}
                    Dim b() As Single = dBest(sKey)
                    Dim v() As Single = {0, .Data(4), .Data(11), .Data(79)}
                    For k As Integer = 1 To 3
                        If v(k) > b(k * 2 - 1) Then
                            b(k * 2 - 1) = v(k)
                            b(k * 2) = .ID
                        End If
                    Next
                End With
            Next
            For Each es As c_EncStandings In glEncStandings
                If es.Opp = 0 And es.FID > 0 Then
                    Dim sKey As String = If(es.Year > 0, "T" & es.TID, "F" & es.FID)
                    Dim PL(,) As Single = If(bPO, es.PlayersPO, es.Players)
                    If dBest.ContainsKey(sKey) Then
                        For k As Integer = 1 To 3
                            PL(k, 0) = dBest(sKey)(k * 2 - 1)
                            PL(k, 1) = dBest(sKey)(k * 2)
                        Next
                    End If
                End If
            Next
        Next
    End Sub
#End Region

End Module
