''' <summary>
''' Decides which of one team's quarterbacks starts each of its games and records each start by
''' setting that game's Injured slot to -1 for the chosen player. Candidates are ranked through the
''' shared sort helpers (ClearSort, AddSort, SortIt, glSortNo) by attempts adjusted with
''' fAdjustAttVNew. The top five then get game counts in proportion to their raw attempts. A
''' 20-character string holds one digit per game, and backups are written into it only inside their
''' GIn/GOut week windows, which QBStartStop supplies. RecalcInjuries skips -1 slots, so these marks
''' do not count as injuries.
''' </summary>
Module Set_QB_Starts

    Public Sub SetStartingQBs(ByVal iTeam As Integer)
        Dim a(5) As Single
        Dim iTotatt As Integer
        Dim GetStr As Integer

        Dim SbStart, SbStop1, ToTGames As Integer
        Dim iGames(5) As Integer
        Dim QBSort(5) As Integer
        Dim QBSort2(5) As Integer
        Dim QBSort3(5) As Integer
        Dim tString As String

        Dim Game(20) As Integer
        Dim StrStart, StrLen As Integer

        Dim pass2TotAtt As Integer
        Dim jj As Integer

        Dim iii As Integer
        Dim fParamQuery As String
        Dim PlayOffStartGameNo As Integer
        Dim QBNum As Integer
        Dim TeamAtt As Integer


        Dim StartingQB As Integer = 0


        ClearSort()
        ' StartingQB ends up as the sum of raw pass attempts of all the team's quarterbacks, not a
        ' player number; it is later compared with 20 in college mode.
        For iiC = 1 To glPlayersDB.Count - 1
            With glPlayersDB(iiC)
                If .Team <> iTeam Then Continue For
                If .QB.IsQB = False Then Continue For
                iii = .QB.ATTS
                StartingQB = StartingQB + .QB.ATTS
                If glUserOpt.College = True Then
                    If .RB.RPGS = 0 Then
                        ' RPGAdd alone is halved, so 100 attempts with RPG 30 and RPGAdd 10 gives
                        ' 125.
                        iii = CInt(iii + (.RB.RPG - .RB.RPGAdd / 2))
                    End If
                End If
                ' The sort key comes from fAdjustAttVNew. When OnRoster is positive it prorates
                ' attempts to glSeasonOpt.GamesPT (16 in exhibitions) over OnRoster games;
                ' otherwise it scales them for a GIn/GOut absence.
                AddSort(iiC, fAdjustAttVNew(Int(iii), .GIn, .GOut, 0, .Games, False, .Team, .OnRoster, False), False)

            End With
        Next
        SortIt()
        ' When glSortNo has nothing past index 0, the team has no quarterback and no starts are
        ' marked.
        If UBound(glSortNo) = 0 Then Exit Sub
        ' Each character is one of the team's games: "1" and "0" both end as the first-ranked QB,
        ' and digits 2 to 5 name the backup at that rank in glSortNo; "0" reserves a game for the
        ' starter so backups cannot take it.
        fParamQuery = "11111111111111111111"
        ToTGames = 0
        ' Game(n) holds the week of the team's nth game in glScheduleNos order; this maps the week
        ' numbers in GIn/GOut to string positions.
        For QBCount = 1 To glScheduleDB.Count - 1
            If glScheduleDB(glScheduleNos(QBCount)).t(0) = iTeam Or _
                   glScheduleDB(glScheduleNos(QBCount)).t(1) = iTeam Then
                ToTGames += 1
                If ToTGames <= 20 Then Game(ToTGames) = glScheduleDB(glScheduleNos(QBCount)).Week
            End If
        Next

        ' For playoffs outside tournament mode, the first schedule entry with a positive team
        ' gives the starting week, and games are numbered 1 to (6 minus that week). For example, a
        ' first week of 3 gives three games.
        If glSeasonOpt.Playoff = True And glSeasonOpt.Tourney = False Then
            For jj = 1 To glScheduleDB.Count - 1
                If glScheduleDB(glScheduleNos(jj)).t(0) > 0 Or _
                glScheduleDB(glScheduleNos(jj)).t(1) > 0 Then
                    PlayOffStartGameNo = glScheduleDB(glScheduleNos(jj)).Week
                    Exit For
                End If
            Next
            ToTGames = 6 - PlayOffStartGameNo
            For jj = 1 To ToTGames
                Game(jj) = jj
            Next
        End If
        If glSeasonOpt.Tourney = True Then


            ' The game count is the smallest n with 2^n at least the team count. For example, 12
            ' teams gives 4, the same number of rounds SetTourneySchedule builds.
            Select Case glTeamDB.Count - 1
                Case 1 To 2
                    ToTGames = 1
                Case 3 To 4
                    ToTGames = 2
                Case 5 To 8
                    ToTGames = 3
                Case 9 To 16
                    ToTGames = 4
                Case 17 To 32
                    ToTGames = 5
                Case 33 To 64
                    ToTGames = 6
                Case Else
                    ToTGames = 7
            End Select

            For jj = 1 To ToTGames
                Game(jj) = jj
            Next

        End If
        If ToTGames = 0 Then Exit Sub
        If ToTGames > 20 Then ToTGames = 20
        ' Only the top five ranked quarterbacks can be given starts, since a, iGames and the digit
        ' scheme use slots 1 to 5.
        QBNum = UBound(glSortNo)

        If QBNum > 5 Then QBNum = 5

        For QBCount = 1 To QBNum

            With glPlayersDB(glSortNo(QBCount))
                iTotatt = .QB.ATTS
                pass2TotAtt = .QB.ATTS
                If glUserOpt.College = True Then
                    If .RB.RPGS = 0 Then
                        iTotatt = CInt(iTotatt + (.RB.RPG - .RB.RPGAdd / 2))
                    End If
                End If
                ' a is raw per-game attempts times the game count. It is zeroed when under 1.5
                ' attempts per game, and in college mode also for a QB with fewer than 2 pass
                ' attempts when the team's QBs total 20 or more.
                a(QBCount) = iTotatt * ToTGames
                If a(QBCount) < 1.5 * ToTGames Then a(QBCount) = 0
                If pass2TotAtt < 2 And StartingQB >= 20 Then
                    If glUserOpt.College = True Then a(QBCount) = 0
                End If
                TeamAtt = CInt(TeamAtt + a(QBCount))
            End With
        Next
        ' The starter's GIn/GOut weeks become string positions. The last index whose week matches
        ' is kept, and a week not found in Game leaves position 1 or ToTGames.
        QBStartStop(glSortNo(1), SbStart, SbStop1)
        StrStart = 1
        StrLen = ToTGames
        For QBCount = 1 To 20
            If Game(QBCount) = SbStart Then StrStart = QBCount
            If Game(QBCount) = SbStop1 Then StrLen = QBCount
        Next

        ' Each backup gets games in proportion to his share of TeamAtt, rounded by Math.Round's
        ' default banker's rounding. A share under 1 (college) or 0.75 gives none, and the starter
        ' keeps the rest. For example, with 16 games, a starter at 6400 and a backup at 1600, the
        ' backup gets 1600/8000*16 = 3.2, rounded to 3, and the starter gets 13.
        iGames(1) = ToTGames
        If TeamAtt > 0 Then
            For QBCount = 2 To QBNum
                If glUserOpt.College = True Then
                    If a(QBCount) / TeamAtt * ToTGames < 1 Then
                        iGames(QBCount) = 0
                    Else
                        iGames(QBCount) = CInt(Math.Round(a(QBCount) / TeamAtt * ToTGames, 0))
                    End If
                Else
                    If a(QBCount) / TeamAtt * ToTGames < 0.75 Then
                        iGames(QBCount) = 0
                    Else
                        iGames(QBCount) = CInt(Math.Round(a(QBCount) / TeamAtt * ToTGames, 0))
                    End If
                End If
                iGames(1) = iGames(1) - iGames(QBCount)
            Next
        End If
        ' A starter with GIn or GOut has his remaining count reserved as "0" from the first
        ' position of his window onward, until the count runs out, so backups fill only the rest.
        If glPlayersDB(glSortNo(1)).GIn <> 0 Or glPlayersDB(glSortNo(1)).GOut <> 0 Then
            For QBCount = StrStart To StrLen
                If iGames(1) > 0 Then
                    Mid(fParamQuery, QBCount, 1) = "0"
                    iGames(1) = iGames(1) - 1
                End If
            Next
        End If
        ' Ranks 5, 4 and then 3 are placed in that order, each within his own window. A count of
        ' one takes a random free "1"; larger counts take a random adjacent "11" pair first. A
        ' count finding no free slot is dropped, and since each step removes no more than what
        ' remains, the loop stops at exactly zero.
        For iNum2 = 5 To 3 Step -1
            If QBNum >= iNum2 Then
                QBStartStop(glSortNo(iNum2), SbStart, SbStop1)
                StrStart = 1
                StrLen = ToTGames
                For QBCount = 1 To 20
                    If Game(QBCount) = SbStart Then StrStart = QBCount
                    If Game(QBCount) = SbStop1 Then StrLen = QBCount
                Next

                ' tString covers only this backup's active window, so his starts cannot fall
                ' outside his GIn/GOut weeks.
                tString = Mid(fParamQuery, StrStart, StrLen - StrStart + 1)

                Do While iGames(iNum2) <> 0
                    If iGames(iNum2) = 1 Then
                        If InStr(tString, "1") <> 0 Then
                            Do
                                GetStr = fRand(Len(tString), 0)
                            Loop While Mid(tString, GetStr, 1) <> "1"
                            Mid(tString, GetStr, 1) = Format((iNum2), "")
                        End If
                        iGames(iNum2) = iGames(iNum2) - 1
                    Else
                        If InStr(tString, "11") <> 0 Then
                            Do
                                GetStr = fRand((Len(tString)) - 1, 0)
                            Loop While Mid(tString, GetStr, 2) <> "11"
                            Mid(tString, GetStr, 2) = Format((iNum2), "") & Format((iNum2), "")
                            iGames(iNum2) = iGames(iNum2) - 2
                        Else
                            If InStr(tString, "1") <> 0 Then
                                Do
                                    GetStr = fRand(Len(tString), 0)
                                Loop While Mid(tString, GetStr, 1) <> "1"
                                Mid(tString, GetStr, 1) = Format((iNum2), "")
                                iGames(iNum2) = iGames(iNum2) - 1
                            Else
                                ' No free slot in the window, so two of the remaining games are
                                ' dropped unplaced.
                                iGames(iNum2) = iGames(iNum2) - 2
                            End If
                        End If
                    End If
                Loop
                ' The Mid statement replaces no more characters than tString holds, so a length of
                ' StrLen still writes back just the window.
                Mid(fParamQuery, StrStart, StrLen) = tString
            End If
        Next


        ' Rank 2 goes last and can only take "1" slots left by ranks 3 to 5 and by the starter's
        ' reservation. With three or more games left, it first looks for a run of three.
        If QBNum >= 2 Then
            QBStartStop(glSortNo(2), SbStart, SbStop1)
            StrStart = 1
            StrLen = ToTGames
            For QBCount = 1 To 20
                If Game(QBCount) = SbStart Then StrStart = QBCount
                If Game(QBCount) = SbStop1 Then StrLen = QBCount
            Next
            tString = Mid(fParamQuery, StrStart, StrLen - StrStart + 1)
            Do While iGames(2) <> 0
                If iGames(2) = 1 Then
                    If InStr(tString, "1") <> 0 Then
                        Do
                            GetStr = fRand(Len(tString), 0)
                        Loop While Mid(tString, GetStr, 1) <> "1"
                        Mid(tString, GetStr, 1) = "2"
                    End If
                    iGames(2) = iGames(2) - 1
                Else
                    If iGames(2) = 2 Then
                        If InStr(tString, "11") <> 0 Then
                            Do
                                GetStr = fRand(Len(tString) - 1, 0)
                            Loop While Mid(tString, GetStr, 2) <> "11"
                            Mid(tString, GetStr, 2) = "22"
                            iGames(2) = iGames(2) - 2
                        Else
                            If InStr(tString, "1") <> 0 Then
                                Do
                                    GetStr = fRand(Len(tString), 0)
                                Loop While Mid(tString, GetStr, 1) <> "1"
                                Mid(tString, GetStr, 1) = "2"
                                iGames(2) = iGames(2) - 1
                            Else
                                iGames(2) = iGames(2) - 2
                            End If
                        End If
                    Else
                        If InStr(tString, "111") <> 0 Then
                            Do
                                GetStr = fRand(Len(tString) - 2, 0)
                            Loop While Mid(tString, GetStr, 3) <> "111"
                            Mid(tString, GetStr, 3) = "222"
                            iGames(2) = iGames(2) - 3
                        Else
                            If InStr(tString, "11") <> 0 Then
                                Do
                                    GetStr = fRand(Len(tString) - 1, 0)
                                Loop While Mid(tString, GetStr, 2) <> "11"
                                Mid(tString, GetStr, 2) = "22"
                                iGames(2) = iGames(2) - 2
                            Else
                                If InStr(tString, "1") <> 0 Then
                                    Do
                                        GetStr = fRand(Len(tString), 0)
                                    Loop While Mid(tString, GetStr, 1) <> "1"
                                    Mid(tString, GetStr, 1) = "2"
                                    iGames(2) = iGames(2) - 1
                                Else
                                    iGames(2) = iGames(2) - 2
                                End If
                            End If
                        End If
                    End If
                End If
            Loop
            Mid(fParamQuery, StrStart, StrLen) = tString
        End If


        ' Positions 1 to ToTGames are each turned into a -1 in the chosen QB's Injured slot for
        ' that game. The slot index is the game position, not the week.
        For hhh = 1 To ToTGames
            If Val(Mid(fParamQuery, hhh, 1)) = 0 Then
                glPlayersDB(glSortNo(1)).Injured(hhh) = -1
            Else
                glPlayersDB(glSortNo(CInt(Val(Mid(fParamQuery, hhh, 1))))).Injured(hhh) = -1
            End If
        Next

        glTeamDB(iTeam).StartingQB(0) = 1

    End Sub

    ''' <summary>
    ''' The window defaults to weeks 1 to 20 when GIn or GOut is zero or negative; callers treat the
    ''' stop week as inclusive.
    ''' </summary>
    Public Sub QBStartStop(ByVal sQB As Integer, ByRef sStart As Integer, ByRef sStop As Integer)
        sStart = 1
        If glPlayersDB(sQB).GIn > 0 Then sStart = glPlayersDB(sQB).GIn
        sStop = 20
        If glPlayersDB(sQB).GOut > 0 Then sStop = glPlayersDB(sQB).GOut
    End Sub

End Module
