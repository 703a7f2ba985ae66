''' <summary>
''' Merges the two halves of a season into one season for that year; the halves are stored as the
''' year with an "A" suffix and with an "N" suffix. CombineSeasons loads each half in turn. It
''' gathers all games into a sorted Schedule.txt and each player's 17 Injured values into Starts.txt
''' under glUserPath. ActuallyCombineSeasons then loads the season named by the bare year and
''' rebuilds its schedule from Schedule.txt. It copies the Injured values back from Starts.txt by
''' matching team, first name and last name, then saves. CombineSeasons must run first, because the
''' second method opens Schedule.txt with FileMode.Open.
''' </summary>
Module Test_CombineSeasons

    Public Sub CombineSeasons(iYear As Integer)
        ' Rows 1 to 400 hold the games of both halves together, and row 0 is unused. The columns
        ' are week, day, month, year, first team, second team, neutral flag and night flag, all as
        ' text, and the sort also reads column 8.
        Dim iSchedule(400, 8) As String
        Dim iSch As Integer
        Dim tString1 As String
        Dim fsExport As System.IO.FileStream, sExportPath As String
        Dim sw As System.IO.StreamWriter

        ' Both output files are created fresh and named after the year, for example
        ' 1998_Schedule.txt and 1998_Starts.txt.
        tString1 = "\" & iYear & "_" & "Schedule.txt"
        fsExport = New System.IO.FileStream(glUserPath & tString1, IO.FileMode.Create)
        sw = New System.IO.StreamWriter(fsExport)

        tString1 = "\" & iYear & "_" & "Starts.txt"
        Dim fsStarts As System.IO.FileStream = New System.IO.FileStream(glUserPath & tString1, IO.FileMode.Create)
        Dim swStarts As System.IO.StreamWriter = New System.IO.StreamWriter(fsStarts)

        Dim pp As c_PlayersDB, tStringP As String
        Dim pd As c_PlayersDefDB, tStringD As String

        For i = 1 To 2
            ' Mid picks "A" on the first pass and "N" on the second, so iYear 1998 loads 1998A
            ' then 1998N. iSch is not reset between passes, so the second half's games are
            ' appended after the first half's.
            glGlobal.Year = CStr(iYear) & Mid("AN", i, 1)
            LoadSaveSeason(True, False)

            'Formats a master schedule into one file, sortable.
            For j = 1 To glScheduleDB.Count - 1
                With glScheduleDB(j)
                    iSch += 1
                    iSchedule(iSch, 0) = CStr(.Week)
                    iSchedule(iSch, 1) = CStr(.Day)
                    iSchedule(iSch, 2) = CStr(.Month)
                    iSchedule(iSch, 3) = CStr(.Year)
                    ' Teams are stored as Name_Nickname text so that ActuallyCombineSeasons can
                    ' match them against the combined season's team table by name.
                    iSchedule(iSch, 4) = glTeamDB(.t(0)).Name & "_" & glTeamDB(.t(0)).Nickname
                    iSchedule(iSch, 5) = glTeamDB(.t(1)).Name & "_" & glTeamDB(.t(1)).Nickname
                    ' A flag is set only when it is true. Otherwise the cell stays Nothing and is
                    ' written as an empty field, which the reader treats as false because it tests
                    ' for "1".
                    If .Neutral = True Then iSchedule(iSch, 6) = "1"
                    If .Night = True Then iSchedule(iSch, 7) = "1"
                End With
            Next j

            For j = 1 To glPlayersDB.Count - 1
                pp = glPlayersDB(j)
                ' Starts lines begin with 0 for offense or 1 for defense, followed by team name,
                ' cName, sName and Injured(1) to Injured(17), 21 fields in all.
                tStringP = "0" & "," & glTeamDB(pp.Team).Name & "," & pp.cName & "," & pp.sName

                For k = 1 To 17
                    tStringP = tStringP & "," & pp.Injured(k)
                Next k
                swStarts.WriteLine(tStringP)

                pp = Nothing
            Next j

            For j = 1 To glDefDB.Count - 1
                pd = glDefDB(j)
                tStringD = "1" & "," & glTeamDB(pd.Team).Name & "," & pd.cName & "," & pd.sName

                For k = 1 To 17
                    tStringD = tStringD & "," & pd.Injured(k)
                Next k
                swStarts.WriteLine(tStringD)

                pd = Nothing
            Next j

        Next i

        Dim iSwap As Integer
        Dim iSchOrder() As Integer, iSchSort As Boolean

        ' The sort permutes an index array instead of moving rows, so iSchOrder(j) names the row
        ' that sits in position j.
        ReDim iSchOrder(iSch)
        For j = 1 To iSch
            iSchOrder(j) = j
        Next j

        ' Bubble sort: passes repeat until one makes no swap. The keys in order are week, month,
        ' day, the column 8 flag (where "0" goes ahead of "1"), and then the second team's text.
        ' For example, two week-3 games in month 9 dated day 20 and day 12 swap so that day 12
        ' comes first.
        Do
            iSchSort = True
            For j = 1 To iSch - 1
                Dim tBool1 As Boolean = False
                ' Val compares the text cells as numbers, so week 10 sorts after week 9 rather
                ' than between 1 and 2 as plain text would.
                If Val(iSchedule(iSchOrder(j), 0)) > Val(iSchedule(iSchOrder(j + 1), 0)) Then tBool1 = True
                If Val(iSchedule(iSchOrder(j), 0)) = Val(iSchedule(iSchOrder(j + 1), 0)) Then
                    If Val(iSchedule(iSchOrder(j), 2)) > Val(iSchedule(iSchOrder(j + 1), 2)) Then tBool1 = True
                    If Val(iSchedule(iSchOrder(j), 2)) = Val(iSchedule(iSchOrder(j + 1), 2)) Then
                        If Val(iSchedule(iSchOrder(j), 1)) > Val(iSchedule(iSchOrder(j + 1), 1)) Then tBool1 = True
                        If Val(iSchedule(iSchOrder(j), 1)) = Val(iSchedule(iSchOrder(j + 1), 1)) Then
                            If iSchedule(iSchOrder(j), 8) = "1" And iSchedule(iSchOrder(j + 1), 8) = "0" Then tBool1 = True
                            If iSchedule(iSchOrder(j), 8) = iSchedule(iSchOrder(j + 1), 8) Then
                                If iSchedule(iSchOrder(j), 5) > iSchedule(iSchOrder(j + 1), 5) Then tBool1 = True
                            End If
                        End If
                    End If
                End If
                If tBool1 = True Then
                    iSwap = iSchOrder(j)
                    iSchOrder(j) = iSchOrder(j + 1)
                    iSchOrder(j + 1) = iSwap
                    iSchSort = False
                End If
            Next j
        Loop Until iSchSort = True

        ' Each line has nine fields in the layout ActuallyCombineSeasons reads back.
        For j = 1 To iSch
            sw.WriteLine(iSchedule(iSchOrder(j), 0) & "," & iSchedule(iSchOrder(j), 1) & "," & iSchedule(iSchOrder(j), 2) & "," & iSchedule(iSchOrder(j), 3) & "," & iSchedule(iSchOrder(j), 4) & "," & iSchedule(iSchOrder(j), 5) & "," & iSchedule(iSchOrder(j), 6) & "," & iSchedule(iSchOrder(j), 7) & "," & iSchedule(iSchOrder(j), 8))
        Next j

        sw.Close()
        fsExport.Close()

        swStarts.Close()
        fsStarts.Close()

    End Sub

    ''' <summary>
    ''' iYear serves both as the season key without a suffix and in the file names, so it must be
    ''' the value that was given to CombineSeasons.
    ''' </summary>
    Public Sub ActuallyCombineSeasons(iYear)
        Dim tStringS As String, tStringA As String, tStringB As String
        Dim fsScheduleIP As System.IO.FileStream
        Dim srScheduleIP As System.IO.StreamReader
        Dim tStringArray() As String

        ' The combined season is loaded first so that its team table is in place for name matching
        ' and its player tables can take the Injured values. Its old schedule is then discarded.
        glGlobal.Year = iYear
        LoadSaveSeason(True, False)

        tStringS = "\" & iYear & "_" & "Schedule.txt"
        fsScheduleIP = New System.IO.FileStream(glUserPath & tStringS, IO.FileMode.Open)
        srScheduleIP = New System.IO.StreamReader(fsScheduleIP)

        ' Index 0 of both lists holds a placeholder so real games start at 1, and each game's
        ' number equals its index.
        glScheduleDB.Clear()
        glScheduleNos.Clear()
        glScheduleDB.Add(New c_ScheduleDB)
        glScheduleNos.Add(0)

        Do While srScheduleIP.EndOfStream = False
            'Where Week,Day,Month,Year,Home Team,Game Site Team,Neutral,Night
            tStringArray = Split(srScheduleIP.ReadLine, ",")
            glScheduleDB.Add(New c_ScheduleDB)
            glScheduleNos.Add(glScheduleDB.Count - 1)

            With glScheduleDB(glScheduleDB.Count - 1)
                .Week = CInt(Val(tStringArray(0)))
                .Day = CInt(Val(tStringArray(1)))
                .Month = CInt(Val(tStringArray(2)))
                .Year = CInt(Val(tStringArray(3)))
                .Neutral = If(tStringArray(6) = "1", True, False)
                .Night = If(tStringArray(7) = "1", True, False)

                ' Matching is case-insensitive on Name_Nickname, and the first team that matches
                ' wins. When no team matches, the check below reports the game by its number.
                For j = 1 To glTeamDB.Count - 1
                    tStringS = LCase(glTeamDB(j).Name)
                    tStringS = LCase(glTeamDB(j).Name) & "_" & LCase(glTeamDB(j).Nickname)
                    If tStringS = LCase(tStringArray(4)) Then .t(0) = j : Exit For
                Next j

                For j = 1 To glTeamDB.Count - 1
                    tStringA = LCase(glTeamDB(j).Name)
                    tStringA = LCase(glTeamDB(j).Name) & "_" & LCase(glTeamDB(j).Nickname)
                    If tStringA = LCase(tStringArray(5)) Then .t(1) = j : Exit For
                Next j

                If .t(0) = 0 Or .t(1) = 0 Then RooMessage("Schedule Issue", "Problem with Schedule #" & Format(glScheduleDB.Count - 1, ""), "", 2, False)
                ' A game with no stadium set takes the stadium of the second team, the game site
                ' team.
                If .Stadium = 0 Then .Stadium = glTeamDB(.t(1)).Stadium

            End With
        Loop

        srScheduleIP.Close()
        fsScheduleIP.Close()

        tStringS = glUserPath & "\" & iYear & "_" & "Starts.txt"
        ' Without a starts file the new schedule is saved and the method returns here, before
        ' the Keep flags are set.
        If System.IO.File.Exists(tStringS) = False Then LoadSaveSeason(False, False) : Exit Sub

        ' The file is opened read-only with FileShare.None, so no other handle can open it while
        ' it is being read.
        fsScheduleIP = New System.IO.FileStream(tStringS, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
        srScheduleIP = New System.IO.StreamReader(fsScheduleIP)

        Do While srScheduleIP.EndOfStream = False
            tStringArray = Split(srScheduleIP.ReadLine, ",")
            Dim tBool1 As Boolean = False

            ' Field 0 chooses the offensive or the defensive table. Team name, cName and sName
            ' must all match exactly, including case, and the first match takes fields 4 to 20 as
            ' Injured(1) to Injured(17). Lines with no match change nothing.
            Select Case tStringArray(0)
                Case "0"
                    For j = 1 To glPlayersDB.Count - 1
                        With glPlayersDB(j)
                            If tStringArray(1) = glTeamDB(.Team).Name Then
                                If tStringArray(2) = .cName Then
                                    If tStringArray(3) = .sName Then
                                        For k = 1 To 17
                                            .Injured(k) = CInt(Val(tStringArray(k + 3)))
                                        Next k
                                        tBool1 = True : Exit For
                                    End If
                                End If
                            End If
                        End With
                    Next j
                Case "1"
                    For j = 1 To glDefDB.Count - 1
                        With glDefDB(j)
                            If tStringArray(1) = glTeamDB(.Team).Name Then
                                If tStringArray(2) = .cName Then
                                    If tStringArray(3) = .sName Then
                                        For k = 1 To 17
                                            .Injured(k) = CInt(Val(tStringArray(k + 3)))
                                        Next k
                                        tBool1 = True : Exit For
                                    End If
                                End If
                            End If
                        End With
                    Next j
            End Select

            If tBool1 = False Then
                tBool1 = tBool1
            End If
        Loop

        srScheduleIP.Close()
        fsScheduleIP.Close()
        srScheduleIP.Dispose()
        fsScheduleIP.Dispose()

        ' Both Keep flags are set only when the starts file was read, just before the save.
        glSeasonOpt.KeepQBStarts = True
        glSeasonOpt.KeepInj = True

        LoadSaveSeason(False, False)

    End Sub

End Module
