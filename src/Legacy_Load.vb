' Converts data exported in an older fixed-layout format (mostly binary records, plus a few text
' files) into the program's global in-memory lists, then saves the result in the current format.
' There are two entry points. legacyLoadTeam turns one team's set of per-team files into a single
' team file. LegacyLoad converts a whole season folder and saves the season. Both set the module
' field mLegacyDir, which every loader reads, and both load teams before players, because FindPID
' takes default draft years from the team year cached in mTeamY. The offensive position loaders
' merge one person's records from several files into one glPlayersDB entry, and the real-stats
' routines then derive rates and per-game figures from the loaded counts.
Imports System.IO

Friend Module Legacy_Load
    ''' <summary>
    ''' Source folder that every loader below builds its file names from. Only legacyLoadTeam and
    ''' LegacyLoad set it, so a loader called on its own reads from the folder the last of those
    ''' left here. In team mode the folder ends with a backslash; in season mode it ends with the
    ''' year.
    ''' </summary>
    Dim mLegacyDir As String
    ''' <summary>
    ''' Filled only when LegacyLoadStadiums runs in single-team mode, and copied into the team file
    ''' by legacyLoadTeam.
    ''' </summary>
    Dim mTeamStadium As c_StadiumDB
    ''' <summary>
    ''' Year text of the most recent record read by LegacyLoadTeams. FindPID uses it as the draft
    ''' year for players without a UID whose stored draft year is 0, which is why teams must be
    ''' loaded before any player file.
    ''' </summary>
    Dim mTeamY As String
    ''' <summary>
    ''' Converts one team. Name is the prefix shared by that team's files in the import folder
    ''' (Name_Tm.tm6, Name_qb.tm6, Name_stad.tm6 and so on), and the folder switches to the college
    ''' one when the college option is on. The order of steps is fixed: the team record first, which
    ''' sets mTeamY for FindPID; then each position file; then real stats; then the UID pass and
    ''' cross-links; then the stadium. The result is written as one binary .T10 file in a folder
    ''' chosen from the team's year.
    ''' </summary>
    Public Sub legacyLoadTeam(Name As String)
        Dim TeamF As c_TeamFile

        mLegacyDir = glUserPath & "Import_V9_Teams\"
        If glUserOpt.College = True Then
            mLegacyDir = glUserPath & "Import_V9_TeamsC\"
        End If

        glGlobal.V9Msg.Text = "Converting " & Name
        glGlobal.V9Msg.Refresh()

        ' TeamCreation is raised before any loading and lowered only after the stadium is read, so
        ' it covers every loader call in this conversion.
        glGlobal.TeamCreation = True
        LegacyLoadTeams(Name)
        ' The player list restarts with only a placeholder at index 0. Every global list here
        ' keeps real entries from index 1, and the position loaders below only append to it or
        ' merge into it.
        glPlayersDB.Clear()
        glPlayersDB.Add(New c_PlayersDB)
        LegacyLoadQB(Name)
        LegacyLoadRB(Name)
        LegacyLoadRec(Name)
        LegacyLoadK(Name)
        LegacyLoadP(Name)
        LegacyLoadKR(Name)
        LegacyLoadPR(Name)
        LegacyLoadDef(Name)
        ' With a team name given, LegacyLoadRealStats skips the player and team totals. They are
        ' computed further down, just before the file is written.
        LegacyLoadRealStats(Name)

        ' The UID routines run only after every position file has been merged. CrossSkill is then
        ' run again for each defensive entry, so each link to an offensive player reflects the
        ' state after the UID routines rather than the state when LegacyLoadDef first linked it.
        Legacy_UID.ResetUIDFull()
        Legacy_UID.CrossUID()
        Legacy_UID.DisplayUID()

        For i = 1 To glDefDB.Count - 1
            glDefDB(i).CrossSkill = CrossSkill(i, False)
        Next
        Database_PV.SetPV(False)

        ' In team mode LegacyLoadStadiums leaves the last record of Name_stad.tm6 in mTeamStadium,
        ' which is stored into the team file below.
        LegacyLoadStadiums(Name)
        glGlobal.TeamCreation = False

        ' Only glTeamDB(1) is stored, so the file reflects the first team record in Name_Tm.tm6.
        ' Players and defensive entries are copied from index 1 upward, which leaves out the
        ' placeholders at index 0.
        TeamF = New c_TeamFile
        TeamF.Team = glTeamDB(1)
        TeamF.Players.Clear()
        For j = 1 To glPlayersDB.Count - 1
            TeamF.Players.Add(glPlayersDB(j))
        Next
        TeamF.Def.Clear()
        For j = 1 To glDefDB.Count - 1
            TeamF.Def.Add(glDefDB(j))
        Next
        TeamF.Stadium = mTeamStadium

        Dim Path As String
        ' The base folder depends on the college option; a year sub-folder is appended below.
        Path = glUserPath & "\teams_C\"
        If glUserOpt.College = False Then
            Path = glUserPath & "\teams\"
        End If
        ' Run here because the real-stats loader skips its totals step when given a team name; the
        ' file then stores derived rates as well as raw counts.
        SetPlayerRealStatsTotals()
        SetTeamRealStatsTotals()
        ' Val reads the team's year text, and text with no leading digits gives 0, which goes to
        ' Other. Example: year 1985 fails every range up to 1979, matches Is <= 1989 and gets
        ' 1980-1989. Year 1992 gets 1990-1994. Each year from 2000 to 2025 has its own folder, and
        ' a year such as 2030 falls to Case Else and Other. A negative year matches the first
        ' range, 1900-1949.
        Select Case Val(TeamF.Team.Year)
            Case 0
                Path = Path & "Other"
            Case Is <= 1949
                Path = Path & "1900-1949"
            Case Is <= 1959
                Path = Path & "1950-1959"
            Case Is <= 1969
                Path = Path & "1960-1969"
            Case Is <= 1979
                Path = Path & "1970-1979"
            Case Is <= 1989
                Path = Path & "1980-1989"
            Case Is <= 1994
                Path = Path & "1990-1994"
            Case Is <= 1999
                Path = Path & "1995-1999"
            Case 2000
                Path = Path & "2000"
            Case 2001
                Path = Path & "2001"
            Case 2002
                Path = Path & "2002"
            Case 2003
                Path = Path & "2003"
            Case 2004
                Path = Path & "2004"
            Case 2005
                Path = Path & "2005"
            Case 2006
                Path = Path & "2006"
            Case 2007
                Path = Path & "2007"
            Case 2008
                Path = Path & "2008"
            Case 2009
                Path = Path & "2009"
            Case 2010
                Path = Path & "2010"
            Case 2011
                Path = Path & "2011"
            Case 2012
                Path = Path & "2012"
            Case 2013
                Path = Path & "2013"
            Case 2014
                Path = Path & "2014"
            Case 2015
                Path = Path & "2015"
            Case 2016
                Path = Path & "2016"
            Case 2017
                Path = Path & "2017"
            Case 2018
                Path = Path & "2018"
            Case 2019
                Path = Path & "2019"
            Case 2020
                Path = Path & "2020"
            Case 2021
                Path = Path & "2021"
            Case 2022
                Path = Path & "2022"
            Case 2023
                Path = Path & "2023"
            Case 2024
                Path = Path & "2024"
            Case 2025
                Path = Path & "2025"
            Case Else
                Path = Path & "Other"
        End Select
        ' The file name is year_name_nickname.T10 inside the chosen folder. Trim removes the
        ' padding left by the fixed-width name fields, so a 1985 team X with nickname Y becomes
        ' 1980-1989/1985_X_Y.T10.
        SerializeBinary(TeamF, Path & "/" & Format(TeamF.Team.Year, "") & "_" & Trim(TeamF.Team.Name) & "_" & _
                        Trim(TeamF.Team.Nickname) & ".T10")

        glGlobal.V9Msg.Refresh()
        glGlobal.V9Msg.Text = "Done"
        DoEvents()
    End Sub
    ''' <summary>
    ''' Converts a full season from the import folder for glGlobal.Year (college seasons use a
    ''' separate import root) and writes it into that year's season folder. The order matters.
    ''' Season options come first, because the Playoff flag they set decides whether conference and
    ''' division files are read. Schedule and teams must exist before players, stadiums and box
    ''' scores, which index into them. The season is reset, box scores are refreshed and the result
    ''' is saved last.
    ''' </summary>
    Public Sub LegacyLoad()
        mLegacyDir = glUserPath & "Import_V9\" & glGlobal.Year
        If glUserOpt.College = True Then
            mLegacyDir = glUserPath & "Import_V9C\" & glGlobal.Year
        End If

        ' The year folder and its Savegame, Boxscores and Stats sub-folders are created before
        ' anything is written into them, and the Savegame folder is passed to RemoveFiles before
        ' the new data is loaded.
        CreateDir(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year)
        CreateDir(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Savegame")
        CreateDir(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Boxscores")
        CreateDir(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Stats")

        RemoveFiles(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Savegame")

        glGlobal.V9Msg.Text = "Converting General Data"
        glGlobal.V9Msg.Refresh()
        ' LegacyLoadMisc replaces glSeasonOpt and glSeasonRules with new objects, so it must run
        ' before the Playoff test below and before anything that reads those options.
        LegacyLoadMisc()
        LegacyLoadSchedule()
        LegacyLoadTeams()

        ' Playoff-only seasons read no conference or division files. Each list instead gets its
        ' placeholder plus one blank entry at index 1.
        If glSeasonOpt.Playoff = False Then
            LegacyLoadConf()
            LegacyLoadDiv()
        Else
            glConfDB.Clear()
            glConfDB.Add(New c_ConfDB)
            glConfDB.Add(New c_ConfDB)
            glDivDB.Clear()
            glDivDB.Add(New c_DivDB)
            glDivDB.Add(New c_DivDB)
        End If

        glGlobal.V9Msg.Text = "Converting Players"
        glGlobal.V9Msg.Refresh()

        ' The player list restarts with only the index-0 placeholder, and the position loaders
        ' below fill it by merging.
        glPlayersDB.Clear()
        glPlayersDB.Add(New c_PlayersDB)

        LegacyLoadQB()
        LegacyLoadRB()
        LegacyLoadRec()
        LegacyLoadK()
        LegacyLoadP()
        LegacyLoadKR()
        LegacyLoadPR()
        LegacyLoadDef()
        ' Tie-break tables and the UID list are read after every player file has been merged.
        ' LegacyLoadUID also runs the UID cross-link and display steps itself.
        LegacyLoadTB()
        LegacyLoadUID()
        glGlobal.V9Msg.Text = "Converting Real Stats"
        glGlobal.V9Msg.Refresh()
        ' In season mode LegacyLoadRealStats computes player and team totals itself, so no
        ' separate totals call is needed here.
        LegacyLoadRealStats()
        Database_PV.SetPV(False)

        ' Only pro seasons take colours from the shared Pro_Colors.txt table. College teams keep
        ' the colours set from their own team records.
        If glUserOpt.College = False Then
            LegacyLoadColors()
        End If

        glGlobal.V9Msg.Text = "Converting Stadiums"
        glGlobal.V9Msg.Refresh()
        LegacyLoadStadiums()
        glGlobal.V9Msg.Text = "Converting Stadiums"
        glGlobal.V9Msg.Refresh()
        Legacy_LoadBox.LegacyLoadBoxScores()

        ' Builds only an ordering list over the schedule; glScheduleDB keeps the order in which
        ' games were read, which LegacyLoadStadiums and the schedule side files depend on.
        SetScheduleNumbers()

        glGlobal.V9Msg.Text = "Resetting Season"
        glGlobal.V9Msg.Refresh()
        ' ResetSeasonLegacy already saves once. The box scores are refreshed after that, and the
        ' save that follows makes the refreshed state the one left on disk.
        ResetSeasonLegacy()
        Refresh_BoxScores(True, False)

        glGlobal.V9Msg.Text = "Saving Season"
        glGlobal.V9Msg.Refresh()
        LoadSaveSeason(False, False)

        glGlobal.V9Msg.Text = "Done"
        DoEvents()
    End Sub
    ''' <summary>
    ''' Builds glScheduleNos, a list of schedule indexes in play order, without moving glScheduleDB.
    ''' Position 0 stays 0, and positions 1 to n start as 1 to n. A bubble sort then swaps
    ''' neighbouring entries until a full pass makes no swap. The sort keys are Week, then Year,
    ''' Month and Day, then day games before night games, then the AKA of the team in t(1) compared
    ''' as text. Example: if game 1 is week 2 and game 2 is week 1, the first pass gives 0,2,1, and
    ''' the second pass finds nothing to swap and ends.
    ''' </summary>
    Public Sub SetScheduleNumbers()
        Dim Sch As Boolean

        glScheduleNos.Clear()
        glScheduleNos.Add(0)
        For i = 1 To glScheduleDB.Count - 1
            glScheduleNos.Add(i)
        Next
        Sch = False
        ' Sch is set True at the start of each pass and cleared by any swap. With fewer than two
        ' games the inner loop never runs, and the Do loop ends after one pass.
        Do
            Sch = True
            For i = 1 To glScheduleDB.Count - 2
                Dim Crit As Boolean
                Crit = False
                If glScheduleDB(glScheduleNos(i)).Week > glScheduleDB(glScheduleNos(i + 1)).Week Then Crit = True
                If glScheduleDB(glScheduleNos(i)).Week = glScheduleDB(glScheduleNos(i + 1)).Week Then
                    If glScheduleDB(glScheduleNos(i)).Year > glScheduleDB(glScheduleNos(i + 1)).Year Then Crit = True
                    If glScheduleDB(glScheduleNos(i)).Year = glScheduleDB(glScheduleNos(i + 1)).Year Then
                        If glScheduleDB(glScheduleNos(i)).Month > glScheduleDB(glScheduleNos(i + 1)).Month Then Crit = True
                        If glScheduleDB(glScheduleNos(i)).Month = glScheduleDB(glScheduleNos(i + 1)).Month Then
                            If glScheduleDB(glScheduleNos(i)).Day > glScheduleDB(glScheduleNos(i + 1)).Day Then Crit = True
                            If glScheduleDB(glScheduleNos(i)).Day = glScheduleDB(glScheduleNos(i + 1)).Day Then
                                ' On the same date a night game is placed after a day game. Two
                                ' games with equal Night flags fall through to the team-name
                                ' comparison below.
                                If glScheduleDB(glScheduleNos(i)).Night = True And glScheduleDB(glScheduleNos(i + 1)).Night = False Then Crit = True
                                If glScheduleDB(glScheduleNos(i)).Night = glScheduleDB(glScheduleNos(i + 1)).Night Then
                                    If glTeamDB(glScheduleDB(glScheduleNos(i)).t(1)).AKA > glTeamDB(glScheduleDB(glScheduleNos(i + 1)).t(1)).AKA Then Crit = True
                                End If
                            End If
                        End If
                    End If
                End If
                ' Crit marks the pair as out of order. Games equal on every key are never swapped,
                ' so they keep the order they were read in.
                If Crit = True Then
                    Crit = False
                    Sch = False
                    Dim t As Integer
                    t = glScheduleNos(i)
                    glScheduleNos(i) = glScheduleNos(i + 1)
                    glScheduleNos(i + 1) = t
                End If
            Next
        Loop Until Sch = True
    End Sub
    ''' <summary>
    ''' Puts a freshly converted season into its starting state and saves it. The reset calls run in
    ''' a fixed sequence before the per-team key-defender pass. glGlobal.Team itself is the loop
    ''' counter, so it holds each team index in turn while GetKeyDef or GetKeyDefDraft is called,
    ''' and it is left at glTeamDB.Count after the loop.
    ''' </summary>
    Public Sub ResetSeasonLegacy()
        ResetMisc()
        ResetUID()
        ResetDef(True)
        ResetStandings()
        ResetSchedule(True)
        RecalcInjuries()
        ResetBest(False)
        ResetStats()
        For glGlobal.Team = 1 To glTeamDB.Count - 1
            If glTeamDB(glGlobal.Team).Draft = True Then
                GetKeyDefDraft(False, False, 0, True)
            Else
                GetKeyDef(False, 0)
            End If
        Next
        ' College seasons get a ranking table with dimensions 0..FreeTeams by 0..20. They also get
        ' a poll list set to 1, 2, ..., FreeTeams, so teams start ranked in index order, and index
        ' 0 is left at 0.
        If glUserOpt.College = True Then
            ReDim glCollPoll(glSeasonOpt.FreeTeams, 20)
            ReDim glPoll(glSeasonOpt.FreeTeams)
            For i = 1 To glSeasonOpt.FreeTeams
                glPoll(i) = i
            Next
        End If
        ' Standings masters are built only for regular seasons that are not drafting and have more
        ' than one free team. FreeTeams = 1 goes to the empty branch and builds none.
        If glSeasonOpt.Playoff = False And glGlobal.Drafting = False Then
            If glSeasonOpt.FreeTeams = 1 Then
            Else
                SetStandingsMaster()
                If glUserOpt.College = True Then
                    SetStandingsMasterC()
                End If
            End If
        End If
        LoadSaveSeason(False, False)
    End Sub
    Public Sub LegacyLoadColors()
        Dim fs As FileStream
        Dim DB As StreamReader
        Dim C() As String
        Dim f As Boolean

        For i = 1 To glTeamDB.Count - 1
            ' The file is reopened for every team, so each search starts again at the first line.
            fs = New FileStream(glPath & "data\Updates\Pro_Colors.txt", FileMode.Open, FileAccess.Read)
            DB = New StreamReader(fs)
            f = False
            Do
                ' Every line read must have at least four fields, or the name test raises an index
                ' error. A line that matches also needs fields up to index 9.
                C = Split(DB.ReadLine, ",")
                If C(2) = glTeamDB(i).Name And C(3) = glTeamDB(i).Nickname Then
                    If glTeamDB(i).Year >= Val(C(0)) Then
                        If glTeamDB(i).Year <= Val(C(1)) Or Val(C(1)) = 0 Then
                            glTeamDB(i).FColour(1) = Val(C(4))
                            glTeamDB(i).BColour(1) = Val(C(5))
                            glTeamDB(i).HColour(1) = Val(C(6))
                            glTeamDB(i).FColour(0) = Val(C(7))
                            glTeamDB(i).BColour(0) = Val(C(8))
                            glTeamDB(i).HColour(0) = Val(C(9))
                            f = True
                        End If
                    End If
                End If
            Loop Until DB.EndOfStream = True Or f = True
            DB.Close()
            fs.Close()
        Next i
    End Sub
    ''' <summary>
    ''' Converts a text list of weather profiles into the binary weather-profile data file. The
    ''' College flag adds a C suffix to both the source and target names. The list is rebuilt from a
    ''' placeholder at index 0, so earlier profiles are discarded. Input is read from the user
    ''' folder, and output goes to the program's Data folder.
    ''' </summary>
    Public Sub LegacyLoadWeatherProfiles(Optional College As Boolean = False)
        Dim C As String = ""
        If College = True Then
            C = "C"
        End If
        Dim fs As New FileStream(glUserPath & "Legacy_Weather" & C & ".txt", FileMode.Open)
        glWeatherProfilesP.Clear()
        glWeatherProfilesP.Add(New c_WeatherProfile)
        Dim DB As New StreamReader(fs)
        Dim Cnt As Integer
        Dim Str(0) As String
        Dim Y As Integer
        ' The first line gives the number of profile lines. A blank or non-numeric line gives 0,
        ' and only the placeholder is saved.
        Cnt = Val(DB.ReadLine)
        For i = 1 To Cnt
            glWeatherProfilesP.Add(New c_WeatherProfile)
            ' Each profile line is colon-separated: name, state, then twelve groups of twelve
            ' numbers, one group per month x from 1 to 12, in the order assigned below. Fields are
            ' taken from index 2 onward, so month 1 uses fields 2-13, month 2 uses 14-25 and month
            ' 12 uses 134-145. A line therefore needs 146 fields, and a shorter one raises an
            ' index error.
            Str = Split(DB.ReadLine, ":")
            With glWeatherProfilesP(glWeatherProfilesP.Count - 1)
                Y = 3
                .Name = Str(0)
                .State = Str(1)
                Y = 2
                For x = 1 To 12
                    .Wind(x) = Val(Str(Y))
                    Y = Y + 1
                    .Rain(x) = Val(Str(Y))
                    Y = Y + 1
                    .sNoW(x) = Val(Str(Y))
                    Y = Y + 1
                    .RainPct(x) = Val(Str(Y))
                    Y = Y + 1
                    .Wet(x) = Val(Str(Y))
                    Y = Y + 1
                    .Clear(x) = Val(Str(Y))
                    Y = Y + 1
                    .Cloudy(x) = Val(Str(Y))
                    Y = Y + 1
                    .Humidity(x) = Val(Str(Y))
                    Y = Y + 1
                    .MinTemp(x) = Val(Str(Y))
                    Y = Y + 1
                    .MaxTemp(x) = Val(Str(Y))
                    Y = Y + 1
                    .Hot(x) = Val(Str(Y))
                    Y = Y + 1
                    .Cold(x) = Val(Str(Y))
                    Y = Y + 1
                Next
            End With
        Next
        DB.Close()
        fs.Close()
        SerializeBinary(glWeatherProfilesP, glPath & "Data\Weatherprofiles" & C & ".dat")
    End Sub
    ''' <summary>
    ''' Rebuilds the standings list from the Legacy stats folder of the current season, reading
    ''' records until the end of the file. Each record is 66 bytes: a leading Int16 that is read and
    ''' dropped, then the fields below in fixed order, mostly Int16 plus one Single and two Int32
    ''' values. Records land from index 1 in file order, after the placeholder at index 0.
    ''' </summary>
    Public Sub LegacyLoadStandings()
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim i As Int32

        fs = New FileStream(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Legacy" & _
                            "\stats\standings.sat", FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)

        glStandingsDB.Clear()
        glStandingsDB.Add(New c_StandingsDB)
        ' PeekChar returns -1 only at the end of the stream. A file that ends partway through a
        ' record makes the next read raise an end-of-stream error, and nothing here catches it.
        Do Until DB.PeekChar = -1
            Dim S As c_StandingsDB
            S = New c_StandingsDB
            i = DB.ReadInt16
            With S
                .Team = DB.ReadInt16
                .Games = DB.ReadInt16
                .Conf = DB.ReadInt16
                .Div = DB.ReadInt16
                .W = DB.ReadInt16
                .L = DB.ReadInt16
                .t = DB.ReadInt16
                .Pct = DB.ReadSingle
                .PF = DB.ReadInt32
                .PA = DB.ReadInt32
                .HW = DB.ReadInt16
                .HT = DB.ReadInt16
                .HL = DB.ReadInt16
                .RW = DB.ReadInt16
                .RT = DB.ReadInt16
                .RL = DB.ReadInt16
                .CW(1) = DB.ReadInt16
                .CW(2) = DB.ReadInt16
                .cl(1) = DB.ReadInt16
                .cl(2) = DB.ReadInt16
                .CT(1) = DB.ReadInt16
                .CT(2) = DB.ReadInt16
                .dw = DB.ReadInt16
                .DL = DB.ReadInt16
                .DT = DB.ReadInt16
                .Streak = DB.ReadInt16
                .PFD = DB.ReadInt16
                .PAD = DB.ReadInt16
                ' Any nonzero stored value becomes True.
                .ConfOnly = CBool(DB.ReadInt16)
            End With
            glStandingsDB.Add(S)
        Loop
        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()

    End Sub
    ''' <summary>
    ''' Fills glTBDiv and glTBWC at indexes 0 to 20 from TBDiv.sat and TBWC.sat. Each file holds 21
    ''' Int16 values, 42 bytes. A missing file is skipped and its array keeps its earlier contents;
    ''' a file shorter than 42 bytes raises an end-of-stream error.
    ''' </summary>
    Public Sub LegacyLoadTB()
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim File As String
        Dim i As Int32

        File = mLegacyDir & "\TBDiv.sat"
        If IO.File.Exists(File) = True Then
            fs = New FileStream(File, FileMode.Open)
            DB = New BinaryReader(fs, System.Text.Encoding.ASCII)
            i = 0
            Do
                glTBDiv(i) = DB.ReadInt16
                i = i + 1
            Loop Until i > 20
            DB.Close()
            fs.Close()
        End If
        File = mLegacyDir & "\TBWC.sat"
        If IO.File.Exists(File) = True Then
            fs = New FileStream(File, FileMode.Open)
            DB = New BinaryReader(fs, System.Text.Encoding.ASCII)
            i = 0
            Do
                glTBWC(i) = DB.ReadInt16
                i = i + 1
            Loop Until i > 20
            DB.Close()
            fs.Close()
        End If
    End Sub
    ''' <summary>
    ''' Season mode (TeamN empty) reads stadiumcheck.sat; team mode reads TeamN_stad.tm6. Every
    ''' record is 210 bytes: a 50-char name, a 50-char city, an Int32 capacity, three Int16 values
    ''' and two more 50-char fields. The first record is read before the loop, so the loop counter
    ''' Teamcount numbers records from the second one. In season mode those numbers map first to
    ''' teams, then to schedule entries, then to the playoff stadium.
    ''' </summary>
    Public Sub LegacyLoadStadiums(Optional TeamN As String = "")
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim Teamcount As Int32
        Dim StadCount As Int32
        Dim Name As String
        Dim Temp2 As c_StadiumDB
        Dim t As Integer
        Dim TeamName As Int32
        Dim s As String

        Name = mLegacyDir & "\stadiumcheck.sat"
        If TeamN <> "" Then
            Name = mLegacyDir & "\" & TeamN & "_stad.tm6"
        End If
        fs = New FileStream(Name, FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)
        Teamcount = 0
        Temp2 = New c_StadiumDB
        ' Temp2 is one object reused for every record. After the loop it holds the last record
        ' read, or this first one when no other record follows.
        Temp2.Name = Trim(DB.ReadChars(50))
        Temp2.City = Trim(DB.ReadChars(50))
        Temp2.Capacity = DB.ReadInt32
        Temp2.Surface = DB.ReadInt16
        Temp2.Dome = DB.ReadInt16
        Temp2.Weather = DB.ReadInt16
        Temp2.Years = Trim(DB.ReadChars(50))
        Temp2.Team = Trim(DB.ReadChars(50))

        Do Until DB.PeekChar = -1
            Temp2.Name = Trim(DB.ReadChars(50))
            Temp2.City = Trim(DB.ReadChars(50))
            Temp2.Capacity = DB.ReadInt32
            Temp2.Surface = DB.ReadInt16
            Temp2.Dome = DB.ReadInt16
            Temp2.Weather = DB.ReadInt16
            Temp2.Years = Trim(DB.ReadChars(50))
            Temp2.Team = Trim(DB.ReadChars(50))
            ' Only season mode assigns stadiums. In team mode the loop just reads through the file
            ' so that Temp2 ends on its last record.
            If TeamN = "" Then
                Teamcount = Teamcount + 1

                ' A record counts as a usable stadium only when its name is not blank and its
                ' Weather value is nonzero. FindStadiumID then turns it into the stadium index
                ' that is stored.
                If Trim(Temp2.Name) <> "" And Temp2.Weather <> 0 Then
                    StadCount = FindStadiumID(Temp2)
                    ' Example: with glTeamDB.Count = 29 (28 teams) and glScheduleDB.Count = 257
                    ' (256 games), Teamcount 1 to 28 sets team stadiums. Teamcount 29 to 284 sets
                    ' games 1 to 256 through Teamcount - 29 + 1. Anything from 285 on sets
                    ' Playoff_Stadium, replacing the value LegacyLoadMisc read.
                    t = Teamcount
                    If t >= 1 AndAlso t <= glTeamDB.Count - 1 Then
                        glTeamDB(Teamcount).Stadium = StadCount
                    Else
                        If t >= glTeamDB.Count AndAlso t <= glTeamDB.Count - 1 + glScheduleDB.Count - 1 Then
                            glScheduleDB(Teamcount - glTeamDB.Count + 1).Stadium = StadCount
                        Else
                            glSeasonOpt.Playoff_Stadium = StadCount
                        End If
                    End If
                Else
                    ' An unusable record in a team slot produces a message asking the user to give
                    ' that team a stadium and convert again. In a game slot, the game falls back
                    ' to the stadium of its t(1) team.
                    TeamName = Teamcount
                    t = TeamName
                    If t >= 1 AndAlso t <= glTeamDB.Count - 1 Then
                        RooMessage("Stadium Issue", "Problem importing " & glTeamDB(Teamcount).AKA & " Stadium", _
                                    "You need to ensure this team has a stadium in V9 and then re-convert", 2, False)
                    Else
                        If t >= glTeamDB.Count AndAlso t <= glTeamDB.Count - 1 + glScheduleDB.Count - 1 Then
                            With glScheduleDB(Teamcount - glTeamDB.Count + 1)
                                s = glTeamDB(.t(0)).AKA & " at " & glTeamDB(.t(1)).AKA & _
                                    ", Week " & Format(.Week, "")
                                ' Team records come before game records, so the t(1) team's
                                ' stadium has already been assigned when this fallback runs. Games
                                ' with t(1) = 0 are skipped here and zeroed below.
                                If .t(1) > 0 Then
                                    .Stadium = glTeamDB(.t(1)).Stadium
                                End If
                            End With
                        End If
                    End If
                End If
            End If
        Loop
        ' Games whose t(1) is 0 get stadium 0 whatever the file said. This also runs in team mode,
        ' over whatever glScheduleDB holds.
        For i = 1 To glScheduleDB.Count - 1
            If glScheduleDB(i).t(1) = 0 Then
                glScheduleDB(i).Stadium = 0
            End If
        Next

        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()

        ' Season mode backs up and sorts the stadium list after every assignment. Team mode keeps
        ' only the last record read, for legacyLoadTeam to store.
        If TeamN = "" Then

            BackUPStadiums()

            SortStadiums(glUserOpt.College)
        Else
            mTeamStadium = New c_StadiumDB
            mTeamStadium = Temp2
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds glUIDDB from uid.sat, one 300-byte record per entry. A record has a dropped Int16,
    ''' four 20-char names, an 18-char position text and an Int16 team. It then has ten skipped
    ''' pairs of Int16, 21 skipped Int16 values, three skipped 20-char fields and four skipped Int16
    ''' values. After those come the MVP groups of three, with one more skipped Int16 between the ST
    ''' and PR groups, and finally DraftYear and DVCross. Skipped fields must still be read so the
    ''' fields after them line up.
    ''' </summary>
    Public Sub LegacyLoadUID()
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim t As Int16
        Dim s As String
        Dim i As Integer

        fs = New FileStream(mLegacyDir & "\uid.sat", FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)

        glUIDDB.Clear()
        glUIDDB.Add(New c_UIDDB)
        Do Until DB.PeekChar = -1
            Dim U As c_UIDDB
            U = New c_UIDDB

            t = DB.ReadInt16()
            U.sName = Trim(DB.ReadChars(20))
            U.cName = Trim(DB.ReadChars(20))
            U.Nickname = Trim(DB.ReadChars(20))
            U.Name = Trim(DB.ReadChars(20))
            U.Pos = Trim(DB.ReadChars(18))
            ' The team number is stored as text.
            U.Team = CStr(DB.ReadInt16())

            i = 0
            Do
                t = CInt(DB.ReadInt16())
                t = CInt(DB.ReadInt16())
                i = i + 1
            Loop Until i > 9

            i = 0
            Do
                t = CInt(DB.ReadInt16())
                i = i + 1
            Loop Until i > 20
            s = DB.ReadChars(20)
            s = DB.ReadChars(20)
            s = Trim(DB.ReadChars(20))
            t = CInt(DB.ReadInt16())
            t = CInt(DB.ReadInt16())
            t = CInt(DB.ReadInt16())
            t = CInt(DB.ReadInt16())
            U.MVP.SeasonO(0) = CInt(DB.ReadInt16())
            U.MVP.SeasonO(1) = CInt(DB.ReadInt16())
            U.MVP.SeasonO(2) = CInt(DB.ReadInt16())
            U.MVP.SeasonD(0) = CInt(DB.ReadInt16())
            U.MVP.SeasonD(1) = CInt(DB.ReadInt16())
            U.MVP.SeasonD(2) = CInt(DB.ReadInt16())
            U.MVP.SeasonST(0) = CInt(DB.ReadInt16())
            U.MVP.SeasonST(1) = CInt(DB.ReadInt16())
            U.MVP.SeasonST(2) = CInt(DB.ReadInt16())
            t = CInt(DB.ReadInt16())
            U.MVP.SeasonPR(0) = CInt(DB.ReadInt16())
            U.MVP.SeasonPR(1) = CInt(DB.ReadInt16())
            U.MVP.SeasonPR(2) = CInt(DB.ReadInt16())
            U.MVP.SeasonKR(0) = CInt(DB.ReadInt16())
            U.MVP.SeasonKR(1) = CInt(DB.ReadInt16())
            U.MVP.SeasonKR(2) = CInt(DB.ReadInt16())
            U.MVP.SeasonK(0) = CInt(DB.ReadInt16())
            U.MVP.SeasonK(1) = CInt(DB.ReadInt16())
            U.MVP.SeasonK(2) = CInt(DB.ReadInt16())
            U.MVP.SeasonOL(0) = CInt(DB.ReadInt16())
            U.MVP.SeasonOL(1) = CInt(DB.ReadInt16())
            U.MVP.SeasonOL(2) = CInt(DB.ReadInt16())
            U.DraftYear = CInt(DB.ReadInt16())
            U.DVCross = CInt(DB.ReadInt16())
            glUIDDB.Add(U)
        Loop
        ' The cross-link and display steps run once the whole list is loaded, before the file is
        ' closed.
        CrossUID()
        DisplayUID()
        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()
    End Sub
    ''' <summary>
    ''' Rebuilds glConfDB from conf.sat. Each record is 26 bytes: a dropped Int16, a 20-char name
    ''' and a 4-char short name. Entries land from index 1 in file order.
    ''' </summary>
    Public Sub LegacyLoadConf()
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim t As Int16
        fs = New FileStream(mLegacyDir & "\conf.sat", FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)
        glConfDB.Clear()
        glConfDB.Add(New c_ConfDB)
        Do Until DB.PeekChar = -1
            Dim C As c_ConfDB
            C = New c_ConfDB
            t = DB.ReadInt16()
            C.Name = Trim(DB.ReadChars(20))
            C.sName = Trim(DB.ReadChars(4))
            glConfDB.Add(C)
        Loop

        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()
    End Sub
    ''' <summary>
    ''' Rebuilds glDivDB from div.sat. Each record is 28 bytes: a dropped Int16, a 20-char name, a
    ''' 4-char short name and an Int16 conference number. Entries land from index 1 in file order.
    ''' </summary>
    Public Sub LegacyLoadDiv()
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim t As Int16
        fs = New FileStream(mLegacyDir & "\div.sat", FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)
        glDivDB.Clear()
        glDivDB.Add(New c_DivDB)
        Do Until DB.PeekChar = -1
            Dim D As c_DivDB
            D = New c_DivDB
            t = DB.ReadInt16()
            D.Name = Trim(DB.ReadChars(20))
            D.sName = Trim(DB.ReadChars(4))
            D.Conf = CInt(DB.ReadInt16())
            glDivDB.Add(D)
        Loop
        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()
    End Sub
    ''' <summary>
    ''' Returns the glPlayersDB index of an existing entry matching the player read into p, or
    ''' appends a blank entry and returns its index; the caller then copies p's fields into it.
    ''' Players with UID 0 match on cName, sName, DraftYear and Team, and others on UID and Team
    ''' only. Example: a player stored at index 7 with UID 120 and team 3 is found again when the
    ''' receiver file lists UID 120 and team 3, so both files' data merge into entry 7. The scan
    ''' starts at index 1, so the placeholder is never returned.
    ''' </summary>
    Public Function FindPID(ByVal p As c_PlayersDB)
        Dim PF As Integer

        PF = 0
        For i = 1 To glPlayersDB.Count - 1
            If p.UID = 0 Then
                ' A zero draft year is replaced by mTeamY before comparing. This changes p itself,
                ' and it happens only inside the loop, so when the list holds only the placeholder
                ' p keeps 0.
                If p.DraftYear = 0 Then p.DraftYear = mTeamY
                If p.cName = glPlayersDB(i).cName Then
                    If p.sName = glPlayersDB(i).sName Then
                        If p.DraftYear = glPlayersDB(i).DraftYear Then

                            If p.Team = glPlayersDB(i).Team Then
                                PF = i
                                Exit For
                            End If
                        End If
                    End If
                End If
            Else
                ' With a UID, names and draft year are not compared. The same UID under a
                ' different team gives a separate entry.
                If p.UID = glPlayersDB(i).UID Then
                    If p.Team = glPlayersDB(i).Team Then
                        PF = i
                        Exit For
                    End If
                End If
            End If

        Next
        ' No match gives a new blank entry at the end. Its id and fields are filled by the calling
        ' loader, not here.
        If PF = 0 Then
            glPlayersDB.Add(New c_PlayersDB)
            PF = glPlayersDB.Count - 1
        End If
        Return PF
    End Function
    ''' <summary>
    ''' Reads wr.sa6 (season) or TeamN_wr.tm6 (team) and merges each 178-byte record into
    ''' glPlayersDB through FindPID. Fields after the names are written straight into the merged
    ''' entry. Fields shared across position files, such as Age, InjRat and Injured, therefore end
    ''' up with the values of whichever file the entry point loads last.
    ''' </summary>
    Public Sub LegacyLoadRec(Optional TeamN As String = "")
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim File As String
        Dim p As Integer
        Dim t As Int16

        File = mLegacyDir & "\wr.sa6"
        If TeamN <> "" Then
            File = mLegacyDir & "\" & TeamN & "_wr.tm6"
        End If
        fs = New FileStream(File, FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)

        Do Until DB.PeekChar = -1
            Dim p1 As c_PlayersDB

            p1 = New c_PlayersDB
            ' Key fields here come as id, UID, Rec.Pos, Team. The running-back file uses a
            ' different order, so each loader's read sequence must follow its own file exactly.
            p1.id = DB.ReadInt16
            p1.UID = DB.ReadInt16
            p1.Rec.Pos = CInt(DB.ReadInt16())
            p1.Team = DB.ReadInt16
            Dim Pos As String
            ' The 20-char position text is read only to advance past it.
            Pos = Trim(DB.ReadChars(20))
            p1.sName = Trim(DB.ReadChars(20))
            p1.cName = Trim(DB.ReadChars(20))

            p = FindPID(p1)
            ' id is set to the list index, so an entry's id always equals its position. LegacyDB
            ' keeps the id the record had in this file.
            glPlayersDB(p).id = p
            glPlayersDB(p).LegacyDB(2) = p1.id
            glPlayersDB(p).UID = p1.UID
            glPlayersDB(p).Rec.Pos = p1.Rec.Pos
            glPlayersDB(p).Team = p1.Team
            glPlayersDB(p).sName = p1.sName
            glPlayersDB(p).cName = p1.cName

            glPlayersDB(p).Rec.CPG = DB.ReadInt16()
            glPlayersDB(p).Rec.CPGAdd = DB.ReadInt16()
            glPlayersDB(p).Rec.CPGS = DB.ReadInt16()
            glPlayersDB(p).Rec.PRR = DB.ReadInt16()
            glPlayersDB(p).Rec.PCRS = DB.ReadSingle()
            glPlayersDB(p).Rec.PCRL = DB.ReadSingle()
            glPlayersDB(p).Rec.Yds(0) = DB.ReadInt16()
            glPlayersDB(p).Rec.Yds(1) = DB.ReadInt16()
            glPlayersDB(p).Rec.LGR = DB.ReadInt16()
            glPlayersDB(p).Rec.EARRat = DB.ReadInt16()
            glPlayersDB(p).Rec.EARFreq = DB.ReadInt16()
            glPlayersDB(p).Rec.YDSPM = DB.ReadInt16()
            glPlayersDB(p).Rec.RZRat = DB.ReadInt16()
            glPlayersDB(p).Rec.RZPlus = DB.ReadInt16()
            glPlayersDB(p).InjRat = DB.ReadInt16()
            glPlayersDB(p).InjThisSeason = DB.ReadInt16()
            glPlayersDB(p).GIn = DB.ReadInt16()
            glPlayersDB(p).GOut = DB.ReadInt16()
            glPlayersDB(p).Age = DB.ReadInt16()
            glPlayersDB(p).Rec.DV = DB.ReadInt16()
            ' 21 injury values, indexes 0 to 20, replace whatever an earlier position file stored
            ' for this player.
            For i = 0 To 20
                glPlayersDB(p).Injured(i) = DB.ReadInt16()
            Next i
            glPlayersDB(p).DraftYear = DB.ReadInt16()
            For i = 1 To 6
                t = DB.ReadInt16()
            Next i
            ' The game count keeps the highest value seen across the player's position files.
            ' Example: 12 from the running-back file and 14 here leave 14, and 10 here would leave
            ' 12.
            t = DB.ReadInt16()
            If t > glPlayersDB(p).Games Then glPlayersDB(p).Games = t
            glPlayersDB(p).Rec.BaseCPG = DB.ReadInt16()
            glPlayersDB(p).Rec.BaseCPGAdd = DB.ReadInt16()
            glPlayersDB(p).Rec.EARPlus = DB.ReadInt16()
            ' A final unused Int16 ends the record, so the next one starts on its boundary.
            t = DB.ReadInt16()
        Loop
        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()
    End Sub
    ''' <summary>
    ''' Reads rb.sa6 or TeamN_rb.tm6. Key fields come as id, Team, UID, RB.Pos, unlike the receiver
    ''' file. Besides its own fields, each record fills several of the same Rec values LegacyLoadRec
    ''' fills. For a player present in both files the later loader wins, and both entry points call
    ''' this one before LegacyLoadRec.
    ''' </summary>
    Public Sub LegacyLoadRB(Optional TeamN As String = "")
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim File As String
        Dim p As Integer
        Dim t As Int16
        File = mLegacyDir & "\rb.sa6"
        If TeamN <> "" Then
            File = mLegacyDir & "\" & TeamN & "_rb.tm6"
        End If
        fs = New FileStream(File, FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)

        Do Until DB.PeekChar = -1
            Dim p1 As c_PlayersDB
            p1 = New c_PlayersDB
            p1.id = DB.ReadInt16
            p1.Team = DB.ReadInt16
            p1.UID = DB.ReadInt16
            p1.RB.Pos = CInt(DB.ReadInt16())
            Dim Pos As String
            Pos = Trim(DB.ReadChars(20))
            p1.sName = Trim(DB.ReadChars(20))
            p1.cName = Trim(DB.ReadChars(20))

            p = FindPID(p1)
            glPlayersDB(p).id = p
            glPlayersDB(p).LegacyDB(1) = p1.id
            glPlayersDB(p).UID = p1.UID
            glPlayersDB(p).RB.Pos = p1.RB.Pos
            glPlayersDB(p).Team = p1.Team
            glPlayersDB(p).sName = p1.sName
            glPlayersDB(p).cName = p1.cName
            glPlayersDB(p).RB.RPG = DB.ReadInt16()
            glPlayersDB(p).RB.RPGAdd = DB.ReadInt16()
            glPlayersDB(p).RB.RPGS = DB.ReadInt16()
            glPlayersDB(p).RB.Rat = DB.ReadSingle()
            glPlayersDB(p).RB.RatI = DB.ReadSingle()
            glPlayersDB(p).RB.RatO = DB.ReadSingle()
            glPlayersDB(p).RB.RatA = DB.ReadInt16()
            glPlayersDB(p).RB.BaseRatI = DB.ReadSingle()
            glPlayersDB(p).RB.BaseRatO = DB.ReadSingle()
            glPlayersDB(p).RB.BaseRat = DB.ReadSingle()
            glPlayersDB(p).RB.RatTD = DB.ReadInt16()
            glPlayersDB(p).RB.LGR = DB.ReadInt16()
            glPlayersDB(p).RB.LGRD = DB.ReadInt16()
            glPlayersDB(p).RB.WH = DB.ReadInt16()
            ' These receiving values share storage with the receiver loader's fields, so they are
            ' replaced if this player also appears in the receiver file.
            glPlayersDB(p).Rec.CPG = DB.ReadInt16()
            glPlayersDB(p).Rec.CPGAdd = DB.ReadInt16()
            glPlayersDB(p).Rec.CPGS = DB.ReadInt16()
            glPlayersDB(p).Rec.PRR = DB.ReadInt16()
            glPlayersDB(p).Rec.PCRS = DB.ReadSingle()
            glPlayersDB(p).Rec.PCRL = DB.ReadSingle()
            glPlayersDB(p).Rec.Yds(0) = DB.ReadInt16()
            glPlayersDB(p).Rec.Yds(1) = DB.ReadInt16()
            glPlayersDB(p).Rec.YDSPM = DB.ReadInt16()
            glPlayersDB(p).Rec.LGR = DB.ReadInt16()
            glPlayersDB(p).InjThisSeason = DB.ReadInt16()
            glPlayersDB(p).GOut = DB.ReadInt16()
            glPlayersDB(p).GIn = DB.ReadInt16()
            glPlayersDB(p).InjRat = DB.ReadInt16()
            glPlayersDB(p).Age = DB.ReadInt16()
            glPlayersDB(p).RB.DV = DB.ReadInt16()
            glPlayersDB(p).Rec.DV = DB.ReadInt16()
            For i = 0 To 20
                glPlayersDB(p).Injured(i) = DB.ReadInt16()
            Next i
            glPlayersDB(p).DraftYear = DB.ReadInt16()
            glPlayersDB(p).RB.Fumble = DB.ReadInt16()
            glPlayersDB(p).RB.OptionP = DB.ReadInt16()
            glPlayersDB(p).RB.OptionY = DB.ReadInt16()
            glPlayersDB(p).RB.OptionF = DB.ReadInt16()
            glPlayersDB(p).RB.Block = DB.ReadInt16()
            glPlayersDB(p).RB.FumbRat = DB.ReadInt16()

            ' As in the other loaders, the game count only ever rises here.
            t = DB.ReadInt16()
            If t > glPlayersDB(p).Games Then glPlayersDB(p).Games = t
            glPlayersDB(p).RB.BaseRPG = DB.ReadInt16()
            glPlayersDB(p).RB.BaseRPGAdd = DB.ReadInt16()
            glPlayersDB(p).Rec.BaseCPG = DB.ReadInt16()
            glPlayersDB(p).Rec.BaseCPGAdd = DB.ReadInt16()
            ' Two unused Int16 values close the record.
            t = DB.ReadInt16()
            t = DB.ReadInt16()
        Loop
        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()
    End Sub
    ''' <summary>
    ''' Reads kicker.sa6 or TeamN_k.tm6. Key fields are id, UID, Team and two more values, which are
    ''' copied to the merged entry together with the names before the rest of the record is read.
    ''' </summary>
    Public Sub LegacyLoadK(Optional TeamN As String = "")
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim File As String
        Dim p As Integer
        Dim t As Int16

        File = mLegacyDir & "\kicker.sa6"
        If TeamN <> "" Then
            File = mLegacyDir & "\" & TeamN & "_k.tm6"
        End If
        fs = New FileStream(File, FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)

        Do Until DB.PeekChar = -1
            Dim p1 As c_PlayersDB
            p1 = New c_PlayersDB
            p1.id = DB.ReadInt16
            p1.UID = DB.ReadInt16
            p1.Team = DB.ReadInt16
            p1.K.FG_Att = DB.ReadInt16
            p1.K.XP = DB.ReadInt16
            Dim Pos As String
            Pos = Trim(DB.ReadChars(20))
            p1.sName = Trim(DB.ReadChars(20))
            p1.cName = Trim(DB.ReadChars(20))

            p = FindPID(p1)
            glPlayersDB(p).id = p
            glPlayersDB(p).LegacyDB(3) = p1.id
            glPlayersDB(p).UID = p1.UID
            glPlayersDB(p).K.FG_Att = p1.K.FG_Att
            glPlayersDB(p).K.XP = p1.K.XP
            glPlayersDB(p).Team = p1.Team
            glPlayersDB(p).sName = p1.sName
            glPlayersDB(p).cName = p1.cName

            glPlayersDB(p).K.R30 = DB.ReadInt16()
            glPlayersDB(p).K.LNG = DB.ReadInt16
            glPlayersDB(p).K.TB = DB.ReadInt16
            glPlayersDB(p).K.KOR = CInt(DB.ReadInt16())
            glPlayersDB(p).Age = DB.ReadInt16
            glPlayersDB(p).GIn = DB.ReadInt16
            glPlayersDB(p).GOut = DB.ReadInt16
            ' AIRating becomes True for any nonzero stored value.
            glPlayersDB(p).K.AIRating = CBool(DB.ReadInt16())
            glPlayersDB(p).K.XP_Att = DB.ReadInt16()
            glPlayersDB(p).K.KO_Att = DB.ReadInt16()
            For i = 0 To 20
                glPlayersDB(p).Injured(i) = DB.ReadInt16()
            Next i
            glPlayersDB(p).InjRat = DB.ReadInt16()
            glPlayersDB(p).InjThisSeason = DB.ReadInt16()
            glPlayersDB(p).DraftYear = DB.ReadInt16()
            ' The first of these two values is dropped; only the second is compared with the
            ' stored game count.
            t = DB.ReadInt16()
            t = DB.ReadInt16()
            If t > glPlayersDB(p).Games Then glPlayersDB(p).Games = t
            glPlayersDB(p).K.BaseFG_Att = CInt(DB.ReadInt16())
            glPlayersDB(p).K.BaseKO_Att = CInt(DB.ReadInt16())
            glPlayersDB(p).K.BaseXP_Att = CInt(DB.ReadInt16())
            ' Two unused Int16 values close the record.
            t = DB.ReadInt16()
            t = DB.ReadInt16()
        Loop
        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()
    End Sub
    ''' <summary>
    ''' Reads punter.sa6 or TeamN_p.tm6. The key fields are id, UID and Team, then the position text
    ''' and the names, as in the return files.
    ''' </summary>
    Public Sub LegacyLoadP(Optional TeamN As String = "")
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim File As String
        Dim p As Integer
        Dim t As Int16

        File = mLegacyDir & "\punter.sa6"
        If TeamN <> "" Then
            File = mLegacyDir & "\" & TeamN & "_p.tm6"
        End If
        fs = New FileStream(File, FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)

        Do Until DB.PeekChar = -1
            Dim p1 As c_PlayersDB
            p1 = New c_PlayersDB
            p1.id = DB.ReadInt16
            p1.UID = DB.ReadInt16
            p1.Team = DB.ReadInt16
            Dim Pos As String
            Pos = Trim(DB.ReadChars(20))
            p1.sName = Trim(DB.ReadChars(20))
            p1.cName = Trim(DB.ReadChars(20))

            p = FindPID(p1)
            glPlayersDB(p).id = p
            glPlayersDB(p).LegacyDB(4) = p1.id
            glPlayersDB(p).UID = p1.UID
            glPlayersDB(p).Team = p1.Team
            glPlayersDB(p).sName = p1.sName
            glPlayersDB(p).cName = p1.cName
            glPlayersDB(p).P.Rating = DB.ReadInt16()
            glPlayersDB(p).P.LG = DB.ReadInt16
            glPlayersDB(p).P.Blk = DB.ReadInt16
            glPlayersDB(p).P.FakeRat = DB.ReadInt16
            glPlayersDB(p).P.FakeFreq = DB.ReadInt16
            glPlayersDB(p).P.P_Att = CInt(DB.ReadInt16())
            glPlayersDB(p).Age = DB.ReadInt16()
            glPlayersDB(p).InjRat = DB.ReadInt16()
            glPlayersDB(p).GIn = DB.ReadInt16
            glPlayersDB(p).GOut = DB.ReadInt16
            glPlayersDB(p).P.AIRating = CBool(DB.ReadInt16())
            For i = 0 To 20
                glPlayersDB(p).Injured(i) = DB.ReadInt16
            Next i
            glPlayersDB(p).InjThisSeason = DB.ReadInt16
            glPlayersDB(p).DraftYear = DB.ReadInt16
            ' The punter record has an unused Int16 on each side of P.PR, and the second one after
            ' it is the game count.
            t = DB.ReadInt16
            glPlayersDB(p).P.PR = DB.ReadInt16
            t = DB.ReadInt16
            If t > glPlayersDB(p).Games Then glPlayersDB(p).Games = t
            glPlayersDB(p).P.BaseP_Att = CInt(DB.ReadInt16())
            ' Three unused Int16 values close the record.
            t = DB.ReadInt16
            t = DB.ReadInt16
            t = DB.ReadInt16
        Loop
        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()
    End Sub
    ''' <summary>
    ''' Reads KR.sa6 or TeamN_KR.tm6, keyed by id, UID and Team like the punter file.
    ''' </summary>
    Public Sub LegacyLoadKR(Optional TeamN As String = "")
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim File As String
        Dim p As Integer
        Dim t As Int16
        File = mLegacyDir & "\KR.sa6"
        If TeamN <> "" Then
            File = mLegacyDir & "\" & TeamN & "_KR.tm6"
        End If
        fs = New FileStream(File, FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)

        Do Until DB.PeekChar = -1
            Dim p1 As c_PlayersDB
            p1 = New c_PlayersDB
            p1.id = DB.ReadInt16
            p1.UID = DB.ReadInt16
            p1.Team = DB.ReadInt16
            Dim Pos As String
            Pos = Trim(DB.ReadChars(20))
            p1.sName = Trim(DB.ReadChars(20))
            p1.cName = Trim(DB.ReadChars(20))

            p = FindPID(p1)
            glPlayersDB(p).id = p
            glPlayersDB(p).LegacyDB(5) = p1.id
            glPlayersDB(p).UID = p1.UID
            glPlayersDB(p).Team = p1.Team
            glPlayersDB(p).sName = p1.sName
            glPlayersDB(p).cName = p1.cName

            ' One unused Int16 follows the names before the return values start.
            t = CInt(DB.ReadInt16())

            glPlayersDB(p).KR.Rat = DB.ReadInt16()
            glPlayersDB(p).KR.TD = DB.ReadInt16
            glPlayersDB(p).KR.LGR = DB.ReadInt16
            glPlayersDB(p).KR.LGRD = DB.ReadInt16
            glPlayersDB(p).KR.KR_Att = CInt(DB.ReadInt16())
            glPlayersDB(p).InjRat = DB.ReadInt16()
            glPlayersDB(p).Age = DB.ReadInt16
            glPlayersDB(p).GIn = DB.ReadInt16
            glPlayersDB(p).GOut = DB.ReadInt16
            glPlayersDB(p).KR.AIRating = CBool(DB.ReadInt16())
            For i = 0 To 20
                glPlayersDB(p).Injured(i) = DB.ReadInt16
            Next i
            glPlayersDB(p).InjThisSeason = DB.ReadInt16
            glPlayersDB(p).DraftYear = DB.ReadInt16
            ' The first value is dropped, and the second is the game count compared below.
            t = DB.ReadInt16
            t = DB.ReadInt16
            If t > glPlayersDB(p).Games Then glPlayersDB(p).Games = t
            glPlayersDB(p).KR.BaseKR_Att = CInt(DB.ReadInt16())
            t = DB.ReadInt16
            t = DB.ReadInt16
            t = DB.ReadInt16
        Loop
        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()
    End Sub
    ''' <summary>
    ''' Rebuilds glDefDB from def.sa6 or TeamN_def.tm6. Unlike the offensive loaders, defensive
    ''' entries are not merged through FindPID but appended, one per kept record. Each kept entry is
    ''' linked at once to its offensive player by CrossSkill, so the offensive loaders must run
    ''' first.
    ''' </summary>
    Public Sub LegacyLoadDef(Optional TeamN As String = "")
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim File As String
        Dim t As Int16

        File = mLegacyDir & "\def.sa6"
        If TeamN <> "" Then
            File = mLegacyDir & "\" & TeamN & "_def.tm6"
        End If
        fs = New FileStream(File, FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)

        glDefDB.Clear()
        glDefDB.Add(New c_PlayersDefDB)
        Do Until DB.PeekChar = -1
            Dim D1 As c_PlayersDefDB
            D1 = New c_PlayersDefDB
            D1.id = CInt(DB.ReadInt16())
            D1.UID = CInt(DB.ReadInt16())
            D1.Team = CInt(DB.ReadInt16())
            Dim Pos As String
            Pos = Trim(DB.ReadChars(20))
            D1.sName = Trim(DB.ReadChars(20))
            D1.cName = Trim(DB.ReadChars(20))
            D1.Def.Starter(0) = CInt(DB.ReadInt16())
            D1.Def.Starter(1) = CInt(DB.ReadInt16())
            D1.Age = DB.ReadInt16()
            D1.GIn = DB.ReadInt16
            D1.GOut = DB.ReadInt16
            D1.Def.AIRating = CInt(DB.ReadInt16())
            D1.InjRat = DB.ReadInt16()
            D1.Def.IntNum = DB.ReadInt16
            D1.Def.SackNum = DB.ReadInt16
            D1.Def.IntRat = CInt(DB.ReadInt16())
            D1.Def.Star(0) = DB.ReadInt16()
            D1.Def.Star(1) = DB.ReadInt16()
            D1.Def.OffPos = CInt(DB.ReadInt16())
            D1.Def.DefPos = CInt(DB.ReadInt16())
            ' Positions above these limits are reset to 0 before the keep test below.
            If D1.Def.DefPos > 25 Then D1.Def.DefPos = 0
            If D1.Def.OffPos > 14 Then D1.Def.OffPos = 0
            D1.Def.RunOff = CInt(DB.ReadInt16())
            D1.Def.RunDef = CInt(DB.ReadInt16())
            D1.Def.PCDef = CInt(DB.ReadInt16())
            D1.Def.MPCDef = CInt(DB.ReadInt16())
            D1.Def.LPCDef = CInt(DB.ReadInt16())
            D1.Def.IntDef = CInt(DB.ReadInt16())
            D1.Def.SackDef = CInt(DB.ReadInt16())
            D1.Def.PROff = CInt(DB.ReadInt16())

            D1.InjThisSeason = DB.ReadInt16()
            For i = 0 To 20
                D1.Injured(i) = DB.ReadInt16
            Next i
            D1.Def.KeyOff = CBool(DB.ReadInt16())
            D1.DraftYear = DB.ReadInt16()
            ' Eight KeyPos values, indexes 0 to 7.
            For i = 0 To 7
                D1.Def.KeyPos(i) = CInt(DB.ReadInt16())
            Next i
            ' Two unused values precede Games and SOS, and three more close the record.
            t = DB.ReadInt16
            t = DB.ReadInt16
            D1.Games = DB.ReadInt16
            D1.SOS = DB.ReadInt16
            t = DB.ReadInt16
            t = DB.ReadInt16
            t = DB.ReadInt16

            ' A record is kept only when DefPos or OffPos is above 0 after clamping. Example:
            ' DefPos 30 with OffPos 3 is kept with OffPos 3 only, while DefPos 30 with OffPos 0 is
            ' dropped.
            If D1.Def.DefPos > 0 Or D1.Def.OffPos > 0 Then
                glDefDB.Add(D1)
                glDefDB(glDefDB.Count - 1).CrossSkill = CrossSkill(glDefDB.Count - 1, False)
            End If
        Loop
        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()
    End Sub
    ''' <summary>
    ''' Finds the first glPlayersDB entry matching defensive entry DefID, records DefID in that
    ''' player's CrossDef and returns the player's index. It returns 0 when nothing matches, and no
    ''' CrossDef changes then. In draft mode (the bDraft argument or the season's Draft option) the
    ''' match is on both names and DraftYear; otherwise it is on UID and Team. glDefDB(DefID) must
    ''' already exist.
    ''' </summary>
    Public Function CrossSkill(ByVal DefID As Integer, Optional ByVal bDraft As Boolean = False)
        Dim p As Int16

        p = 0
        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If bDraft = True Or glSeasonOpt.Draft = True Then
                    If glDefDB(DefID).sName = glPlayersDB(i).sName And glDefDB(DefID).cName = glPlayersDB(i).cName Then
                        If glDefDB(DefID).DraftYear = glPlayersDB(i).DraftYear Then
                            glPlayersDB(i).CrossDef = DefID
                            p = i
                            Exit For
                        End If
                    End If
                Else
                    ' Outside draft mode, two players sharing a UID on different teams are told
                    ' apart by Team.
                    If glDefDB(DefID).UID = glPlayersDB(i).UID Then
                        If glDefDB(DefID).Team = glPlayersDB(i).Team Then
                            glPlayersDB(i).CrossDef = DefID
                            p = i
                            Exit For
                        End If
                    End If

                End If
            End With
        Next i
        Return p
    End Function
    ''' <summary>
    ''' Reads PR.sa6 or TeamN_PR.tm6. The layout follows the kick-return file, with an extra fc
    ''' value after the unused Int16 that follows the names.
    ''' </summary>
    Public Sub LegacyLoadPR(Optional ByVal teamN As String = "")
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim File As String
        Dim p As Integer
        Dim t As Int16
        File = mLegacyDir & "\PR.sa6"
        If teamN <> "" Then
            File = mLegacyDir & "\" & teamN & "_PR.tm6"
        End If
        fs = New FileStream(File, FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)

        Do Until DB.PeekChar = -1
            Dim p1 As c_PlayersDB
            p1 = New c_PlayersDB
            p1.id = DB.ReadInt16
            p1.UID = DB.ReadInt16
            p1.Team = DB.ReadInt16
            Dim Pos As String
            Pos = Trim(DB.ReadChars(20))
            p1.sName = Trim(DB.ReadChars(20))
            p1.cName = Trim(DB.ReadChars(20))

            p = FindPID(p1)
            glPlayersDB(p).id = p
            glPlayersDB(p).LegacyDB(5) = p1.id
            glPlayersDB(p).UID = p1.UID
            glPlayersDB(p).Team = p1.Team
            glPlayersDB(p).sName = p1.sName
            glPlayersDB(p).cName = p1.cName

            t = CInt(DB.ReadInt16())
            glPlayersDB(p).PR.fc = DB.ReadInt16()
            glPlayersDB(p).PR.Rat = DB.ReadInt16()
            glPlayersDB(p).PR.TD = DB.ReadInt16
            glPlayersDB(p).PR.LGR = DB.ReadInt16
            glPlayersDB(p).PR.LGRD = DB.ReadInt16
            glPlayersDB(p).PR.PR_Att = CInt(DB.ReadInt16())
            glPlayersDB(p).InjRat = DB.ReadInt16()
            glPlayersDB(p).Age = DB.ReadInt16
            glPlayersDB(p).GIn = DB.ReadInt16
            glPlayersDB(p).GOut = DB.ReadInt16
            glPlayersDB(p).PR.AIRating = CBool(DB.ReadInt16())
            For i = 0 To 20
                glPlayersDB(p).Injured(i) = DB.ReadInt16
            Next i
            glPlayersDB(p).InjThisSeason = DB.ReadInt16
            glPlayersDB(p).DraftYear = DB.ReadInt16
            t = DB.ReadInt16
            t = DB.ReadInt16
            If t > glPlayersDB(p).Games Then glPlayersDB(p).Games = t
            glPlayersDB(p).PR.BasePR_Att = CInt(DB.ReadInt16())
            t = DB.ReadInt16
            t = DB.ReadInt16
            t = DB.ReadInt16
        Loop
        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()
    End Sub
    ''' <summary>
    ''' Adds real-world statistics to teams and players. Team mode reads one file, TeamN_realS.tm6;
    ''' season mode reads RealStats\Year_Name_Nickname.sat for each team and skips teams whose file
    ''' is missing. Each file holds 91 offensive Singles, 91 defensive Singles, then player blocks
    ''' until the end. glTeamDB(0) gathers a league total across all files.
    ''' </summary>
    Public Sub LegacyLoadRealStats(Optional TeamN As String = "")
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim File As String
        Dim stat As Single
        Dim i As Int32
        File = ""
        If TeamN <> "" Then
            File = mLegacyDir & "\" & TeamN & "_realS.tm6"
        End If
        For tm = 1 To glTeamDB.Count - 1
            If TeamN = "" Then
                File = mLegacyDir & "\RealStats\" & Trim(glTeamDB(tm).Year) & "_" & Trim(glTeamDB(tm).Name) & "_" & _
                    Trim(glTeamDB(tm).Nickname) & ".sat"
            End If
            If IO.File.Exists(File) = True Then
                fs = New FileStream(File, FileMode.Open)
                DB = New BinaryReader(fs, System.Text.Encoding.ASCII)
                Try
                    i = 0
                    Do
                        stat = DB.ReadSingle
                        Select Case i
                            ' Indexes 46 to 51 keep the larger value instead of a sum. Example: if
                            ' team 3 holds 12 at index 46 and the file gives 15, both team 3 and
                            ' the total in glTeamDB(0) become 15 unless the total is already
                            ' higher. A value of 7 at index 10 is stored for team 3 and added to
                            ' glTeamDB(0).
                            Case 46 To 51
                                If stat > glTeamDB(tm).StatsO(i) Then glTeamDB(tm).StatsO(i) = stat
                                If stat > glTeamDB(0).StatsO(i) Then glTeamDB(0).StatsO(i) = stat
                            Case Else
                                glTeamDB(tm).StatsO(i) = stat
                                glTeamDB(0).StatsO(i) += stat
                        End Select
                        i = i + 1
                    Loop Until i > 90
                    i = 0
                    Do
                        stat = DB.ReadSingle
                        Select Case i
                            Case 46 To 51
                                If stat > glTeamDB(0).StatsD(i) Then glTeamDB(0).StatsD(i) = stat
                                If stat > glTeamDB(tm).StatsD(i) Then glTeamDB(tm).StatsD(i) = stat
                            Case Else
                                glTeamDB(0).StatsD(i) += stat
                                glTeamDB(tm).StatsD(i) = stat
                        End Select
                        i = i + 1
                    Loop Until i > 90
                    ' Each player block is 324 bytes: two 20-char names followed by 71 Singles at
                    ' indexes 0 to 70.
                    Do Until DB.PeekChar = -1
                        Dim P As String
                        Dim QB(70) As Single
                        P = Trim(DB.ReadChars(20))
                        Dim P2 As String
                        P2 = Trim(DB.ReadChars(20))
                        i = 0
                        Do
                            QB(i) = DB.ReadSingle
                            i = i + 1
                        Loop Until i > 70
                        ' Index 57 is replaced with QB(33) * (QB(40) - QB(39)) / 10. Example:
                        ' QB(33) = 40, QB(40) = 450 and QB(39) = 420 give 1800 - 1680 = 120.
                        If QB(33) > 0 Then
                            Dim SBD As Single
                            Dim SBA As Single
                            SBD = (QB(40) / 10 * QB(33))
                            SBA = (QB(39) / 10 * QB(33))
                            QB(57) = SBD - SBA
                        End If
                        ' Names are matched without regard to case and only within team tm. A
                        ' match copies indexes 1 to 70 into RealStatsT and adds them into
                        ' RealStatsS, and index 0 is not stored. The defensive list is checked as
                        ' well, so one block can feed both lists.
                        For j = 1 To glPlayersDB.Count - 1
                            With glPlayersDB(j)
                                If .Team = tm Then
                                    If LCase(.sName) = LCase(P) Then
                                        If LCase(.cName) = LCase(P2) Then
                                            For i = 1 To 70
                                                .RealStatsT(i) = QB(i)
                                                .RealStatsS(i) += QB(i)
                                            Next
                                        End If
                                    End If
                                End If

                            End With
                        Next j
                        For j = 1 To glDefDB.Count - 1
                            With glDefDB(j)
                                If .Team = tm Then
                                    If LCase(.sName) = LCase(P) Then
                                        If LCase(.cName) = LCase(P2) Then
                                            For i = 1 To 70
                                                .RealStatsT(i) = QB(i)
                                                .RealStatsS(i) += QB(i)
                                            Next
                                        End If
                                    End If
                                End If

                            End With

                        Next

                    Loop
                Catch
                    ' Any read error abandons the rest of this team's file and shows a message
                    ' naming the team. Values already applied from the file are kept, and the file
                    ' is still closed below.
                    RooMessage("REAL STATS ERROR", "Error Importing " & glTeamDB(tm).AKA, "", 2, False)
                End Try
                DB.Close()
                fs.Close()
                DB.Dispose()
                fs.Dispose()
            End If

        Next
        ' A defensive entry with nothing at index 46 but a positive SackNum takes SackNum there.
        For i = 1 To glDefDB.Count - 1
            If glDefDB(i).RealStatsT(46) = 0 And glDefDB(i).Def.SackNum > 0 Then
                glDefDB(i).RealStatsT(46) = glDefDB(i).Def.SackNum
            End If
        Next

        ' Team mode leaves totals to the caller, which runs them once all data is loaded.
        If TeamN = "" Then
            SetPlayerRealStatsTotals()
            SetTeamRealStatsTotals()
        End If
    End Sub
    Public Sub FixRealStats()
        SetTeamRealStatsTotals()
    End Sub
    ''' <summary>
    ''' Derives team rates from the raw real stats of every team, including the league total at
    ''' index 0, and skips draft teams. SetRealTotals runs twice with the two sides swapped, so each
    ''' side can draw on the other. The second call sees offensive values the first call has just
    ''' updated. The offensive maxima at indexes 46 to 51 are then raised from the players, and
    ''' index 55 is recomputed with the players' index 57 taken out.
    ''' </summary>
    Public Sub SetTeamRealStatsTotals()
        For i = 0 To glTeamDB.Count - 1
            With glTeamDB(i)
                If .Draft = False Then
                    SetRealTotals(.StatsO, .StatsD)
                    SetRealTotals(.StatsD, .StatsO)
                    Dim Yds As Int32
                    Yds = 0
                    For j = 1 To glPlayersDB.Count - 1
                        With glPlayersDB(j)
                            ' Team 0 takes every player, so its maxima and yardage cover the whole
                            ' league.
                            If .Team = i Or i = 0 Then
                                ' Yds is Int32, so each addition is rounded to a whole number
                                ' before being stored.
                                Yds += .RealStatsT(57)
                                If .RealStatsT(16) > glTeamDB(i).StatsO(46) Then glTeamDB(i).StatsO(46) = .RealStatsT(16)
                                If .RealStatsT(21) > glTeamDB(i).StatsO(47) Then glTeamDB(i).StatsO(47) = .RealStatsT(21)
                                If .RealStatsT(35) > glTeamDB(i).StatsO(48) Then glTeamDB(i).StatsO(48) = .RealStatsT(35)
                                If .RealStatsT(41) > glTeamDB(i).StatsO(49) Then glTeamDB(i).StatsO(49) = .RealStatsT(41)
                                If .RealStatsT(31) > glTeamDB(i).StatsO(50) Then glTeamDB(i).StatsO(50) = .RealStatsT(31)
                                If .RealStatsT(26) > glTeamDB(i).StatsO(51) Then glTeamDB(i).StatsO(51) = .RealStatsT(26)
                            End If
                        End With
                    Next
                    ' This replaces the index 55 value SetRealTotals just set. Example: StatsO(29)
                    ' = 2000, Yds = 120, StatsO(28) = 450 and StatsO(31) = 20 give 1880 / 470 = 4.
                    If glTeamDB(i).StatsO(28) > 0 Then glTeamDB(i).StatsO(55) = (glTeamDB(i).StatsO(29) - Yds) / _
                        (glTeamDB(i).StatsO(28) + glTeamDB(i).StatsO(31))


                End If
            End With
        Next

    End Sub
    ''' <summary>
    ''' Derives rate, per-game and mirrored figures for one side's real stats, Stats, using the
    ''' other side, StatsD. Only Stats is written, and the indexes are fixed positions shared with
    ''' the loaders above.
    ''' </summary>
    Public Sub SetRealTotals(ByRef Stats() As Single, ByVal StatsD() As Single)
        Dim temp(4) As Single
        Dim gms As Integer

        Stats(2) = Stats(10) + Stats(16)
        Stats(7) = Stats(4) + Stats(5) + Stats(6)
        '---- CPG
        gms = Stats(60)
        ' gms is taken from index 60 before index 60 is recomputed below, so the per-game figures
        ' divide by the game count stored before this call (the larger of both sides).
        If StatsD(60) > gms Then gms = StatsD(60)

        ' The passer-rating style value at index 41 is computed only when index 8 is above 0, so a
        ' side with 0 there keeps its old value.
        If Stats(8) > 0 Then
            'Y/A
            Stats(40) = Stats(9) / Stats(8)
            If glUserOpt.College = True Then
                ' For College
                temp(1) = Stats(9) / Stats(8) * 100
                temp(4) = Stats(10) / Stats(8)
                temp(2) = Stats(11) / Stats(8) * 100
                temp(3) = Stats(14) * 100 / Stats(8)

                ' College form: one term plus 3.3, minus 2 and plus 8.4 times the others,
                ' unclamped. Example: 65, 5, 2 and 8 for temp(1), temp(2), temp(3) and temp(4)
                ' give 65 + 16.5 - 4 + 67.2 = 144.7.
                Stats(41) = CSng(Math.Round(temp(1) + temp(2) * 3.3 - 2 * temp(3) + 8.4 * temp(4), 1))
            Else
                ' Pro form: four terms, each clamped to 0 to 2.375, summed, divided by 6 and
                ' multiplied by 100.
                temp(1) = (Stats(9) / Stats(8) * 100 - 30) * 0.05
                If temp(1) < 0 Then temp(1) = 0
                If temp(1) > 2.375 Then temp(1) = 2.375

                temp(2) = (Stats(10) / Stats(8) - 3) * 0.25
                If temp(2) < 0 Then temp(2) = 0
                If temp(2) > 2.375 Then temp(2) = 2.375

                temp(3) = Stats(11) / Stats(8) * 100 * 0.2
                If temp(3) < 0 Then temp(3) = 0
                If temp(3) > 2.375 Then temp(3) = 2.375

                temp(4) = 2.375 - Stats(14) * 100 / Stats(8) * 0.25
                If temp(4) < 0 Then temp(4) = 0
                If temp(4) > 2.375 Then temp(4) = 2.375

                ' Example: terms of 1.75, 1.25, 1.0 and 1.875 sum to 5.875, and 5.875 / 6 * 100 =
                ' 97.916..., which rounds to 97.9.
                Stats(41) = CSng(Math.Round(((temp(1) + temp(2) + temp(3) + temp(4))) / 6 * 100, 1))
            End If

        End If
        ' A Single used as a condition is True for any nonzero value, negative ones included, so
        ' these divisions are skipped only at exactly 0.
        If Stats(15) Then
            'Avg Rec
            Stats(42) = Stats(16) / Stats(15)
        End If
        If Stats(8) Then
            'Catch/Att
            Stats(43) = Stats(10) / Stats(8)
        End If
        If Stats(36) Then
            'Rating
            Stats(52) = Stats(35) / Stats(36)
        End If
        If Stats(34) Then
            Stats(53) = Stats(33) / Stats(34)
        End If
        'Adj
        Stats(54) = Stats(3) - Stats(11) - Stats(17)
        ' Index 55 here subtracts the other side's index 23. For team totals
        ' SetTeamRealStatsTotals overwrites it afterwards with a player-based figure.
        If Stats(28) Then
            Stats(55) = (Stats(29) - StatsD(23)) / Stats(28)
            Stats(56) = (Stats(29) / Stats(28))
        End If
        If Stats(25) Then
            Stats(57) = Stats(26) / Stats(25)
        End If
        If Stats(22) Then
            Stats(58) = Stats(23) / Stats(22)
        End If

        ' College stats do not subtract index 13 at index 59 or index 65, and they leave index 12
        ' out of index 62.
        If glUserOpt.College = True Then
            Stats(59) = Stats(2)
        Else
            Stats(59) = Stats(2) - Stats(13)
        End If

        Stats(60) = Stats(37) + Stats(38) + Stats(39)
        If Stats(60) = 0 Then Stats(60) = StatsD(37) + StatsD(38) + StatsD(39) 'needed for TD stats when on defense
        ' Example: 10, 3 and 2 at indexes 37, 38 and 39 give 15 games, and index 67 becomes (10 +
        ' 1) / gms.
        If Stats(60) > 0 Then
            Stats(61) = Stats(59) / gms
            Stats(64) = Stats(16) / gms
            Stats(66) = Stats(65) / gms
            Stats(68) = Stats(7) / gms
            Stats(69) = Stats(15) / gms
            Stats(70) = Stats(10) / gms
            Stats(71) = Stats(1) / gms
            Stats(67) = (Stats(37) + (Stats(39) / 2)) / gms
        End If
        If glUserOpt.College = True Then
            Stats(62) = (Stats(8) + Stats(15))
        Else
            Stats(62) = (Stats(8) + Stats(12) + Stats(15))
        End If
        If Stats(62) > 0 Then
            Stats(63) = Stats(59) / Stats(62)
        End If
        If glUserOpt.College = True Then
            Stats(65) = Stats(10)
        Else
            Stats(65) = Stats(10) - Stats(13)
        End If
        If Stats(9) > 0 Then Stats(72) = Stats(10) / Stats(9)

        ' Indexes 73 to 79, 44 and 45 copy or combine values from both sides, so both calls in
        ' SetTeamRealStatsTotals are needed for either side to be complete.
        Stats(73) = StatsD(21) + StatsD(14) 'RshTD
        Stats(74) = Stats(21) + Stats(14) 'RshTD
        Stats(75) = Stats(73) - Stats(74) 'RshTD

        Stats(76) = StatsD(14)
        Stats(77) = StatsD(21)
        Stats(78) = Stats(14)
        Stats(79) = Stats(21)

        Stats(44) = StatsD(14)
        Stats(45) = StatsD(12)

    End Sub
    ''' <summary>
    ''' For college seasons only, recomputes index 11 of both the season and team real-stat arrays
    ''' of every player with the college formula. Arrays with 0 at index 2 are left unchanged. Pro
    ''' seasons are not touched.
    ''' </summary>
    Public Sub SetPlayerRealStatsTotalsQBR()
        Dim j As Integer
        Dim b As Integer
        Dim e As Integer

        b = 1
        e = glPlayersDB.Count - 1
        If glUserOpt.College = True Then
            For j = b To e
                With glPlayersDB(j)
                    If .RealStatsS(2) > 0 Then
                        ' For College
                        Dim temp(4) As Single
                        temp(1) = .RealStatsS(3) / .RealStatsS(2) * 100
                        temp(4) = .RealStatsS(5) / .RealStatsS(2)
                        temp(2) = .RealStatsS(7) / .RealStatsS(2) * 100
                        temp(3) = .RealStatsS(8) * 100 / .RealStatsS(2)

                        .RealStatsS(11) = CSng(Math.Round(temp(1) + temp(2) * 3.3 - 2 * temp(3) + 8.4 * temp(4), 1))
                    End If
                    If .RealStatsT(2) > 0 Then
                        ' For College
                        Dim temp(4) As Single
                        temp(1) = .RealStatsT(3) / .RealStatsT(2) * 100
                        temp(4) = .RealStatsT(5) / .RealStatsT(2)
                        temp(2) = .RealStatsT(7) / .RealStatsT(2) * 100
                        temp(3) = .RealStatsT(8) * 100 / .RealStatsT(2)

                        .RealStatsT(11) = CSng(Math.Round(temp(1) + temp(2) * 3.3 - 2 * temp(3) + 8.4 * temp(4), 1))
                    End If

                End With
            Next
        End If
    End Sub
    ''' <summary>
    ''' Recomputes indexes 4, 6 and 11 of every player's real stats with the pro formula, whatever
    ''' the college option is, and sets the season flag FixQBRat to record that this was done.
    ''' </summary>
    Public Sub FixQBRating()
        Dim j As Integer

        glSeasonOpt.FixQBRat = True
        For j = 1 To glPlayersDB.Count - 1
            With glPlayersDB(j)
                If .RealStatsS(2) > 0 Then
                    .RealStatsS(4) = .RealStatsS(3) / .RealStatsS(2)
                    .RealStatsS(6) = .RealStatsS(5) / .RealStatsS(2)
                    Dim temp(4) As Single
                    temp(1) = (.RealStatsS(3) / .RealStatsS(2) * 100 - 30) * 0.05
                    If temp(1) < 0 Then temp(1) = 0
                    If temp(1) > 2.375 Then temp(1) = 2.375

                    temp(2) = (.RealStatsS(5) / .RealStatsS(2) - 3) * 0.25
                    If temp(2) < 0 Then temp(2) = 0
                    If temp(2) > 2.375 Then temp(2) = 2.375

                    temp(3) = .RealStatsS(7) / .RealStatsS(2) * 100 * 0.2
                    If temp(3) < 0 Then temp(3) = 0
                    If temp(3) > 2.375 Then temp(3) = 2.375

                    temp(4) = 2.375 - .RealStatsS(8) * 100 / .RealStatsS(2) * 0.25
                    If temp(4) < 0 Then temp(4) = 0
                    If temp(4) > 2.375 Then temp(4) = 2.375

                    .RealStatsS(11) = CSng(Math.Round(((temp(1) + temp(2) + temp(3) + temp(4))) / 6 * 100, 1))
                End If
                If .RealStatsT(2) > 0 Then
                    .RealStatsT(4) = .RealStatsT(3) / .RealStatsT(2)
                    .RealStatsT(6) = .RealStatsT(5) / .RealStatsT(2)
                    Dim temp(4) As Single
                    temp(1) = (.RealStatsT(3) / .RealStatsT(2) * 100 - 30) * 0.05
                    If temp(1) < 0 Then temp(1) = 0
                    If temp(1) > 2.375 Then temp(1) = 2.375

                    temp(2) = (.RealStatsT(5) / .RealStatsT(2) - 3) * 0.25
                    If temp(2) < 0 Then temp(2) = 0
                    If temp(2) > 2.375 Then temp(2) = 2.375

                    temp(3) = .RealStatsT(7) / .RealStatsT(2) * 100 * 0.2
                    If temp(3) < 0 Then temp(3) = 0
                    If temp(3) > 2.375 Then temp(3) = 2.375

                    temp(4) = 2.375 - .RealStatsT(8) * 100 / .RealStatsT(2) * 0.25
                    If temp(4) < 0 Then temp(4) = 0
                    If temp(4) > 2.375 Then temp(4) = 2.375

                    .RealStatsT(11) = CSng(Math.Round(((temp(1) + temp(2) + temp(3) + temp(4))) / 6 * 100, 1))
                End If
            End With
        Next
    End Sub
    ''' <summary>
    ''' Derives rate values in each player's RealStatsS and RealStatsT arrays. iPID above 0 limits
    ''' the work to that one player, and 0 or less processes the whole list. Every division is
    ''' guarded by a positive denominator, so players with no attempts keep their earlier values at
    ''' the derived indexes. The college option chooses between the two index-11 formulas, as in
    ''' SetRealTotals.
    ''' </summary>
    Public Sub SetPlayerRealStatsTotals(Optional iPID As Int32 = 0)
        Dim j As Integer
        Dim b As Integer
        Dim e As Integer

        b = 1
        e = glPlayersDB.Count - 1
        If iPID > 0 Then
            b = iPID
            e = iPID
        End If

        For j = b To e
            With glPlayersDB(j)
                If .RealStatsS(2) > 0 Then
                    .RealStatsS(4) = .RealStatsS(3) / .RealStatsS(2)
                    .RealStatsS(6) = .RealStatsS(5) / .RealStatsS(2)
                    If glUserOpt.College = True Then
                        ' For College
                        Dim temp(4) As Single
                        temp(1) = .RealStatsS(3) / .RealStatsS(2) * 100
                        temp(4) = .RealStatsS(5) / .RealStatsS(2)
                        temp(2) = .RealStatsS(7) / .RealStatsS(2) * 100
                        temp(3) = .RealStatsS(8) * 100 / .RealStatsS(2)

                        .RealStatsS(11) = CSng(Math.Round(temp(1) + temp(2) * 3.3 - 2 * temp(3) + 8.4 * temp(4), 1))
                    Else
                        ' For NFL
                        Dim temp(4) As Single
                        temp(1) = (.RealStatsS(3) / .RealStatsS(2) * 100 - 30) * 0.05
                        If temp(1) < 0 Then temp(1) = 0
                        If temp(1) > 2.375 Then temp(1) = 2.375

                        temp(2) = (.RealStatsS(5) / .RealStatsS(2) - 3) * 0.25
                        If temp(2) < 0 Then temp(2) = 0
                        If temp(2) > 2.375 Then temp(2) = 2.375

                        temp(3) = .RealStatsS(7) / .RealStatsS(2) * 100 * 0.2
                        If temp(3) < 0 Then temp(3) = 0
                        If temp(3) > 2.375 Then temp(3) = 2.375

                        temp(4) = 2.375 - .RealStatsS(8) * 100 / .RealStatsS(2) * 0.25
                        If temp(4) < 0 Then temp(4) = 0
                        If temp(4) > 2.375 Then temp(4) = 2.375

                        .RealStatsS(11) = CSng(Math.Round(((temp(1) + temp(2) + temp(3) + temp(4))) / 6 * 100, 1))
                    End If

                End If
                If .RealStatsS(12) > 0 Then
                    'Y/C
                    .RealStatsS(14) = .RealStatsS(13) / .RealStatsS(12)
                End If
                If .RealStatsS(17) > 0 Then
                    'Comp% 
                    .RealStatsS(19) = .RealStatsS(18) / .RealStatsS(17)
                End If
                If .RealStatsS(22) > 0 Then
                    'Y/A
                    .RealStatsS(24) = .RealStatsS(23) / .RealStatsS(22)
                End If
                If .RealStatsS(28) > 0 Then
                    '2pt pct
                    .RealStatsS(30) = .RealStatsS(29) / .RealStatsS(28)
                End If
                ' Example: 40 at index 33, 1800 at index 34 and 120 at index 57 give index 39 = 42
                ' and index 40 = 45.
                If .RealStatsS(33) > 0 Then
                    ' Y/P
                    .RealStatsS(39) = (.RealStatsS(34) - .RealStatsS(57)) / .RealStatsS(33)
                    .RealStatsS(40) = (.RealStatsS(34)) / .RealStatsS(33)
                End If
                If .RealStatsS(43) > 0 Then
                    .RealStatsS(55) = .RealStatsS(42) / .RealStatsS(43)
                End If
                If .RealStatsS(45) > 0 Then
                    .RealStatsS(56) = .RealStatsS(44) / .RealStatsS(45)
                End If
                If .RealStatsT(2) > 0 Then
                    .RealStatsT(4) = .RealStatsT(3) / .RealStatsT(2)
                    .RealStatsT(6) = .RealStatsT(5) / .RealStatsT(2)
                    If glUserOpt.College = True Then
                        ' For College
                        Dim temp(4) As Single
                        temp(1) = .RealStatsT(3) / .RealStatsT(2) * 100
                        temp(4) = .RealStatsT(5) / .RealStatsT(2)
                        temp(2) = .RealStatsT(7) / .RealStatsT(2) * 100
                        temp(3) = .RealStatsT(8) * 100 / .RealStatsT(2)

                        .RealStatsT(11) = CSng(Math.Round(temp(1) + temp(2) * 3.3 - 2 * temp(3) + 8.4 * temp(4), 1))
                    Else
                        ' For NFL
                        Dim temp(4) As Single
                        temp(1) = (.RealStatsT(3) / .RealStatsT(2) * 100 - 30) * 0.05
                        If temp(1) < 0 Then temp(1) = 0
                        If temp(1) > 2.375 Then temp(1) = 2.375

                        temp(2) = (.RealStatsT(5) / .RealStatsT(2) - 3) * 0.25
                        If temp(2) < 0 Then temp(2) = 0
                        If temp(2) > 2.375 Then temp(2) = 2.375

                        temp(3) = .RealStatsT(7) / .RealStatsT(2) * 100 * 0.2
                        If temp(3) < 0 Then temp(3) = 0
                        If temp(3) > 2.375 Then temp(3) = 2.375

                        temp(4) = 2.375 - .RealStatsT(8) * 100 / .RealStatsT(2) * 0.25
                        If temp(4) < 0 Then temp(4) = 0
                        If temp(4) > 2.375 Then temp(4) = 2.375

                        .RealStatsT(11) = CSng(Math.Round(((temp(1) + temp(2) + temp(3) + temp(4))) / 6 * 100, 1))
                    End If


                End If
                If .RealStatsT(12) > 0 Then
                    'Y/C
                    .RealStatsT(14) = .RealStatsT(13) / .RealStatsT(12)
                End If
                If .RealStatsT(17) > 0 Then
                    'Comp% 
                    .RealStatsT(19) = .RealStatsT(18) / .RealStatsT(17)
                End If
                If .RealStatsT(22) > 0 Then
                    'Y/A
                    .RealStatsT(24) = .RealStatsT(23) / .RealStatsT(22)
                End If
                If .RealStatsT(28) > 0 Then
                    '2pt pct
                    .RealStatsT(30) = .RealStatsT(29) / .RealStatsT(28)
                End If
                ' The RealStatsT values divide by indexes 33 and 36 together, whereas the
                ' RealStatsS values above divide by index 33 alone.
                If .RealStatsT(33) > 0 Then
                    ' Y/P
                    .RealStatsT(39) = (.RealStatsT(34) - .RealStatsT(57)) / (.RealStatsT(33) + .RealStatsT(36))
                    .RealStatsT(40) = (.RealStatsT(34)) / (.RealStatsT(33) + .RealStatsT(36))
                End If
                If .RealStatsT(43) > 0 Then
                    .RealStatsT(55) = .RealStatsT(42) / .RealStatsT(43)
                End If
                If .RealStatsT(45) > 0 Then
                    .RealStatsT(56) = .RealStatsT(44) / .RealStatsT(45)
                End If
            End With
        Next
    End Sub
    ''' <summary>
    ''' Reads qb.sa6 or TeamN_qb.tm6, keyed by id, UID, QB.ATTS and Team, and marks every merged
    ''' entry as IsQB. Besides passing values, each record fills several RB fields, which
    ''' LegacyLoadRB later replaces for players who also appear in the running-back file. Both entry
    ''' points load this file first among the player files.
    ''' </summary>
    Public Sub LegacyLoadQB(Optional ByVal TeamN As String = "")
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim File As String
        Dim p As Integer
        Dim t As Int16

        File = mLegacyDir & "\qb.sa6"
        If TeamN <> "" Then
            File = mLegacyDir & "\" & TeamN & "_qb.tm6"
        End If
        fs = New FileStream(File, FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)
        Do Until DB.PeekChar = -1
            Dim p1 As c_PlayersDB
            p1 = New c_PlayersDB
            p1.id = DB.ReadInt16
            p1.UID = DB.ReadInt16
            p1.QB.ATTS = CInt(DB.ReadInt16())
            p1.Team = DB.ReadInt16
            Dim Pos As String
            Pos = Trim(DB.ReadChars(20))
            p1.sName = Trim(DB.ReadChars(20))
            p1.cName = Trim(DB.ReadChars(20))

            p = FindPID(p1)
            glPlayersDB(p).id = p
            glPlayersDB(p).QB.IsQB = True
            glPlayersDB(p).LegacyDB(0) = p1.id
            glPlayersDB(p).UID = p1.UID
            glPlayersDB(p).QB.ATTS = p1.QB.ATTS
            glPlayersDB(p).Team = p1.Team
            glPlayersDB(p).sName = p1.sName
            glPlayersDB(p).cName = p1.cName
            glPlayersDB(p).QB.PC(1) = DB.ReadSingle()
            glPlayersDB(p).QB.PC(2) = DB.ReadSingle()
            glPlayersDB(p).QB.PC(3) = DB.ReadSingle()
            glPlayersDB(p).QB.PC(4) = DB.ReadSingle()
            glPlayersDB(p).QB.PC(5) = DB.ReadSingle()
            glPlayersDB(p).QB.Intercept = DB.ReadSingle()
            glPlayersDB(p).QB.HUR = DB.ReadSingle()
            glPlayersDB(p).QB.SCR = DB.ReadInt16
            glPlayersDB(p).QB.Sack = DB.ReadSingle()
            glPlayersDB(p).QBRB.Runs = DB.ReadSingle()
            glPlayersDB(p).QBRB.Sneak = CInt(DB.ReadInt16())
            glPlayersDB(p).RB.LGR = DB.ReadInt16
            glPlayersDB(p).RB.LGRD = DB.ReadInt16
            glPlayersDB(p).RB.Rat = DB.ReadSingle()
            glPlayersDB(p).RB.BaseRat = DB.ReadSingle()
            ' CInt rounds the stored Single to the nearest whole number, with halves going to the
            ' even neighbour: 2.5 becomes 2 and 3.5 becomes 4.
            glPlayersDB(p).RB.RatA = CInt(DB.ReadSingle())
            glPlayersDB(p).RB.RatTD = CInt(DB.ReadSingle())
            glPlayersDB(p).RB.RPG = DB.ReadInt16
            glPlayersDB(p).RB.RPGAdd = DB.ReadInt16
            glPlayersDB(p).RB.RPGS = DB.ReadInt16
            glPlayersDB(p).RB.WH = DB.ReadInt16

            glPlayersDB(p).QB.RZP = DB.ReadSingle()
            glPlayersDB(p).InjRat = DB.ReadInt16
            glPlayersDB(p).InjThisSeason = DB.ReadInt16
            glPlayersDB(p).GIn = DB.ReadInt16
            glPlayersDB(p).Rest = CBool(DB.ReadInt16())
            glPlayersDB(p).QB.LML = DB.ReadInt16
            glPlayersDB(p).GOut = DB.ReadInt16
            glPlayersDB(p).DV = DB.ReadInt16
            glPlayersDB(p).Age = DB.ReadInt16
            For i = 0 To 20
                glPlayersDB(p).Injured(i) = DB.ReadInt16
            Next i
            glPlayersDB(p).DraftYear = DB.ReadInt16
            glPlayersDB(p).QB.Fumble = DB.ReadInt16
            glPlayersDB(p).QB.Role = DB.ReadInt16
            glPlayersDB(p).QB.Clutch = DB.ReadInt16
            glPlayersDB(p).QB.Audible = DB.ReadInt16
            glPlayersDB(p).QB.DownField = DB.ReadInt16

            ' Here the game count is set directly rather than raised, which gives the starting
            ' value that the later position files can only increase.
            glPlayersDB(p).Games = DB.ReadInt16
            glPlayersDB(p).QB.BaseATT = DB.ReadInt16
            glPlayersDB(p).RB.BaseRPG = DB.ReadInt16
            glPlayersDB(p).RB.BaseRPGAdd = DB.ReadInt16
            glPlayersDB(p).QB.BaseHUR = DB.ReadSingle
            glPlayersDB(p).QB.UseSacks = DB.ReadInt16
            t = DB.ReadInt16
        Loop

        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()
    End Sub
    ''' <summary>
    ''' Rebuilds glTeamDB from team.sa6 (season) or TeamN_Tm.tm6 (team), with a placeholder at index
    ''' 0. Every entry, including the placeholder, gets its own new c_PlayCalling object before
    ''' anything else touches it. Each record is read field by field in the fixed order below.
    ''' Unused values go into t and f so the record stays aligned. In season mode the list is saved
    ''' as team.s10 at once.
    ''' </summary>
    Public Sub LegacyLoadTeams(Optional ByVal TeamN As String = "")
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim File As String
        Dim t As Int16
        Dim f As Single

        File = mLegacyDir & "\team.sa6"
        If TeamN <> "" Then
            File = mLegacyDir & "\" & TeamN & "_Tm.tm6"
        End If
        fs = New FileStream(File, FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)
        glTeamDB.Clear()
        glTeamDB.Add(New c_TeamDB)
        glTeamDB(glTeamDB.Count - 1).PlayCalling = New c_PlayCalling

        Do Until DB.PeekChar = -1
            Dim tm As c_TeamDB
            tm = New c_TeamDB
            tm.PlayCalling = New c_PlayCalling
            For i = 0 To 12
                tm.Avg_Stats(i) = DB.ReadSingle()
            Next i
            tm.KOR = CInt(DB.ReadInt16())
            tm.PR = CInt(DB.ReadInt16())
            tm.DefRCAdj = CInt(DB.ReadInt16())
            tm.YPP = DB.ReadSingle()
            tm.id = CInt(DB.ReadInt16())
            ' The year is stored as plain digit text. mTeamY keeps it, so after the loop it holds
            ' the last team's year, which FindPID then uses.
            tm.Year = Format(DB.ReadInt16(), "")
            mTeamY = tm.Year
            tm.Name = Trim(DB.ReadChars(20))
            tm.AKA = Trim(DB.ReadChars(20))
            tm.sName = Trim(DB.ReadChars(4))
            tm.Nickname = Trim(DB.ReadChars(20))
            tm.Type = DB.ReadInt16
            tm.RunDef = DB.ReadSingle()
            tm.PC = DB.ReadSingle()
            tm.MLPD = DB.ReadSingle()
            tm.LPD = DB.ReadSingle()
            tm.Yds = Trim(DB.ReadChars(10))
            tm.Intercept = DB.ReadSingle()
            tm.Sack = DB.ReadSingle()
            tm.OffFumb = DB.ReadSingle()
            tm.DefFumb = DB.ReadSingle()
            tm.OffFumbL = DB.ReadSingle()
            tm.DefFumbL = DB.ReadSingle()
            tm.Pen = DB.ReadSingle()
            f = DB.ReadSingle()
            f = DB.ReadSingle()
            tm.AIOff = CBool(DB.ReadInt16())
            tm.AIDef = CBool(DB.ReadInt16())
            tm.Div = DB.ReadInt16
            tm.Conf = DB.ReadInt16
            tm.FColour(1) = DB.ReadInt32
            tm.BColour(1) = DB.ReadInt32
            ' Both colour sets start from the index-1 values in the file, and HColour(0) copies
            ' the background colour. In pro seasons LegacyLoadColors may replace them later.
            tm.FColour(0) = tm.FColour(1)
            tm.BColour(0) = tm.BColour(1)
            tm.HColour(0) = tm.BColour(1)
            tm.Stadium = DB.ReadInt16
            tm.CGF = DB.ReadSingle()
            For i = 0 To 16
                tm.StartingQB(i) = DB.ReadInt16
            Next i
            t = DB.ReadInt16

            ' These flags are True only when the stored value is exactly 1. Draft and Y50 below
            ' are True only for -1, so other nonzero values give False.
            tm.SingleRB = CBool(DB.ReadInt16() = 1)

            tm.SingleWing = CBool(DB.ReadInt16() = 1)
            tm.Wildcat = CBool(DB.ReadInt16() = 1)
            tm.Seed = DB.ReadInt16
            tm.DraftProfile = Trim(DB.ReadChars(6))
            tm.Draft = CBool(DB.ReadInt16() = -1)
            tm.RCAdj = DB.ReadInt16
            tm.OffRun = DB.ReadInt16
            tm.OffPR = DB.ReadInt16
            tm.DefRun = DB.ReadInt16
            tm.DefPC = DB.ReadInt16
            tm.DefMPC = DB.ReadInt16
            tm.DefLPC = DB.ReadInt16
            tm.DefSack = DB.ReadInt16
            tm.DefInt = DB.ReadInt16
            tm.Game_OffRun = DB.ReadInt16
            tm.Game_OffPR = DB.ReadInt16
            tm.Game_DefRun = DB.ReadInt16
            tm.Game_DefPC = DB.ReadInt16
            tm.Game_DefMPC = DB.ReadInt16
            tm.Game_DefLPC = DB.ReadInt16
            tm.Game_DefSack = DB.ReadInt16
            tm.Game_DefInt = DB.ReadInt16
            tm.OAdjRush = DB.ReadSingle
            tm.OAdjPC = DB.ReadSingle
            tm.OAdjInt = DB.ReadSingle
            tm.OAdjSack = DB.ReadSingle
            tm.OAdjRZP = DB.ReadSingle
            tm.AllS_OffRun = DB.ReadInt16
            tm.AllS_OffPR = DB.ReadInt16
            tm.AllS_DefRun = DB.ReadInt16
            tm.AllS_DefPC = DB.ReadInt16
            tm.AllS_DefMPC = DB.ReadInt16
            tm.AllS_DefLPC = DB.ReadInt16
            tm.AllS_DefSack = DB.ReadInt16
            tm.AllS_DefInt = DB.ReadInt16
            For i = 0 To 9
                tm.Weather(i) = DB.ReadSingle()
            Next
            For i = 0 To 8
                tm.DefAdj(i) = DB.ReadSingle()
            Next
            t = DB.ReadInt16
            tm.Y50 = CBool(t = -1)
            tm.CoachC(0) = Trim(DB.ReadChars(20))
            tm.CoachC(1) = Trim(DB.ReadChars(20))
            tm.CoachC(2) = Trim(DB.ReadChars(20))
            tm.CoachS(0) = Trim(DB.ReadChars(20))
            tm.CoachS(1) = Trim(DB.ReadChars(20))
            tm.CoachS(2) = Trim(DB.ReadChars(20))
            tm.CoachN(0) = Trim(DB.ReadChars(20))
            tm.CoachN(1) = Trim(DB.ReadChars(20))
            tm.CoachN(2) = Trim(DB.ReadChars(20))
            tm.CoachIN(0) = CInt(DB.ReadInt16())
            tm.CoachIN(1) = CInt(DB.ReadInt16())
            tm.CoachIN(2) = CInt(DB.ReadInt16())
            tm.CoachOUT(0) = CInt(DB.ReadInt16())
            tm.CoachOUT(1) = CInt(DB.ReadInt16())
            tm.CoachOUT(2) = CInt(DB.ReadInt16())
            tm.Franchise = CInt(DB.ReadInt16())
            tm.SAGRat = DB.ReadSingle()
            tm.SAGSOS = DB.ReadSingle()
            tm.win = CInt(DB.ReadInt16())
            tm.Loss = CInt(DB.ReadInt16())
            tm.Tie = CInt(DB.ReadInt16())
            tm.FumbleAdj = CInt(DB.ReadInt16())
            tm.QBByQtr = CInt(DB.ReadInt16())
            tm.PlayAdj = CInt(DB.ReadInt16())
            tm.RPAdjNoNo = CInt(DB.ReadInt16())
            tm.Attendance = CInt(DB.ReadInt16())
            glTeamDB.Add(tm)
        Loop

        ' Only season mode writes team.s10 here; team mode leaves saving to legacyLoadTeam.
        If TeamN = "" Then

            LSBinary(glTeamDB, glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\" & "team.s10", False)
        End If
        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()
    End Sub
    ''' <summary>
    ''' Rebuilds glScheduleDB from schedule.sa6, one 306-byte record per game, with a placeholder at
    ''' index 0. The sub-objects are created before reading because the loop assigns into them. Two
    ''' side files are then applied in game order, starting at game 1: schedulec.sat (college only,
    ''' and only if present) adds NoConf and a 50-char name, and schedulew.sa6 adds nine weather
    ''' values per game.
    ''' </summary>
    Public Sub LegacyLoadSchedule()
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim t As Int16

        fs = New FileStream(mLegacyDir & "\schedule.sa6", FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)

        glScheduleDB.Clear()
        glScheduleDB.Add(New c_ScheduleDB)
        Dim Count As Integer

        Do Until DB.PeekChar = -1
            Dim s As c_ScheduleDB
            s = New c_ScheduleDB
            s.GAS = New c_TGAS
            s.QB(0) = New c_ScheduleQB
            s.QB(1) = New c_ScheduleQB
            s.RB(0) = New c_ScheduleRB
            s.RB(1) = New c_ScheduleRB
            s.WR(0) = New c_ScheduleRB
            s.WR(1) = New c_ScheduleRB
            s.Def(0) = New c_ScheduleDef
            s.Def(1) = New c_ScheduleDef
            s.sT(0) = New c_ScheduleST
            s.sT(1) = New c_ScheduleST
            s.id = CInt(DB.ReadInt16())
            s.Week = DB.ReadInt16
            s.WeekDay = DB.ReadInt16
            s.Day = DB.ReadInt16
            s.Month = DB.ReadInt16
            s.Year = DB.ReadInt16
            s.t(0) = CInt(DB.ReadInt16())
            s.t(1) = CInt(DB.ReadInt16())
            s.Archived = CBool(DB.ReadInt16())
            t = DB.ReadInt16
            s.OT = CBool(DB.ReadInt16())
            s.Qtrs = DB.ReadInt16
            ' The results text is kept at its full 10 characters, padding included, with no Trim.
            s.WLT(0) = New String((DB.ReadChars(10)))
            s.WLT(1) = New String((DB.ReadChars(10)))
            s.TotScore = DB.ReadInt16
            s.MVP = CInt(DB.ReadInt16())
            s.MVPTeam = CInt(DB.ReadInt16())
            s.GAS.Safety = CInt(DB.ReadInt16())
            s.GAS.fg = CInt(DB.ReadInt16())
            s.GAS.TD = DB.ReadInt16
            s.GAS.QB = DB.ReadInt16
            s.GAS.Def = CBool(DB.ReadInt16())
            s.GAS.Qtr = DB.ReadInt16
            s.GAS.Sec = DB.ReadInt16
            For i = 0 To 25
                s.MVPStats(i) = DB.ReadInt16
            Next i

            For i = 0 To 1
                s.QB(i).UID = CInt(DB.ReadInt16())
                s.QB(i).Att = DB.ReadInt16
                s.QB(i).Cmp = DB.ReadInt16
                s.QB(i).Yds = DB.ReadInt16
                s.QB(i).TD = DB.ReadInt16
                s.QB(i).Ints = DB.ReadInt16
            Next i
            For i = 0 To 1
                s.RB(i).UID = CInt(DB.ReadInt16())
                s.RB(i).Att = DB.ReadInt16
                s.RB(i).Yds = DB.ReadInt16
                s.RB(i).TD = DB.ReadInt16
            Next i
            For i = 0 To 1
                s.WR(i).UID = CInt(DB.ReadInt16())
                s.WR(i).Att = DB.ReadInt16
                s.WR(i).Yds = DB.ReadInt16
                s.WR(i).TD = DB.ReadInt16
            Next i
            For i = 0 To 1
                s.Def(i).UIDS = CInt(DB.ReadInt16())
                s.Def(i).Sacks = DB.ReadInt16
                s.Def(i).YdsS = DB.ReadInt16
                s.Def(i).UIDI = CInt(DB.ReadInt16())
                s.Def(i).Ints = DB.ReadInt16
                s.Def(i).YdsI = DB.ReadInt16
                s.Def(i).TD = DB.ReadInt16
                s.Def(i).UIDT = CInt(DB.ReadInt16())
                s.Def(i).Tackles = DB.ReadInt16
                s.Def(i).Assists = DB.ReadInt16
                s.Def(i).Total = DB.ReadInt16
            Next i
            For i = 0 To 1
                s.sT(i).UIDK = CInt(DB.ReadInt16())
                s.sT(i).FGA = DB.ReadInt16
                s.sT(i).FGM = DB.ReadInt16
                s.sT(i).Pts = DB.ReadInt16
                s.sT(i).UIDKR = CInt(DB.ReadInt16())
                s.sT(i).AttKR = DB.ReadInt16
                s.sT(i).YdsKR = DB.ReadInt16
                s.sT(i).TDKR = DB.ReadInt16
                s.sT(i).UIDPR = CInt(DB.ReadInt16())
                s.sT(i).AttPR = DB.ReadInt16
                s.sT(i).YdsPR = DB.ReadInt16
                s.sT(i).TDPR = DB.ReadInt16
            Next i
            For j = 0 To 1
                For i = 0 To 5
                    s.SBQ(i, j) = DB.ReadInt16
                Next i
            Next j

            s.Night = CBool(DB.ReadInt16())
            s.Neutral = CBool(DB.ReadInt16())
            s.Stadium = DB.ReadInt16
            s.StrictID = CInt(DB.ReadInt16())
            ' Five unused Int16 values close the record.
            For i = 1 To 5
                t = DB.ReadInt16
            Next i
            glScheduleDB.Add(s)
        Loop

        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()
        ' Count starts at 0 (its default), so the first 52-byte record goes to game 1. A side file
        ' with more records than there are games raises an index error.
        If IO.File.Exists(mLegacyDir & "\schedulec.sat") = True And glUserOpt.College = True Then
            fs = New FileStream(mLegacyDir & "\schedulec.sat", FileMode.Open)
            DB = New BinaryReader(fs, System.Text.Encoding.ASCII)
            Do Until DB.PeekChar = -1
                Count = Count + 1
                With glScheduleDB(Count)
                    .NoConf = CBool(DB.ReadInt16())
                    .Name = Trim(DB.ReadChars(50))
                End With
            Loop
            DB.Close()
            fs.Close()
            DB.Dispose()
            fs.Dispose()
        End If
        fs = New FileStream(mLegacyDir & "\schedulew.sa6", FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)

        ' Count is reset so the weather records, 18 bytes each, also start at game 1.
        Count = 0
        Do Until DB.PeekChar = -1
            Count = Count + 1
            With glScheduleDB(Count).Weather
                .Dome = CBool(DB.ReadInt16())
                .WindS = DB.ReadInt16
                .WindD = DB.ReadInt16
                .WetToday = CBool(DB.ReadInt16())
                .Temp = DB.ReadInt16
                .OutTemp = DB.ReadInt16
                .Rain = DB.ReadInt16
                .sNoW = DB.ReadInt16
                .Cloud = DB.ReadInt16
            End With
        Loop
        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()
    End Sub
    ''' <summary>
    ''' Applies season.ini settings as key=value lines over the options just read from season.sat.
    ''' Keys it does not list are ignored, and several listed keys are parsed into local variables
    ''' only, so they change no option. The flag values become True only when the number after the
    ''' equals sign is exactly 1.
    ''' </summary>
    Public Sub LegacyLoadINI()
        Dim fs As FileStream
        Dim DB As StreamReader
        Dim s() As String

        fs = New FileStream(mLegacyDir & "\season.ini", FileMode.OpenOrCreate, FileAccess.Read)
        DB = New StreamReader(fs)
        Dim Ld As Integer

        Do Until DB.EndOfStream
            s = Split(DB.ReadLine, "=")
            ' Only lines with exactly one equals sign are used, so a value that itself contains
            ' "=" makes the whole line be skipped.
            If UBound(s) = 1 Then
                Select Case Trim(s(0))
                    Case "DummyBB"
                        Ld = Val(Trim(s(1)))
                    Case "PVGames"
                        glSeasonOpt.PVGames = Val(Trim(s(1)))
                    Case "Rest_Base"
                        Ld = (Val(Trim(s(1))) - 30) / 5
                    Case "Fumb_Base"
                        glSeasonOpt.Fumb_Base = Val(Trim(s(1)))
                    Case "RZ"
                        glSeasonOpt.RZ = Val(Trim(s(1)))
                    Case "TBAdj"
                        glSeasonOpt.TBAdj = Val(Trim(s(1)))
                    Case "DraftRP"
                        glSeasonOpt.DraftRP = Val(Trim(s(1))) = 1
                    Case "KO35"
                        ' KO35 applies only when KOOBRule is still 0. LegacyLoadMisc leaves it at
                        ' 0 when its stored flag is True and sets 3 otherwise, so the ini value,
                        ' plus 1, takes effect only in the first case.
                        If glSeasonRules.KOOBRule = 0 Then glSeasonRules.KOOBRule = Val(Trim(s(1))) + 1
                    Case "Hurry3"
                        Ld = Val(Trim(s(1)))
                    Case "PuntReturn"
                        Dim X As Boolean
                        X = Val(Trim(s(1))) = 1
                    Case "GameFilm"
                        glSeasonOpt.GameFilm = Val(Trim(s(1))) = 1
                    Case "CollegePoll"
                        glSeasonOpt.CollegePoll = Val(Trim(s(1))) = 1
                    Case "AutoRetTD"
                        Ld = Val(Trim(s(1)))
                    Case "PR"
                        Ld = Val(Trim(s(1)))
                    Case "Clock"
                        Dim X As Boolean
                        X = Val(Trim(s(1))) = 1
                    Case "IndFumble"
                        Ld = Val(Trim(s(1)))
                    Case "Supplemental"
                        glSeasonOpt.Supplemental = Val(Trim(s(1))) = 1
                    Case "Defer"
                        glSeasonRules.Defer = Val(Trim(s(1))) = 1
                    Case "TimeStopC"
                        glSeasonRules.TimeStopNoC = Val(Trim(s(1))) = 1
                    Case "OptionPlay"
                        glSeasonOpt.OptionPlay = Val(Trim(s(1))) = 1
                    Case "AdjustIORatings"
                        Ld = Val(Trim(s(1)))
                    Case "QBBest"
                        glSeasonOpt.QBBest = Val(Trim(s(1))) = 1
                    Case "ShowRealStats"
                        Ld = Val(Trim(s(1)))
                    Case "FBNeeded"
                        glSeasonOpt.FBNeeded = Val(Trim(s(1))) = 1
                    Case "AIOverRide"
                        Ld = Val(Trim(s(1)))
                    Case "HTH"
                        glSeasonOpt.HTH = Val(Trim(s(1))) = 1
                    Case "Pace"
                        Ld = Val(Trim(s(1)))
                    Case "IncTo20"
                        glSeasonRules.IncTo20 = Val(Trim(s(1))) = 1
                    Case "NFLE"
                        glSeasonRules.NFLE = Val(Trim(s(1))) = 1
                    Case "KeepWeather"
                        Ld = Val(Trim(s(1)))
                    Case "OT2010"
                        glSeasonRules.OT2010 = Val(Trim(s(1))) = 1
                    Case "OT2012"
                        glSeasonRules.OT2022 = Val(Trim(s(1))) = 1
                    Case "HalfTime"
                        Ld = Val(Trim(s(1)))
                    Case "Wildcat"
                        glSeasonOpt.Wildcat = Val(Trim(s(1))) = 1
                    Case "SDCB"
                        Ld = Val(Trim(s(1)))
                    Case "TE3"
                        glSeasonOpt.TE3 = Val(Trim(s(1))) = 1
                    Case "XPKO"
                        glSeasonRules.XPKO = Val(Trim(s(1))) = 1
                    Case "NoDB"
                        glSeasonOpt.NoDB = Val(Trim(s(1))) = 1
                    Case "EMail"
                        glSeasonOpt.EMail = Trim(s(1))
                    Case "Website"
                        glSeasonOpt.WebSite = Trim(s(1))
                End Select
            End If
        Loop
        DB.Close()
        fs.Close()
    End Sub
    ''' <summary>
    ''' Reads season.sat into brand-new season option, global option and rule objects, so nothing
    ''' from a previously loaded season survives. Fields come in a fixed binary order, and unused
    ''' ones are read into t to keep the rest aligned. LegacyLoadINI runs last, while this file is
    ''' still open, so season.ini can adjust what was read here.
    ''' </summary>
    Public Sub LegacyLoadMisc()
        Dim fs As FileStream
        Dim DB As BinaryReader
        Dim t As Int32

        fs = New FileStream(mLegacyDir & "\season.sat", FileMode.Open)
        DB = New BinaryReader(fs, System.Text.Encoding.ASCII)
        glSeasonOpt = New c_SeasonOptionsDB
        glGlobalOpt = New c_GlobalOptionsDB
        glSeasonRules = New c_SeasonRulesDB
        glSeasonOpt.RTSGames = DB.ReadInt16
        glSeasonOpt.RTSScores = DB.ReadInt16
        glSeasonOpt.AITeam = DB.ReadInt16
        glSeasonOpt.TeamOnly = CBool(DB.ReadInt16() = 1)
        glSeasonOpt.UID = CBool(DB.ReadInt16() = 1)
        glSeasonOpt.Year1 = CBool(DB.ReadInt16() = 1)
        glSeasonOpt.Draft = CBool(DB.ReadInt16() = 1)

        glSeasonOpt.DraftInProgress = CBool(DB.ReadInt16())
        t = DB.ReadInt16
        t = DB.ReadInt16
        glSeasonRules.FGYL = DB.ReadInt16
        glSeasonRules.GPBack = CBool(DB.ReadInt16())
        ' The stored distance becomes a step number. Example: 35 gives 1 + 5 / 5 = 2, 30 gives 3
        ' and 40 gives 1.
        glSeasonRules.KOYL = 1 + (40 - DB.ReadInt16()) / 5
        glSeasonRules.OT = CBool(DB.ReadInt16())
        glSeasonRules.TimeStopNo = CBool(DB.ReadInt16())
        glSeasonRules.PT2 = CBool(DB.ReadInt16())
        glSeasonRules.SlowTime = DB.ReadInt16
        glSeasonRules.PenCheck = DB.ReadInt16
        glSeasonRules.Holding10 = CBool(DB.ReadInt16())
        Dim b As Boolean
        b = CBool(DB.ReadInt16())
        ' KOOBRule becomes 3 when the stored flag is False and stays 0 otherwise; LegacyLoadINI
        ' may later replace the 0.
        glSeasonRules.KOOBRule = 0
        If b = False Then
            glSeasonRules.KOOBRule = 3
        End If

        glGlobalOpt.HFA = CBool(DB.ReadInt16())
        glSeasonRules.Spike = CBool(DB.ReadInt16())
        glSeasonRules.Facemask15 = CBool(DB.ReadInt16())
        glSeasonRules.Kneel = CBool(DB.ReadInt16())
        glSeasonRules.Facemask1 = CBool(DB.ReadInt16())
        glSeasonRules.RunningK1 = CBool(DB.ReadInt16())
        t = DB.ReadInt16
        glSeasonOpt.BB = CBool(DB.ReadInt16())
        t = DB.ReadInt16
        glSeasonOpt.Weather = CBool(DB.ReadInt16())
        glSeasonOpt.ReducedxDB = CBool(DB.ReadInt16())
        glSeasonRules.XPTD = CBool(DB.ReadInt16())
        glSeasonRules.LateralRet = CBool(DB.ReadInt16())
        glSeasonRules.PI15 = CBool(DB.ReadInt16())
        glSeasonRules.FumbleRet = DB.ReadInt16
        glSeasonRules.ClockD1 = CBool(DB.ReadInt16())
        glSeasonRules.ClockPen = CBool(DB.ReadInt16())
        glSeasonRules.HoldingLOS = CBool(DB.ReadInt16())
        glSeasonRules.RoughingD1 = CBool(DB.ReadInt16())
        glSeasonRules.IG5Yards = CBool(DB.ReadInt16())
        glSeasonOpt.SOS = CBool(DB.ReadInt16())
        glSeasonRules.FS10 = CBool(DB.ReadInt16() = 1)
        t = DB.ReadInt16
        glSeasonRules.KOPen = CBool(DB.ReadInt16())
        glSeasonRules.Time06 = CBool(DB.ReadInt16())



        glSeasonOpt.Playoff_Stadium = DB.ReadInt16
        ' The playoff text fields keep their full fixed width, 186 or 50 characters, with no Trim.
        glSeasonOpt.Playoff_Teams = New String(DB.ReadChars(186))
        glSeasonOpt.Playoff = CBool(DB.ReadInt16())
        glSeasonOpt.Playoff_TeamsOriginal = New String(DB.ReadChars(186))
        glSeasonOpt.Playoff_Round(0) = New String(DB.ReadChars(50))
        glSeasonOpt.Playoff_Round(1) = New String(DB.ReadChars(50))
        glSeasonOpt.Playoff_Round(2) = New String(DB.ReadChars(50))
        glSeasonOpt.Playoff_Round(3) = New String(DB.ReadChars(50))
        glSeasonOpt.Playoff_Round(4) = New String(DB.ReadChars(50))
        glSeasonOpt.Playoff_Round(5) = New String(DB.ReadChars(50))
        ' A round text whose first character is code 0 is treated as unused and emptied.
        For i = 0 To 5
            If Asc(glSeasonOpt.Playoff_Round(i)) = 0 Then glSeasonOpt.Playoff_Round(i) = ""
        Next

        glSeasonOpt.Seeded = CBool(DB.ReadInt16() = 1)

        ' Thirteen unused values come before BaseYear, and 19 more (loop values 15 to 33) plus two
        ' follow it.
        For i = 1 To 13
            t = DB.ReadInt16
        Next i

        glSeasonRules.BaseYear = DB.ReadInt16
        For i = 15 To 33
            t = DB.ReadInt16
        Next i
        t = DB.ReadInt16
        t = DB.ReadInt16
        glSeasonOpt.GamesPT = DB.ReadInt16

        For i = 1 To 5
            glSeasonOpt.Avg(i) = DB.ReadSingle
        Next

        ' Three 21-by-3 tables, 63 Int16 values each, filled with i varying fastest within each j.
        For j = 0 To 2
            For i = 0 To 20
                glSeasonOpt.MVPWeek(i, j) = DB.ReadInt16
            Next i
        Next j
        For j = 0 To 2
            For i = 0 To 20
                glSeasonOpt.MVPWeekTot(i, j) = DB.ReadInt16
            Next i
        Next j

        For j = 0 To 2
            For i = 0 To 20
                glSeasonOpt.MVPWeekTm(i, j) = DB.ReadInt16
            Next i
        Next j
        glSeasonOpt.Password = New String(DB.ReadChars(10))
        glSeasonOpt.Y50 = CBool(DB.ReadInt16() = 1)
        glSeasonOpt.FreeTeams = DB.ReadInt16
        t = CInt(DB.ReadInt16() = 1)
        ' A playoff text starting with Tournament carries fixed-position numbers after it:
        ' character 11 gives Draw, characters 12-13 Day, 14-15 Month and 16-19 Year, each read
        ' with Val after Trim.
        If Left(Trim(glSeasonOpt.Playoff_TeamsOriginal), 10) = "Tournament" Then
            glSeasonOpt.Tourney = True
            glSeasonOpt.Draw = Val(Mid(Trim(glSeasonOpt.Playoff_TeamsOriginal), 11, 1))
            glSeasonOpt.Day = Val(Mid(Trim(glSeasonOpt.Playoff_TeamsOriginal), 12, 2))
            glSeasonOpt.Month = Val(Mid(Trim(glSeasonOpt.Playoff_TeamsOriginal), 14, 2))
            glSeasonOpt.Year = Val(Mid(Trim(glSeasonOpt.Playoff_TeamsOriginal), 16, 4))
        End If

        ' The ini pass runs after every season.sat field has been read, so its values take
        ' precedence wherever both set the same option.
        LegacyLoadINI()
        DB.Close()
        fs.Close()
        DB.Dispose()
        fs.Dispose()

    End Sub

End Module
