''' <summary>
''' Resets the game selected by glGlobal.RTSGame to its kickoff state and then fills in its crowd
''' attendance. ResetGame sets clock, quarter, timeouts, possession, a penalty check level, rest
''' base, kickoff spot, field goal distance and touchdown value from season and user options. It
''' then calls SetAttendance, which reads the same game's schedule entry, stadium and both teams'
''' records.
''' </summary>
Module Game_Reset
    Public Sub ResetGame(ByVal bAI As Boolean)
        Dim lPen As Integer
        Dim iTmp(1) As Integer, iOff(1) As Integer
        Dim iDef(1) As Integer, iHit(1) As Integer
        Dim iQual(1) As Integer, iElus(1) As Integer
        Dim bTmp(4, 1) As Boolean

        LoadTime(glSeasonRules.SlowTime)

        With glGame(glGlobal.RTSGame)
            .Comm.Clear()
            .Play = New c_Play
            .TimeOuts(0) = 3
            .TimeOuts(1) = 3
            .FormationSet = True

            glGA(glGlobal.RTSGame).Quarter = 1
            .ActualQuarters = 1
            .ScoringQtr = 1
            .Poss = 1
            .Seconds = 900

            .Play.ThisPlay = 6
            .AutoPlay = bAI

            .PenCheck = 6
            ' The two teams' Pen ratings are summed and mapped to a base PenCheck, e.g. a sum of 5
            ' gives 8, -3 gives 5, and anything below -10 gives 2.
            lPen = .Teams(0).Ratings.Pen + .Teams(1).Ratings.Pen

            .RestBase = 50
            ' A Rest_Base above 6 is rewritten to 4 in the global options; values 1 to 6 then give
            ' RestBase 35 to 60, and zero or less keeps 50.
            If glGlobalOpt.Rest_Base > 6 Then glGlobalOpt.Rest_Base = 4
            If glGlobalOpt.Rest_Base > 0 Then .RestBase = (glGlobalOpt.Rest_Base * 5) + 30

            Select Case lPen
                Case Is > 7
                    .PenCheck = 9
                Case 5, 6, 7
                    .PenCheck = 8
                Case 2, 3, 4
                    .PenCheck = 7
                Case -1, 0, 1
                    .PenCheck = 6
                Case -2, -3, -4
                    .PenCheck = 5
                Case -5, -6, -7
                    .PenCheck = 4
                Case -8, -9, -10
                    .PenCheck = 3
                Case Else
                    .PenCheck = 2
            End Select

            ' The season rule shifts PenCheck relative to 6, so a rule value of 6 leaves it
            ' unchanged.
            .PenCheck += (glSeasonRules.PenCheck - 6)

            If glUserOpt.College And glGlobal.Year = "2019" Then
                If fRand(5, 0) = 1 Then
                    .PenCheck -= 1
                End If
            End If

            ' Each KOYL step moves the kickoff spot back 5 yards, e.g. KOYL 1 gives 40.
            .YardLine = 45 - (glSeasonRules.KOYL * 5)
            If glSeasonRules.GPBack Then
                .FGDist = 17
            Else
                .FGDist = 7
            End If
            .TDValue = 7
            If glSeasonRules.PT2 Then .TDValue = 8

            SetAttendance()
        End With
    End Sub

    Public Sub SetAttendance()
        Dim lCap As Single, lPct As Integer, lExp As Integer
        Dim lTmp(1) As Single, lTemp As Single
        If glUserOpt.College Then
            ' College and pro games read capacity from different stadium tables; a zero capacity
            ' returns without setting Attendance.
            lCap = glStadiumsCDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Capacity
        Else
            lCap = glStadiumsPDB(glScheduleDB(glGA(glGlobal.RTSGame).id).Stadium).Capacity
        End If

        lPct = glTeamDB(glGA(glGlobal.RTSGame).TeamID(1)).Attendance
        If lCap = 0 Then Return

        ' A stored percent of 0 means a base of 90 plus the home team's win fraction times ten,
        ' rounded, e.g. 6-4 adds 6.
        If lPct = 0 Then     '% is same as Original
            lPct = 90
            With glTeamDB(glGA(glGlobal.RTSGame).TeamID(1))
                If (.win + .Loss + .Tie) > 0 Then
                    lTmp(1) = .win / (.win + .Loss + .Tie)
                    lTmp(1) = Math.Round(lTmp(1) * 10, 0)
                End If
            End With
        End If

        ' Unless the percent is exactly 100, it drops 5 and the visitor's record adds the same
        ' kind of bonus.
        If lPct <> 100 Then
            lPct -= 5
            With glTeamDB(glGA(glGlobal.RTSGame).TeamID(0))
                If (.win + .Loss + .Tie) > 0 Then
                    lTmp(0) = .win / (.win + .Loss + .Tie)
                    lTmp(0) = Math.Round(lTmp(0) * 10, 0)
                End If
            End With
        End If

        ' Outdoors with weather on, only lightning or blizzard subtracts 5.
        If fGetGameWeather(0).Dome = False And lPct <> 100 Then
            If glSeasonOpt.Weather Then
                Select Case fGetGameWeather(0).Rain
                    Case 7 'lightning
                        lTemp = -5
                    Case 6 'rain
                    Case 5 'sleet, high winds
                    Case 4 'windy, low clouds
                End Select
                Select Case fGetGameWeather(0).sNoW
                    Case 7 'blizzard
                        lTemp = -5
                    Case 6 'heavy snow
                    Case 5 'snow, heavy rain
                    Case 4 'rain and snow mix
                End Select
            End If
        End If

        ' E.g. 85 + 6 + 3 - 5 gives 89% of capacity, capped at capacity.
        lPct += (lTmp(1) + lTmp(0) + lTemp)
        glGA(glGlobal.RTSGame).Attendance = (lCap / 100) * lPct
        If glGA(glGlobal.RTSGame).Attendance > lCap Then glGA(glGlobal.RTSGame).Attendance = lCap

    End Sub
End Module
