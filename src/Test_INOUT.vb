''' <summary>
''' Writes a report of players with GIn or GOut set whose schedule positions imply games to deduct,
''' for the seasons 1990 to 2018. TestINOUT first deletes Test_IO.txt. Each call to TestINOUTSeason
''' then loads one season and appends to the file, so the results of all seasons build up in year
''' order.
''' </summary>
Module Test_INOUT

    Public Sub TestINOUT()
        KillFile(glUserPath & "Test_IO.txt")
        For i = 1990 To 2018
            TestINOUTSeason(CStr(i))
        Next i
    End Sub
    Public Sub TestINOUTSeason(iSeason As String)
        Dim fsTestIO As System.IO.FileStream
        Dim swTestIO As System.IO.StreamWriter
        Dim iESNo As Integer, iGScheduled As Integer
        Dim iSchedule As Integer
        Dim tString1 As String

        glGlobal.Year = iSeason
        LoadSaveSeason(True, False)
        ' Append creates the file if KillFile removed it, and otherwise adds lines after the
        ' previous season's.
        fsTestIO = New System.IO.FileStream(glUserPath & "Test_IO.txt", IO.FileMode.Append)
        swTestIO = New System.IO.StreamWriter(fsTestIO)

        For i = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)
                If .sName = "Cooper" And glTeamDB(.Team).Name = "Dallas" Then .sName = "Cooper"

                iESNo = 0
                iSchedule = 0
                iGScheduled = 0

                ' Each scan counts the team's games in glScheduleNos order, whether the team is
                ' listed first or second. It records the count at the game whose week equals GIn
                ' or GOut; if no week matches, the result stays 0.
                If .GIn > 0 Or .GOut > 0 Then
                    If .GIn > 0 Then
                        For j = 1 To glScheduleDB.Count - 1
                            If glScheduleDB(glScheduleNos(j)).t(0) = .Team Then
                                iESNo += 1
                                If glScheduleDB(glScheduleNos(j)).Week = .GIn Then iSchedule = iESNo : Exit For
                            End If
                            If glScheduleDB(glScheduleNos(j)).t(1) = .Team Then
                                iESNo += 1
                                If glScheduleDB(glScheduleNos(j)).Week = .GIn Then iSchedule = iESNo : Exit For
                            End If
                        Next j
                    End If

                    If .GOut > 0 Then
                        iESNo = 0
                        For j = 1 To glScheduleDB.Count - 1
                            If glScheduleDB(glScheduleNos(j)).t(0) = .Team Then
                                iESNo += 1
                                If glScheduleDB(glScheduleNos(j)).Week = .GOut Then iGScheduled = iESNo : Exit For
                            End If
                            If glScheduleDB(glScheduleNos(j)).t(1) = .Team Then
                                iESNo += 1
                                If glScheduleDB(glScheduleNos(j)).Week = .GOut Then iGScheduled = iESNo : Exit For
                            End If
                        Next j
                    End If

                    Dim iDeduct As Integer = 0
                    ' The deduction is the span of games between the two counts. For example, GIn
                    ' at the team's 4th game and GOut at its 10th give 3 and 10, so iDeduct is 7.
                    ' GIn alone at the 4th game with GamesPT 16 gives 13, and GOut alone at the
                    ' 5th gives 5. A GIn at the first game becomes 0 and so counts as no GIn.
                    If iSchedule > 0 Then iSchedule = iSchedule - 1
                    If iGScheduled > 0 And iSchedule = 0 Then iDeduct = iGScheduled
                    If iSchedule > 0 And iGScheduled = 0 And glSeasonOpt.GamesPT - iSchedule > 0 Then iDeduct = glSeasonOpt.GamesPT - iSchedule
                    If iSchedule > 0 And iGScheduled > 0 And iGScheduled - iSchedule > 0 Then
                        iDeduct = iGScheduled - iSchedule
                    End If
                    If iDeduct > 0 Then
                        ' Each line reads cName, sName, DraftYear, team name, GamesPT, GIn, GOut,
                        ' iDeduct and InjRat, separated by commas.
                        tString1 = .cName & "," & .sName & "," & .DraftYear & "," & glTeamDB(.Team).Name
                        tString1 = tString1 & "," & glSeasonOpt.GamesPT & "," & .GIn & "," & .GOut & "," & iDeduct & "," & .InjRat
                        swTestIO.WriteLine(tString1)
                    End If
                End If

            End With
        Next i

        swTestIO.Close()
        fsTestIO.Close()

    End Sub

End Module
