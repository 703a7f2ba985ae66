' Runs a batch test: for each year listed in the AutoSeasons file it autoplays that year's regular
' season, appends a line of league-wide totals to the AutoSeasonStats file, and then builds and
' autoplays the matching playoff. APFromFile drives the loop and keeps a progress window updated
' through glGlobal.V9Msg. PutAutoSeason writes the stats line while the regular-season results are
' still loaded. SetUpAutoPlayoffAP reads bracket layouts from the playoff data files, fills
' glSeasonCreation, creates the playoff season and loads it, ready for the second pass. The "C"
' suffix on both file names keeps college and pro runs apart.
Imports System.IO
Imports System.Windows.Controls

Module AP_From_File
    Private msg As w_message 'dimmed so it doesn't get overwritten


    Public Sub APFromFile()
        'loads allseasons file from sub ap_ReadFile

        'made to run current seasons played in TEST to hone season sim

        'creates a file to write to
        Dim fn = glUserPath & "Test\AutoSeasonStats"
        If glUserOpt.College = True Then : fn = fn & "C" : End If
        fn = fn & ".dat"
        ' ReDim without Preserve replaces PenCount with a fresh 31 by 2 array of zeros, so penalty
        ' counts start empty for the whole batch.
        ReDim glGlobal.PenCount(30, 1)

        ' The file is deleted first because FileMode.CreateNew throws if the file already exists.
        KillFile(fn)
        Dim FS As FileStream = New FileStream(fn, FileMode.CreateNew)
        Dim Sw As StreamWriter = New StreamWriter(FS)
        Sw.WriteLine("Year,Rush,Ret,PR,KR,Fmb,Int,Oth,2PM,XPM,FGM,SFT,PTS")

        ' Only the header is written here and the file is closed, because PutAutoSeason reopens it
        ' in Append mode for each year.
        Sw.Close()
        FS.Close()

        'load the list of years processed
        fn = glUserPath & "Test\AutoSeasons"
        If glUserOpt.College = True Then : fn = fn & "C" : End If
        fn = fn & ".dat"

        ' The file holds one season name per line; each line becomes glGlobal.Year for one pass of
        ' the loop below.
        FS = New FileStream(fn, FileMode.Open)
        Dim SR As New StreamReader(FS)


        msg = New w_message
        With msg
            .bdr_message.Child = Nothing

            SetMsgFormat(msg)
            Dim g As New Grid
            .bdr_message.Child = g

            For i = 0 To 4
                Dim r As New RowDefinition
                ' Five rows, each a thirtieth of the season window's height, although only rows 1
                ' and 2 get text.
                r.Height = New System.Windows.GridLength(glSeasonW.ActualHeight / 30)
                g.RowDefinitions.Add(r)
            Next i

            g.ColumnDefinitions.Add(New ColumnDefinition)

            g.ColumnDefinitions(0).Width = New System.Windows.GridLength(glSeasonW.ActualWidth / 4)

            AddGridTB(g, "Autoplaying", glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
            AddGridTB(g, "", glGlobal.fBrush, 2, 0, "CI", 16, 1, 1, "", "", 0, 0.0F, 0.0F)


            ' The last child added is the empty italic block in row 2, so it becomes the progress
            ' label that the loop rewrites.
            glGlobal.V9Msg = g.Children.Item(g.Children.Count - 1)

        End With
        DimScreen()
        msg.Owner = glSeasonW
        msg.SizeToContent = Windows.SizeToContent.WidthAndHeight
        msg.Show()

        ' Each year runs two passes: the regular season (load, reset, autoplay, record stats,
        ' save), then the playoff that SetUpAutoPlayoffAP creates (load, reset, autoplay, save).
        While Not SR.EndOfStream
            glGlobal.Year = SR.ReadLine

            glGlobal.V9Msg.Text = "Loading " & glGlobal.Year
            ' DoEvents lets the window repaint the new label text before the long blocking call
            ' that follows.
            System_Threading.DoEvents()
            LoadSaveSeason(True, False)
            glGlobal.V9Msg.Text = "Resetting " & glGlobal.Year
            System_Threading.DoEvents()
            ResetSeason(glSeasonOpt.KeepInj, glSeasonOpt.KeepQBStarts, False, False, False)
            AutoPlayGame(False, False, False, True)
            glGlobal.V9Msg.Text = "Saving " & glGlobal.Year
            System_Threading.DoEvents()
            ' Stats are appended before the save, while the totals for the regular season just
            ' played are still in glTStatsO.
            PutAutoSeason()
            LoadSaveSeason(False, False) 'proper save routine
            ' SetUpAutoPlayoffAP builds the playoff from the saved standings and ends by loading
            ' it, so the steps below work on the playoff rather than the regular season.
            SetUpAutoPlayoffAP() 'goes to playoff

            glGlobal.V9Msg.Text = "Loading " & glGlobal.Year
            System_Threading.DoEvents()
            LoadSaveSeason(True, False)
            glGlobal.V9Msg.Text = "Resetting " & glGlobal.Year
            System_Threading.DoEvents()
            ResetSeason(glSeasonOpt.KeepInj, glSeasonOpt.KeepQBStarts, False, False, False)
            AutoPlayGame(False, False, False, True)
            glGlobal.V9Msg.Text = "Saving " & glGlobal.Year
            System_Threading.DoEvents()
            LoadSaveSeason(False, False) 'proper save routine
        End While
        ' The AP flag is cleared only after every listed year is done.
        glGlobal.AP = False
        SR.Close()
        FS.Close()

        msg.Close()

        glGlobal.MainToOpt = False
        SetUpMainScreen()

        BrightScreen()


    End Sub

    ''' <summary>
    ''' Turns the loaded regular season into a 62-slot playoff season. It takes the format from
    ''' auto_playoffs.dat and the options, places champions and wildcards into bracket slots, and
    ''' then creates, saves and loads it.
    ''' </summary>
    Public Sub SetUpAutoPlayoffAP()
        'From Playoff generation of autoplayoff


        Dim year As String = glGlobal.Year
        ' IDn and roundconf map a division number (1 to 8) to a bracket slot. TInConf and
        ' DivInConf hold up to 8 seeded teams for each of up to two conferences, and CounttInConf
        ' counts them.
        Dim IDn(8) As Integer
        Dim CounttInConf(2) As Integer
        Dim roundconf(8) As Integer
        Dim SD As New c_SeasonRulesDB
        Dim SO As New c_SeasonOptionsDB
        Dim TInConf(8, 2) As Integer
        Dim DivInConf(8, 2) As Integer

        'selecting first half of string for wildcard teams t, and second half for sim teams
        Dim fs As New FileStream(glPath & "data\playoff\auto_playoffs.dat", FileMode.Open, FileAccess.Read)
        Dim sr As New StreamReader(fs)

        'set up season creation to read team values from here.
        glSeasonCreation = New c_SeasonCreation
        With glSeasonCreation
            .NoTeams = 62

            'create date
            .Day = glScheduleDB.Item(glScheduleDB.Count - 1).Day
            .Month = glScheduleDB.Item(glScheduleDB.Count - 1).Month
            .Year = glScheduleDB.Item(glScheduleDB.Count - 1).Year
            .Day = .Day + 7
            ' Rollover example: December 27 plus 7 gives 34, which is over 31, so the date becomes
            ' January 3 of the next year. February is always treated as 28 days.
            If .Day > 28 Then
                Select Case .Month
                    Case 4, 6, 9, 11
                        If .Day > 30 Then
                            .Day = .Day - 30
                            .Month = .Month + 1
                            If .Month > 12 Then
                                .Month = 1
                                .Year = .Year + 1
                            End If
                        End If
                    Case 2
                        If .Day > 28 Then
                            .Day = .Day - 28
                            .Month = .Month + 1
                            If .Month > 12 Then
                                .Month = 1
                                .Year = .Year + 1
                            End If
                        End If
                    Case Else
                        If .Day > 31 Then
                            .Day = .Day - 31
                            .Month = .Month + 1
                            If .Month > 12 Then
                                .Month = 1
                                .Year = .Year + 1
                            End If
                        End If

                End Select
            End If
        End With


        While Not sr.EndOfStream
            ' The line format is year:wildcard count:title game name, optionally followed by eight
            ' stadium fields that give the championship venue.
            Dim sl = Split(sr.ReadLine, ":")
            If sl(0) = glGlobal.Year Then
                glSeasonCreation.WC = Val(sl(1))
                glSeasonCreation.TitleGame = sl(2)
                If UBound(sl) > 2 Then
                    Dim SDBstad As New c_StadiumDB
                    With SDBstad
                        .Team = sl(3)
                        .Capacity = Val(sl(4))
                        .City = sl(5)
                        .Name = sl(6)
                        .Surface = Val(sl(7))
                        .Weather = Val(sl(8))
                        ' Dome is True only when the field's value is exactly 1.
                        .Dome = Val(sl(9)) = 1
                        .Years = sl(10)
                    End With

                    glSeasonCreation.ChampStadium = FindStadiumID(SDBstad)
                    SortStadiums(glUserOpt.College)

                End If
            End If
        End While
        sr.Close()
        fs.Close()

        Dim fn As String
        'playoff rules
        fn = glUserPath & fSeasonDir() & "\" & glGlobal.Year
        ' The regular season's options and rules are read into SO and SD here, so they can be
        ' copied into the playoff season after CreatePlayoff.
        LSBinary(SO, fn & "\options.s10", True) 'gets playoff options
        DeSerializexml(SD, fn & "\rules.xml")
        'check playoff type
        glSeasonCreation.Name = year & " Playoffs"
        Dim SWC As Boolean = False
        Dim ID1 As Integer = 0
        If glSeasonOpt.Playoff_Stadium < 0 Then
            SWC = True
            Select Case Int(-glSeasonOpt.Playoff_Stadium / 10)
                Case 8 : ID1 = 1
                Case 16 : ID1 = 2
                Case 32 : ID1 = 3
            End Select
            fs = New FileStream(glPath & "data\playoff\AutoPlayoffWC.dat", FileMode.Open, FileAccess.Read)
            sr = New StreamReader(fs)
            Dim sl = ""
            ' The loop reads ID1 lines and keeps only the last one read.
            For x1 = 1 To ID1
                sl = sr.ReadLine
            Next x1
            sr.Close()
            fs.Close()
            ' The line is split in half. Each half holds Len/4 two-digit slot numbers, one per
            ' division. For a 32-character line, characters 1 to 16 fill IDn(1..8) with champion
            ' slots, and characters 17 to 32 fill roundconf(1..8) with wildcard slots.
            For i As Double = 1 To Len(sl) / 4
                IDn(i) = Val(Mid(sl, 1 + (i - 1) * 2, 2))
            Next i
            For i As Double = 1 To Len(sl) / 4
                roundconf(i) = Val(Mid(sl, Len(sl) / 2 + 1 + (i - 1) * 2, 2))
            Next i
            Dim cnt As Integer = 0
            For c = 1 To glConfDB.Count - 1
                For t = 1 To 8
                    If glChampP(t, c).id > 0 Then
                        cnt = glTeamDB(glChampP(t, c).id).Div
                        ' Only the first champion found in each division gets that division's
                        ' slot; the slot is then zeroed so later teams from the same division are
                        ' skipped.
                        If IDn(cnt) > 0 Then
                            glSeasonCreation.TeamID(IDn(cnt)) = glChampP(t, c).id
                            glSeasonCreation.TeamYear(IDn(cnt)) = glGlobal.Year
                            IDn(cnt) = 0
                        End If
                    End If
                Next t
            Next c
            'and wildcards
            For c = 1 To glConfDB.Count - 1
                For t = 1 To 16
                    If glWCP(t, c).id > 0 Then
                        cnt = glTeamDB(glWCP(t, c).id).Div
                        If roundconf(cnt) > 0 Then
                            glSeasonCreation.TeamID(roundconf(cnt)) = glWCP(t, c).id
                            glSeasonCreation.TeamYear(roundconf(cnt)) = glGlobal.Year
                            roundconf(cnt) = 0
                        End If
                    End If
                Next t
            Next c

        Else

            'regular season championships need to be seeded
            Dim IDt = 0
            ' Seed order is the order of glChampP within each conference, t = 1 to 8, followed by
            ' the wildcards.
            For c = 1 To glConfDB.Count - 1
                For t = 1 To 8
                    IDt = glChampP(t, c).id
                    If IDt > 0 Then
                        CounttInConf(c) = CounttInConf(c) + 1
                        TInConf(CounttInConf(c), c) = IDt
                        DivInConf(CounttInConf(c), c) = glTeamDB(IDt).Div
                    End If
                Next t
            Next
            'wildcards

            If glSeasonCreation.WC > 0 Then
                For c = 1 To glConfDB.Count - 1
                    'need the ID in TInConf
                    Dim n = CounttInConf(c) + glSeasonCreation.WC
                    For i = 1 To 16
                        IDt = glWCP(i, c).id
                        If IDt > 0 Then
                            CounttInConf(c) = CounttInConf(c) + 1
                            TInConf(CounttInConf(c), c) = IDt

                            DivInConf(CounttInConf(c), c) = glTeamDB(IDt).Div
                        End If
                        If CounttInConf(c) = n Then Exit For
                    Next i
                Next c
            End If

            If glConfDB.Count - 1 = 1 Then
                'standard names
                'sub division champions and wc

                fs = New FileStream(glPath + "data\playoff\AutoPlayoff1.dat", FileMode.Open, FileAccess.Read)
                sr = New StreamReader(fs)


                Dim sl = ""
                ' Line N of AutoPlayoff1.dat is the layout for N seeded teams. Its two-digit pairs
                ' give the bracket slot for seeds 1, 2, 3 and so on.
                For x = 1 To CounttInConf(1)
                    sl = sr.ReadLine
                Next

                sr.Close()
                fs.Close()


                For i = 1 To CounttInConf(1)
                    ' Seed i goes to the slot in characters 2i-1 and 2i. With seven teams, seed 3
                    ' uses characters 5 and 6.
                    glSeasonCreation.TeamID(Val(Mid(sl, 1 + (i - 1) * 2, 2))) = TInConf(i, 1)
                    glSeasonCreation.Seeds(Val(Mid(sl, 1 + (i - 1) * 2, 2))) = i
                    glSeasonCreation.TeamYear(Val(Mid(sl, 1 + (i - 1) * 2, 2))) = glGlobal.Year
                Next


            ElseIf glConfDB.Count - 1 = 2 Then
                fs = New FileStream(glPath + "data\playoff\AutoPlayoff2.dat", FileMode.Open, FileAccess.Read)
                sr = New StreamReader(fs)


                Dim sl = ""
                ' The layout line is chosen from conference 1's team count only.
                For x = 1 To CounttInConf(1)
                    sl = sr.ReadLine
                Next

                sr.Close()
                fs.Close()

                For c = 1 To 2
                    For i = 1 To CounttInConf(c)
                        ' Conference 2's seeds continue after conference 1's pairs. With 6 teams
                        ' in conference 1, seed 1 of conference 2 gets z = 7, which reads
                        ' characters 13 and 14.
                        Dim z = i + (c - 1) * CounttInConf(1)
                        glSeasonCreation.TeamID(Val(Mid(sl, 1 + (z - 1) * 2, 2))) = TInConf(i, c)
                        glSeasonCreation.Seeds(Val(Mid(sl, 1 + (z - 1) * 2, 2))) = i
                        glSeasonCreation.TeamYear(Val(Mid(sl, 1 + (z - 1) * 2, 2))) = glGlobal.Year
                    Next
                Next

            End If
        End If

        ' Round 5 is the title game, and lower numbers count back from it, so index 4 is the round
        ' just before the final.
        If SWC = True Then ' then there are wildcards
            glSeasonCreation.RoundName(4) = "The Semi-Finals"
            glSeasonCreation.RoundName(3) = "The Quarter-Finals"
            glSeasonCreation.RoundName(2) = "The Last Sixteen"
        Else
            If glConfDB.Count - 1 = 1 Then
                glSeasonCreation.RoundName(4) = "The Divisional Playoffs"
                glSeasonCreation.RoundName(3) = "The Wild-Card Round"
            Else
                glSeasonCreation.RoundName(4) = "The Conference Championship"
                glSeasonCreation.RoundName(3) = "The Divisional Playoffs"
                glSeasonCreation.RoundName(2) = "The Wild-Card Round"

            End If
        End If


        ' Seeding is flagged only for the conference-based bracket, not for the wildcard layout.
        If SWC = False Then glSeasonCreation.Seeding = True
        glSeasonCreation.RoundName(5) = glSeasonCreation.TitleGame

        ' ClearSeason runs only after the team IDs are in glSeasonCreation. A single Playoff
        ' conference and division are then added, and all 62 slots are put into them.
        ClearSeason()

        glSeasonCreation.NoTeams = 62
        glConfDB.Add(New c_ConfDB)
        glConfDB(glConfDB.Count - 1).Name = "Playoff"
        glConfDB(glConfDB.Count - 1).sName = "Pl"

        glDivDB.Add(New c_DivDB)
        glDivDB(glDivDB.Count - 1).Name = "Division " & Format(glDivDB.Count - 1)
        glDivDB(glDivDB.Count - 1).sName = "Div " & Format(glDivDB.Count - 1)
        glDivDB(glDivDB.Count - 1).Conf = 1

        For x = 1 To 62
            glSeasonCreation.TeamConf(x) = 1
            glSeasonCreation.TeamDiv(x) = 1
        Next

        CreatePlayoff(True, SWC, True)

        ' The path is built again so it uses whatever fSeasonDir and glGlobal.Year return after
        ' CreatePlayoff.
        fn = glUserPath & fSeasonDir() & "\" & glGlobal.Year
        ' The regular season's rules are written into the playoff folder with overtime forced on.
        SD.OT = True
        ' The new season's own options are loaded, then the seven rule-based settings from the
        ' regular season are copied over them before saving.
        LSBinary(glSeasonOpt, fn & "\options.s10", True) 'gets playoff options
        'change values calculated by rules
        With glSeasonOpt
            .FBNeeded = SO.FBNeeded
            .OptionPlay = SO.OptionPlay
            .NoDB = SO.NoDB
            .ReducedxDB = SO.ReducedxDB
            .TE3 = SO.TE3
            .Wildcat = SO.Wildcat
            .Y50 = SO.Y50
        End With
        LSBinary(glSeasonOpt, fn & "\options.s10", False) 'saves playoff options
        Serializexml(SD, fn & "\rules.xml")
        ' Loading the new season at the end leaves the playoff in memory for the caller's next
        ' autoplay pass.
        LoadSaveSeason(True, False)

    End Sub


    Public Sub PutAutoSeason()


        Dim fn = glUserPath & "Test\AutoSeasonStats"
        If glUserOpt.College = True Then : fn = fn & "C" : End If
        fn = fn & ".dat"

        ' FileMode.Append creates the file if it is missing and writes at its end, so each call
        ' adds one line.
        Dim fs As New FileStream(fn, FileMode.Append)
        Dim sw As New StreamWriter(fs)
        Dim stro As String

        ' Each scheduled game counts twice, once per team. Slot 0 of glScheduleDB is excluded, so
        ' 256 games give 512 team-games, which are also used as the divisor for the per-game
        ' averages below.
        stro = glGlobal.Year & "," & Format((glScheduleDB.Count - 1) * 2) & ","
        stro = stro & Format(glTStatsO(43, 0)) & ","
        stro = stro & Format(glTStatsO(44, 0)) & ","
        stro = stro & Format(glTStatsO(46, 0)) & ","
        ' The "##.#0" format always gives two decimals, and "##.0" gives one.
        stro = stro & Format(glTStatsO(125, 0), "##.#0") & ","

        stro = stro & Format(glTStatsO(34, 0)) & ","
        stro = stro & Format(glTStatsO(35, 0)) & ","
        stro = stro & Format(glTStatsO(121, 0), "##.0") & ","
        stro = stro & Format(glTStatsO(36, 0)) & ","
        stro = stro & Format(glTStatsO(32, 0), "##.#0") & ","

        ' Each ratio is guarded by its denominator; when the denominator is zero, the literal 0 is
        ' written so the column count stays the same.
        If glTStatsO(34, 0) > 0 Then
            stro = stro & Format(glTStatsO(36, 0) / glTStatsO(34, 0), "##.#0") & ","
        Else
            stro = stro & "0" & ","
        End If

        stro = stro & Format(glTStatsO(40, 0)) & ","

        If glTStatsO(34, 0) > 0 Then
            stro = stro & Format((glTStatsO(40, 0) / glTStatsO(34, 0) * 100), "##.#0") & ","
        Else
            stro = stro & "0" & ","
        End If

        stro = stro & Format(glTStatsO(39, 0)) & ","

        If glTStatsO(34, 0) > 0 Then
            stro = stro & Format((glTStatsO(39, 0) / glTStatsO(34, 0) * 100), "##.#0") & ","
        Else
            stro = stro & "0" & ","
        End If
        stro = stro & Format(glTStatsO(41, 0)) & ","

        ' This denominator is the sum of two totals, so the value is the first total's share of
        ' both, as a percentage. For example, 20 and 380 give 5.00.
        If glTStatsO(41, 0) + glTStatsO(34, 0) > 0 Then

            stro = stro & Format((glTStatsO(41, 0) / (glTStatsO(41, 0) + glTStatsO(34, 0)) * 100), "##.#0") & ","
        Else
            stro = stro & "0" & ","
        End If

        stro = stro & Format(glTStatsO(29, 0)) & ","
        If glScheduleDB.Count - 1 > 0 Then
            stro = stro & Format(glTStatsO(29, 0) / ((glScheduleDB.Count - 1) * 2), "##.0") & ","

            stro = stro & Format(glTStatsO(27, 0) / ((glScheduleDB.Count - 1) * 2), "##.0") & ","
        Else
            stro = stro & "0,0,"
        End If


        If glTStatsO(29, 0) > 0 Then
            stro = stro & Format((glTStatsO(43, 0) / glTStatsO(29, 0) * 100), "##.0") & ","
        Else
            stro = stro & "0" & ","
        End If

        stro = stro & Format(glTStatsO(101, 0)) & ","
        stro = stro & Format(glTStatsO(102, 0)) & ","

        If glTStatsO(101, 0) > 0 Then
            stro = stro & Format((glTStatsO(102, 0) / glTStatsO(101, 0) * 100), "##.0") & ","
        Else
            stro = stro & "0" & ","
        End If

        stro = stro & Format(glTStatsO(19, 0)) & ","

        If glScheduleDB.Count - 1 > 0 Then
            stro = stro & Format(glTStatsO(19, 0) / ((glScheduleDB.Count - 1) * 2), "##.0") & ","
        Else
            stro = stro & "0" & ","
        End If


        stro = stro & Format(glTStatsO(62, 0)) & ","
        stro = stro & Format(glTStatsO(61, 0)) & ","
        stro = stro & Format(glTStatsO(22, 0))

        sw.WriteLine(stro)

        sw.Close()
        fs.Close()

    End Sub


End Module
