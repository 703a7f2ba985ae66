''' <summary>
''' Folds the game in glGA(glGlobal.RTSGame) into glWeekDB, the weekly record for that game's
''' schedule week. It first rebuilds the week's standings snapshot and, in college seasons, copies
''' the poll table. It then walks the game's player stat lines, keeps the best scores seen so far in
''' the week's three MVP records, and adds standout lines to the sorted performance lists. Last, it
''' runs one report per leader category through the shared glReport, GetReport, glSortNo and
''' glSortCrit globals and stores the top three.
''' </summary>
Module Update_Weekly
    Public Sub UpdateWeekly()
        ' The week comes from the schedule entry whose index is the game's id, so every later
        ' write goes to that week's record.
        Dim GameWeek As Integer = glScheduleDB(glGA(glGlobal.RTSGame).id).Week
        ' Standings are rebuilt rather than updated. The blank entry added first sits at index 0,
        ' so team rows start at 1, and when the condition below fails only that blank entry
        ' remains.
        glWeekDB(GameWeek).Standings.Clear()
        glWeekDB(GameWeek).Standings.Add(New c_Week_Standings)

        If glSeasonOpt.Playoff = False And glSeasonOpt.SingleTeam = False And glSeasonOpt.FreeTeams <> 1 Then
            For x As Integer = 1 To (glTeamDB.Count - 1)
                glWeekDB(GameWeek).Standings.Add(New c_Week_Standings)
                ' Writes into the row just appended. Row order follows glLS, so row x holds team
                ' glLS(x).id rather than team x, and its record comes from glStandingsDB for that
                ' team.
                With glWeekDB(GameWeek).Standings(glWeekDB(GameWeek).Standings.Count - 1)
                    .Team = glLS(x).id
                    .Win = glStandingsDB(.Team).W
                    .Loss = glStandingsDB(.Team).L
                    .Tie = glStandingsDB(.Team).t
                    .Pct = glStandingsDB(.Team).Pct
                    .WC = False

                End With

            Next
        End If

        If glUserOpt.College = True And glSeasonOpt.CollegePoll = True And glSeasonOpt.Playoff = False Then
            ' The poll snapshot is redimensioned to rows 0 to FreeTeams and columns 0 to 20, then
            ' refilled from glCollPoll for rows 1 to FreeTeams; row 0 is not copied.
            ReDim glWeekDB(GameWeek).CollPoll(glSeasonOpt.FreeTeams, 20)
            ReDim glWeekDB(GameWeek).Poll(glSeasonOpt.FreeTeams)
            For x As Integer = 1 To glSeasonOpt.FreeTeams
                ' Poll(x) = x stores an identity order, so poll position x points at row x of
                ' CollPoll.
                glWeekDB(GameWeek).Poll(x) = x
                For y As Integer = 0 To 20
                    glWeekDB(GameWeek).CollPoll(x, y) = glCollPoll(x, y)
                Next
            Next
        End If

        'Update MVP, and 300 Passes, 100 Rush Games, Rec8, ...
        With glGA(glGlobal.RTSGame)
            ' Entries 0 and 1 of GAStats are skipped. In each line p, Data(1) serves as a side
            ' index into .Pts(0, side) and .TeamID(side), with 1 - Data(1) as the other side.
            ' Data(85), Data(86) and Data(87) are the scores compared against MVPO, MVPD and
            ' MVPST.
            For x As Integer = 2 To .GAStats.Count - 1
                Dim p As c_Stats1_COL = .GAStats(x)
                Dim GA As Boolean = False
                ' A strictly higher score replaces the week's current record. The records are not
                ' reset here, so each call compares against the best line from every game of the
                ' week processed so far.
                If p.Data(85) > glWeekDB(GameWeek).MVP.MVPO.Data(85) Then GA = True
                If p.Data(85) = glWeekDB(GameWeek).MVP.MVPO.Data(85) Then
                    ' GA = True if still tie 
                    If .Pts(0, p.Data(1)) > .Pts(0, (1 - p.Data(1))) Then
                        If p.Data(85) Mod 2 = 1 Then GA = True
                    End If
                End If
                If GA = True Then
                    ' All 91 slots are copied. Slot 1 is then changed from the side index to the
                    ' team ID, and slot 84 is set to the game id, so a stored record names its
                    ' team and game directly.
                    For z As Integer = 0 To 90
                        glWeekDB(GameWeek).MVP.MVPO.Data(z) = p.Data(z)
                    Next
                    glWeekDB(GameWeek).MVP.MVPO.Data(1) = .TeamID(p.Data(1))
                    glWeekDB(GameWeek).MVP.MVPO.Data(84) = .id
                End If

                ' GA is cleared so the offensive result does not carry over. The same rule then
                ' applies to Data(86) against MVPD, and below to Data(87) against MVPST.
                GA = False
                If p.Data(86) > glWeekDB(GameWeek).MVP.MVPD.Data(86) Then GA = True
                If p.Data(86) = glWeekDB(GameWeek).MVP.MVPD.Data(86) Then
                    ' GA = True if still tie 
                    If .Pts(0, p.Data(1)) > .Pts(0, (1 - p.Data(1))) Then
                        If p.Data(86) Mod 2 = 1 Then GA = True
                    End If
                End If
                If GA = True Then
                    For z As Integer = 0 To 90
                        glWeekDB(GameWeek).MVP.MVPD.Data(z) = p.Data(z)
                    Next
                    glWeekDB(GameWeek).MVP.MVPD.Data(1) = .TeamID(p.Data(1))
                    glWeekDB(GameWeek).MVP.MVPD.Data(84) = .id
                End If
                GA = False
                If p.Data(87) > glWeekDB(GameWeek).MVP.MVPST.Data(87) Then GA = True
                If p.Data(87) = glWeekDB(GameWeek).MVP.MVPST.Data(87) Then
                    ' GA = True if still tie 
                    If .Pts(0, p.Data(1)) > .Pts(0, (1 - p.Data(1))) Then
                        If p.Data(87) Mod 2 = 1 Then GA = True
                    End If
                End If
                If GA = True Then
                    For z As Integer = 0 To 90
                        glWeekDB(GameWeek).MVP.MVPST.Data(z) = p.Data(z)
                    Next
                    glWeekDB(GameWeek).MVP.MVPST.Data(1) = .TeamID(p.Data(1))
                    glWeekDB(GameWeek).MVP.MVPST.Data(84) = .id
                End If
                'glWeekDB(GameWeek).Performance 300 Pass, 100  Rush Games, Rec8, Int2, Sack2, FG5, KR200, PR100
                If p.Data(4) >= 300 Then
                    Dim i As Integer = -1
                    For y As Integer = 0 To glWeekDB(GameWeek).Performance.Pass300.Count - 1
                        If p.Data(4) > glWeekDB(GameWeek).Performance.Pass300(y).Data(1) Then '--3 numbers
                            glWeekDB(GameWeek).Performance.Pass300.Insert(y, New c_Stats1_COL(3))
                            i = y
                            Exit For
                        End If
                    Next
                    ' i stays -1 when the list is empty or no entry is smaller, so the blank
                    ' record is appended and i points at it.
                    If i = -1 Then
                        glWeekDB(GameWeek).Performance.Pass300.Add(New c_Stats1_COL(3))
                        i = glWeekDB(GameWeek).Performance.Pass300.Count - 1
                    End If
                    glWeekDB(GameWeek).Performance.Pass300(i).Data(0) = p.Data(0)    'Player ID
                    glWeekDB(GameWeek).Performance.Pass300(i).Data(1) = p.Data(4)    'Player Stat Pass >= 300 
                    glWeekDB(GameWeek).Performance.Pass300(i).Data(2) = .id     'GA ID (Schedule ID)
                    glWeekDB(GameWeek).Performance.Pass300(i).Data(3) = .TeamID(p.Data(1)) 'Team ID = ? LOS
                End If
                ' The same sorted insertion repeats for each category, each with its own stat slot
                ' and minimum: Data(11) at 100 for Rush100, Data(78) at 8 for Rec8 and Data(20) at
                ' 2 for Int2.
                If p.Data(11) >= 100 Then
                    Dim i As Integer = -1
                    For y As Integer = 0 To glWeekDB(GameWeek).Performance.Rush100.Count - 1
                        If p.Data(11) > glWeekDB(GameWeek).Performance.Rush100(y).Data(1) Then '--3 numbers
                            glWeekDB(GameWeek).Performance.Rush100.Insert(y, New c_Stats1_COL(3))
                            i = y
                            Exit For
                        End If
                    Next
                    If i = -1 Then
                        glWeekDB(GameWeek).Performance.Rush100.Add(New c_Stats1_COL(3))
                        i = glWeekDB(GameWeek).Performance.Rush100.Count - 1
                    End If
                    glWeekDB(GameWeek).Performance.Rush100(i).Data(0) = p.Data(0)    'Player ID
                    glWeekDB(GameWeek).Performance.Rush100(i).Data(1) = p.Data(11)    'Player Stat Rush >= 100 
                    glWeekDB(GameWeek).Performance.Rush100(i).Data(2) = .id     'GA ID (Schedule ID)
                    glWeekDB(GameWeek).Performance.Rush100(i).Data(3) = .TeamID(p.Data(1)) 'Team ID = ? LOS
                End If
                If p.Data(78) >= 8 Then
                    Dim i As Integer = -1
                    For y As Integer = 0 To glWeekDB(GameWeek).Performance.Rec8.Count - 1
                        If p.Data(78) > glWeekDB(GameWeek).Performance.Rec8(y).Data(1) Then '--3 numbers
                            glWeekDB(GameWeek).Performance.Rec8.Insert(y, New c_Stats1_COL(3))
                            i = y
                            Exit For
                        End If
                    Next
                    If i = -1 Then
                        glWeekDB(GameWeek).Performance.Rec8.Add(New c_Stats1_COL(3))
                        i = glWeekDB(GameWeek).Performance.Rec8.Count - 1
                    End If
                    glWeekDB(GameWeek).Performance.Rec8(i).Data(0) = p.Data(0)    'Player ID
                    glWeekDB(GameWeek).Performance.Rec8(i).Data(1) = p.Data(78)    'Player Stat Rec > = ? 
                    glWeekDB(GameWeek).Performance.Rec8(i).Data(2) = .id     'GA ID (Schedule ID)
                    glWeekDB(GameWeek).Performance.Rec8(i).Data(3) = .TeamID(p.Data(1)) 'Team ID = ? LOS
                End If
                If p.Data(20) >= 2 Then
                    Dim i As Integer = -1
                    For y As Integer = 0 To glWeekDB(GameWeek).Performance.Int2.Count - 1
                        If p.Data(20) > glWeekDB(GameWeek).Performance.Int2(y).Data(1) Then '--3 numbers
                            glWeekDB(GameWeek).Performance.Int2.Insert(y, New c_Stats1_COL(3))
                            i = y
                            Exit For
                        End If
                    Next
                    If i = -1 Then
                        glWeekDB(GameWeek).Performance.Int2.Add(New c_Stats1_COL(3))
                        i = glWeekDB(GameWeek).Performance.Int2.Count - 1
                    End If
                    glWeekDB(GameWeek).Performance.Int2(i).Data(0) = p.Data(0)    'Player ID
                    glWeekDB(GameWeek).Performance.Int2(i).Data(1) = p.Data(20)    'Player Stat Int > = ? 
                    glWeekDB(GameWeek).Performance.Int2(i).Data(2) = .id     'GA ID (Schedule ID)
                    glWeekDB(GameWeek).Performance.Int2(i).Data(3) = .TeamID(p.Data(1)) 'Team ID = ? LOS
                End If
                ' Data(24) must reach 3 to enter Sack2, then Data(37) must reach 5 for FG5,
                ' Data(60) 200 for KR200 and Data(64) 100 for PR100.
                If p.Data(24) >= 3 Then
                    Dim i As Integer = -1
                    For y As Integer = 0 To glWeekDB(GameWeek).Performance.Sack2.Count - 1
                        If p.Data(24) > glWeekDB(GameWeek).Performance.Sack2(y).Data(1) Then '--3 numbers
                            glWeekDB(GameWeek).Performance.Sack2.Insert(y, New c_Stats1_COL(3))
                            i = y
                            Exit For
                        End If
                    Next
                    If i = -1 Then
                        glWeekDB(GameWeek).Performance.Sack2.Add(New c_Stats1_COL(3))
                        i = glWeekDB(GameWeek).Performance.Sack2.Count - 1
                    End If
                    glWeekDB(GameWeek).Performance.Sack2(i).Data(0) = p.Data(0)    'Player ID
                    glWeekDB(GameWeek).Performance.Sack2(i).Data(1) = p.Data(24)    'Player Stat Sack > = ? 
                    glWeekDB(GameWeek).Performance.Sack2(i).Data(2) = .id     'GA ID (Schedule ID)
                    glWeekDB(GameWeek).Performance.Sack2(i).Data(3) = .TeamID(p.Data(1)) 'Team ID = ? LOS
                End If
                If p.Data(37) >= 5 Then
                    Dim i As Integer = -1
                    For y As Integer = 0 To glWeekDB(GameWeek).Performance.FG5.Count - 1
                        If p.Data(37) > glWeekDB(GameWeek).Performance.FG5(y).Data(1) Then '--3 numbers
                            glWeekDB(GameWeek).Performance.FG5.Insert(y, New c_Stats1_COL(3))
                            i = y
                            Exit For
                        End If
                    Next
                    If i = -1 Then
                        glWeekDB(GameWeek).Performance.FG5.Add(New c_Stats1_COL(3))
                        i = glWeekDB(GameWeek).Performance.FG5.Count - 1
                    End If
                    glWeekDB(GameWeek).Performance.FG5(i).Data(0) = p.Data(0)    'Player ID
                    glWeekDB(GameWeek).Performance.FG5(i).Data(1) = p.Data(37)    'Player Stat FG > = ? 
                    glWeekDB(GameWeek).Performance.FG5(i).Data(2) = .id     'GA ID (Schedule ID)
                    glWeekDB(GameWeek).Performance.FG5(i).Data(3) = .TeamID(p.Data(1)) 'Team ID = ? LOS
                End If
                If p.Data(60) >= 200 Then
                    Dim i As Integer = -1
                    For y As Integer = 0 To glWeekDB(GameWeek).Performance.KR200.Count - 1
                        If p.Data(60) > glWeekDB(GameWeek).Performance.KR200(y).Data(1) Then '--3 numbers
                            glWeekDB(GameWeek).Performance.KR200.Insert(y, New c_Stats1_COL(3))
                            i = y
                            Exit For
                        End If
                    Next
                    If i = -1 Then
                        glWeekDB(GameWeek).Performance.KR200.Add(New c_Stats1_COL(3))
                        i = glWeekDB(GameWeek).Performance.KR200.Count - 1
                    End If
                    glWeekDB(GameWeek).Performance.KR200(i).Data(0) = p.Data(0)    'Player ID
                    glWeekDB(GameWeek).Performance.KR200(i).Data(1) = p.Data(60)    'Player Stat KR >= 200 
                    glWeekDB(GameWeek).Performance.KR200(i).Data(2) = .id     'GA ID (Schedule ID)
                    glWeekDB(GameWeek).Performance.KR200(i).Data(3) = .TeamID(p.Data(1)) 'Team ID = ? LOS
                End If
                If p.Data(64) >= 100 Then
                    Dim i As Integer = -1
                    For y As Integer = 0 To glWeekDB(GameWeek).Performance.PR100.Count - 1
                        If p.Data(64) > glWeekDB(GameWeek).Performance.PR100(y).Data(1) Then '--3 numbers
                            glWeekDB(GameWeek).Performance.PR100.Insert(y, New c_Stats1_COL(3))
                            i = y
                            Exit For
                        End If
                    Next
                    If i = -1 Then
                        glWeekDB(GameWeek).Performance.PR100.Add(New c_Stats1_COL(3))
                        i = glWeekDB(GameWeek).Performance.PR100.Count - 1
                    End If
                    glWeekDB(GameWeek).Performance.PR100(i).Data(0) = p.Data(0)    'Player ID
                    glWeekDB(GameWeek).Performance.PR100(i).Data(1) = p.Data(64)    'Player Stat PR >= 100 
                    glWeekDB(GameWeek).Performance.PR100(i).Data(2) = .id     'GA ID (Schedule ID)
                    glWeekDB(GameWeek).Performance.PR100(i).Data(3) = .TeamID(p.Data(1)) 'Team ID = ? LOS
                End If
            Next
        End With

        ' Update Leaders  (3 leaders for each stat_ For week
        Dim RStats As String = "004" & "011" & "078" & "020" & "024" & "112" & "060" & "064"
        ' RIndex packs two-digit report IDs and RStats packs three-digit sort columns, one of each
        ' per category i, read with Mid$ at offsets 1 + (i - 1) * 2 and 1 + (i - 1) * 3. Example:
        ' i = 6 reads characters 11-12 of RIndex, "09", and characters 16-18 of RStats, "112", so
        ' the Pts category uses report 9 sorted on column 112. Categories 4 and 5 share report ID
        ' 3 with different columns.
        Dim RIndex As String = "00" & "01" & "02" & "03" & "03" & "09" & "06" & "07"
        For i As Integer = 1 To 8  ' MVP, Pts = 6 General, 1-4 position based, Kick & Punt Return 7,8 
            ' GetReport takes no arguments, so the category reaches it only through the shared
            ' glReport, whose ID and Sort are set first.
            glReport = New c_Report
            glReport.ID = Val(Mid$(RIndex, 1 + (i - 1) * 2, 2))
            glReport.Sort = Val(Mid$(RStats, 1 + (i - 1) * 3, 3))
            If i = 6 Then i = 6 ' PTS

            GetReport()
            ' After GetReport, rank x is read as player glPStats(glSortNo(x)) with value
            ' glSortCrit(x), and UBound(glSortNo) bounds how many ranks exist.
            Dim thisArray As Integer = UBound(glSortNo)
            With glWeekDB(GameWeek)
                For z As Integer = 1 To thisArray
                    ' At most rows 1 to 3 are written. With fewer ranks only those rows change and
                    ' the rest keep what they held before, and with none nothing is written.
                    For x As Integer = 1 To Math.Min(3, thisArray)
                        ' i selects the table: 1 pass, 2 rush, 3 receiving, 4 interceptions, 5
                        ' sacks, 6 points, 7 kick returns, 8 punt returns. Column 0 gets the
                        ' player's Data(0) and column 1 the sorted value.
                        Select Case i
                            Case 1
                                .Leaders.PassP(x, 0) = glPStats(glSortNo(x)).Data(0)
                                .Leaders.PassP(x, 1) = glSortCrit(x)

                            Case 2
                                .Leaders.RushP(x, 0) = glPStats(glSortNo(x)).Data(0)
                                .Leaders.RushP(x, 1) = glSortCrit(x)
                            Case 3
                                .Leaders.RecP(x, 0) = glPStats(glSortNo(x)).Data(0)
                                .Leaders.RecP(x, 1) = glSortCrit(x)

                            Case 4
                                .Leaders.IntP(x, 0) = glPStats(glSortNo(x)).Data(0)
                                .Leaders.IntP(x, 1) = glSortCrit(x)

                            Case 5
                                .Leaders.SackP(x, 0) = glPStats(glSortNo(x)).Data(0)
                                .Leaders.SackP(x, 1) = glSortCrit(x)

                            Case 6
                                .Leaders.Pts(x, 0) = glPStats(glSortNo(x)).Data(0)
                                .Leaders.Pts(x, 1) = glSortCrit(x)
                            Case 7
                                .Leaders.KR(x, 0) = glPStats(glSortNo(x)).Data(0)
                                .Leaders.KR(x, 1) = glSortCrit(x)

                            Case 8
                                .Leaders.PR(x, 0) = glPStats(glSortNo(x)).Data(0)
                                .Leaders.PR(x, 1) = glSortCrit(x)

                        End Select

                    Next

                Next
            End With

        Next
    End Sub
End Module
