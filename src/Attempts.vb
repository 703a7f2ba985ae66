Module Attempts

    'Format of procedure: fAdjustAttVNew(Attach Att #, No of games missed in, No of games missed out, No of games team played,
    'No of games player was active, If this is the first half, Actual TeamID, On Roster No.)
    '   Verify game override for injuries if exhibition game
    '   If exhibition game, 16 games in season
    '   If player OnRoster is greater than 0, prorate his stats over his games player on team and capture and return the result.
    Public Function fAdjustAttVNew(ByRef sATT As Integer, ByVal sIN As Integer, ByVal sOUT As Integer, _
                                   ByVal sT As Integer, ByVal sGPT As Integer, Optional ByVal sHalf As Boolean = False, _
                                   Optional ByVal Team As Integer = 0, Optional ByVal OnRoster As Integer = 0, _
                                    Optional ByVal b01 As Boolean = False) As Integer
        ' The sGPT argument is always replaced, so the value passed in has no effect.
        sGPT = glSeasonOpt.GamesPT
        If fOverrideInj() = False And glSeasonOpt.Exhibition = True Then
        End If
        If glSeasonOpt.Exhibition = True Then sGPT = 16
        If OnRoster > 0 Then
            ' With OnRoster set, this is the only scaling done. For example, 100 attempts × 16
            ' games / 8 games on the roster gives 200.
            fAdjustAttVNew = CInt((Int(sATT) * sGPT) / OnRoster)
            Exit Function
        End If
        ' For 2018 teams in the regular season, week numbers are turned into the team's game count
        ' by counting its scheduled games in order. If the week is not found, the value stays a
        ' week number.
        If glTeamDB(Team).Year = "2018" And glSeasonOpt.Playoff = False Then
            If sIN > 0 Then
                Dim TempCount As Integer = 0
                Dim ScheduleCount As Integer
                For ScheduleCount = 1 To glScheduleDB.Count - 1
                    If glScheduleDB(glScheduleNos(ScheduleCount)).t(0) = glGA(glGlobal.RTSGame).TeamID(sT) Then
                        TempCount += 1
                        If glScheduleDB(glScheduleNos(ScheduleCount)).Week = sIN Then
                            sIN = TempCount
                            Exit For
                        End If
                    End If
                    If glScheduleDB(glScheduleNos(ScheduleCount)).t(1) = glGA(glGlobal.RTSGame).TeamID(sT) Then
                        TempCount += 1
                        If glScheduleDB(glScheduleNos(ScheduleCount)).Week = sIN Then
                            sIN = TempCount
                            Exit For
                        End If
                    End If
                Next
            End If
            If sOUT > 0 Then
                Dim TempCount As Integer = 0
                Dim ScheduleCount As Integer
                For ScheduleCount = 1 To glScheduleDB.Count - 1
                    If glScheduleDB(glScheduleNos(ScheduleCount)).t(0) = glGA(glGlobal.RTSGame).TeamID(sT) Then
                        TempCount += 1
                        If glScheduleDB(glScheduleNos(ScheduleCount)).Week = sOUT Then
                            sOUT = TempCount
                            Exit For
                        End If
                    End If
                    If glScheduleDB(glScheduleNos(ScheduleCount)).t(1) = glGA(glGlobal.RTSGame).TeamID(sT) Then
                        TempCount += 1
                        If glScheduleDB(glScheduleNos(ScheduleCount)).Week = sOUT Then
                            sOUT = TempCount
                            Exit For
                        End If
                    End If
                Next
            End If
        End If
        ' sIN is the first game played, so the number of games missed before it is sIN − 1.
        If sIN > 0 Then sIN = sIN - 1
        fAdjustAttVNew = sATT
        If sOUT = 0 And sIN = 0 Then fAdjustAttVNew = sATT
        ' For example, 100 attempts with sOUT 8 in a 16-game season gives 200.
        If sOUT > 0 And sIN = 0 Then fAdjustAttVNew = CInt(sATT * (sGPT / sOUT))
        ' For example, sIN 5 means 4 games missed, so 100 × 16 / 12 gives 133. The check prevents
        ' division by zero.
        If sIN > 0 And sOUT = 0 Then If (sGPT - sIN) > 0 Then fAdjustAttVNew = Int(sATT) * sGPT / (sGPT - sIN)
        ' Games played are sOUT − sIN after the decrement. For example, sIN 5 and sOUT 12 give 8
        ' games, doubling the attempts.
        If sIN > 0 And sOUT > 0 Then If (sOUT - sIN) > 0 Then fAdjustAttVNew = CInt(sATT * (sGPT / (sOUT - sIN)))
        ' Any result above 25 for a player who missed games is halved, so 40 becomes 20.
        If sIN > 0 Or sOUT > 0 Then If fAdjustAttVNew > 25 Then fAdjustAttVNew = CInt(fAdjustAttVNew / 2)
        If b01 = True Then
            If fAdjustAttVNew > 1 Then
            End If
        End If
    End Function
End Module
