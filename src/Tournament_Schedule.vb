''' <summary>
''' Builds a knockout schedule into glScheduleDB and glScheduleNos from the seed table in
''' data\seeds.dat. The team count selects a seed column and a bracket size. Paired seeds become
''' week-1 games, and seeds without an opponent fill the week-2 games. Each later round is added as
''' empty games, halving in size down to one final, and each game with a positive home team gets
''' that team's stadium. RandomDraw, SetTourneyDate and SetWeatherForecast then run on the finished
''' list.
''' </summary>
Module Tournament_Schedule
    Public Sub SetTourneySchedule()
        Dim StartDay As Integer = glSeasonOpt.Day
        Dim StartMonth As Integer = glSeasonOpt.Month
        Dim StartYear As Integer = glSeasonOpt.Year
        Dim iFile As Integer = FreeFile()
        Dim Line As String
        Dim iSeed(128) As Integer
        Dim iGames As Integer
        Dim iLoop As Integer
        Dim jLoop As Integer
        Dim seeds(128, 7) As Integer
        Dim draw As Integer = 1
        Dim splitline() As String
        Dim iReverse As Boolean
        Dim WildCard As Integer
        Dim PlayoffWeek As Integer
        Dim Div As Integer
        Dim sWeek As Integer
        Dim eWeek As Integer
        Dim ExtraWeeks As Integer
        Dim countweeks As Integer
        Dim teamCounter As Integer
        Dim ConfCounter As Integer
        Dim nWeekCounter As Integer
        Dim wsWeek As Integer
        Dim weCounter As Integer
        Dim Conf As Integer
        Dim woCounter As Integer
        Dim ConfName As String
        Dim CurGame As Integer
        Dim ConfCount As Integer
        Dim CurGameCon As Integer
        Dim gameindex As Integer
        Dim idayscounter As Integer
        Dim iDaysNeeded As Integer
        Dim iFlag As Integer
        Dim iConfGames As Integer
        ' With Draw above 2, team numbers are stored negated in round-one games, and in round-two
        ' games too unless Draw is exactly 3; RandomDraw is called at the end.
        If glSeasonOpt.Draw > 2 Then draw = -1
        Dim fs2 As New System.IO.FileStream(glPath & "data\seeds.dat", System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Dim sr As New System.IO.StreamReader(fs2)
        ' The file must hold at least 128 lines of at least 7 comma-separated values; Val turns
        ' each value into seeds(line, column).
        For iLoop = 1 To 128
            splitline = Split(sr.ReadLine, ",")
            For jLoop = 1 To 7
                seeds(iLoop, jLoop) = Val(splitline(jLoop - 1))
            Next
        Next
        sr.Close()
        fs2.Close()
        ' For three or more teams: WildCard is the smallest power-of-two bracket holding the
        ' count, ExtraWeeks is the number of round-two games (a quarter of the bracket), and
        ' PlayoffWeek is the number of games after round two (ExtraWeeks minus 1). For example, 12
        ' teams gives column 4, a bracket of 16, 4 round-two games, then 2 + 1 games.
        iGames = glTeamDB.Count - 1
        If iGames = 2 Then
            Div = 7
            PlayoffWeek = 0
            WildCard = 2
            ExtraWeeks = 0
        ElseIf iGames >= 3 And iGames <= 4 Then
            Div = 6
            PlayoffWeek = 0
            WildCard = 4
            ExtraWeeks = 1
        ElseIf iGames >= 5 And iGames <= 8 Then
            Div = 5
            PlayoffWeek = 1
            WildCard = 8
            ExtraWeeks = 2
        ElseIf iGames >= 9 And iGames <= 16 Then
            Div = 4
            PlayoffWeek = 3
            WildCard = 16
            ExtraWeeks = 4
        ElseIf iGames >= 17 And iGames <= 32 Then
            Div = 3
            PlayoffWeek = 7
            WildCard = 32
            ExtraWeeks = 8
        ElseIf iGames >= 33 And iGames <= 64 Then
            Div = 2
            PlayoffWeek = 15
            WildCard = 64
            ExtraWeeks = 16
        ElseIf iGames >= 65 And iGames <= 128 Then
            Div = 1
            PlayoffWeek = 31
            WildCard = 128
            ExtraWeeks = 32
        End If
        ' Bracket positions whose seed exceeds the team count stay 0, meaning no team fills that
        ' slot.
        For iLoop = 1 To WildCard
            If seeds(iLoop, Div) <= glTeamDB.Count - 1 Then iSeed(iLoop) = seeds(iLoop, Div)
        Next
        ' Index 0 of both lists is a blank entry, so real games start at index 1.
        glScheduleDB.Clear()
        glScheduleDB.Add(New c_ScheduleDB)
        glScheduleNos.Clear()
        glScheduleNos.Add(0)
        ' iLoop advances by two each pass (the explicit += 1 plus Next), pairing positions 1-2,
        ' 3-4 and so on. A pair with both seeds present becomes a week-1 game and both are
        ' cleared, so iSeed keeps only seeds with byes.
        For iLoop = 1 To 128
            If iSeed(iLoop) > 0 And iSeed(iLoop + 1) > 0 Then
                glScheduleDB.Add(New c_ScheduleDB)
                glScheduleNos.Add(glScheduleDB.Count - 1)
                With glScheduleDB(glScheduleDB.Count - 1)
                    .Weather.Cloud = -99
                    .Week = 1
                    countweeks = 1
                    .t(0) = iSeed(iLoop) * draw
                    .t(1) = iSeed(iLoop + 1) * draw
                    iSeed(iLoop) = 0
                    iSeed(iLoop + 1) = 0
                    iReverse = True
                End With
            End If
            iLoop += 1
        Next
        ' sWeek is the index of the last round-one game; round-two games are appended directly
        ' after it.
        sWeek = glScheduleDB.Count - 1
        If glSeasonOpt.Draw = 3 Then draw = 1
        If iReverse = True Then
            For ConfCounter = 1 To ExtraWeeks
                glScheduleDB.Add(New c_ScheduleDB)
                glScheduleNos.Add(glScheduleDB.Count - 1)
            Next
            For nWeekCounter = sWeek + 1 To glScheduleDB.Count - 1
                glScheduleDB(nWeekCounter).Week = 2
                glScheduleDB(nWeekCounter).Weather.Cloud = -99
            Next
            ' Each block of four bracket positions feeds one round-two game at index sWeek +
            ' Int((iLoop-1)/4) + 1. Positions 1 and 2 of a block fill t(0), and positions 3 and 4
            ' fill t(1). For example, a bye at position 7 lands in game sWeek+2 as t(1).
            For iLoop = 1 To 128
                If iSeed(iLoop) > 0 Then
                    weCounter = Int((iLoop - 1) / 4) + 1 + sWeek
                    Select Case iLoop Mod 4
                        Case 1, 2
                            wsWeek = 0
                        Case 0, 3
                            wsWeek = 1
                    End Select
                    glScheduleDB(weCounter).t(wsWeek) = iSeed(iLoop) * draw
                    glScheduleDB(weCounter).Weather.Cloud = -99
                End If
            Next
        End If
        If iReverse = True Then countweeks = 2
        ' These blocks run in sequence, not as alternatives. Each subtracts the games it adds, so
        ' PlayoffWeek 31 falls to 15, 7, 3, 1 and 0, adding rounds of 16, 8, 4, 2 and 1 empty
        ' games, each one week after the previous round.
        If PlayoffWeek = 31 Then
            PlayoffWeek -= 16
            For ConfCounter = 1 To 16
                glScheduleDB.Add(New c_ScheduleDB)
                glScheduleNos.Add(glScheduleDB.Count - 1)
            Next
            countweeks += 1
            ' Only the games just appended receive the new week number.
            For woCounter = glScheduleDB.Count - 1 - (16 - 1) To glScheduleDB.Count - 1
                glScheduleDB(woCounter).Week = countweeks
                glScheduleDB(woCounter).Weather.Cloud = -99
            Next
        End If
        If PlayoffWeek = 15 Then
            PlayoffWeek -= 8
            For ConfCounter = 1 To 8
                glScheduleDB.Add(New c_ScheduleDB)
                glScheduleNos.Add(glScheduleDB.Count - 1)
            Next
            countweeks += 1
            For woCounter = glScheduleDB.Count - 1 - (8 - 1) To glScheduleDB.Count - 1
                glScheduleDB(woCounter).Week = countweeks
                glScheduleDB(woCounter).Weather.Cloud = -99
            Next
        End If
        If PlayoffWeek = 7 Then
            PlayoffWeek -= 4
            For ConfCounter = 1 To 4
                glScheduleDB.Add(New c_ScheduleDB)
                glScheduleNos.Add(glScheduleDB.Count - 1)
            Next
            countweeks += 1
            For woCounter = glScheduleDB.Count - 1 - (4 - 1) To glScheduleDB.Count - 1
                glScheduleDB(woCounter).Week = countweeks
                glScheduleDB(woCounter).Weather.Cloud = -99
            Next
        End If
        If PlayoffWeek = 3 Then
            PlayoffWeek -= 2
            For ConfCounter = 1 To 2
                glScheduleDB.Add(New c_ScheduleDB)
                glScheduleNos.Add(glScheduleDB.Count - 1)
            Next
            countweeks += 1
            For woCounter = glScheduleDB.Count - 1 - (2 - 1) To glScheduleDB.Count - 1
                glScheduleDB(woCounter).Week = countweeks
                glScheduleDB(woCounter).Weather.Cloud = -99
            Next
        End If
        If PlayoffWeek = 1 Then
            PlayoffWeek -= 1
            glScheduleDB.Add(New c_ScheduleDB)
            glScheduleNos.Add(glScheduleDB.Count - 1)
            countweeks += 1
            For woCounter = glScheduleDB.Count - 1 To glScheduleDB.Count - 1
                glScheduleDB(woCounter).Week = countweeks
                glScheduleDB(woCounter).Weather.Cloud = -99
            Next
        End If
        ' t(1) is treated as the home side, and its stadium is copied to the game. Empty
        ' later-round games and negated team numbers are skipped because t(1) is not positive.
        For teamCounter = 1 To glScheduleDB.Count - 1 'find corresponding field for away team...(CALC FOR HOME TEAM)
            If glScheduleDB.Item(teamCounter).t(1) > 0 Then
                glScheduleDB.Item(teamCounter).Stadium = glTeamDB(glScheduleDB.Item(teamCounter).t(1)).Stadium
            End If
        Next
        If glSeasonOpt.Draw > 2 Then RandomDraw()
        ' Dates start from the season start day, month and year read into locals on entry.
        SetTourneyDate(StartDay, StartMonth, StartYear)
        SetWeatherForecast(0)
    End Sub
End Module
