' Moves the game's option records, season tables and single-game files between memory and disk,
' and holds many one-off repair and export routines for season data. The option loaders move an
' XML file into binary form once, and from then on the binary file is the copy that gets read.
' LoadSaveSeason is the centre: one flag decides whether every season table is read from or
' written to the season folder. After a load it runs a long chain of repairs, derived values,
' standings and sorting, then saves the user options with the new default season. State is shared
' through the gl globals, above all glGlobal.Year, which picks folders and gates season-specific
' repairs, and glGlobal.Team, which is set before many rating calls.
Imports System.IO


''' <summary>
''' Every gl collection used here is walked from index 1 to Count - 1, and index 0 holds a blank
''' entry, as Fix2015Schedule shows when it rebuilds the schedule, so loops, counts and file numbers
''' all assume that offset.
''' </summary>
Module File_Load_Save



    ''' <summary>
    ''' Forwards to LoadUserOptionsNew; the other Load and Save wrappers below follow the same
    ''' one-call pattern.
    ''' </summary>
    Sub LoadUserOptions()
        Call LoadUserOptionsNew()
    End Sub


    ''' <summary>
    ''' Fills glUserOpt from disk and moves the settings from XML to binary only once. An XML file,
    ''' when present, wins over the binary file: it is converted to binary and then deleted, so from
    ''' the next start only the .dat file is read. With neither file present, the object in memory
    ''' is written out and read straight back, which creates the .dat file and leaves glUserOpt
    ''' holding what the binary round trip produced.
    ''' </summary>
    Sub LoadUserOptionsNew()
        Dim xmlfilename As String = glUserPath & "Data\UserOptions.xml"
        Dim datfilename As String = glUserPath & "Data\UserOptions.dat"

        If My.Computer.FileSystem.FileExists(xmlfilename) = True Then
            Call DeSerializexml(glUserOpt, xmlfilename)
            ' The binary copy is written before the XML is deleted; with the order reversed, a
            ' failed write would leave no copy of the settings on disk.
            Call SerializeBinary(glUserOpt, datfilename)
            Call KillFile(xmlfilename)
        ElseIf My.Computer.FileSystem.FileExists(datfilename) = True Then
            Call DeSerializeBinary(glUserOpt, datfilename)
        Else
            Call SerializeBinary(glUserOpt, datfilename)
            Call DeSerializeBinary(glUserOpt, datfilename)
        End If
        ' FieldSettings acts as a one-time marker: the first load that finds it False also turns
        ' on the custom and weather flags, and later loads leave those flags as the user set them.
        If glUserOpt.FieldSettings = False Then
            glUserOpt.FieldSettings = True
            glUserOpt.FieldCustom = True
            glUserOpt.FieldWeather = True
        End If

        ' A stored volume of 0 is treated as unset and becomes 100, so a volume of exactly zero
        ' never survives a reload.
        If glUserOpt.SpeechVolume = 0 Then glUserOpt.SpeechVolume = 100

    End Sub

    Sub LoadGlobalOptions()
        Call LoadGlobalOptionsNew()

    End Sub

    ''' <summary>
    ''' Applies the same XML-to-binary move as LoadUserOptionsNew to glGlobalOpt, with no defaults
    ''' applied afterwards.
    ''' </summary>
    Sub LoadGlobalOptionsNew()
        Dim xmlfilename As String = glUserPath & "Data\GlobalOptions.xml"
        Dim datfilename As String = glUserPath & "Data\GlobalOptions.dat"

        If My.Computer.FileSystem.FileExists(xmlfilename) = True Then
            Call DeSerializexml(glGlobalOpt, xmlfilename)
            Call SerializeBinary(glGlobalOpt, datfilename)
            Call KillFile(xmlfilename)
        ElseIf My.Computer.FileSystem.FileExists(datfilename) = True Then
            Call DeSerializeBinary(glGlobalOpt, datfilename)
        Else
            Call SerializeBinary(glGlobalOpt, datfilename)
            Call DeSerializeBinary(glGlobalOpt, datfilename)
        End If
    End Sub

    ''' <summary>
    ''' Tells whether a numbered game has a save file in the current season's Savegame folder. The
    ''' id is padded by prefixing four zeros and keeping the rightmost four characters: 7 gives
    ''' "0007", and 12345 gives "2345".
    ''' </summary>
    Public Function fGAStarted(ByVal sID As Integer) As Boolean
        Return File.Exists(glUserPath & "Seasons\" & glGlobal.Year & "\Savegame\" & Right$("0000" & Format$(sID), 4) & ".sav")
    End Function

    ''' <summary>
    ''' Writes only the binary form; the XML form is never produced, so LoadGlobalOptionsNew reads
    ''' this .dat file on the next start.
    ''' </summary>
    Sub SaveGlobalOptionsNew()
        Call SerializeBinary(glGlobalOpt, glUserPath & "Data\GlobalOptions.dat")
    End Sub

    Sub SaveGlobalOptions()
        Call SaveGlobalOptionsNew()

    End Sub

    Sub SaveUserOptions()
        Call SaveUserOptionsNew()

    End Sub
    ''' <summary>
    ''' Writes glUserOpt to the same binary file the loader reads; LoadSaveSeason reaches this
    ''' through SaveUserOptions after it records the default season.
    ''' </summary>
    Sub SaveUserOptionsNew()

        Call SerializeBinary(glUserOpt, glUserPath & "Data\UserOptions.dat")

    End Sub

    ''' <summary>
    ''' Loads the season named by glGlobal.Year when bLoad is True, and saves it when bLoad is
    ''' False, the default. Each LSBinary call pairs one global with one file and passes the same
    ''' flag, so a table added here is covered by both paths at once. After a load the method also
    ''' repairs and derives data, builds standings and sort order, and saves the user options. After
    ''' a save it recomputes the in-progress and completed flags and rewrites the options file. When
    ''' bDraft is False the load clears and rebuilds the cross links between offensive and defensive
    ''' records.
    ''' </summary>
    Public Sub LoadSaveSeason(Optional ByVal bLoad As Boolean = False, Optional bDraft As Boolean = False)
        ' The folder comes from fSeasonDir plus the season label; GetRZ, Setup2013 and
        ' SaveQBStarts build the same folder, while the game and box-score routines use
        ' fGetSeasonDir.
        Dim sDir As String = glUserPath & fSeasonDir() & "\" & glGlobal.Year
        Dim sMsg As String = ""

        If glGlobal.Year = "1965G" Then
            glGlobal.Year = glGlobal.Year
        End If
        sMsg = "Unable to load season files"
        ' Global files
        Call LSBinary(glPlayersDB, sDir & "\player.s10", bLoad)
        Call LSBinary(glDefDB, sDir & "\def.s10", bLoad)
        Call LSBinary(glUIDDB, sDir & "\uid.s10", bLoad)
        Call LSBinary(glTeamDB, sDir & "\team.s10", bLoad)
        Call LSBinary(glScheduleDB, sDir & "\schedule.s10", bLoad)
        Call LSBinary(glScheduleNos, sDir & "\schedulenos.s10", bLoad)
        Call LSBinary(glWeekDB, sDir & "\weekly.s10", bLoad)
        Call LSBinary(glDivDB, sDir & "\div.s10", bLoad)
        Call LSBinary(glConfDB, sDir & "\conf.s10", bLoad)
        Call LSBinary(glTStatsD, sDir & "\stats\TStatsD.s10", bLoad)
        Call LSBinary(glTStatsO, sDir & "\stats\TStatsO.s10", bLoad)
        Call LSBinary(glPStats, sDir & "\stats\PStats.s10", bLoad)
        Call LSBinary(glBestGames, sDir & "\stats\BestG.s10", bLoad)
        Call LSBinary(glBestPlays, sDir & "\stats\BestP.s10", bLoad)
        Call LSBinary(glBestTeams, sDir & "\stats\BestT.s10", bLoad)
        Call LSBinary(glStandingsDB, sDir & "\stats\Standings.s10", bLoad)
        Call LSBinary(glStandingsConfDB, sDir & "\stats\StandingsConf.s10", bLoad)
        Call LSBinary(glSeasonOpt, sDir & "\options.s10", bLoad)
        ' When the RTS file is absent, a new c_RTSDB replaces glRTS and is written first, so the
        ' following call always finds a file; on a save with no file, the object in memory is
        ' replaced before it is written.
        If File.Exists(sDir & "\RTS.s10") = False Then
            glRTS = New c_RTSDB
            Call LSBinary(glRTS, sDir & "\RTS.s10", False)
        End If
        Call LSBinary(glRTS, sDir & "\RTS.s10", bLoad)

        ' For this season label, week-17 games in month 1 get the following calendar year and the
        ' other week-17 games keep the season's year, so the dates of games played after the new
        ' year carry the later year.
        If glGlobal.Year = "2020" Then
            For i = 1 To glScheduleDB.Count - 1
                If glScheduleDB(i).Week = 17 Then
                    If glScheduleDB(i).Month = 1 Then
                        glScheduleDB(i).Year = 2021
                    Else
                        glScheduleDB(i).Year = 2020
                    End If
                End If
            Next
        End If
        ' The rules object goes through XML instead of LSBinary, so rules.xml stays a text file
        ' beside the binary tables.
        If bLoad = True Then
            DeSerializexml(glSeasonRules, sDir & "\rules.xml")
        Else
            Serializexml(glSeasonRules, sDir & "\rules.xml")
        End If

        ' Poll files exist only for college seasons; in pro mode they are neither read nor
        ' written, and the poll globals keep whatever they held before.
        If glUserOpt.College = True Then
            Call LSBinary(glCollPoll, sDir & "\collpoll.s10", bLoad)
            Call LSBinary(glPoll, sDir & "\poll.s10", bLoad)
        End If
        ' Everything from here to the matching Else runs only after a load; the save path skips
        ' every repair.
        If bLoad = True Then
            If glUserOpt.College = True Then
                If glGlobal.Year = "2021" Then
                    ' For this college season each player's season-total stat 25 is copied from
                    ' the matching season-split value, and glGlobal.Team is set to the player's
                    ' team just before RatePlayersPR runs for that player.
                    For i = 1 To glPlayersDB.Count - 1
                        Dim p As c_PlayersDB = glPlayersDB(i)
                        p.RealStatsT(25) = p.RealStatsS(25)
                        glGlobal.Team = p.Team
                        RatePlayersPR(i)
                        p = Nothing
                    Next

                End If
            End If
            If bLoad And glUserOpt.College = True Then
                ' A team of this season that matches a fixed name and sits in conference 2 is
                ' moved to division 3. Its standings rows change only while the conference
                ' standings still show division 2, so a second load changes nothing. Both
                ' standings lists are read with the team's index, so they must line up one to one
                ' with glTeamDB.
                For i = 1 To glTeamDB.Count - 1
                    Dim tTemp As c_TeamDB = glTeamDB(i)
                    If tTemp.Year = "2021" Then
                        If tTemp.Name = "Pittsburgh" Then
                            If tTemp.Conf = 2 Then
                                tTemp.Div = 3
                                If glStandingsConfDB(i).Div = 2 Then
                                    glStandingsDB(i).Div = 3
                                    glStandingsConfDB(i).Div = 3
                                End If
                            End If
                        End If
                    End If
                    tTemp = Nothing
                Next
            End If
            ' For pro teams with this Year, slot 60 of both offense and defense stats is set to
            ' games played, wins plus losses plus ties, so a 10-5-1 record gives 16. The scan
            ' stops at the first team whose Year differs, so only a leading run of matching teams
            ' is adjusted.
            If bLoad And glUserOpt.College = False Then
                For i = 1 To glTeamDB.Count - 1
                    Dim tTemp As c_TeamDB = glTeamDB(i)
                    If tTemp.Year = "1987" Then
                        Dim Iz As Integer = tTemp.win + tTemp.Loss + tTemp.Tie
                        If Iz <> tTemp.StatsO(60) Then tTemp.StatsO(60) = Iz
                        If Iz <> tTemp.StatsD(60) Then tTemp.StatsD(60) = Iz
                    Else
                        Exit For
                    End If
                    tTemp = Nothing
                Next
            End If
            If glUserOpt.College = True And glGlobal.Year = "2020" Then

            End If

            ' A stored RZ of 0 means it was never set; GetRZ picks a value from the rules'
            ' BaseYear and writes the options file at once.
            If glSeasonOpt.RZ = 0 Then GetRZ()

            If glUserOpt.College = True Then
                If glGlobal.Year = "1980" Then
                End If
            End If

            ' A player with a nonzero EARFreq but an EARRat of 0 gets EARRat 5, so a frequency is
            ' never left without a rating.
            For i As Integer = 1 To glPlayersDB.Count - 1
                Dim p As c_PlayersDB = glPlayersDB(i)
                If p.Rec.EARFreq > 0 Then If p.Rec.EARRat = 0 Then p.Rec.EARRat = 5
                p = Nothing
            Next

            ' For this college season each team takes its win and loss counts from offense stat
            ' slots 37 and 38, and Avg_Stats(0) is set to 4.5; afterwards glGlobal.Team holds the
            ' last team index.
            If glUserOpt.College = True Then
                If glGlobal.Year = "1987" Then
                    For i As Integer = 1 To glTeamDB.Count - 1
                        If glTeamDB(i).Name = "Bowling Green" Then
                            i = i
                        End If
                        glTeamDB(i).win = glTeamDB(i).StatsO(37)
                        glTeamDB(i).Loss = glTeamDB(i).StatsO(38)
                        glTeamDB(i).Avg_Stats(0) = 4.5
                        glGlobal.Team = i
                    Next
                End If

                ' Runs only for a schedule of exactly 884 games whose first game's t(1) team has
                ' this Year, so the fixed index ranges below touch only that schedule. Months in
                ' the listed ranges move back by one, and entries 353 and 577 then get a fixed
                ' month and day.
                If glScheduleDB.Count - 1 > 0 Then
                    If glScheduleDB.Count - 1 = 884 And glTeamDB(glScheduleDB(1).t(1)).Year = 2018 Then
                        For i = 573 To 577
                            If glScheduleDB(i).Month = 11 Then glScheduleDB(i).Month = 10
                        Next
                        For i = 573 To 573
                            If glScheduleDB(i).Month = 11 Then glScheduleDB(i).Month = 10
                        Next
                        For i = 819 To 830
                            If glScheduleDB(i).Month = 12 Then glScheduleDB(i).Month = 11
                        Next
                        For i = 342 To 353
                            If glScheduleDB(i).Month = 10 Then glScheduleDB(i).Month = 9
                        Next
                        For i = 353 To 353
                            glScheduleDB(i).Month = 10
                            glScheduleDB(i).Day = 4
                        Next
                        For i = 577 To 577
                            glScheduleDB(i).Month = 10
                            glScheduleDB(i).Day = 30
                        Next
                    End If
                End If
            End If

            If glGlobal.Year = "2016" And glUserOpt.College = True Then

            End If

            ' FixQBRating runs on every pro load while FixQBRatNew is False; nothing in this
            ' method sets that flag.
            If glSeasonOpt.FixQBRatNew = False Then
                If glUserOpt.College = False Then
                    FixQBRating()
                End If
            End If
            SetPlayerRealStatsTotalsQBR()

            ' Setup2019 changes data only when its own season label, college mode and its input
            ' file all match; otherwise it returns at once.
            Setup2019()


            If glGlobal.Year = "1981" Then
                If glUserOpt.College Then
                    For j As Integer = 1 To glPlayersDB.Count - 1
                    Next
                End If
            End If
            If glGlobal.Year = "2023" Then
                If glUserOpt.College Then
                    For j As Integer = 1 To glPlayersDB.Count - 1
                    Next
                End If
            End If
            If glGlobal.Year = "1993" Then
                If glUserOpt.College Then
                    For j As Integer = 1 To glPlayersDB.Count - 1
                    Next
                End If
            End If
            If glGlobal.Year = "2021" Then
                If glUserOpt.College Then
                    For j As Integer = 1 To glPlayersDB.Count - 1
                    Next
                    For t = 1 To glTeamDB.Count - 1
                        Dim tTemp As c_TeamDB = glTeamDB(t)
                        If tTemp.Name = "Pittsburgh" Then
                        End If
                        tTemp = Nothing
                    Next
                End If
            End If
            If glGlobal.Year = "2021 Extras" Then
                If glUserOpt.College Then
                    For j As Integer = 1 To glPlayersDB.Count - 1
                    Next
                End If
            End If
            If glGlobal.Year = "1967" Then
                If glUserOpt.College Then
                    For j As Integer = 1 To glPlayersDB.Count - 1
                    Next
                End If
            End If
            If glGlobal.Year = "1971" Then
                If glUserOpt.College Then
                    For j As Integer = 1 To glPlayersDB.Count - 1
                    Next
                End If
            End If
            If glGlobal.Year = "2019 FCS Championship" Then
                If glUserOpt.College Then
                    For j As Integer = 1 To glPlayersDB.Count - 1
                    Next
                End If
            End If
            If glUserOpt.College Then Call ExportForATR()

            ' Entry 801 is touched only when the schedule holds more than 801 games, and only
            ' while it is still in week 15, so repeated loads leave it at 13.
            If glUserOpt.College Then
                If glGlobal.Year = "2015" Then
                    If glScheduleDB.Count - 1 > 801 Then

                        If glScheduleDB(801).Week = 15 Then glScheduleDB(801).Week = 13
                    End If
                End If
                If glGlobal.Year = "2013" Then
                    For i1 As Integer = 1 To glDivDB.Count - 1
                        ' Each division takes its conference from a two-character slice of the
                        ' digit string: division i1 reads characters 2*i1-1 and 2*i1, so division
                        ' 3 reads characters 5 and 6.
                        glDivDB(i1).Conf = Val(Mid$("010202030404050506070708080909101011", 1 + (i1 - 1) * 2, 2))
                    Next
                End If
                ' For a regular college season with FreeTeams unset, FreeTeams becomes the number
                ' of teams before the first team with Div 0: if teams 1 to 120 have divisions and
                ' team 121 has 0, it is 120. The options file is written whether or not such a
                ' team was found, and a result of 0 makes the scan run again on the next load.
                If glSeasonOpt.Playoff = False And glSeasonOpt.Tourney = False And glSeasonOpt.Exhibition = False Then
                    If glSeasonOpt.FreeTeams = 0 Then
                        For i1 As Integer = 1 To glTeamDB.Count - 1
                            If glTeamDB(i1).Div = 0 Then
                                glSeasonOpt.FreeTeams = i1 - 1
                                Exit For
                            End If
                        Next
                        Call LSBinary(glSeasonOpt, sDir & "\options.s10", False)
                    End If
                End If
            End If


            ' With bDraft False, every player's CrossDef is cleared and CrossSkill is recomputed
            ' for each defensive record; CheckQB later drops any CrossDef whose two UIDs disagree.
            If bDraft = False Then
                For z As Integer = 1 To glPlayersDB.Count - 1
                    glPlayersDB(z).CrossDef = 0
                Next
                For z As Integer = 1 To glDefDB.Count - 1
                    If glDefDB(z).sName = "Millard" Then
                        z = z
                    End If
                    glDefDB(z).CrossSkill = CrossSkill(z, bDraft)
                Next
            End If

            For i = 1 To glPlayersDB.Count - 1
                If glPlayersDB(i).CrossDef > glDefDB.Count - 1 Then i = i
            Next
            ' Only players with a receiving position, Rec.Pos above 0, get RatePlayerOption.
            For i = 1 To glPlayersDB.Count - 1
                If glPlayersDB(i).Rec.Pos > 0 Then Call RatePlayerOption(i)
            Next

            If glUserOpt.College = True Then SetTeamRealStatsTotals()

            ' These repairs run on every load in this order; FixMVP and FixKey guard themselves
            ' with flags in glSeasonOpt, so their changes are applied once for each options file.
            FixPlayoffINOUT()
            FixMVP()
            FixCOLL1960()
            FixKey()
            CheckQB()
            FixInProgress()


            ' Runs once: a tournament season that has a start day but no TourneyDate flag gets
            ' SetTourneyDate from the season date, and the flag prevents a repeat.
            If glSeasonOpt.TourneyDate = False And glSeasonOpt.Tourney = True And glSeasonOpt.Day > 0 Then
                glSeasonOpt.TourneyDate = True
                SetTourneyDate(glSeasonOpt.Day, glSeasonOpt.Month, glSeasonOpt.Year)
            End If
            ' Runs once: the first load that finds IUOff False turns InternetUpdate off and sets
            ' IUOff, so a user who later turns updates back on keeps that choice.
            If glSeasonOpt.IUOff = False Then
                glSeasonOpt.IUOff = True
                glSeasonOpt.InternetUpdate = False
            End If
            sMsg = "Unable to set dome weather"

            ' SetSingleYear reads glTeamDB(1), so at least one team must be loaded at this point.
            SetSingleYear()
            Call RecalcInjuries()

            ' Runs once: pro seasons have every team's SAGSOS set to zero, and SOSClear is set in
            ' both modes, so a college season never clears it.
            If glSeasonOpt.SOSClear = False Then
                If glUserOpt.College = False Then
                    For i As Integer = 1 To glTeamDB.Count - 1
                        glTeamDB(i).SAGSOS = 0
                    Next
                End If
                glSeasonOpt.SOSClear = True
            End If

            ' glTBDiv has 20 slots; when its file is absent, slots 1 to 12 default to their own
            ' index and slots 13 to 20 to 0, and that default is written so later loads read it.
            If File.Exists(sDir & "\TBDiv.sat") = False Then
                For i = 1 To 12
                    glTBDiv(i) = i
                Next
                For i = 13 To 20
                    glTBDiv(i) = 0
                Next
                Call LSBinary(glTBDiv, sDir & "\TBDiv.sat", False)
            Else
                Call LSBinary(glTBDiv, sDir & "\TBDiv.sat", bLoad)
            End If

        Else
            ' On a save the current array is written as it stands, with no defaults applied.
            Call LSBinary(glTBDiv, sDir & "\TBDiv.sat", bLoad)
        End If
        ' Runs on both paths, so on a save a 0 in slot 12 is replaced only after the array was
        ' written, and the corrected value reaches disk on the next save.
        If glTBDiv(12) = 0 Then glTBDiv(12) = 12


        ' glTBWC is handled like glTBDiv, with slots 1 to 10 at their own index and 11 to 20 at 0
        ' by default, but without the slot 12 repair.
        If bLoad = True Then
            If File.Exists(sDir & "\TBWC.sat") = False Then
                For i = 1 To 10
                    glTBWC(i) = i
                Next
                For i = 11 To 20
                    glTBWC(i) = 0
                Next
                Call LSBinary(glTBWC, sDir & "\TBWC.sat", False)
            Else
                Call LSBinary(glTBWC, sDir & "\TBWC.sat", bLoad)
            End If
        Else
            Call LSBinary(glTBWC, sDir & "\TBWC.sat", bLoad)
        End If
        If bLoad = True Then
            ' For this college season, a set KeepQBStarts flag is cleared, SetStartingQBs runs for
            ' every team, and the player and team files are rewritten at once; glSeasonOpt itself
            ' is not written here.
            If glGlobal.Year = "2014" And glUserOpt.College = True Then
                If glSeasonOpt.KeepQBStarts = True Then
                    glSeasonOpt.KeepQBStarts = False
                    For t As Integer = 1 To glTeamDB.Count - 1
                        SetStartingQBs(t)
                    Next
                    Call LSBinary(glPlayersDB, sDir & "\player.s10", False)
                    Call LSBinary(glTeamDB, sDir & "\team.s10", False)
                End If
            End If

            sMsg = "Unable to restore stadiums"

            ' Y50 stays True only if every team's Y50 is True, and the first False team ends the
            ' scan; with no teams it stays True.
            glSeasonOpt.Y50 = True
            For t As Integer = 1 To glTeamDB.Count - 1
                If glTeamDB(t).Y50 = False Then
                    glSeasonOpt.Y50 = False
                    Exit For
                End If
            Next
            ' A season day of 0 means unset. It is taken from the first game in glScheduleNos
            ' order, or from today's date when the schedule holds only its index-0 entry.
            If glSeasonOpt.Day = 0 Then
                If glScheduleDB.Count < 2 Then
                    glSeasonOpt.Day = Today.Day
                    glSeasonOpt.Month = Today.Month
                    glSeasonOpt.Year = Today.Year
                Else
                    ' glScheduleNos(1) gives the schedule index of the first game in that order,
                    ' which need not be schedule entry 1.
                    glSeasonOpt.Day = glScheduleDB(glScheduleNos(1)).Day
                    glSeasonOpt.Month = glScheduleDB(glScheduleNos(1)).Month
                    glSeasonOpt.Year = glScheduleDB(glScheduleNos(1)).Year
                End If
            End If
            ' The save path calls BackUPStadiums first; on load, RestoreStadiums runs before dome
            ' weather is set.
            Call RestoreStadiums()

            sMsg = "Unable to set dome weather"

            Call SetDomeWeather()

            ' Teams with Draft set have their win, loss and tie counts reset to zero on every
            ' load.
            For i = 1 To glTeamDB.Count - 1
                If glTeamDB(i).Draft = True Then
                    glTeamDB(i).win = 0
                    glTeamDB(i).Loss = 0
                    glTeamDB(i).Tie = 0
                End If
            Next
            sMsg = "Unable to Fix UID"

            If bDraft = False Then
            End If

            sMsg = "Unable to Fix CrossUID"

            Call FixCrossUID()

            If glUserOpt.College = True Then
                If glGlobal.Year = "2016" Then
                    ' glGlobal.Team itself is the loop counter, so SetTeamDefAdjust runs with each
                    ' team index in turn, and the global ends one past the last team.
                    For glGlobal.Team = 1 To glTeamDB.Count - 1
                        Call SetTeamDefAdjust(0)
                    Next
                End If
            End If
            Call DisplayUID()


            sMsg = "Unable to set standings"

            ' Games per team is twice the game count divided by the team count, rounded by CInt:
            ' 88 games and 16 teams give 11, and 90 games give 11.25, which rounds to 11. Results
            ' under 10 become 10. Playoff seasons, and seasons with one team or none, use 16.
            If glSeasonOpt.Playoff = False Then
                If glTeamDB.Count - 1 > 1 Then
                    Call SetStandingsMaster()
                    If glUserOpt.College = True Then
                        Call SetStandingsMasterC()
                    End If

                    glSeasonOpt.GamesPT = CInt((glScheduleDB.Count - 1) / (glTeamDB.Count - 1) * 2)
                    If glSeasonOpt.GamesPT < 10 Then glSeasonOpt.GamesPT = 10
                Else
                    glSeasonOpt.GamesPT = 16
                End If
            Else
                glSeasonOpt.GamesPT = 16
            End If

            ' An exhibition season overrides the value above with 14 in college mode and 16 in pro
            ' mode.
            If glSeasonOpt.Exhibition = True And glUserOpt.College = True Then
                glSeasonOpt.GamesPT = 14
            ElseIf glSeasonOpt.Exhibition = True Then
                glSeasonOpt.GamesPT = 16
            End If

            SetPlayerRealStatsTotalsQBR()

            ' TeamSort is sized to the team count before SortTeamNames runs.
            ReDim glGlobal.TeamSort(glTeamDB.Count - 1)
            sMsg = "Unable to sort team names"

            Call SortTeamNames()

            LoadFootballs()

            ' The loaded season is recorded as the default for the current mode, and the user
            ' options are saved straight away.
            If glUserOpt.College = True Then
                glUserOpt.DefaultSeasonC = glGlobal.Year
            Else
                glUserOpt.DefaultSeasonP = glGlobal.Year
            End If
            sMsg = "Unable to save user options"

            Call SaveUserOptions()
            For z As Integer = 1 To glDefDB.Count - 1
                If glDefDB(z).DraftYear = "2021" Then
                End If
            Next
            ' For each offensive record, a Games of 0 on a rostered player becomes the team's
            ' games played, or GamesPT when the team has played none. Stats 58 and 59 are cleared
            ' in the S and T sets whenever stat 60 of that set is 0, and K.LNG is cleared when
            ' stat 43 is 0.
            For z As Integer = 1 To glPlayersDB.Count - 1
                If (glPlayersDB(z).RealStatsT(58) And (glPlayersDB(z).DraftYear = "2021")) <> 0 Then
                    glGlobal.Team = glPlayersDB(z).Team
                End If
                If glPlayersDB(z).Games = 0 Then
                    If glPlayersDB(z).Team > 0 Then
                        glPlayersDB(z).Games = glTeamDB(glPlayersDB(z).Team).win + glTeamDB(glPlayersDB(z).Team).Tie + glTeamDB(glPlayersDB(z).Team).Loss
                        If glPlayersDB(z).Games = 0 Then glPlayersDB(z).Games = glSeasonOpt.GamesPT

                    End If
                End If
                If glPlayersDB(z).RealStatsS(60) = 0 And glPlayersDB(z).RealStatsS(58) <> 0 Then
                    glPlayersDB(z).RealStatsS(58) = 0
                    glPlayersDB(z).RealStatsS(59) = 0
                End If
                If glPlayersDB(z).RealStatsT(60) = 0 And glPlayersDB(z).RealStatsT(58) <> 0 Then
                    glPlayersDB(z).RealStatsT(58) = 0
                    glPlayersDB(z).RealStatsT(59) = 0
                End If
                If glPlayersDB(z).RealStatsT(43) = 0 And glPlayersDB(z).K.LNG <> 0 Then glPlayersDB(z).K.LNG = 0
            Next
            ' Defensive records get the same Games default and the same clearing of stats 58 and
            ' 59, without the kicking check.
            For z As Integer = 1 To glDefDB.Count - 1
                If glDefDB(z).Games = 0 Then
                    If glDefDB(z).Team > 0 Then
                        glDefDB(z).Games = glTeamDB(glDefDB(z).Team).win + glTeamDB(glDefDB(z).Team).Tie + glTeamDB(glDefDB(z).Team).Loss
                        If glDefDB(z).Games = 0 Then glDefDB(z).Games = glSeasonOpt.GamesPT

                    End If
                End If
                If glDefDB(z).RealStatsS(60) = 0 And glDefDB(z).RealStatsS(58) <> 0 Then
                    glDefDB(z).RealStatsS(58) = 0
                    glDefDB(z).RealStatsS(59) = 0
                End If
                If glDefDB(z).RealStatsT(60) = 0 And glDefDB(z).RealStatsT(58) <> 0 Then
                    glDefDB(z).RealStatsT(58) = 0
                    glDefDB(z).RealStatsT(59) = 0
                End If
            Next

        Else
            ' On a save, stadium data is backed up first; then the season's InProgress and
            ' Completed flags are rebuilt from the schedule before the options file is written
            ' again.
            Call BackUPStadiums()

            glSeasonOpt.InProgress = False
            glSeasonOpt.Completed = True
            ' Only games with both teams set count. InProgress turns True if any such game is in
            ' progress or archived, Completed turns False if any game is neither, and the scan
            ' stops once both are settled. With three archived games, Completed stays True, so
            ' InProgress is cleared after the loop.
            For i As Integer = 1 To glScheduleDB.Count - 1
                If glScheduleDB(i).t(0) > 0 And glScheduleDB(i).t(1) > 0 Then
                    If glScheduleDB(i).InProgress = True Or glScheduleDB(i).Archived = True Then
                        glSeasonOpt.InProgress = True
                    End If
                    If glScheduleDB(i).InProgress = False And glScheduleDB(i).Archived = False Then
                        glSeasonOpt.Completed = False
                    End If
                    If glSeasonOpt.InProgress = True And glSeasonOpt.Completed = False Then
                        Exit For
                    End If
                End If
            Next
            If glSeasonOpt.Completed = True Then
                glSeasonOpt.InProgress = False
            End If
            ' The options file was already written by the LSBinary pass above; writing it again
            ' here puts the recomputed flags on disk.
            Call LSBinary(glSeasonOpt, sDir & "\options.s10", False)
            Call GetSeasons()
        End If
    End Sub

    ''' <summary>
    ''' Looks up a defensive record in Pos.txt in the user data folder, comparing fields 0 to 4 with
    ''' DraftYear, the team's Name and Nickname, cName and sName. Fields 5 and 6 replace OffPos and
    ''' DefPos only where those are already nonzero, so a record never gains a position it lacked.
    ''' Every line is read, so the last match wins.
    ''' </summary>
    Public Sub FindPos(ByVal iDef As Integer)
        Dim sPath As String = glUserPath & "data\Pos.txt"
        Dim pTemp As c_PlayersDefDB = glDefDB(iDef)
        Dim fsIN As FileStream
        Dim sIN As StreamReader
        Dim sTemp As String
        Dim arTemp() As String
        If File.Exists(sPath) = True Then
            fsIN = New FileStream(sPath, FileMode.Open)
            sIN = New StreamReader(fsIN)
            Do Until sIN.EndOfStream
                sTemp = sIN.ReadLine
                arTemp = Split(sTemp, ",", -1)
                If arTemp(3) = pTemp.cName And _
                    arTemp(4) = pTemp.sName And _
                    arTemp(0) = pTemp.DraftYear And _
                    arTemp(1) = glTeamDB(pTemp.Team).Name And _
                    arTemp(2) = glTeamDB(pTemp.Team).Nickname Then
                    Dim OffPos As Integer = Val(arTemp(5))
                    Dim Defpos As Integer = Val(arTemp(6))
                    If pTemp.Def.OffPos > 0 Then pTemp.Def.OffPos = OffPos
                    If pTemp.Def.DefPos > 0 Then pTemp.Def.DefPos = Defpos
                End If
            Loop
            sIN.Close()
            fsIN.Close()
        End If
        pTemp = Nothing
    End Sub

    ''' <summary>
    ''' Runs once per options file, with FixINOUT marking it done. For each rostered player whose
    ''' DraftYear is at least 1990, OnRoster.txt from the program folder (glPath, not glUserPath) is
    ''' read in full. Field 7 of the last line matching cName, sName, DraftYear and the team's Name
    ''' becomes OnRoster. The file is reopened for every such player, so its cost grows with players
    ''' times lines.
    ''' </summary>
    Public Sub SetPlayerONRoster()
        If glSeasonOpt.FixINOUT = True Then Exit Sub


        For x As Integer = 1 To glPlayersDB.Count - 1
            Dim pTemp As c_PlayersDB = glPlayersDB(x)

            If pTemp.DraftYear >= 1990 And pTemp.Team > 0 Then
                Dim sPath As String = glPath & "data\OnRoster.txt"
                Dim fsIN As FileStream
                Dim sIN As StreamReader
                Dim sTemp As String
                Dim arTemp() As String
                If File.Exists(sPath) = True Then
                    fsIN = New FileStream(sPath, FileMode.Open)
                    sIN = New StreamReader(fsIN)
                    Do Until sIN.EndOfStream
                        sTemp = sIN.ReadLine
                        arTemp = Split(sTemp, ",", -1)
                        If arTemp(0) = pTemp.cName And _
                            arTemp(1) = pTemp.sName And _
                            arTemp(2) = pTemp.DraftYear And _
                            arTemp(3) = glTeamDB(pTemp.Team).Name Then
                            pTemp.OnRoster = Val(arTemp(7))
                        End If
                    Loop
                    sIN.Close()
                    fsIN.Close()
                End If
            End If
            pTemp = Nothing
        Next
        glSeasonOpt.FixINOUT = True

    End Sub
    ''' <summary>
    ''' For each offensive record and then each defensive record, scans 2002Games.txt until a line
    ''' has the full name in field 1 and the team's name and nickname in field 0. InjRat is set to
    ''' 16 minus field 2, so a 4 gives 12. Unmatched players are appended, team first, to a separate
    ''' missing-players file for each record type; Append creates that file if it is absent. The
    ''' input file is opened without an existence check.
    ''' </summary>
    Public Sub Fix2002()
        For c As Integer = 1 To glPlayersDB.Count - 1
            Dim pTemp As c_PlayersDB = glPlayersDB(c)
            Dim fRat As Boolean = False
            Dim sPath As String = glUserPath & "2002Games.txt"
            Dim fsIN As FileStream
            Dim sIN As StreamReader
            Dim sTemp As String
            Dim arTemp() As String

            fsIN = New FileStream(sPath, FileMode.Open)
            sIN = New StreamReader(fsIN)
            Do Until sIN.EndOfStream = True Or fRat = True
                sTemp = sIN.ReadLine
                arTemp = Split(sTemp, ",", -1)
                If arTemp(1) = pTemp.cName & " " & pTemp.sName And _
                    arTemp(0) = glTeamDB(pTemp.Team).Name & " " & glTeamDB(pTemp.Team).Nickname Then
                    pTemp.InjRat = 16 - Val(arTemp(2))
                    fRat = True
                End If
            Loop
            sIN.Close()
            fsIN.Close()
            If fRat = False Then
                sPath = glUserPath & "2003Missing.txt"
                fsIN = New FileStream(sPath, FileMode.Append)
                Dim sw As New StreamWriter(fsIN)
                sw.WriteLine(glTeamDB(pTemp.Team).Name & " " & glTeamDB(pTemp.Team).Nickname & "," & pTemp.cName & " " & pTemp.sName)
                sw.Close()
                fsIN.Close()
            End If


            pTemp = Nothing
        Next
        For c As Integer = 1 To glDefDB.Count - 1
            Dim pTemp As c_PlayersDefDB = glDefDB(c)
            Dim fRat As Boolean = False
            Dim sPath As String = glUserPath & "2002Games.txt"
            Dim fsIN As FileStream
            Dim sIN As StreamReader
            Dim sTemp As String
            Dim arTemp() As String

            fsIN = New FileStream(sPath, FileMode.Open)
            sIN = New StreamReader(fsIN)
            Do Until sIN.EndOfStream = True Or fRat = True
                sTemp = sIN.ReadLine
                arTemp = Split(sTemp, ",", -1)
                If arTemp(1) = pTemp.cName & " " & pTemp.sName And _
                    arTemp(0) = glTeamDB(pTemp.Team).Name & " " & glTeamDB(pTemp.Team).Nickname Then
                    If arTemp(1) = "Kurt Vollers" Then
                        arTemp(1) = arTemp(1)
                    End If
                    pTemp.InjRat = 16 - Val(arTemp(2))
                    fRat = True
                End If
            Loop
            sIN.Close()
            fsIN.Close()
            If fRat = False Then
                sPath = glUserPath & "2003Missing_Def.txt"
                fsIN = New FileStream(sPath, FileMode.Append)
                Dim sw As New StreamWriter(fsIN)
                sw.WriteLine(glTeamDB(pTemp.Team).Name & " " & glTeamDB(pTemp.Team).Nickname & "," & pTemp.cName & " " & pTemp.sName)
                sw.Close()
                fsIN.Close()
            End If


            pTemp = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds glScheduleDB and glScheduleNos from a season-creation text file, picking the
    ''' college or pro folder by mode and forcing glGlobal.Year to that season. Both lists are
    ''' cleared and given their index-0 entries first, and each accepted game adds one entry to each
    ''' list, so glScheduleNos(n) starts equal to n. Only lines with exactly ten fields are used;
    ''' others are skipped without notice.
    ''' </summary>
    Public Sub Fix2015Schedule()
        Dim sPath As String
        sPath = glUserPath & "Season Creation\"
        If glUserOpt.College = True Then sPath = glUserPath & "Season Creation_C\"
        Dim fsIN As FileStream
        Dim sIN As StreamReader
        Dim arTemp(0) As String
        glGlobal.Year = "2015"
        Dim sFN As String = "2015\2015_Schedule.txt"
        fsIN = New FileStream(sPath & sFN, FileMode.Open)
        sIN = New StreamReader(fsIN)
        glScheduleDB.Clear()
        glScheduleDB.Add(New c_ScheduleDB)
        glScheduleNos.Clear()
        glScheduleNos.Add(0)
        Do Until sIN.EndOfStream
            arTemp = Split(sIN.ReadLine, ",", -1)
            If UBound(arTemp) = 9 Then
                glScheduleDB.Add(New c_ScheduleDB)
                glScheduleNos.Add(glScheduleDB.Count - 1)
                Dim sTemp1 As c_ScheduleDB = glScheduleDB(glScheduleDB.Count - 1)
                With sTemp1
                    ' The fields are, in order: week, day, month, year, two team names, a neutral
                    ' flag, a night flag, a game name and, in college mode only, a stadium number
                    ' that is used only when positive.
                    .Week = Val(arTemp(0))
                    If .Week = 14 Then .Week = 14
                    .Day = Val(arTemp(1))
                    .Month = Val(arTemp(2))
                    .Year = Val(arTemp(3))
                    .Neutral = arTemp(6) = "1"
                    .Night = arTemp(7) = "1"
                    .Name = arTemp(8)
                    If glUserOpt.College = True Then
                        If Val(arTemp(9)) > 0 Then .Stadium = Val(arTemp(9))
                    End If
                    ' Any game that carries a name is marked NoConf.
                    If .Name <> "" Then .NoConf = True

                    ' Teams are matched without regard to case, by Name in college mode and by
                    ' Name, a space and Nickname in pro mode, and the first match wins. An
                    ' unmatched team leaves its slot at 0 and raises a message with the game's
                    ' number; a missing stadium then defaults to the t(1) team's stadium.
                    For ii As Integer = 1 To glTeamDB.Count - 1
                        Dim s As String = LCase$(glTeamDB(ii).Name)
                        If glUserOpt.College = False Then s = LCase$(glTeamDB(ii).Name) & " " & LCase$(glTeamDB(ii).Nickname)
                        If s = LCase$(arTemp(4)) Then
                            .t(0) = ii
                            Exit For
                        End If
                    Next
                    For ii As Integer = 1 To glTeamDB.Count - 1
                        Dim s As String = LCase$(glTeamDB(ii).Name)
                        If glUserOpt.College = False Then s = LCase$(glTeamDB(ii).Name) & " " & LCase$(glTeamDB(ii).Nickname)
                        If s = LCase$(arTemp(5)) Then
                            .t(1) = ii
                            Exit For
                        End If
                    Next
                    If .t(0) = 0 Or .t(1) = 0 Then RooMessage("Schedule Issue", "Problem with Schedule #" & Format$(glScheduleDB.Count - 1), "", 2, False)
                    If .Stadium = 0 Then .Stadium = glTeamDB(.t(1)).Stadium
                End With
                sTemp1 = Nothing
            End If
        Loop
        sIN.Close()
        fsIN.Close()


    End Sub
    Public Sub CheckPlayerDups()
    End Sub

    ''' <summary>
    ''' Writes an audit of the season to a text file named after glGlobal.Year. It first compares
    ''' each team's totals with the sums over its players, then lists players whose positions and
    ''' stats disagree, and finally writes a second file of role counts per team. For each team, ar
    ''' is declared inside the loop, so the sums restart at zero. A line is written when a gap
    ''' reaches 10, or 20 for the RATT check and 3 for the SACKS and INTS checks.
    ''' </summary>
    Public Sub outputOddStuff()
        Dim fsOut As New FileStream(glUserPath & glGlobal.Year & "-Stuff.txt", FileMode.Create)
        Dim swOut As New StreamWriter(fsOut)
        Dim sTemp As String = ""
        ' iOff is indexed by team and by role columns 1 to 12, in the order of the header written
        ' to the count file. Its cells are Object, so a cell never incremented stays Nothing and
        ' prints as an empty field.
        Dim iOff(glTeamDB.Count - 1, 12) As Object
        Dim pTemp As c_PlayersDB

        For i = 1 To glTeamDB.Count - 1
            Dim ar(9) As Integer
            For z As Integer = 1 To glPlayersDB.Count - 1
                pTemp = glPlayersDB(z)
                If pTemp.Team = i Then
                    If pTemp.QB.IsQB = True Then iOff(i, 1) += 1
                    If pTemp.RB.Pos > 0 Then iOff(i, 2) += 1
                    If pTemp.Rec.Pos = 5 Then iOff(i, 3) += 1
                    If pTemp.Rec.Pos = 6 Then iOff(i, 4) += 1
                    If pTemp.K.FG_Att + pTemp.K.XP_Att > 0 Then iOff(i, 5) += 1
                    If pTemp.P.BaseP_Att > 0 Then iOff(i, 6) += 1
                    If pTemp.KR.BaseKR_Att > 0 Then iOff(i, 7) += 1
                    If pTemp.PR.BasePR_Att > 0 Then iOff(i, 8) += 1
                    ' Only records with IsQB, an RB position or a Rec position add to the first
                    ' three sums, while the return, kicking and punting sums take every player on
                    ' the team.
                    If pTemp.QB.IsQB = True Or pTemp.RB.Pos > 0 Or pTemp.Rec.Pos > 0 Then
                        ar(1) += pTemp.RealStatsT(2)
                        ar(2) += pTemp.RealStatsT(12)
                        ar(3) += pTemp.RealStatsT(17)
                    End If
                    ar(4) += pTemp.RealStatsT(28)
                    ar(5) += pTemp.RealStatsT(22)
                    ar(6) += pTemp.RealStatsT(43)
                    ar(7) += pTemp.RealStatsT(33)
                End If
                pTemp = Nothing
            Next
            ' For example, a team total of 520 against a player sum of 505 is a gap of 15, so one
            ' line with both values and the signed difference 15 is written.
            If Math.Abs(glTeamDB(i).StatsO(8) - ar(1)) >= 10 Then
                sTemp = glTeamDB(i).Name & ",PATT Team=" & glTeamDB(i).StatsO(8) & ", Players=" & ar(1) & "," & glTeamDB(i).StatsO(8) - ar(1)
                swOut.WriteLine(sTemp)
            End If
            If Math.Abs(glTeamDB(i).StatsO(15) - ar(2)) >= 20 Then
                sTemp = glTeamDB(i).Name & ",RATT Team=" & glTeamDB(i).StatsO(15) & ", Players=" & ar(2) & "," & glTeamDB(i).StatsO(15) - ar(2)
                swOut.WriteLine(sTemp)
            End If
            If Math.Abs(glTeamDB(i).StatsO(9) - ar(3)) >= 10 Then
                sTemp = glTeamDB(i).Name & ",REC Team=" & glTeamDB(i).StatsO(9) & ", Players=" & ar(3) & "," & glTeamDB(i).StatsO(9) - ar(3)
                swOut.WriteLine(sTemp)
            End If
            If Math.Abs(glTeamDB(i).StatsO(25) - ar(4)) >= 10 Then
                sTemp = glTeamDB(i).Name & ",KR Team=" & glTeamDB(i).StatsO(25) & ", Players=" & ar(4) & "," & glTeamDB(i).StatsO(25) - ar(4)
                swOut.WriteLine(sTemp)
            End If
            If Math.Abs(glTeamDB(i).StatsO(22) - ar(5)) >= 10 Then
                sTemp = glTeamDB(i).Name & ",PR Team=" & glTeamDB(i).StatsO(22) & ", Players=" & ar(5) & "," & glTeamDB(i).StatsO(22) - ar(5)
                swOut.WriteLine(sTemp)
            End If
            If Math.Abs(glTeamDB(i).StatsO(36) - ar(6)) >= 10 Then
                sTemp = glTeamDB(i).Name & ",FGA Team=" & glTeamDB(i).StatsO(36) & ", Players=" & ar(6) & "," & glTeamDB(i).StatsO(36) - ar(6)
                swOut.WriteLine(sTemp)
            End If
            If Math.Abs(glTeamDB(i).StatsO(28) - ar(7)) >= 10 Then
                sTemp = glTeamDB(i).Name & ",Punt Team=" & glTeamDB(i).StatsO(28) & ", Players=" & ar(7) & "," & glTeamDB(i).StatsO(28) - ar(7)
                swOut.WriteLine(sTemp)
            End If
            Dim pDef As c_PlayersDefDB
            For z As Integer = 1 To glDefDB.Count - 1
                pDef = glDefDB(z)
                If pDef.Team = i Then
                    If pDef.Def.OffPos > 0 Then iOff(i, 9) += 1
                    If pDef.Def.DefPos > 14 And pDef.Def.DefPos < 18 Then iOff(i, 10) += 1
                    If pDef.Def.DefPos > 17 And pDef.Def.DefPos < 21 Then iOff(i, 11) += 1
                    If pDef.Def.DefPos > 20 And pDef.Def.DefPos < 28 Then iOff(i, 12) += 1
                    ar(8) += pDef.RealStatsT(46)
                    ar(9) += pDef.RealStatsT(48)
                End If
                pDef = Nothing
            Next
            If Math.Abs(glTeamDB(i).StatsD(12) - ar(8)) >= 3 Then
                sTemp = glTeamDB(i).Name & ",SACKS Team=" & glTeamDB(i).StatsD(12) & ", Players=" & ar(8) & "," & glTeamDB(i).StatsD(12) - ar(8)
                swOut.WriteLine(sTemp)
            End If
            If Math.Abs(glTeamDB(i).StatsD(14) - ar(9)) >= 3 Then
                sTemp = glTeamDB(i).Name & ",INTS Team=" & glTeamDB(i).StatsD(14) & ", Players=" & ar(9) & "," & glTeamDB(i).StatsD(14) - ar(9)
                swOut.WriteLine(sTemp)
            End If
        Next
        Dim p As c_PlayersDB
        For i = 1 To glPlayersDB.Count - 1
            p = glPlayersDB(i)
            ' Offensive names equal to "jr" or ".jr" in any case are listed as JUNIOR; the
            ' defensive check further down matches ".Jr" exactly.
            If LCase$(p.cName) = ".jr" Or LCase$(p.sName) = ".jr" Or LCase$(p.cName) = "jr" Or LCase$(p.sName) = "jr" Then
                sTemp = glTeamDB(p.Team).Name & "," & p.cName & "," & p.sName & ", JUNIOR"
                swOut.WriteLine(sTemp)
            End If
            If p.QB.IsQB = True Then
                If p.RealStatsS(17) > 1 And p.Rec.Pos = 0 And p.RB.Pos = 0 Then
                    sTemp = glTeamDB(p.Team).Name & "," & p.cName & "," & p.sName & ", QB with " & p.RealStatsS(17) & " Receptions"
                    swOut.WriteLine(sTemp)
                End If
                If p.KR.BaseKR_Att > 0 Or p.PR.BasePR_Att > 0 Then
                    sTemp = glTeamDB(p.Team).Name & "," & p.cName & "," & p.sName & ", QB with " & p.PR.BasePR_Att + p.KR.BaseKR_Att & " Calculated Returns"
                    swOut.WriteLine(sTemp)
                Else
                    If p.RealStatsS(22) > 0 Or p.RealStatsS(28) > 0 Then
                        sTemp = glTeamDB(p.Team).Name & "," & p.cName & "," & p.sName & ", QB with " & p.RealStatsS(22) + p.RealStatsS(28) & " Raw Returns"
                        swOut.WriteLine(sTemp)
                    End If
                End If
            End If
            If p.QB.IsQB = False Then
                If p.RB.Pos = 0 And p.Rec.Pos = 0 Then
                    If p.RealStatsS(2) > 2 Then
                        sTemp = glTeamDB(p.Team).Name & "," & p.cName & "," & p.sName & ", Not QB/RB/WR PASS," & p.RealStatsS(2)
                        swOut.WriteLine(sTemp)
                    End If
                End If
                If p.Rec.Pos > 0 Then
                    If p.RealStatsS(12) > p.RealStatsS(17) Then
                        sTemp = glTeamDB(p.Team).Name & "," & p.cName & "," & p.sName & ",WR Rec/Rush," & p.RealStatsS(17) & "," & p.RealStatsS(12)
                        swOut.WriteLine(sTemp)
                    End If
                End If
                If p.RB.Pos > 2 Then
                    If p.RealStatsS(17) > p.RealStatsS(12) Then
                        sTemp = glTeamDB(p.Team).Name & "," & p.cName & "," & p.sName & ", RB Rush/Rec," & p.RealStatsS(12) & "," & p.RealStatsS(17)
                        swOut.WriteLine(sTemp)
                    End If
                End If
            End If
            ' An offensive record with sack or interception stats, 46 and 48, is listed only when
            ' no defensive record shares its team, cName and sName; the defensive loop below does
            ' the reverse for offensive stats.
            If p.RealStatsS(46) + p.RealStatsS(48) > 0 Then
                Dim fDef As Boolean = False
                For z As Integer = 1 To glDefDB.Count - 1
                    If p.Team = glDefDB(z).Team And _
                        p.cName = glDefDB(z).cName And _
                        p.sName = glDefDB(z).sName Then
                        fDef = True
                        Exit For
                    End If
                Next
                If fDef = False Then
                    sTemp = glTeamDB(p.Team).Name & "," & p.cName & "," & p.sName & ", INT+SACK," & p.RealStatsS(46) + p.RealStatsS(48)
                    swOut.WriteLine(sTemp)
                End If
            End If
            If p.RealStatsS(12) + p.RealStatsS(17) > 2 Then
                If p.RB.Pos = 0 And p.Rec.Pos = 0 Then
                    If p.QB.IsQB = False Then
                        If p.sName = "Price" Then
                            p.sName = p.sName
                        End If
                        Dim sPos As String = "NO OFF POS REC+RUSH"
                        If p.K.FG_Att + p.K.XP_Att > 0 Then sPos += "/KICKER"
                        If p.P.BaseP_Att > 0 Then sPos += "/PUNTER"
                        If p.KR.BaseKR_Att > 0 Then sPos += "/KR"
                        If p.PR.BasePR_Att > 0 Then sPos += "/PR"

                        sTemp = glTeamDB(p.Team).Name & "," & p.cName & "," & p.sName & "," & sPos & "," & p.RealStatsS(17) + p.RealStatsS(12)
                        swOut.WriteLine(sTemp)

                    End If
                End If
            End If
            p = Nothing
        Next
        Dim pDef2 As c_PlayersDefDB
        For i = 1 To glDefDB.Count - 1
            pDef2 = glDefDB(i)
            If pDef2.sName = "Mills" Then pDef2.sName = pDef2.sName
            If pDef2.cName = ".Jr" Or pDef2.sName = ".Jr" Then
                sTemp = glTeamDB(pDef2.Team).Name & "," & pDef2.cName & "," & pDef2.sName & ", JUNIOR"
                swOut.WriteLine(sTemp)
            End If
            If pDef2.RealStatsS(2) + pDef2.RealStatsS(12) + pDef2.RealStatsS(17) + pDef2.RealStatsS(22) + pDef2.RealStatsS(28) + pDef2.RealStatsS(33) + pDef2.RealStatsS(43) > 0 Then
                Dim fDef As Boolean = False
                For z As Integer = 1 To glPlayersDB.Count - 1
                    If pDef2.Team = glPlayersDB(z).Team And _
                        pDef2.cName = glPlayersDB(z).cName And _
                        pDef2.sName = glPlayersDB(z).sName Then
                        fDef = True
                        Exit For
                    End If
                Next
                If fDef = False Then
                    sTemp = glTeamDB(pDef2.Team).Name & "," & pDef2.cName & "," & pDef2.sName & ", OFF Activity"
                    swOut.WriteLine(sTemp)
                End If
            End If
            pDef2 = Nothing
        Next
        swOut.Close()
        fsOut.Close()
        ' The count file has a fixed name in the user folder, whatever the season, and is
        ' overwritten on each run.
        fsOut = New FileStream(glUserPath & "2017-PCount", FileMode.Create)
        swOut = New StreamWriter(fsOut)
        swOut.WriteLine("QB,RB,TE,WR,K,P,KR,PR,OL,DL,LB,DB")
        For i = 1 To glTeamDB.Count - 1
            Dim s As String = glTeamDB(i).Name
            For y As Integer = 1 To 12
                s = s & "," & iOff(i, y)
            Next
            swOut.WriteLine(s)
        Next
        swOut.Close()
        fsOut.Close()

    End Sub

    ''' <summary>
    ''' Sets RZ from the rules' BaseYear and writes the options file. The order of the cases
    ''' matters: 0 also satisfies the second case, so checking it first gives -4 for 0, -2 for other
    ''' years below 1978, and -8 for the rest.
    ''' </summary>
    Public Sub GetRZ()
        Dim sDir As String = glUserPath & fSeasonDir() & "\" & glGlobal.Year

        Select Case glSeasonRules.BaseYear
            Case Is = 0
                glSeasonOpt.RZ = -4
            Case Is < 1978
                glSeasonOpt.RZ = -2
            Case Else
                glSeasonOpt.RZ = -8
        End Select
        Call LSBinary(glSeasonOpt, sDir & "\options.s10", False)
    End Sub

    ''' <summary>
    ''' Runs for one season label only. Each line of a program data file gives GOut from field 3 and
    ''' GIn from field 4 to every offensive and defensive record that matches cName, sName and the
    ''' team's AKA. Both databases are scanned in full for each line, so a player found in both gets
    ''' the same values.
    ''' </summary>
    Public Sub LoadIO()
        If glGlobal.Year <> "2018" Then Exit Sub
        Dim sPath As String = glPath & "data\2018IO.txt"
        Dim fsIN As FileStream
        Dim sIN As StreamReader
        Dim sTemp As String
        Dim arTemp() As String
        Dim i As Integer
        fsIN = New FileStream(sPath, FileMode.Open, FileAccess.Read)
        sIN = New StreamReader(fsIN)
        Do Until sIN.EndOfStream = True
            sTemp = sIN.ReadLine
            arTemp = Split(sTemp, ",", -1)
            For i = 1 To glPlayersDB.Count - 1
                Dim pTemp As c_PlayersDB = glPlayersDB(i)
                If pTemp.cName = arTemp(0) And _
                    pTemp.sName = arTemp(1) And _
                    glTeamDB(pTemp.Team).AKA = arTemp(2) Then
                    pTemp.GIn = Val(arTemp(4))
                    pTemp.GOut = Val(arTemp(3))
                End If
                pTemp = Nothing
            Next
            For i = 1 To glDefDB.Count - 1
                Dim pTemp As c_PlayersDefDB = glDefDB(i)
                If pTemp.cName = arTemp(0) And _
                    pTemp.sName = arTemp(1) And _
                    glTeamDB(pTemp.Team).AKA = arTemp(2) Then
                    pTemp.GIn = Val(arTemp(4))
                    pTemp.GOut = Val(arTemp(3))
                End If
                pTemp = Nothing
            Next
        Loop
        sIN.Close()
        fsIN.Close()
    End Sub
    ''' <summary>
    ''' Writes one line per QB, holding team Name, cName, sName and Injured(1) to Injured(17), into
    ''' the current season folder; the file is recreated on each call.
    ''' </summary>
    Public Sub SaveQBStarts()
        Dim sPath As String = glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\QBStarts.txt"
        Dim fsOut As New FileStream(sPath, FileMode.Create, FileAccess.Write, FileShare.None)
        Dim swOut As New StreamWriter(fsOut)
        Dim sTemp As String

        For z As Integer = 1 To glPlayersDB.Count - 1
            Dim p As c_PlayersDB = glPlayersDB(z)
            If p.QB.IsQB = True Then
                sTemp = glTeamDB(p.Team).Name & "," & p.cName & "," & p.sName
                For i = 1 To 17
                    sTemp = sTemp & "," & p.Injured(i)
                Next
                swOut.WriteLine(sTemp)
            End If
            p = Nothing
        Next
        swOut.Close()
        fsOut.Close()
        swOut.Dispose()
        fsOut.Dispose()
    End Sub
    ''' <summary>
    ''' Reads those lines back, field i+2 going to Injured(i), but from the season-creation folder
    ''' rather than the season folder that SaveQBStarts writes to. A missing file ends the call
    ''' quietly, and every player matching a line's team Name, cName and sName is updated.
    ''' </summary>
    Public Sub LoadQBStarts()
        Dim sPath As String = glUserPath & "\Season Creation\" & glGlobal.Year & "\QBStarts.txt"
        If My.Computer.FileSystem.FileExists(glUserPath & "\Season Creation\" & glGlobal.Year & "\QBStarts.txt") = False Then Exit Sub
        Dim fsIN As FileStream
        Dim sIN As StreamReader
        Dim arTemp() As String

        fsIN = New FileStream(sPath, FileMode.Open, FileAccess.Read, FileShare.None)
        sIN = New StreamReader(fsIN)
        If File.Exists(sPath) = False Then Exit Sub
        Do Until sIN.EndOfStream = True
            arTemp = Split(sIN.ReadLine, ",")
            For z As Integer = 1 To glPlayersDB.Count - 1
                Dim p As c_PlayersDB = glPlayersDB(z)
                If arTemp(0) = glTeamDB(p.Team).Name Then
                    If arTemp(1) = p.cName Then
                        If arTemp(2) = p.sName Then
                            For i = 1 To 17
                                p.Injured(i) = Val(arTemp(i + 2))
                            Next
                        End If
                    End If
                End If
                p = Nothing
            Next
        Loop
        sIN.Close()
        fsIN.Close()
        sIN.Dispose()
        fsIN.Dispose()
    End Sub
    ''' <summary>
    ''' Exports the college season's setup and schedule as text into the college season-creation
    ''' folder. The setup file begins with the conference, division and team counts, then has one
    ''' line per entry; team keys take the form Year_Name_Nickname, which is the form Fix1977
    ''' matches.
    ''' </summary>
    Public Sub ExportInputFile()
        CreateDir(glUserPath & "Season Creation_C\" & glGlobal.Year)
        Dim sPath As String = glUserPath & "Season Creation_C\" & glGlobal.Year & "\" & glGlobal.Year & "_Setup.txt"
        Dim fsOut As New FileStream(sPath, FileMode.Create, FileAccess.Write, FileShare.None)
        Dim swOut As New StreamWriter(fsOut)
        swOut.WriteLine((glConfDB.Count - 1) & "," & (glDivDB.Count - 1) & "," & (glTeamDB.Count - 1))
        For i = 1 To glConfDB.Count - 1
            swOut.WriteLine(glConfDB(i).Name & "," & glConfDB(i).sName)
        Next
        For i = 1 To glDivDB.Count - 1
            swOut.WriteLine(glDivDB(i).Name & "," & glDivDB(i).Conf & "," & glDivDB(i).sName)
        Next
        For i = 1 To glTeamDB.Count - 1
            swOut.WriteLine(glTeamDB(i).Year & "_" & glTeamDB(i).Name & "_" & glTeamDB(i).Nickname & "," & glTeamDB(i).Conf & "," & glTeamDB(i).Div)
        Next
        swOut.Close()
        fsOut.Close()
        swOut.Dispose()
        fsOut.Dispose()
        sPath = glUserPath & "Season Creation_C\" & glGlobal.Year & "\" & glGlobal.Year & "_Schedule.txt"
        fsOut = New FileStream(sPath, FileMode.Create, FileAccess.Write, FileShare.None)
        swOut = New StreamWriter(fsOut)
        ' Schedule lines follow the column order of the first nine fields that Fix2015Schedule
        ' reads, with the neutral and night flags written as 1 or 0.
        For i = 1 To glScheduleDB.Count - 1
            Dim pTemp As c_ScheduleDB = glScheduleDB(i)
            Dim iNight As Integer = 0
            Dim iNeut As Integer = 0
            If pTemp.Night = True Then iNight = 1
            If pTemp.Neutral = True Then iNeut = 1
            swOut.WriteLine(pTemp.Week & "," & pTemp.Day & "," & pTemp.Month & "," & pTemp.Year & "," & _
                glTeamDB(pTemp.t(0)).Name & "," & _
                glTeamDB(pTemp.t(1)).Name & "," & _
                iNeut & "," & _
                iNight & "," & _
                pTemp.Name)
            pTemp = Nothing
        Next
        swOut.Close()
        fsOut.Close()
        swOut.Dispose()
        fsOut.Dispose()


    End Sub

    ''' <summary>
    ''' In playoff, tournament or exhibition seasons, every QB's GIn and GOut are set to zero, as
    ''' are those of the defensive record its CrossDef points to.
    ''' </summary>
    Public Sub FixPlayoffINOUT()
        If glSeasonOpt.Playoff = True Or glSeasonOpt.Tourney = True Or glSeasonOpt.Exhibition = True Then
            For i As Integer = 1 To glPlayersDB.Count - 1
                Dim pTemp1 As c_PlayersDB = glPlayersDB(i)
                If pTemp1.QB.IsQB = True Then
                    pTemp1.GIn = 0
                    pTemp1.GOut = 0
                    If pTemp1.CrossDef > 0 Then
                        glDefDB(pTemp1.CrossDef).GIn = 0
                        glDefDB(pTemp1.CrossDef).GOut = 0
                    End If
                End If
                pTemp1 = Nothing
            Next
        End If

    End Sub
    ''' <summary>
    ''' Writes one line per offensive record with chosen season-total stats; ExportCollegeLongs
    ''' writes to the same file name, so whichever runs last leaves its output.
    ''' </summary>
    Public Sub ExportCollegeLongsOLD()
        Dim sPath As String = glUserPath & "StatTeam_C\data\TeamSacks.txt"
        Dim fsOut As New FileStream(sPath, FileMode.Create, FileAccess.Write, FileShare.None)
        Dim swOut As New StreamWriter(fsOut)
        For i As Integer = 1 To glPlayersDB.Count - 1
            Dim pTemp As c_PlayersDB = glPlayersDB(i)
            Dim sTemp As String = glTeamDB(pTemp.Team).Name & " " & glTeamDB(pTemp.Team).Nickname & "_" & pTemp.cName & " " & pTemp.sName
            sTemp &= "," & pTemp.RealStatsT(9) & "," & pTemp.RealStatsT(10)
            sTemp &= "," & pTemp.RealStatsT(16)
            sTemp &= "," & pTemp.RealStatsT(21)
            sTemp &= "," & pTemp.RealStatsT(26)
            sTemp &= "," & pTemp.RealStatsT(31)
            sTemp &= "," & pTemp.RealStatsT(35)
            sTemp &= "," & pTemp.RealStatsT(41)
            swOut.WriteLine(sTemp)
            pTemp = Nothing
        Next
        swOut.Close()
        fsOut.Close()
    End Sub
    ''' <summary>
    ''' Writes one line per team: name and nickname, then offense stat slots 12 and 13.
    ''' </summary>
    Public Sub ExportCollegeLongs()
        Dim sPath As String = glUserPath & "StatTeam_C\data\TeamSacks.txt"
        Dim fsOut As New FileStream(sPath, FileMode.Create, FileAccess.Write, FileShare.None)
        Dim swOut As New StreamWriter(fsOut)
        For i As Integer = 1 To glTeamDB.Count - 1
            Dim pTemp As c_TeamDB = glTeamDB(i)
            Dim sTemp As String = pTemp.Name & " " & pTemp.Nickname
            sTemp &= "," & pTemp.StatsO(12) & "," & pTemp.StatsO(13)
            swOut.WriteLine(sTemp)
            pTemp = Nothing
        Next
        swOut.Close()
        fsOut.Close()
    End Sub
    ''' <summary>
    ''' Loads each season in a fixed range in college mode and writes one line per team with
    ''' colours, AKA, sName and stadium details. Each pass runs the full LoadSaveSeason load, which
    ''' includes saving user options with that season as the college default. Afterwards the globals
    ''' hold the last season loaded and college mode stays on.
    ''' </summary>
    Public Sub ExportCollegeDoDas()
        Dim sPath As String = glUserPath & "StatTeam_C\data\2020DoDas.txt"
        Dim fsOut As New FileStream(sPath, FileMode.Create, FileAccess.Write, FileShare.None)
        Dim swOut As New StreamWriter(fsOut)
        For y As Integer = 2012 To 2020
            glUserOpt.College = True
            glGlobal.Year = Format$(y)
            Call LoadSaveSeason(True, False)
            For i As Integer = 1 To glTeamDB.Count - 1
                Dim pTemp As c_TeamDB = glTeamDB(i)
                Dim sTemp As String = pTemp.Name & "," & pTemp.Nickname _
                    & "," & pTemp.BColour(0) & "," & pTemp.FColour(0) & "," & pTemp.HColour(0) & "," & pTemp.BColour(1) & "," & pTemp.FColour(1) & "," & pTemp.HColour(1) _
                    & "," & pTemp.AKA & "," & pTemp.sName _
                    & "," & pTemp.Stadium
                sTemp &= "," & glStadiumsCDB(pTemp.Stadium).Name & "," & glStadiumsCDB(pTemp.Stadium).Years
                swOut.WriteLine(sTemp)
                pTemp = Nothing
            Next
        Next
        swOut.Close()
        fsOut.Close()
        swOut.Dispose()
        fsOut.Dispose()
    End Sub
    ''' <summary>
    ''' For each team, writes its stadium record through LSBinary and a four-line text file of
    ''' coach, both colour sets, and AKA with sName. File names are built from the trimmed name and
    ''' nickname, and teams above FreeTeams are also echoed to debug output.
    ''' </summary>
    Public Sub ExportStatTeamData()
        For i As Integer = 1 To glTeamDB.Count - 1
            Dim pTemp As c_TeamDB = glTeamDB(i)
            Dim fi As String = glUserPath & "StatTeam_C\data\2019_" & Trim$(pTemp.Name) & "_" & Trim$(pTemp.Nickname) & "_Stadium.dat"
            Call LSBinary(glStadiumsCDB(pTemp.Stadium), fi, False)
            fi = glUserPath & "StatTeam_C\data\2019_" & Trim$(pTemp.Name) & "_" & Trim$(pTemp.Nickname) & "_Data.dat"
            Dim fs As New FileStream(fi, FileMode.Create, FileAccess.Write, FileShare.None)
            Dim sw As New StreamWriter(fs)
            sw.WriteLine(pTemp.CoachC(0) & "," & pTemp.CoachS(0) & "," & pTemp.CoachN(0))
            If i > glSeasonOpt.FreeTeams Then Debug.Print(pTemp.Name & "," & pTemp.CoachC(0) & "," & pTemp.CoachS(0))
            sw.WriteLine(pTemp.BColour(0) & "," & pTemp.FColour(0) & "," & pTemp.HColour(0))
            sw.WriteLine(pTemp.BColour(1) & "," & pTemp.FColour(1) & "," & pTemp.HColour(1))
            sw.WriteLine(pTemp.AKA & "," & pTemp.sName)
            sw.Close()
            fs.Close()
            sw.Dispose()
            fs.Dispose()
            pTemp = Nothing
        Next

    End Sub
    ''' <summary>
    ''' Puts all teams in one file, one comma-separated line each, with names, first coach, both
    ''' colour sets, AKA, sName and stadium number.
    ''' </summary>
    Public Sub ExportStatTeamData2022()
        Dim fi As String = glUserPath & "StatTeam\data\2022_Data.dat"
        Dim fs As New FileStream(fi, FileMode.Create, FileAccess.Write, FileShare.None)
        Dim sw As New StreamWriter(fs)
        For i As Integer = 1 To glTeamDB.Count - 1
            Dim pTemp As c_TeamDB = glTeamDB(i)
            Dim sTemp As String = pTemp.Name & "," & pTemp.Nickname
            sTemp &= "," & pTemp.CoachC(0) & "," & pTemp.CoachS(0) & "," & Trim$(pTemp.CoachN(0))
            sTemp &= "," & pTemp.BColour(0) & "," & pTemp.FColour(0) & "," & pTemp.HColour(0)
            sTemp &= "," & pTemp.BColour(1) & "," & pTemp.FColour(1) & "," & pTemp.HColour(1)
            sTemp &= "," & pTemp.AKA & "," & pTemp.sName
            sTemp &= "," & pTemp.Stadium
            sw.WriteLine(sTemp)
            pTemp = Nothing
        Next
        sw.Close()
        fs.Close()
        sw.Dispose()
        fs.Dispose()
    End Sub
    ''' <summary>
    ''' Writes a team's file only when it does not exist yet, so files already present are kept; the
    ''' stadium's name and city come from the college stadium list.
    ''' </summary>
    Public Sub ExportStatTeamData2019()
        For i As Integer = 1 To glTeamDB.Count - 1
            Dim pTemp As c_TeamDB = glTeamDB(i)
            Dim fi As String = glUserPath & "StatTeam_C\data_2019\" & Trim$(pTemp.Name) & "_" & Trim$(pTemp.Nickname) & "_Data.dat"
            If File.Exists(fi) = False Then
                Dim fs As New FileStream(fi, FileMode.Create, FileAccess.Write, FileShare.None)
                Dim sw As New StreamWriter(fs)
                Dim sTemp As String = pTemp.BColour(0) & "," & pTemp.FColour(0) & "," & pTemp.HColour(0)
                sTemp &= "," & pTemp.BColour(1) & "," & pTemp.FColour(1) & "," & pTemp.HColour(1)
                sTemp &= "," & pTemp.AKA & "," & pTemp.sName
                sTemp &= "," & glStadiumsCDB(pTemp.Stadium).Name & "," & glStadiumsCDB(pTemp.Stadium).City & "," & pTemp.Stadium
                sw.WriteLine(sTemp)
                sw.Close()
                fs.Close()
                sw.Dispose()
                fs.Dispose()
            End If
            pTemp = Nothing
        Next

    End Sub
    ''' <summary>
    ''' Pro variant: file names begin with Val of the team's Year, so a Year of "1234 Extras"
    ''' becomes 1234. Each team's stadium record and text data are written as in ExportStatTeamData,
    ''' and both coaches are echoed to debug output.
    ''' </summary>
    Public Sub ExportStatTeamDataPro()
        For i As Integer = 1 To glTeamDB.Count - 1
            Dim pTemp As c_TeamDB = glTeamDB(i)
            Dim sTemp1 As String = pTemp.CoachC(0) & "," & pTemp.CoachS(0) & "," & pTemp.CoachN(0)
            sTemp1 &= "," & pTemp.CoachC(1) & "," & pTemp.CoachS(1) & "," & pTemp.CoachN(1)
            Debug.Print(glTeamDB(i).AKA & "," & glStadiumsPDB(pTemp.Stadium).Name & "," & sTemp1)
            Dim fi As String = glUserPath & "StatTeam\data\" & Trim$(Val(pTemp.Year)) & "_" & Trim$(pTemp.Name) & "_" & Trim$(pTemp.Nickname) & "_Stadium.dat"
            Call LSBinary(glStadiumsPDB(pTemp.Stadium), fi, False)
            fi = glUserPath & "StatTeam\data\" & Trim$(Val(pTemp.Year)) & "_" & Trim$(pTemp.Name) & "_" & Trim$(pTemp.Nickname) & "_Data.dat"
            Dim fs As New FileStream(fi, FileMode.Create, FileAccess.Write, FileShare.None)
            Dim sw As New StreamWriter(fs)
            sw.WriteLine(pTemp.CoachC(0) & "," & pTemp.CoachS(0) & "," & pTemp.CoachN(0))
            sw.WriteLine(pTemp.BColour(0) & "," & pTemp.FColour(0) & "," & pTemp.HColour(0))
            sw.WriteLine(pTemp.BColour(1) & "," & pTemp.FColour(1) & "," & pTemp.HColour(1))
            sw.WriteLine(pTemp.AKA & "," & pTemp.sName)
            sw.Close()
            fs.Close()
            sw.Dispose()
            fs.Dispose()
            pTemp = Nothing
        Next
    End Sub
    ''' <summary>
    ''' For this season label, conference i takes the i-th abbreviation from the star-separated
    ''' list, so the list supplies eight short names in conference order.
    ''' </summary>
    Public Sub FixCOLL1960()
        If glGlobal.Year <> "1960 NCAA Season" Then Exit Sub
        Dim arDiv() As String = Split("NE*ATL*SE*Cen*MidW*SWC*Mnt*FarW", "*", -1)
        For i = 1 To glConfDB.Count - 1
            glConfDB(i).sName = arDiv(i - 1)
        Next

    End Sub
    ''' <summary>
    ''' Fills any UID entry whose Year is 0 from the owning record's DraftYear. Offensive records
    ''' are handled first, so when both kinds point at the same UID, the offensive DraftYear is the
    ''' one kept.
    ''' </summary>
    Public Sub FixUIDYear()
        For i = 1 To glPlayersDB.Count - 1
            If glUIDDB(glPlayersDB(i).UID).Year = 0 Then
                glUIDDB(glPlayersDB(i).UID).Year = glPlayersDB(i).DraftYear
            End If
        Next
        For i = 1 To glDefDB.Count - 1
            If glUIDDB(glDefDB(i).UID).Year = 0 Then
                glUIDDB(glDefDB(i).UID).Year = glDefDB(i).DraftYear
            End If
        Next

    End Sub
    ''' <summary>
    ''' Marks a game in progress when it is neither archived nor flagged already and its
    ''' four-digit-numbered game save file exists; SaveGame uses the same file naming.
    ''' </summary>
    Public Sub FixInProgress()
        For i As Integer = 1 To glScheduleDB.Count - 1
            Dim sgr As c_ScheduleDB = glScheduleDB(i)
            If sgr.Archived = False Then
                If sgr.InProgress = False Then
                    Dim sPath As String = glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\savegame\" & Right$("0000" & Format$(i), 4) & "_game.sav"
                    If File.Exists(sPath) Then sgr.InProgress = True
                End If
            End If
            sgr = Nothing
        Next
    End Sub
    ''' <summary>
    ''' In college mode for its own season label, and only if the test file exists, reads one
    ''' PuntRed value per line for teams 1 to FreeTeams. Setup2017, Setup2018 and Setup2015 do the
    ''' same with their own label and file.
    ''' </summary>
    Public Sub Setup2014()
        If glGlobal.Year = "2016" And glUserOpt.College = True Then
            Dim sPath As String = glUserPath & "Test\2016_PuntRed.txt"
            If File.Exists(sPath) Then
                Dim fsIN As FileStream, sIN As StreamReader
                fsIN = New FileStream(sPath, FileMode.Open)
                sIN = New StreamReader(fsIN)
                For i As Integer = 1 To glSeasonOpt.FreeTeams
                    glTeamDB(i).PuntRed = Val(sIN.ReadLine)
                Next
                sIN.Close()
                fsIN.Close()
            End If
        End If
    End Sub
    Public Sub Setup2017()
        If glGlobal.Year = "2017" And glUserOpt.College = True Then
            Dim sPath As String = glUserPath & "Test\2017_PuntRed.txt"
            If File.Exists(sPath) Then
                Dim fsIN As FileStream, sIN As StreamReader
                fsIN = New FileStream(sPath, FileMode.Open)
                sIN = New StreamReader(fsIN)
                For i As Integer = 1 To glSeasonOpt.FreeTeams
                    glTeamDB(i).PuntRed = Val(sIN.ReadLine)
                Next
                sIN.Close()
                fsIN.Close()
            End If
        End If
    End Sub
    Public Sub Setup2018()
        If glGlobal.Year = "2018" And glUserOpt.College = True Then
            Dim sPath As String = glUserPath & "Test\2018_PuntRed.txt"
            If File.Exists(sPath) Then
                Dim fsIN As FileStream, sIN As StreamReader
                fsIN = New FileStream(sPath, FileMode.Open)
                sIN = New StreamReader(fsIN)
                For i As Integer = 1 To glSeasonOpt.FreeTeams
                    glTeamDB(i).PuntRed = Val(sIN.ReadLine)
                Next
                sIN.Close()
                fsIN.Close()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Empties RegCode on every offensive record in memory only; nothing is written to disk.
    ''' </summary>
    Public Sub ClearReg()
        For z As Integer = 1 To glPlayersDB.Count - 1
            glPlayersDB(z).RegCode = ""

        Next
    End Sub
    ''' <summary>
    ''' For its own season label in college mode, sets PuntRed and PuntRedLBR to zero for teams 1 to
    ''' FreeTeams and takes PuntRedDef from the first field of each line.
    ''' </summary>
    Public Sub Setup2019()
        If glGlobal.Year = "2023" And glUserOpt.College = True Then
            Dim sPath As String = glUserPath & "Test\2023_PuntRedBack.txt"
            If File.Exists(sPath) Then
                Dim fsIN As FileStream, sIN As StreamReader, arTemp() As String
                fsIN = New FileStream(sPath, FileMode.Open)
                sIN = New StreamReader(fsIN)
                For i As Integer = 1 To glSeasonOpt.FreeTeams
                    arTemp = Split(sIN.ReadLine, ",", -1)
                    glTeamDB(i).PuntRed = 0
                    glTeamDB(i).PuntRedLBR = 0
                    glTeamDB(i).PuntRedDef = Val(arTemp(0))
                Next
                sIN.Close()
                fsIN.Close()
            End If
        End If
    End Sub
    Public Sub Setup2015()
        If glGlobal.Year = "2015" And glUserOpt.College = True Then
            Dim sPath As String = glUserPath & "Test\2015_PuntRed.txt"
            If File.Exists(sPath) Then
                Dim fsIN As FileStream, sIN As StreamReader
                fsIN = New FileStream(sPath, FileMode.Open)
                sIN = New StreamReader(fsIN)
                For i As Integer = 1 To glSeasonOpt.FreeTeams
                    glTeamDB(i).PuntRed = Val(sIN.ReadLine)
                Next
                sIN.Close()
                fsIN.Close()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stamps every offensive record's RegCode with a fixed label and writes the player file to the
    ''' current season folder straight away.
    ''' </summary>
    Public Sub Setup2013()
        For z As Integer = 1 To glPlayersDB.Count - 1
            glPlayersDB(z).RegCode = "2013"
        Next
        Dim sDir As String = glUserPath & fSeasonDir() & "\" & glGlobal.Year
        Call LSBinary(glPlayersDB, sDir & "\player.s10", False)
    End Sub
    ''' <summary>
    ''' Replaces the conferences and divisions with one pair per line of the conference file, each
    ''' division pointing at the conference with the same index. Then, for each line of the teams
    ''' file, the first team whose "1977_" key matches gets that line's Conf and Div. Teams not
    ''' listed keep their old values.
    ''' </summary>
    Public Sub Fix1977()
        Dim fsIN As New FileStream(glPath & "1977_Conf.txt", FileMode.Open, FileAccess.Read)
        glConfDB.Clear()
        glConfDB.Add(New c_ConfDB)
        glDivDB.Clear()
        glDivDB.Add(New c_DivDB)
        Dim srIN As New StreamReader(fsIN)
        Dim arTemp() As String
        Do Until srIN.EndOfStream
            arTemp = Split(srIN.ReadLine, ",", -1)
            glConfDB.Add(New c_ConfDB)
            glDivDB.Add(New c_DivDB)
            glConfDB(glConfDB.Count - 1).Name = arTemp(0)
            glConfDB(glConfDB.Count - 1).sName = arTemp(1)
            glDivDB(glDivDB.Count - 1).Conf = glDivDB.Count - 1
            glDivDB(glDivDB.Count - 1).Name = arTemp(0)
            glDivDB(glDivDB.Count - 1).sName = arTemp(1)
        Loop
        srIN.Close()
        fsIN.Close()
        fsIN = New FileStream(glPath & "1977_Teams.txt", FileMode.Open, FileAccess.Read)
        srIN = New StreamReader(fsIN)

        Do Until srIN.EndOfStream
            arTemp = Split(srIN.ReadLine, ",", -1)
            If arTemp(0) = "1977_Miami (Oh)_Indians" Then arTemp(0) = arTemp(0)
            For i As Integer = 1 To glTeamDB.Count - 1
                If Left$(glTeamDB(i).Name, 5) = "Miami" Then glTeamDB(i).Name = glTeamDB(i).Name
                If "1977_" & Trim$(glTeamDB(i).Name) & "_" & Trim$(glTeamDB(i).Nickname) = arTemp(0) Then
                    glTeamDB(i).Conf = Val(arTemp(1))
                    glTeamDB(i).Div = Val(arTemp(2))
                    Exit For

                End If
            Next
        Loop
        srIN.Close()
        fsIN.Close()
    End Sub
    ''' <summary>
    ''' Runs once per options file for this college season: RecalcKey_Click runs for each team with
    ''' glGlobal.Team set to it, and the global goes back to 0 after each call.
    ''' </summary>
    Public Sub FixKey()
        If glUserOpt.College = True Then
            If glGlobal.Year = "2012" Then
                If glSeasonOpt.KeyFix = False Then
                    glSeasonOpt.KeyFix = True
                    For i As Integer = 1 To glTeamDB.Count - 1
                        glGlobal.Team = i
                        RecalcKey_Click()
                        glGlobal.Team = 0

                    Next
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs once: copies MVP data from each archived game's box score into the schedule. fLoad_GA
    ''' with bClear True resets glGA before loading into slot 0. Stat 3 above 200 is divided by 10
    ''' before it is stored, so 245 becomes 24.5.
    ''' </summary>
    Public Sub FixMVP()
        If glSeasonOpt.MVPFix = False Then
            glSeasonOpt.MVPFix = True
            For i As Integer = 1 To glScheduleDB.Count - 1
                If glScheduleDB(i).Archived = True Then
                    If fLoad_GA(i, True, 0) = True Then
                        For z As Integer = 0 To 25
                            glScheduleDB(i).MVPStats(z) = glGA(glGlobal.RTSGame).MVP.MVPStats(z)
                            If glScheduleDB(i).MVPStats(z) > 200 And z = 3 Then glScheduleDB(i).MVPStats(z) /= 10

                            glScheduleDB(i).MVPTeam = glGA(glGlobal.RTSGame).MVP.MVPTeam
                            glScheduleDB(i).MVP = glGA(glGlobal.RTSGame).MVP.MVPPlayer
                        Next
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Clears any CrossDef whose target defensive record has a different UID, so a cross link
    ''' survives only when both records share one UID.
    ''' </summary>
    Public Sub CheckQB()
        For i As Integer = 1 To glPlayersDB.Count - 1
            If glPlayersDB(i).CrossDef > 0 Then
                If glPlayersDB(i).UID <> glDefDB(glPlayersDB(i).CrossDef).UID Then
                    i = i
                    glPlayersDB(i).CrossDef = 0
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' The first pass takes each game's Dome flag from the college or pro stadium list, by mode,
    ''' and gives dome games no wind and a temperature of 62. Any exception ends that pass without a
    ''' message. The second pass gives every game with both teams set and a Temp still at 0 a Cloud
    ''' of -99 and a new forecast; dome games already sit at 62, so they are skipped.
    ''' </summary>
    Public Sub SetDomeWeather()
        Try
            For i As Integer = 1 To glScheduleDB.Count - 1
                Dim sgr As c_ScheduleDB = glScheduleDB(i)
                If sgr.Stadium > 0 Then
                    If glUserOpt.College = True Then
                        sgr.Weather.Dome = (glStadiumsCDB(sgr.Stadium).Dome = 1)
                    Else
                        sgr.Weather.Dome = (glStadiumsPDB(sgr.Stadium).Dome = 1)
                    End If
                    If sgr.Weather.Dome = True Then
                        sgr.Weather.WindS = 0
                        sgr.Weather.Temp = 62
                    End If
                End If
                sgr = Nothing
            Next

        Catch
        End Try
        For i As Integer = 1 To glScheduleDB.Count - 1
            If glScheduleDB(i).t(0) > 0 And glScheduleDB(i).t(1) > 0 Then
                If glScheduleDB(i).Weather.Temp = 0 Then
                    glScheduleDB(i).Weather.Cloud = -99
                    SetWeatherForecast(i)
                End If
            End If

        Next
    End Sub
    ''' <summary>
    ''' Year1 is True only when every team shares team 1's Year string; the method reads
    ''' glTeamDB(1), so at least one team must be loaded.
    ''' </summary>
    Public Sub SetSingleYear()
        Dim tstr As String = glTeamDB(1).Year
        glSeasonOpt.Year1 = True
        For i As Integer = 1 To glTeamDB.Count - 1
            If glTeamDB(i).Year <> tstr Then
                glSeasonOpt.Year1 = False
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Replaces FN with Text plus a line terminator; GetTextFromFile returns only the first line,
    ''' so text with line breaks does not round-trip.
    ''' </summary>
    Public Sub PutTextToFile(ByVal FN As String, ByVal Text As String)
        Dim fsOut As New FileStream(FN, FileMode.Create, FileAccess.Write, FileShare.None)
        Dim swOut As New StreamWriter(fsOut)
        swOut.WriteLine(Text)
        swOut.Close()
        fsOut.Close()
        swOut.Dispose()
        fsOut.Dispose()
    End Sub
    ''' <summary>
    ''' Returns an empty string for a missing file; an empty file gives Nothing, because ReadLine
    ''' returns Nothing at end of stream.
    ''' </summary>
    Public Function GetTextFromFile(ByVal FN As String) As String
        If File.Exists(FN) = False Then Return ""

        Dim fsIN As FileStream, sIN As StreamReader
        fsIN = New FileStream(FN, FileMode.Open, FileAccess.Read, FileShare.None)
        sIN = New StreamReader(fsIN)
        GetTextFromFile = sIN.ReadLine
        sIN.Close()
        fsIN.Close()
        sIN.Dispose()
        fsIN.Dispose()
    End Function
    ''' <summary>
    ''' For each team, with glGlobal.Team set to it, reopens the pro averages file. Fields 1 to 13
    ''' of the first line whose field 0 equals the team's Year are copied into Avg_Stats(0) to
    ''' Avg_Stats(12), and then RateTeam runs. A team with no matching line keeps its old averages
    ''' but is still rated.
    ''' </summary>
    Public Sub Fix2022()
        For i As Integer = 1 To glTeamDB.Count - 1
            glGlobal.Team = i
            Dim fsIN As New FileStream(glPath & "data\Ratings\Pro_Season_Avgs.dat", FileMode.Open, FileAccess.Read)
            Dim srIN As New StreamReader(fsIN)
            Dim fFound As Boolean = False
            Do Until srIN.EndOfStream = True Or fFound = True
                Dim arTemp() As String = Split(srIN.ReadLine, ",", -1)
                If arTemp(0) = glTeamDB(glGlobal.Team).Year Then
                    For j As Integer = 0 To 12
                        glTeamDB(glGlobal.Team).Avg_Stats(j) = Val(arTemp(j + 1))
                    Next
                    fFound = True
                End If
            Loop
            srIN.Close()
            fsIN.Close()
            RateTeam(i)
        Next
    End Sub
    ''' <summary>
    ''' Does the same lookup on the college averages file, then sets DefRun to 60 minus five times
    ''' RunDef, so RunDef 3 gives 45. AdjustDR follows, then GetKeyDefDraft or GetKeyDef as the
    ''' team's Draft flag decides, then SetPV, all with glGlobal.Team holding the team.
    ''' </summary>
    Public Sub Fix1967()
        For i As Integer = 1 To glTeamDB.Count - 1
            glGlobal.Team = i
            Dim fsIN As New FileStream(glPath & "data\Ratings\College_Season_Avgs.dat", FileMode.Open, FileAccess.Read)
            Dim srIN As New StreamReader(fsIN)
            Dim fFound As Boolean = False
            Do Until srIN.EndOfStream = True Or fFound = True
                Dim arTemp() As String = Split(srIN.ReadLine, ",", -1)
                If arTemp(0) = glTeamDB(glGlobal.Team).Year Then
                    For j As Integer = 0 To 12
                        glTeamDB(glGlobal.Team).Avg_Stats(j) = Val(arTemp(j + 1))
                    Next
                    fFound = True
                End If
            Loop
            srIN.Close()
            fsIN.Close()
            RateTeam(i)
            Dim rd As Integer = 60 - (glTeamDB(glGlobal.Team).RunDef * 5)
            glTeamDB(glGlobal.Team).DefRun = rd
            AdjustDR(False, False)
            If glTeamDB(glGlobal.Team).Draft = True Then
                GetKeyDefDraft(False, False, glGlobal.Team, True)
            Else
                GetKeyDef(False, 0)
            End If
            SetPV(False)
        Next

    End Sub
    ''' <summary>
    ''' Runs the same rating sequence as Fix1967, without the averages lookup.
    ''' </summary>
    Public Sub Fix1987()
        For i As Integer = 1 To glTeamDB.Count - 1
            glGlobal.Team = i
            If glTeamDB(i).Name = "California" Then i = i
            RateTeam(i)
            Dim RD As Integer = 60 - (glTeamDB(glGlobal.Team).RunDef * 5)
            glTeamDB(glGlobal.Team).DefRun = RD
            AdjustDR(False, False)
            If glTeamDB(glGlobal.Team).Draft = True Then
                GetKeyDefDraft(False, False, glGlobal.Team, True)
            Else
                GetKeyDef(False, 0)
            End If
            SetPV(False)
        Next

    End Sub
    ''' <summary>
    ''' Saves the current game as a box score named from the season label, the four-digit game id, a
    ''' dash, and each team's trimmed name followed by its score. For id 37 the name begins with the
    ''' label and "0037-". fLoad_GA finds the file by the label-and-id prefix alone, so the names
    ''' and scores that follow do not affect loading.
    ''' </summary>
    Public Sub Save_GA_New(Optional ByVal Import As Boolean = False)
        Dim sPath As String = glGlobal.Year & Right$("0000" & Format$(glGA(glGlobal.RTSGame).id), 4)
        sPath = sPath & "-" & Trim$(glTeamDB(glGA(glGlobal.RTSGame).TeamID(0)).Name) & " " & _
            Format$(glGA(glGlobal.RTSGame).Pts(0, 0))
        sPath = sPath & " " & Trim$(glTeamDB(glGA(glGlobal.RTSGame).TeamID(1)).Name) & " " & _
            Format$(glGA(glGlobal.RTSGame).Pts(0, 1))
        sPath = glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Boxscores\" & sPath & ".box"
        Call SerializeBinary(glGA(glGlobal.RTSGame), sPath)
    End Sub
    ''' <summary>
    ''' Returns False when no box score begins with the label and padded id. Otherwise, if bClear is
    ''' set, glGA is emptied and ClearGA adds one fresh entry so slot 0 exists. The first file
    ''' GetFiles returns is then loaded into glGA(RTS) and True is returned; any further matches are
    ''' ignored.
    ''' </summary>
    Public Function fLoad_GA(ByVal iID As Integer, ByVal bClear As Boolean, ByVal RTS As Integer) As Boolean
        Dim sTemp As String
        Dim fFound As Boolean = False
        sTemp = glGlobal.Year & Right$("0000" & Format$(iID), 4)
        Dim dirInfo As New System.IO.DirectoryInfo(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Boxscores")
        Dim foInfo As System.IO.FileInfo() = dirInfo.GetFiles(sTemp & "*.*")
        Dim foFile As System.IO.FileInfo
        If foInfo.Length = 0 Then
            Return fFound
        End If
        For Each foFile In foInfo
            If bClear Then
                glGA.Clear()
                Call ClearGA()
            End If
            Call DeSerializeBinary(glGA(RTS), foFile.FullName)
            Return True
        Next
    End Function
    ''' <summary>
    ''' Appends one blank c_GA rather than resetting an existing one. GATeam is sized 181 by 2,
    ''' GAStats holds two new entries, and each other list holds a single new entry.
    ''' </summary>
    Public Sub ClearGA()
        glGA.Add(New c_GA)
        With glGA(glGA.Count - 1)
            ReDim .GATeam(180, 1)
            .GAStats.Clear()
            .GAStats.Add(New c_Stats1_COL(90))
            .GAStats.Add(New c_Stats1_COL(90))
            .GADrive.Clear()
            .GADrive.Add(New c_BigDrive)
            .GAPBP.Clear()
            .GAPBP.Add(New c_PBP)
            .GAScoreline.Clear()
            .GAScoreline.Add(New c_Scoreline)
            .MVP = New c_GameMVP
            .GAS = New c_GAS
            .PlayCalling = New c_PlayCalling
            .FilmComm.Clear()
            .FilmComm.Add(New c_FilmComm)

            .FilmHeader.Clear()
            .FilmHeader.Add(New c_FilmHeader)
        End With
    End Sub
    ''' <summary>
    ''' Marks the schedule entry for glGA(RTS).id as in progress, then writes the game's GA and Game
    ''' objects as two four-digit-numbered files. Viewing is set to False during the write and
    ''' restored afterwards, so a reloaded game never starts in viewing state. DoEvents then lets
    ''' the UI handle pending messages.
    ''' </summary>
    Public Sub SaveGame(ByVal sID As Integer, ByVal RTS As Integer)
        glScheduleDB(glGA(RTS).id).InProgress = True
        Dim bView As Boolean = glGame(RTS).Viewing
        glGame(RTS).Viewing = False
        Call SerializeBinary(glGA(RTS), glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\SaveGame\" & Right$("0000" & Format$(sID), 4) & "_GA.sav")
        Call SerializeBinary(glGame(RTS), glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\SaveGame\" & Right$("0000" & Format$(sID), 4) & "_Game.sav")
        glGame(RTS).Viewing = bView
        DoEvents()
    End Sub
    ''' <summary>
    ''' Reverses SaveGame: clears InProgress on sID and deletes both save files.
    ''' </summary>
    Public Sub KillSG(ByVal sID As Integer)
        glScheduleDB(sID).InProgress = False
        KillFile(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\SaveGame\" & Right$("0000" & Format$(sID), 4) & "_GA.sav")
        KillFile(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\SaveGame\" & Right$("0000" & Format$(sID), 4) & "_Game.sav")
        DoEvents()
    End Sub

    ''' <summary>
    ''' For teams 1 to FreeTeams, finds the index file line whose field 0 is the team's Name and
    ''' Nickname; field 1 names a per-team file in the matching subfolder. Each defensive player on
    ''' the team rereads that file, and a line whose fields 0 and 1 match sName and cName turns its
    ''' position text into a DefPos code. Players still at 15 or 21 without a match go to debug
    ''' output. GetKeyDef, AdjustDR and SetPV then run for the team.
    ''' </summary>
    Public Sub UpdateFox()
        For z As Integer = 1 To glSeasonOpt.FreeTeams
            Dim tTemp As c_TeamDB = glTeamDB(z)
            glGlobal.Team = z
            Dim fsIN As New FileStream(glUserPath & "Ourlads.txt", FileMode.Open)
            Dim srIN As New StreamReader(fsIN)
            Do Until srIN.EndOfStream = True
                Dim arTemp() As String = Split(srIN.ReadLine, ",", -1)
                If arTemp(0) = tTemp.Name & " " & tTemp.Nickname Then
                    For q As Integer = 1 To glDefDB.Count - 1
                        Dim dTemp As c_PlayersDefDB = glDefDB(q)
                        If dTemp.Team = z And dTemp.Def.DefPos > 0 Then
                            Dim fsIN1 As New FileStream(glUserPath & "Ourlads\" & arTemp(1) & ".txt", FileMode.Open)
                            Dim srIN1 As New StreamReader(fsIN1)
                            Dim fChk As Boolean = False
                            Do Until srIN1.EndOfStream = True
                                Dim arTemp1() As String = Split(srIN1.ReadLine, ",", -1)
                                If UBound(arTemp1) > 0 Then
                                    If Trim$(arTemp1(0)) = dTemp.sName And Trim$(arTemp1(1)) = dTemp.cName Then
                                        fChk = True
                                        ' DE and DE/OLB give 16, DL gives 15, DT and NT give 17,
                                        ' every LB form gives 18, DB gives 21, the CB forms give
                                        ' 22 and the S forms give 25; a line tagged "OLB/DE"
                                        ' therefore sets 18, not 16. Offensive tags and unknown
                                        ' text leave DefPos as it was.
                                        Select Case arTemp1(2)
                                            Case "DE" : dTemp.Def.DefPos = 16
                                            Case "DE/OLB" : dTemp.Def.DefPos = 16
                                            Case "DB" : dTemp.Def.DefPos = 21
                                            Case "DL" : dTemp.Def.DefPos = 15
                                            Case "DT", "NT" : dTemp.Def.DefPos = 17
                                            Case "ILB", "OLB", "LB", "OLB/DE", "FB/LB", "LB/LS" : dTemp.Def.DefPos = 18
                                            Case "S", "SS", "FS", "S/LB" : dTemp.Def.DefPos = 25
                                            Case "CB", "CB/WR", "WR/CB" : dTemp.Def.DefPos = 22
                                            Case "LB/S" : dTemp.Def.DefPos = 18
                                            Case "WR", "OG", "OL", "RS/WR", "LS", "TE" ' offense
                                            Case Else : arTemp1(2) = arTemp1(2)

                                        End Select
                                    End If
                                End If
                            Loop
                            srIN1.Close()
                            fsIN1.Close()
                            srIN1 = Nothing
                            fsIN1 = Nothing
                            If fChk = False And (dTemp.Def.DefPos = 15 Or dTemp.Def.DefPos = 21) Then
                                Debug.Print(glTeamDB(z).Name & "," & dTemp.cName & "," & dTemp.sName)
                            End If
                        End If
                        dTemp = Nothing
                    Next
                End If
            Loop
            srIN.Close()
            fsIN.Close()
            srIN = Nothing
            fsIN = Nothing
            GetKeyDef(False, 0)
            AdjustDR(False, False)
            SetPV(False)
            tTemp = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Matches UpdateFox statement for statement, so a change made to one needs to be made to the
    ''' other as well.
    ''' </summary>
    Public Sub UpdateFoxPro()
        For z As Integer = 1 To glSeasonOpt.FreeTeams
            Dim tTemp As c_TeamDB = glTeamDB(z)
            glGlobal.Team = z
            Dim fsIN As New FileStream(glUserPath & "Ourlads.txt", FileMode.Open)
            Dim srIN As New StreamReader(fsIN)
            Do Until srIN.EndOfStream = True
                Dim arTemp() As String = Split(srIN.ReadLine, ",", -1)
                If arTemp(0) = tTemp.Name & " " & tTemp.Nickname Then
                    For q As Integer = 1 To glDefDB.Count - 1
                        Dim dTemp As c_PlayersDefDB = glDefDB(q)
                        If dTemp.Team = z And dTemp.Def.DefPos > 0 Then
                            Dim fsIN1 As New FileStream(glUserPath & "Ourlads\" & arTemp(1) & ".txt", FileMode.Open)
                            Dim srIN1 As New StreamReader(fsIN1)
                            Dim fChk As Boolean = False
                            Do Until srIN1.EndOfStream = True
                                Dim arTemp1() As String = Split(srIN1.ReadLine, ",", -1)
                                If UBound(arTemp1) > 0 Then
                                    If Trim$(arTemp1(0)) = dTemp.sName And Trim$(arTemp1(1)) = dTemp.cName Then
                                        fChk = True
                                        Select Case arTemp1(2)
                                            Case "DE" : dTemp.Def.DefPos = 16
                                            Case "DE/OLB" : dTemp.Def.DefPos = 16
                                            Case "DB" : dTemp.Def.DefPos = 21
                                            Case "DL" : dTemp.Def.DefPos = 15
                                            Case "DT", "NT" : dTemp.Def.DefPos = 17
                                            Case "ILB", "OLB", "LB", "OLB/DE", "FB/LB", "LB/LS" : dTemp.Def.DefPos = 18
                                            Case "S", "SS", "FS", "S/LB" : dTemp.Def.DefPos = 25
                                            Case "CB", "CB/WR", "WR/CB" : dTemp.Def.DefPos = 22
                                            Case "LB/S" : dTemp.Def.DefPos = 18
                                            Case "WR", "OG", "OL", "RS/WR", "LS", "TE" ' offense
                                            Case Else : arTemp1(2) = arTemp1(2)

                                        End Select
                                    End If
                                End If
                            Loop
                            srIN1.Close()
                            fsIN1.Close()
                            srIN1 = Nothing
                            fsIN1 = Nothing
                            If fChk = False And (dTemp.Def.DefPos = 15 Or dTemp.Def.DefPos = 21) Then
                                Debug.Print(glTeamDB(z).Name & "," & dTemp.cName & "," & dTemp.sName)
                            End If
                        End If
                        dTemp = Nothing
                    Next
                End If
            Loop
            srIN.Close()
            fsIN.Close()
            srIN = Nothing
            fsIN = Nothing
            GetKeyDef(False, 0)
            AdjustDR(False, False)
            SetPV(False)
            tTemp = Nothing
        Next
    End Sub


End Module
