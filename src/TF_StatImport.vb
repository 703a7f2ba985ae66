' Turns per-team stat exports into saved team files. LoadStatsTeam runs once per ".dax" file. For
' each file it resets the shared glTeamDB, glPlayersDB and glDefDB lists, keeping index 0 as a
' placeholder so the working team is always slot 1. It fills that team from the file's first two
' lines and its name, and merges coach, colour and season-average data. Each remaining line
' becomes an offensive and/or defensive player record, rated by the Rate* routines, before
' team-wide adjustments run. The team is then serialized into a year-bucketed folder and the
' source moved aside. The helper lookups reopen and scan their text file on every call, and the
' Set* routines patch star and position values in glDefDB for the team already in slot 1, so they
' must run after a team is loaded.
Imports System.IO

Module TF_StatImport

    ''' <summary>
    ''' Each ".dax" file is handled independently, so one call rebuilds and saves every team found
    ''' in the folder. Any exception leaves the loop, and the Finally block below closes the open
    ''' streams. A file that has already been processed has been moved out of the folder and is not
    ''' read again.
    ''' </summary>
    Public Sub LoadStatsTeam() 'Loads Players and Teams from DAX files

        Dim strAry() As String
        ' Sized here for the column count, but each player row re-dimensions it to 0..70 before it
        ' is filled.
        Dim TStats(60) As Single
        Dim fStream As FileStream
        Dim sReader As StreamReader
        Dim AvgFStream As FileStream
        Dim AvgSReader As StreamReader
        Dim TeamName As String
        Dim F As String
        Dim GP As Integer
        Dim st As Integer
        Dim i As Integer
        ' Opened in Append mode, so each run adds to the existing log. Every quarterback, back or
        ' receiver that gets rated writes one line here: first name, surname, column 16 of the
        ' player's stats, team name and nickname.
        Dim RealPosFile As New FileStream(glUserPath & "2023.txt", FileMode.Append)
        Dim RealPosStream As New StreamWriter(RealPosFile)
        Dim TFolder As String = glUserPath & "StatTeam"

        ' College mode reads its source files from the parallel folder with the "_C" suffix. The
        ' later college-only data paths assume this folder.
        If glUserOpt.College Then TFolder = TFolder & "_C"

        Dim dirInfo As New System.IO.DirectoryInfo(TFolder)
        Try
        For Each file As System.IO.FileInfo In dirInfo.GetFiles("*.dax")

            ' The global lists are cleared per file so that one team's players never leak into the
            ' next saved team. Index 0 of each list is an empty placeholder, which is why every
            ' later loop runs from 1 to Count - 1.
            glTeamDB.Clear()
            glTeamDB.Add(New c_TeamDB)
            glPlayersDB.Clear()
            glPlayersDB.Add(New c_PlayersDB)
            glDefDB.Clear()
            glDefDB.Add(New c_PlayersDefDB)

            ' A second entry makes the team being loaded index 1, and glGlobal.Team points at it
            ' for the team-level routines called later.
            glTeamDB.Add(New c_TeamDB)
            glGlobal.Team = 1

            fStream = New FileStream(file.FullName, FileMode.Open)
            ' The ".dax" files are read as UTF-7 text. The first two lines hold the team rows and
            ' every later line is one player.
            sReader = New StreamReader(fStream, System.Text.Encoding.UTF7)

            'Do Team First
            strAry = Split(sReader.ReadLine, ",")
            ' Field i - 1 of the first line goes into StatsO(i), so the line needs at least 60
            ' comma-separated values. Val turns empty or non-numeric fields into 0.
            For i = 1 To 60
                glTeamDB(1).StatsO(i) = Val(strAry(i - 1))
            Next
            ' The second line is the defensive counterpart and fills StatsD with the same
            ' field-to-index shift.
            strAry = Split(sReader.ReadLine, ",")
            For i = 1 To 60
                glTeamDB(1).StatsD(i) = Val(strAry(i - 1))
            Next
            ' The name is taken from the file name after dropping the four-character ".dax"
            ' extension. It must have the form Year_Name_Nickname, with the year in part 0, the
            ' team name in part 1 and the nickname in part 2.
            TeamName = Left(file.Name, Len(file.Name) - 4)
            strAry = Split(TeamName, "_")
            glTeamDB(1).Name = strAry(1)
            If glTeamDB(1).Name = "Baylor" Then glTeamDB(1).Name = glTeamDB(1).Name
            glTeamDB(1).Nickname = strAry(2)
            glTeamDB(1).Year = Val(strAry(0))
            ' The win, loss and tie counts come straight from offensive columns 37, 38 and 39. The
            ' same three columns give the games-played total used for every player.
            glTeamDB(1).win = glTeamDB(1).StatsO(37)
            glTeamDB(1).Loss = glTeamDB(1).StatsO(38)
            glTeamDB(1).Tie = glTeamDB(1).StatsO(39)
            glTeamDB(1).StatsO(40) = 0
            glTeamDB(1).StatsD(40) = 0
            glTeamDB(1).SingleRB = True


            TeamName = ""
            ' Only a 2019 college team reads the colon-separated 2019 data file. Its records are
            ' keyed by team name and carry at least 14 fields.
            If glTeamDB(1).Year = 2019 And glUserOpt.College = True Then

                Dim DataFileFStream As New FileStream(glUserPath & "StatTeam_C\Data_2019\2019_Data.txt", FileMode.Open)
                Dim DataFileSReader As New StreamReader(DataFileFStream)

                Dim HoldCAry() As String

                Dim TeamFound As Boolean = False


                ' The scan stops at the first record whose first field equals the team name, so
                ' with duplicate records the earliest one wins.
                Do Until DataFileSReader.EndOfStream = True Or TeamFound = True
                    HoldCAry = Split(DataFileSReader.ReadLine, ":")

                    With glTeamDB(1)
                        If (HoldCAry(0)) = .Name Then
                            TeamFound = True
                            'Add the Coach and Division Info
                            glTeamDB(1).CoachC(0) = HoldCAry(1)
                            glTeamDB(1).CoachS(0) = HoldCAry(2)
                            glTeamDB(1).CoachN(0) = HoldCAry(3)
                            glTeamDB(1).SAGSOS = HoldCAry(4)
                            glTeamDB(1).BColour(0) = HoldCAry(5)
                            glTeamDB(1).FColour(0) = HoldCAry(6)
                            glTeamDB(1).HColour(0) = HoldCAry(7)
                            glTeamDB(1).BColour(1) = HoldCAry(8)
                            glTeamDB(1).FColour(1) = HoldCAry(9)
                            glTeamDB(1).HColour(1) = HoldCAry(10)
                            glTeamDB(1).AKA = HoldCAry(11)
                            glTeamDB(1).sName = HoldCAry(12)

                            glTeamDB(1).Stadium = HoldCAry(13)

                        End If

                    End With
                Loop
                DataFileSReader.Close()
                DataFileFStream.Close()

                ' A missing record only shows a message. Loading continues with whatever coach and
                ' colour values the new team object already had.
                If TeamFound = False Then MsgBox("No Data for " & glTeamDB(1).Name)

            End If

            ' Each line of the averages file is a year followed by 13 values. The first line whose
            ' year matches fills Avg_Stats(0) to Avg_Stats(12). If no line matches, Avg_Stats
            ' keeps its defaults.
            If glUserOpt.College = True Then
                AvgFStream = New FileStream(glPath & "data\Ratings\College_Season_Avgs.dat", FileMode.Open, FileAccess.Read)
            Else
                AvgFStream = New FileStream(glPath & "data\Ratings\Pro_Season_Avgs.dat", FileMode.Open, FileAccess.Read)
            End If
            AvgSReader = New StreamReader(AvgFStream)
            Dim S As Boolean = False
            Do Until AvgSReader.EndOfStream Or S = True
                strAry = Split(AvgSReader.ReadLine, ",")
                If strAry(0) = glTeamDB(1).Year Then
                    For st = 0 To 12
                        glTeamDB(1).Avg_Stats(st) = Val(strAry(st + 1))
                    Next
                    S = True
                End If

            Loop
            AvgSReader.Close()
            AvgFStream.Close()

            'Set GP and Real Stats
            GP = glTeamDB(1).StatsO(37) + glTeamDB(1).StatsO(38) + glTeamDB(1).StatsO(39)
            ' Called twice with the two rows swapped, so each side is processed once as the
            ' primary row with the other side as its opponent.
            SetRealTotals(glTeamDB(1).StatsO, glTeamDB(1).StatsD)
            SetRealTotals(glTeamDB(1).StatsD, glTeamDB(1).StatsO)

            ' The team rating and SetRealGLs run before any player is read, so the player rating
            ' calls made in the loop below follow them.
            RateTeam(1)
            SetRealGLs()


            ' Each remaining line is one player. Fields 0 and 1 are the first name and surname,
            ' and field st + 1 becomes TStats(st).
            Do Until sReader.EndOfStream
                strAry = Split(sReader.ReadLine, ",")

                ' ReDim without Preserve also zeroes the array, so no value carries over from the
                ' previous player. The line must have at least 72 fields.
                ReDim TStats(70)
                For st = 1 To 70
                    ' This assignment converts the text implicitly instead of using Val, so fields
                    ' 2 through 71 must all be numeric. An empty field raises an exception here
                    ' instead of becoming 0.
                    TStats(st) = strAry(st + 1)
                Next

                Dim PlayerTotal As Boolean = TStats(43) + TStats(45) + TStats(65) > 0

                ' A row creates an offensive record only if at least one of the listed columns is
                ' positive. A row with none of them can still become a defender through columns 57
                ' and 58 below.
                If PlayerTotal = True Or TStats(2) > 0 Or TStats(12) > 0 Or TStats(17) > 0 Or TStats(58) > 0 Or TStats(22) > 0 Or TStats(25) > 0 Or TStats(28) > 0 Or TStats(33) > 0 Or TStats(43) > 0 Or TStats(45) > 0 Then

                    '--------------
                    'Basic Setup -
                    '--------------

                    glPlayersDB.Add(New c_PlayersDB)
                    ' The With block targets the record just appended, the same index that every
                    ' Rate* call below receives as Count - 1.
                    With glPlayersDB(glPlayersDB.Count - 1)
                        For i = 1 To 70
                            .RealStatsT(i) = TStats(i)
                        Next

                        .cName = strAry(0)
                        .sName = strAry(1)

                        If .cName = "Malik" And .sName = "Davis" Then
                            .cName = .cName
                        End If

                        .DraftYear = glTeamDB(1).Year
                        .Games = GP
                        .Team = 1
                        ' Example: GP 17 with 15 in column 1 gives InjRat 2. A player who appears
                        ' in every game gets 0.
                        .InjRat = GP - .RealStatsT(1)
                        ' Age is read from column 54 here, before the quarterback block. The
                        ' column is zeroed once that block finishes.
                        .Age = .RealStatsT(54)


                        'Find Position
                        Dim QBAdd As Boolean = .RealStatsT(2) > 3 And .RealStatsT(2) > .RealStatsT(12) + .RealStatsT(17)
                        ' Code 99 in column 57 forces quarterback handling. The column is reset to
                        ' 0 so the back and receiver tests below, which need 1 to 6, cannot also
                        ' match this player.
                        If .RealStatsT(57) = 99 Then
                            .RealStatsT(57) = 0

                            .QB.IsQB = True
                            RatePlayerQB(glPlayersDB.Count - 1)


                            With glPlayersDB(glPlayersDB.Count - 1)
                                ' The inner With re-targets the same record, so this logs the
                                ' player just rated.
                                RealPosStream.WriteLine(.cName & "," & .sName & "," & .RealStatsT(16) & "," & glTeamDB(1).Name & "," & glTeamDB(1).Nickname)
                            End With

                        Else
                            If QBAdd = True Then
                                .QB.IsQB = True
                                RatePlayerQB(glPlayersDB.Count - 1)

                                With glPlayersDB(glPlayersDB.Count - 1)
                                    RealPosStream.WriteLine(.cName & "," & .sName & "," & .RealStatsT(16) & "," & glTeamDB(1).Name & "," & glTeamDB(1).Nickname)

                                End With
                            End If
                        End If
                        .RealStatsT(54) = 0
                        ' Codes 1 to 4 mark backs. Codes 1 and 2 qualify on their own, while codes
                        ' 3 and 4 need columns 12 + 17 above 2. The code moves into RB.Pos and
                        ' column 57 is cleared so the receiver test cannot also fire.
                        If .RealStatsT(57) < 5 And .RealStatsT(57) > 0 Then
                            If .RealStatsT(12) + .RealStatsT(17) > 2 Or .RealStatsT(57) = 1 Or .RealStatsT(57) = 2 Then

                                .RB.Pos = .RealStatsT(57)
                                .RealStatsT(57) = 0

                                RatePlayerRB(glPlayersDB.Count - 1)

                                With glPlayersDB(glPlayersDB.Count - 1)
                                    RealPosStream.WriteLine(.cName & "," & .sName & "," & .RealStatsT(16) & "," & glTeamDB(1).Name & "," & glTeamDB(1).Nickname)

                                End With

                                ' Example: 3 in column 52 over 250 in column 12 gives 3 / 250 *
                                ' 2000 = 24. College data, and any player whose RB.WH is 3 or
                                ' more, get -1 instead. The column 12 > 0 test prevents a division
                                ' by zero.
                                If .RB.WH < 3 And .RealStatsT(12) > 0 And glUserOpt.College = False Then
                                    .RB.Fumble = .RealStatsT(52)
                                    .RB.FumbRat = Math.Round(.RB.Fumble / .RealStatsT(12) * 2000, 0)
                                Else
                                    .RB.Fumble = -1 'For College Data from Web Page
                                End If
                            End If
                        End If

                        ' Codes 5 and 6 mark receivers and always require column 17 above 0. Code
                        ' 5 then qualifies outright, while code 6 also needs columns 12 + 17 above
                        ' 1.
                        If .RealStatsT(57) > 4 And .RealStatsT(57) < 7 And .RealStatsT(17) > 0 Then
                            If .RealStatsT(12) + .RealStatsT(17) > 1 Or .RealStatsT(57) = 5 Then

                                .Rec.Pos = .RealStatsT(57)
                                .RealStatsT(57) = 0

                                RatePlayerRec(glPlayersDB.Count - 1)

                                With glPlayersDB(glPlayersDB.Count - 1)
                                    RealPosStream.WriteLine(.cName & "," & .sName & "," & .RealStatsT(16) & "," & glTeamDB(1).Name & "," & glTeamDB(1).Nickname)

                                End With
                            End If
                        End If
                        ' Kicking totals arrive in columns 65 to 67 and are moved into 58 to 60
                        ' before RatePlayersK runs. For non-kickers all six columns are zeroed, so
                        ' the defensive-position value in column 58 never stays on the offensive
                        ' record.
                        If .RealStatsT(43) + .RealStatsT(45) + .RealStatsT(65) > 0 Then
                            .RealStatsT(58) = .RealStatsT(65)
                            .RealStatsT(59) = .RealStatsT(66)
                            .RealStatsT(60) = .RealStatsT(67)
                            .RealStatsT(65) = 0
                            .RealStatsT(66) = 0
                            .RealStatsT(67) = 0
                            RatePlayersK(glPlayersDB.Count - 1)
                        Else
                            .RealStatsT(58) = 0
                            .RealStatsT(59) = 0
                            .RealStatsT(60) = 0
                            .RealStatsT(65) = 0
                            .RealStatsT(66) = 0
                            .RealStatsT(67) = 0
                        End If
                        ' Column 57 has served its purpose once the position decisions are made,
                        ' so it takes column 68's value and column 68 is cleared.
                        .RealStatsT(57) = .RealStatsT(68)
                        .RealStatsT(68) = 0


                        If .RealStatsT(33) > 1 Then RatePlayersP(glPlayersDB.Count - 1)



                        ' For a 2019 college team, punt returns qualify when columns 22 + 25
                        ' exceed 2. A smaller positive total counts only when the raw row has no
                        ' defensive position in TStats(58).
                        If glUserOpt.College = True And glTeamDB(1).Year = 2019 Then
                            If .RealStatsT(22) + .RealStatsT(25) > 2 Then
                                RatePlayersPR(glPlayersDB.Count - 1)

                            ElseIf .RealStatsT(22) + .RealStatsT(25) > 0 And TStats(58) = 0 Then
                                RatePlayersPR(glPlayersDB.Count - 1)
                            End If

                        Else
                            'Pro Load 2019 and on
                            If .RealStatsT(22) + .RealStatsT(25) > 0 Then
                                ' Outside 2019 college, column 25 is replaced by the value looked
                                ' up under "First Surname" before the thresholds are checked. A
                                ' player missing from that file gets 0 there.
                                .RealStatsT(25) = GetFC(.cName & " " & .sName)
                                If .RealStatsT(22) + .RealStatsT(25) > 3 Then
                                    RatePlayersPR(glPlayersDB.Count - 1)

                                Else
                                    ' TStats keeps the raw row, so this reads the original column
                                    ' 57 code even though RealStatsT(57) was rewritten above. Only
                                    ' rows whose original code is in the listed set get rated with
                                    ' a small return total.
                                    Dim Temp As Single = TStats(57)
                                    Select Case Temp
                                        Case 0, 1, 2, 3, 4, 5, 6, 21, 22, 23, 24, 25, 26, 27, 28, 29
                                            RatePlayersPR(glPlayersDB.Count - 1)
                                    End Select
                                End If
                            End If
                        End If

                        ''8) Rate Player KR if necessary

                        If glUserOpt.College = True And glTeamDB(1).Year = 2019 Then

                            If .cName = "Gage" And .sName = "Graham" Then
                                .cName = .cName
                            End If

                            If .RealStatsT(28) > 1 Or .RealStatsT(29) > 19 Then 'Got to have at least 2 Starts or 19 punt/2 Kick Returns
                                RatePlayersKR(glPlayersDB.Count - 1)
                            ' TStats(58) = 0 means the raw row carries no defensive position. With
                            ' exactly one value in column 28, only such players are rated.
                            ElseIf .RealStatsT(28) = 1 And TStats(58) = 0 Then 'Also add if Started and did not play other position, otherwise remove the positon
                                RatePlayersKR(glPlayersDB.Count - 1)
                            End If

                            ' For a player who also has a defensive position and exactly one value
                            ' in column 28, a positive KR.TD is zeroed when column 29 is under 70.
                            If TStats(58) > 0 Then
                                If .RealStatsT(28) = 1 And glPlayersDB(glPlayersDB.Count - 1).KR.TD > 0 Then
                                    If .RealStatsT(29) < 70 Then glPlayersDB(glPlayersDB.Count - 1).KR.TD = 0
                                End If
                            End If

                        Else
                            ' Other college teams need column 28 above 0 and pro teams need it
                            ' above 2. Pro players past that test are always rated. College
                            ' players also need column 28 above 3, or an original column 57 code
                            ' from the listed set.
                            If (glUserOpt.College = True And .RealStatsT(28) > 0) Or (glUserOpt.College = False And .RealStatsT(28) > 2) Then


                                If .RealStatsT(28) > 3 Or (glUserOpt.College = False) Then
                                    RatePlayersKR(glPlayersDB.Count - 1)
                                Else
                                    Dim Temp As Single = TStats(57)
                                    Select Case Temp
                                        Case 0, 1, 2, 3, 4, 5, 6, 21, 22, 23, 24, 25, 26, 27, 28, 29
                                            RatePlayersKR(glPlayersDB.Count - 1)
                                    End Select
                                End If
                            End If

                        End If

                        ' The season copy is taken only after every column rewrite above, so
                        ' RealStatsS holds the adjusted values rather than the raw row.
                        For i = 1 To 70
                            .RealStatsS(i) = .RealStatsT(i)
                        Next

                    End With
                End If

                Dim DefTotal As Boolean = False
                ' Original codes 7 to 98 create a defensive record carrying the offensive code.
                ' Code 99 is excluded because it was handled as a quarterback.
                If TStats(57) > 6 And TStats(57) < 99 Then

                    DefTotal = True
                    glDefDB.Add(New c_PlayersDefDB)
                    With glDefDB(glDefDB.Count - 1)
                        For i = 1 To 70
                            .RealStatsT(i) = TStats(i)
                        Next

                        .cName = strAry(0)
                        .sName = strAry(1)

                        .DraftYear = glTeamDB(1).Year
                        .Games = GP
                        .Team = 1
                        .InjRat = GP - .RealStatsT(1)
                        .Age = .RealStatsT(54)

                        .Def.OffPos = TStats(57)
                        ' Any offensive code above 6 is checked against the depth-chart file. The
                        ' team key is the name and nickname joined with no space, and a positive
                        ' result replaces the code.
                        If .Def.OffPos > 6 Then
                            'Check Ourlads
                            Dim Temp As Integer = GetNewPos(.cName, .sName, glTeamDB(1).Name & glTeamDB(1).Nickname)
                            If Temp > 0 Then
                                .Def.OffPos = Temp
                            End If
                        End If
                        ' Example: with GP 17, Math.Round(8.5) uses banker's rounding and gives 8,
                        ' so 9 or more in column 53 marks a starter. With GP 16, more than 8 is
                        ' needed.
                        If .RealStatsT(53) > Math.Round(GP / 2, 0) Then
                            .Def.Starter(0) = 1
                        End If

                        .Def.Star(0) = .RealStatsT(55)

                        ' Column 56 is cleared here, which is why the defensive branch below takes
                        ' its star value from TStats(56) instead.
                        .RealStatsT(56) = 0
                    End With
                End If
                ' A positive TStats(58) is a defensive position. If the row was not already added
                ' above it gets a new record; otherwise the record created above receives both
                ' positions.
                If TStats(58) > 0 Then
                    If DefTotal = False Then 'Not Already Added so add it
                        glDefDB.Add(New c_PlayersDefDB)
                        With glDefDB(glDefDB.Count - 1)
                            For i = 1 To 70
                                .RealStatsT(i) = TStats(i)
                            Next

                            .cName = strAry(0)
                            .sName = strAry(1)

                            .DraftYear = glTeamDB(1).Year
                            .Games = GP
                            .Team = 1
                            .InjRat = GP - .RealStatsT(1)
                            .Age = .RealStatsT(54)

                        End With

                    End If

                    ' Count - 1 is whichever record was just created, either by the offensive-code
                    ' branch or by the branch above. The kicking and spare columns 58 to 68 are
                    ' then zeroed on it.
                    With glDefDB(glDefDB.Count - 1)
                        .RealStatsT(58) = 0
                        .RealStatsT(59) = 0
                        .RealStatsT(60) = 0
                        .RealStatsT(65) = 0
                        .RealStatsT(66) = 0
                        .RealStatsT(67) = 0
                        .RealStatsT(68) = 0
                        .Def.DefPos = TStats(58)

                        If .Def.DefPos > 0 Then
                            'Check Ourlads
                            Dim Temp As Integer = GetNewPos(.cName, .sName, glTeamDB(1).Name & glTeamDB(1).Nickname)
                            If Temp > 0 Then
                                .Def.DefPos = Temp
                            End If
                        End If


                        If .RealStatsT(53) > Math.Round(GP / 2, 0) Then
                            .Def.Starter(1) = 1
                        End If


                        ' Star(1) is read from the raw row because RealStatsT(56) may already have
                        ' been cleared on this record.
                        .Def.Star(1) = TStats(56)
                    End With

                    ' Only records with a defensive position are rated here. A defender created
                    ' only from an offensive code is saved unrated.
                    RatePlayersDef(glDefDB.Count - 1)

                End If


            Loop


            ' With the whole roster loaded, each quarterback, back and receiver is rated a second
            ' time, and SetRealGLs runs again before every one of those calls.
            For i = 1 To glPlayersDB.Count - 1
                If glPlayersDB(i).QB.IsQB = True Then
                    SetRealGLs()
                    RatePlayerQB(i)
                End If
                If glPlayersDB(i).RB.Pos > 0 Then
                    SetRealGLs()
                    RatePlayerRB(i)
                End If
                If glPlayersDB(i).Rec.Pos > 0 Then
                    SetRealGLs()
                    RatePlayerRec(i)
                End If

                If glUserOpt.College = True Then
                    If glPlayersDB(i).PR.BasePR_Att > 0 Then
                        ' College punt returners with attempts but a zero column 25 get a fixed fc
                        ' value of 7.
                        If glPlayersDB(i).RealStatsT(25) = 0 Then glPlayersDB(i).PR.fc = 7

                    End If
                End If
            Next

            ' These team-level passes run once per team, only after both player lists are
            ' complete. GetKeyDefDraft replaces GetKeyDef when the team's Draft flag is set.
            EstimateSacks()


            AdjustDR(True, False)

            If glTeamDB(glGlobal.Team).Draft = True Then
                GetKeyDefDraft(False, False, glGlobal.Team, True)
            Else
                GetKeyDef(False, 0)
            End If

            'For simAI
            AdjustRBRun()

            SetPV(False)
            SetTeamFumble()


            'Set Team Info to be same since already set in Team winconf overall, Def and OLBonus. Oldconf,olddiv will need to be set
            SetTeamDefAdjust(0)


            ' Team offensive columns 46 to 51 become the highest value any single player has in
            ' the paired column. Example: players with 40 and 75 in column 16 raise StatsO(46) to
            ' 75 if it was lower. These columns are only ever raised, never lowered.
            For i = 1 To glPlayersDB.Count - 1
                With glPlayersDB(i)
                    If .RealStatsT(16) > glTeamDB(1).StatsO(46) Then glTeamDB(1).StatsO(46) = .RealStatsT(16)
                    If .RealStatsT(21) > glTeamDB(1).StatsO(47) Then glTeamDB(1).StatsO(47) = .RealStatsT(21)
                    If .RealStatsT(26) > glTeamDB(1).StatsO(51) Then glTeamDB(1).StatsO(51) = .RealStatsT(26)
                    If .RealStatsT(31) > glTeamDB(1).StatsO(50) Then glTeamDB(1).StatsO(50) = .RealStatsT(31)
                    If .RealStatsT(41) > glTeamDB(1).StatsO(49) Then glTeamDB(1).StatsO(49) = .RealStatsT(41)
                    If .RealStatsT(35) > glTeamDB(1).StatsO(48) Then glTeamDB(1).StatsO(48) = .RealStatsT(35)
                End With
            Next

            'Save Team
            Dim sf As c_TeamFile

            sf = New c_TeamFile
            'Set stadium and Players/Def


            sf.Team = glTeamDB(1)
            ' Taken from the college or pro stadium list by mode. The college branch and the 2025
            ' branch below replace it from their data files.
            If glUserOpt.College Then sf.Stadium = glStadiumsCDB(glTeamDB(1).Stadium) Else sf.Stadium = glStadiumsPDB(glTeamDB(1).Stadium)


            SetPlayerRealStatsTotals(0)

            Dim F2 As String


            F2 = TFolder & "\data\" & Format(2020) & "_" & glTeamDB(1).Name & "_" & glTeamDB(1).Nickname & "_stadium.dat"


            ' College teams take their coaches, colours, short names, stadium and SAGSOS from a
            ' comma file keyed by "Name Nickname". Every matching line is applied, so the last
            ' match wins.
            If glUserOpt.College = True Then
                F2 = TFolder & "\data\2023.txt"
                Dim fs As New FileStream(F2, FileMode.Open, FileAccess.Read, FileShare.None)
                Dim sr As New StreamReader(fs)
                Do While sr.EndOfStream = False
                    Dim PA() As String = Split(sr.ReadLine, ",")
                    If PA(0) = sf.Team.Name & " " & sf.Team.Nickname Then
                        sf.Team.CoachC(0) = PA(1)
                        sf.Team.CoachS(0) = PA(2)
                        ' The display name is the first initial plus the surname. For example,
                        ' "Abc" and "Def" give "A. Def".
                        sf.Team.CoachN(0) = Left(PA(1), 1) & ". " & PA(2)
                        sf.Team.CoachOUT(0) = Val(PA(3))
                        ' The second coach slot is filled only when field 4 is neither empty nor
                        ' "0". The third slot is tested on field 9.
                        If PA(4) <> "" And PA(4) <> "0" Then
                            sf.Team.CoachC(1) = PA(4)
                            sf.Team.CoachS(1) = PA(5)
                            sf.Team.CoachN(1) = Left(PA(4), 1) & ". " & PA(5)
                            sf.Team.CoachIN(1) = Val(PA(6))
                            sf.Team.CoachOUT(1) = Val(PA(7))
                        End If
                        If PA(9) <> "" And PA(9) <> "0" Then
                            sf.Team.CoachC(2) = PA(8)
                            sf.Team.CoachS(2) = PA(9)
                            sf.Team.CoachN(2) = Left(PA(8), 1) & ". " & PA(9)
                            sf.Team.CoachIN(2) = Val(PA(10))

                        End If
                        sf.Team.BColour(0) = Val(PA(11))
                        sf.Team.FColour(0) = Val(PA(12))
                        sf.Team.HColour(0) = Val(PA(13))
                        sf.Team.BColour(1) = Val(PA(14))
                        sf.Team.FColour(1) = Val(PA(15))
                        sf.Team.HColour(1) = Val(PA(16))
                        sf.Team.AKA = PA(17)
                        sf.Team.sName = PA(18)
                        ' The stadium index in field 19 replaces the one chosen from glTeamDB
                        ' above.
                        sf.Stadium = glStadiumsCDB(Val(PA(19)))
                        sf.Team.SAGSOS = Val(PA(20))


                    End If



                Loop
                sr.Close()
                fs.Close()
                sr.Dispose()
                fs.Dispose()
            ElseIf sf.Team.Year = "2025" Then
                F2 = TFolder & "\data\2025_Data.dat"
                Dim fs As New FileStream(F2, FileMode.Open, FileAccess.Read, FileShare.None)
                Dim sr As New StreamReader(fs)
                Do While sr.EndOfStream = False
                    Dim PA() As String = Split(sr.ReadLine, ",")
                    If sf.Team.Name = PA(0) And sf.Team.Nickname = PA(1) Then
                        sf.Team.CoachC(0) = PA(2)
                        sf.Team.CoachS(0) = PA(3)
                        sf.Team.CoachN(0) = PA(4)
                        sf.Team.BColour(0) = Val(PA(5))
                        sf.Team.FColour(0) = Val(PA(6))
                        sf.Team.HColour(0) = Val(PA(7))
                        sf.Team.BColour(1) = Val(PA(8))
                        sf.Team.FColour(1) = Val(PA(9))
                        sf.Team.HColour(1) = Val(PA(10))
                        sf.Team.AKA = PA(11)
                        sf.Team.sName = PA(12)
                        sf.Stadium = glStadiumsPDB(Val(PA(13)))

                        ' For two nicknames a second coach is filled in with fixed values.
                        ' CoachOUT(0) and CoachIN(1) are set to consecutive numbers (10 then 11,
                        ' and 6 then 7).
                        Select Case PA(1)
                            Case "Giants"
                                sf.Team.CoachC(1) = "Mike"
                                sf.Team.CoachS(1) = "Kafta"
                                sf.Team.CoachN(1) = "M.Kafta"
                                sf.Team.CoachOUT(0) = 10
                                sf.Team.CoachIN(1) = 11
                            Case "Titans"
                                sf.Team.CoachC(1) = "Mike"
                                sf.Team.CoachS(1) = "McCoy"
                                sf.Team.CoachN(1) = "M.McCoy"
                                sf.Team.CoachOUT(0) = 6
                                sf.Team.CoachIN(1) = 7
                        End Select

                    End If
                Loop

                sr.Close()
                fs.Close()
                sr.Dispose()
                fs.Dispose()

            Else

                ' Other pro teams use a per-team file of four comma lines, read in fixed order:
                ' coach names, first colour set, second colour set, then AKA and short name. The
                ' year in the file name is fixed at 2020. A missing file only shows a message and
                ' the team is still saved.
                F2 = TFolder & "\data\" & Format(2020) & "_" & glTeamDB(1).Name & "_" & glTeamDB(1).Nickname & "_data.dat"
                If IO.File.Exists(F2) Then

                    Dim fs As New FileStream(F2, FileMode.Open, FileAccess.Read, FileShare.None)
                    Dim sr As New StreamReader(fs)

                    Dim PA() As String = Split(sr.ReadLine, ",")
                    sf.Team.CoachC(0) = PA(0)
                    sf.Team.CoachS(0) = PA(1)
                    sf.Team.CoachN(0) = PA(2)

                    PA = Split(sr.ReadLine, ",")
                    sf.Team.BColour(0) = Val(PA(0))
                    sf.Team.FColour(0) = Val(PA(1))
                    sf.Team.HColour(0) = Val(PA(2))

                    PA = Split(sr.ReadLine, ",")
                    sf.Team.BColour(1) = Val(PA(0))
                    sf.Team.FColour(1) = Val(PA(1))
                    sf.Team.HColour(1) = Val(PA(2))

                    PA = Split(sr.ReadLine, ",")
                    sf.Team.AKA = PA(0)
                    sf.Team.sName = PA(1)
                    ' For two short names a second coach is filled in with fixed values, again
                    ' with consecutive CoachOUT(0) and CoachIN(1).
                    If PA(1) = "Jac" Then
                        sf.Team.CoachOUT(0) = 14
                        sf.Team.CoachIN(1) = 15
                        sf.Team.CoachC(1) = "Darrell"
                        sf.Team.CoachS(1) = "Bevell"
                        sf.Team.CoachN(1) = "D.Bevell"
                    End If
                    If PA(1) = "LV" Then
                        sf.Team.CoachOUT(0) = 5
                        sf.Team.CoachIN(1) = 6
                        sf.Team.CoachC(1) = "Rich"
                        sf.Team.CoachS(1) = "Bisaccia"
                        sf.Team.CoachN(1) = "R.Bisaccia"
                    End If


                    sr.Close()
                    fs.Close()
                    sr.Dispose()
                    fs.Dispose()
                Else
                    MsgBox("No Data for " & glTeamDB(1).Name)
                End If
            End If

            ' The placeholder at index 0 is left out, so the saved lists hold only real players.
            sf.Players.Clear()
            For i = 1 To glPlayersDB.Count - 1
                sf.Players.Add(glPlayersDB(i))
            Next

            sf.Def.Clear()

            For i = 1 To glDefDB.Count - 1
                sf.Def.Add(glDefDB(i))
            Next


            Dim TData As String = glUserPath & "\teams_C\"
            If glUserOpt.College = False Then TData = glUserPath & "\teams\"

            ' Example: a 1985 team goes into "1980-1989" and a 2012 team into "2012". Year 0 and
            ' any year after 2025 go into "Other". Years below 1900 fall into the first range.
            Select Case Val(sf.Team.Year)
                Case 0
                    TData = TData & "Other"
                Case <= 1949
                    TData = TData & "1900-1949"
                Case <= 1959
                    TData = TData & "1950-1959"
                Case <= 1969
                    TData = TData & "1960-1969"
                Case <= 1979
                    TData = TData & "1970-1979"
                Case <= 1989
                    TData = TData & "1980-1989"
                Case <= 1994
                    TData = TData & "1990-1994"
                Case <= 1999
                    TData = TData & "1995-1999"
                Case 2000
                    TData = TData & "2000"
                Case 2001
                    TData = TData & "2001"
                Case 2002
                    TData = TData & "2002"
                Case 2003
                    TData = TData & "2003"
                Case 2004
                    TData = TData & "2004"
                Case 2005
                    TData = TData & "2005"
                Case 2006
                    TData = TData & "2006"
                Case 2007
                    TData = TData & "2007"
                Case 2008
                    TData = TData & "2008"
                Case 2009
                    TData = TData & "2009"
                Case 2010
                    TData = TData & "2010"
                Case 2011
                    TData = TData & "2011"
                Case 2012
                    TData = TData & "2012"
                Case 2013
                    TData = TData & "2013"
                Case 2014
                    TData = TData & "2014"
                Case 2015
                    TData = TData & "2015"
                Case 2016
                    TData = TData & "2016"
                Case 2017
                    TData = TData & "2017"
                Case 2018
                    TData = TData & "2018"
                Case 2019
                    TData = TData & "2019"
                Case 2020
                    TData = TData & "2020"
                Case 2021
                    TData = TData & "2021"
                Case 2022
                    TData = TData & "2022"
                Case 2023
                    TData = TData & "2023"
                Case 2024
                    TData = TData & "2024"
                Case 2025
                    TData = TData & "2025"
                Case Else
                    TData = TData & "Other"
            End Select

            ' The file name is Year_Name_Nickname.T10, with the name parts trimmed, inside the
            ' bucket folder.
            SerializeBinary(sf, TData & "/" & Format(sf.Team.Year) & "_" & Trim(sf.Team.Name) & "_" & Trim(sf.Team.Nickname) & ".T10")

            ' The reader is closed before the move, since the source cannot be moved while this
            ' stream holds it open.
            sReader.Close()
            fStream.Close()

            F = file.FullName
            Dim f2something As String = glUserPath & "StatTeam_C\Rated\" & file.Name
            ' Any existing copy in the Rated folder is removed first, because IO.File.Move throws
            ' when the destination already exists.
            KillFile(f2something)
            IO.File.Move(F, f2something)


        Next

        Finally
            ' This runs on success or on an exception. The per-file reader may already be closed
            ' here, and closing it again has no effect.
            If sReader IsNot Nothing Then sReader.Close()
            If fStream IsNot Nothing Then fStream.Close()
            RealPosStream.Close()
            RealPosFile.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Returns the position number in field 3 of the first line whose surname (field 0), first name
    ''' (field 1) and team key (field 2) match, compared without regard to case. Returns 0 when
    ''' nothing matches. The whole file is reopened and scanned on every call, and it is opened with
    ''' FileShare.None.
    ''' </summary>
    Function GetNewPos(cName As String, sname As String, Team As String) As Integer

        'Search For newest OurLads Stars Depth chart

        Dim file As String
        Dim fStream As FileStream
        Dim sReader As StreamReader
        Dim strAry() As String
        Dim NewDefStatsDBline As String

        file = glUserPath & "Season Creation\2025\Ourlads.txt"
        fStream = New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.None)
        sReader = New StreamReader(fStream)
        Do While sReader.EndOfStream = False
            NewDefStatsDBline = sReader.ReadLine
            strAry = Split(NewDefStatsDBline, ",")
            If LCase(strAry(1)) = LCase(cName) Then
                If LCase(strAry(0)) = LCase(sname) Then
                    If LCase(strAry(2)) = LCase(Team) Then
                        sReader.Close()
                        fStream.Close()
                        Return Val(strAry(3))
                    End If
                End If
            End If

        Loop
        sReader.Close()
        fStream.Close()

        Return 0

    End Function

    ''' <summary>
    ''' Looks up a full "First Surname" in the first field of each line, with a case-sensitive exact
    ''' match, and returns Val of the second field. When no line matches it prints a debug message
    ''' and returns 0, which the caller treats as a normal value.
    ''' </summary>
    Function GetFC(N As String) As Integer

        Dim file As String
        Dim fStream As FileStream
        Dim sReader As StreamReader
        Dim strAry() As String


        file = glUserPath & "\data\PRFC.txt"
        fStream = New FileStream(file, FileMode.Open, FileAccess.Read)
        sReader = New StreamReader(fStream)

        Do While sReader.EndOfStream = False
            strAry = Split(sReader.ReadLine(), ",")
            If strAry(0) = N Then
                sReader.Close()
                fStream.Close()
                Return Val(strAry(1))

            End If
        Loop

        Debug.Print("No PRFC for " & N)

        sReader.Close()
        fStream.Close()
        sReader.Dispose()
        fStream.Dispose()

        Return 0


    End Function


    Public Sub SetProStar()

        'Check for Data

        Dim fStream As FileStream
        Dim sReader As StreamReader
        Dim strAry() As String

        ' The star file for the loaded team's year is optional. Without it the defenders' star
        ' values are left unchanged.
        If IO.File.Exists(glUserPath & "StatTeam\Data\" & glTeamDB(1).Year & "_Star.txt") Then

            fStream = New FileStream(glUserPath & "StatTeam\Data\" & glTeamDB(1).Year & "_Star.txt", FileMode.Open)
            sReader = New StreamReader(fStream)

            Do While sReader.EndOfStream = False
                strAry = Split(sReader.ReadLine(), ",")
                Dim Found As Boolean = False

                ' Lines are "Full Name,AKA", and only lines whose AKA matches team 1 are used. The
                ' first defender with that full name gets Star(0) = 1 if he has an offensive code,
                ' otherwise Star(1) = 1.
                If Trim(strAry(1)) = Trim(glTeamDB(1).AKA) Then
                    With glDefDB
                        For i = 1 To .Count - 1
                            With .Item(i)
                                If Trim(strAry(0)) = Trim(.cName) & " " & Trim(.sName) Then
                                    If .Def.OffPos > 0 Then
                                        .Def.Star(0) = 1
                                    Else
                                        .Def.Star(1) = 1

                                    End If
                                    Found = True
                                    Exit For
                                End If
                            End With
                        Next
                    End With
                    If Found = False Then
                        Debug.Print("Star Missing: " & strAry(0) & "," & strAry(1))
                    End If
                End If
            Loop
            sReader.Close()
            fStream.Close()

        End If

    End Sub

    Public Sub SetOurLads_2019()
        Dim CommaAry() As String

        ' Each line is "Surname, First:TeamName:OffPos:DefPos". Every defender of the matching
        ' team with that name is updated, not just the first.
        If IO.File.Exists(glUserPath & "StatTeam_C\Data_2019\Ourlads.txt") Then
            Dim F As New FileStream(glUserPath & "StatTeam_C\Data_2019\OurLads.txt", FileMode.Open)
            Dim R As New StreamReader(F)


            Do Until R.EndOfStream = True
                CommaAry = Split(R.ReadLine, ":")

                If CommaAry(1) = glTeamDB(1).Name Then
                    Dim Found As Boolean = False
                    With glDefDB
                        For i = 1 To .Count - 1
                            With .Item(i)
                                If Trim(CommaAry(0)) = Trim(.sName) & ", " & Trim(.cName) Then
                                    Found = True
                                    ' A new position is applied only when the file value is
                                    ' positive and the defender already holds that kind of
                                    ' position. A pure defender never gains an offensive code from
                                    ' this file.
                                    If Val(CommaAry(2)) > 0 And .Def.OffPos > 0 Then .Def.OffPos = Val(CommaAry(2))
                                    If Val(CommaAry(3)) > 0 And .Def.DefPos > 0 Then .Def.DefPos = Val(CommaAry(3))

                                End If
                            End With

                        Next
                    End With

                    If Found = False Then

                    End If
                End If
            Loop
            R.Close()
            F.Close()
        End If
    End Sub

    Public Sub SetStars_2019()


        'Check for Data

        Dim Filename As String
        Dim F As FileStream
        Dim R As StreamReader
        Dim CommaAry() As String


        ' All four files share one layout, "Full Name,TeamName". The all-conference files set the
        ' star value to 1 and the all-pro files set it to 2. Because all-pro runs later, a player
        ' listed in both ends at 2.
        If IO.File.Exists(glUserPath & "StatTeam_C\Data_2019\AllConf_O.txt") Then


            Filename = glUserPath & "StatTeam_C\Data_2019\AllConf_O.txt"
            F = New FileStream(Filename, FileMode.Open)
            R = New StreamReader(F)


            Do Until R.EndOfStream = True
                CommaAry = Split(R.ReadLine, ",")

                If CommaAry(1) = glTeamDB(1).Name Then
                    Dim Found As Boolean = False
                    With glDefDB
                        For i = 1 To .Count - 1
                            With .Item(i)
                                ' If a name matches but the defender lacks an offensive code, the
                                ' search keeps going. A later record with the same name and an
                                ' offensive code can still be marked.
                                If Trim(CommaAry(0)) = Trim(.cName) & " " & Trim(.sName) Then
                                    If .Def.OffPos > 0 Then
                                        .Def.Star(0) = 1
                                        Found = True

                                        Exit For
                                    End If
                                End If
                            End With

                        Next
                    End With

                    If Found = False Then
                        'Check OurLads
                        'Does not matter since if player did not start he won't be here

                        Debug.Print(CommaAry(0) & "," & CommaAry(1) & ",AllConf_O")

                    End If
                End If
            Loop
            R.Close()
            F.Close()
        End If

        ' The defensive files use the same matching but require DefPos above 0 and write Star(1).
        If IO.File.Exists(glUserPath & "StatTeam_C\Data_2019\AllConf_D.txt") Then


            Filename = glUserPath & "StatTeam_C\Data_2019\AllConf_D.txt"
            F = New FileStream(Filename, FileMode.Open)
            R = New StreamReader(F)


            Do Until R.EndOfStream = True
                CommaAry = Split(R.ReadLine, ",")

                If CommaAry(1) = glTeamDB(1).Name Then
                    Dim Found As Boolean = False
                    With glDefDB
                        For i = 1 To .Count - 1
                            With .Item(i)
                                If Trim(CommaAry(0)) = Trim(.cName) & " " & Trim(.sName) Then
                                    If .Def.DefPos > 0 Then
                                        .Def.Star(1) = 1
                                        Found = True
                                        Exit For
                                    End If
                                End If
                            End With

                        Next
                    End With


                    If Found = False Then
                        'Check OurLads
                        'Does not matter since if player did not start he won't be here
                        Debug.Print(CommaAry(0) & "," & CommaAry(1) & ",AllConf_D")

                    End If
                End If
            Loop
            R.Close()
            F.Close()
        End If

        If IO.File.Exists(glUserPath & "StatTeam_C\Data_2019\AllPro_O.txt") Then


            Filename = glUserPath & "StatTeam_C\Data_2019\AllPro_O.txt"
            F = New FileStream(Filename, FileMode.Open)
            R = New StreamReader(F)


            Do Until R.EndOfStream = True
                CommaAry = Split(R.ReadLine, ",")

                If CommaAry(1) = glTeamDB(1).Name Then
                    Dim Found As Boolean = False
                    With glDefDB
                        For i = 1 To .Count - 1
                            With .Item(i)
                                If Trim(CommaAry(0)) = Trim(.cName) & " " & Trim(.sName) Then
                                    If .Def.OffPos > 0 Then
                                        .Def.Star(0) = 2
                                        Found = True
                                        Exit For
                                    End If
                                End If
                            End With

                        Next
                    End With

                    If Found = False Then
                        'Check OurLads
                        'Does not matter since if player did not start he won't be here

                        Debug.Print(CommaAry(0) & "," & CommaAry(1) & ",AllPro_O")

                    End If
                End If
            Loop
            R.Close()
            F.Close()
        End If

        If IO.File.Exists(glUserPath & "StatTeam_C\Data_2019\AllPro_D.txt") Then


            Filename = glUserPath & "StatTeam_C\Data_2019\AllPro_D.txt"
            F = New FileStream(Filename, FileMode.Open)
            R = New StreamReader(F)


            Do Until R.EndOfStream = True
                CommaAry = Split(R.ReadLine, ",")

                If CommaAry(1) = glTeamDB(1).Name Then
                    Dim Found As Boolean = False
                    With glDefDB
                        For i = 1 To .Count - 1
                            With .Item(i)
                                If Trim(CommaAry(0)) = Trim(.cName) & " " & Trim(.sName) Then
                                    If .Def.DefPos > 0 Then
                                        .Def.Star(1) = 2
                                        Found = True
                                        Exit For
                                    End If
                                End If
                            End With

                        Next
                    End With


                    If Found = False Then
                        'Check OurLads
                        'Does not matter since if player did not start he won't be here
                        Debug.Print(CommaAry(0) & "," & CommaAry(1) & ",AllPro_D")

                    End If
                End If
            Loop
            R.Close()
            F.Close()
        End If
    End Sub

    Public Sub SetStarD()


        'Check for Data
        Dim fStream As FileStream
        Dim sReader As StreamReader
        Dim strAry() As String
        Dim Found As Boolean


        ' Each line is "DefPos,Full Name,TeamName,Star". Only the first matching defender that
        ' already has a defensive position is used.
        If IO.File.Exists(glUserPath & "StatTeam_C\Data\" & glTeamDB(1).Year & "_Star_D.txt") Then


            fStream = New FileStream(glUserPath & "StatTeam_C\Data\" & glTeamDB(1).Year & "_Star_D.txt", FileMode.Open)
            sReader = New StreamReader(fStream)

            Do Until sReader.EndOfStream = True
                strAry = Split(sReader.ReadLine(), ",")
                Found = False

                If strAry(2) = glTeamDB(1).Name Then
                    With glDefDB
                        For i = 1 To .Count - 1
                            With .Item(i)
                                If Trim(strAry(1)) = Trim(.cName) & " " & Trim(.sName) Then
                                    If .Def.DefPos > 0 Then
                                        ' A positive file position replaces DefPos. A zero or
                                        ' non-numeric one leaves it alone, while Star(1) is always
                                        ' overwritten from field 3.
                                        If Val(strAry(0)) > 0 Then
                                            If Val(strAry(0)) <> .Def.DefPos Then .Def.DefPos = Val(strAry(0))
                                        End If
                                        .Def.Star(1) = Val(strAry(3))
                                        Found = True
                                        Exit For
                                    End If
                                End If
                            End With
                        Next

                        If Found = False Then

                        End If
                    End With

                End If

            Loop
            sReader.Close()
            fStream.Close()

        End If

    End Sub


End Module
