''' <summary>
''' Generates and applies game weather. SetWeatherForecast fills the Weather record of scheduled
''' games in glScheduleDB: a date when none is set, then wind, rain or snow, temperature and cloud
''' cover. It draws these from the stadium's monthly weather profile (the college or pro set, chosen
''' by glUserOpt.College) and from cumulative bands in glTables_Weather. GetWeatherForecast then
''' reads the values stored for the current real-time game. It picks glTables_Weather rows by
''' temperature, wind and precipitation band, copies their sums into glGame's Weather table, and
''' derives per-team run, rating and quarterback adjustments from them.
''' </summary>
Module Weather_Forecast


    Sub SetWeatherForecast(Optional iSchedule As Integer = 0)

        Dim iRnd As Integer
        Dim WetDays As Integer
        Dim sNoW As Single
        Dim W(9, 3) As Single
        Dim Sp As Integer
        Dim MoID As Integer
        Dim Num As Integer
        Dim NewStart As Boolean
        Dim i As Integer
        Dim Stp As Integer
        Dim Sno As Integer
        Dim Temp As Integer
        Dim R As Integer
        Dim St As Integer
        Dim Rain As Integer
        Dim Dur As Integer
        Dim Freeze As Boolean
        Dim Heat As Boolean
        Dim Mo As Integer
        Dim ClimateAdj As Integer

        Dim StartWeek As Integer = 1
        ' Entry 0 of glScheduleDB is skipped, and a nonzero iSchedule narrows the loop to that one
        ' entry.
        Dim EndWeek As Integer = glScheduleDB.Count - 1

        If iSchedule <> 0 Then
            StartWeek = iSchedule
            EndWeek = iSchedule
        End If

        For i = StartWeek To EndWeek

            With glScheduleDB(i)

                ' Only games with both teams set and Cloud still at -99 are generated, so weather
                ' already drawn is not redrawn here.
                If .t(0) > 0 And .t(1) > 0 And .Weather.Cloud = -99 Then

                    Temp = 0
                    NewStart = False
                    Num = 0
                    Mo = 0
                    Sno = 0
                    Rain = 0
                    Freeze = False
                    Heat = False
                    .Weather = New c_Weather
                    ' Night games start 10 degrees below the profile minimum and day games 5
                    ' above; this is set per game because the MaxTemp check further down can cut
                    ' it.
                    If .Night = True Then ClimateAdj = -10 Else ClimateAdj = 5
                    Stp = 1

                    ' A game with Day 0 gets a random date: month 8 plus fRand(5), with 13
                    ' wrapping to 1, and the day capped at 30 in April, June, September and
                    ' November.
                    If .Day = 0 Then

                        .Day = fRand(31)
                        .Month = 8 + fRand(5)
                        If .Month = 13 Then .Month = 1
                        .Year = Year(Now)

                        Select Case .Month
                        Case 4, 6, 9, 11
                            If .Day > 30 Then .Day = 30
                        End Select

                    End If

                    Dim ProfileID As Integer = 0

                    ' A game without a stadium takes the home side's, t(1).
                    If glScheduleDB(i).Stadium = 0 Then glScheduleDB(i).Stadium = glTeamDB(.t(1)).Stadium
                    If glUserOpt.College = True Then ProfileID = glStadiumsCDB(glScheduleDB(i).Stadium).Weather Else ProfileID = glStadiumsPDB(glScheduleDB(i).Stadium).Weather

                    If glUserOpt.College = True Then .Weather.Dome = glStadiumsCDB(glScheduleDB(i).Stadium).Dome = 1 Else .Weather.Dome = glStadiumsPDB(glScheduleDB(i).Stadium).Dome = 1
                    ' Mo is the two-digit field for the month in a fixed string of twelve pairs;
                    ' month 3, for example, reads characters 5 and 6. It divides the profile's
                    ' monthly counts into percentages and sets the range of the temperature draws.
                    Mo = Val(Mid$("312831303130313130313031", 1 + (.Month - 1) * 2, 2))

                    If .Weather.Dome = True Then
                        .Weather.WindS = 0
                    Else

                        iRnd = fRand(100)

                        If glUserOpt.College Then
                            MoID = glWeatherProfilesC(ProfileID).Wind(.Month)

                        Else
                            MoID = glWeatherProfilesP(ProfileID).Wind(.Month)

                        End If

                        If MoID = 0 Then MoID = 1
                        R = 0

                        ' Rows 29 to 35 hold one three-digit field per wind column MoID (column 2
                        ' reads characters 4 to 6). These are summed row by row, and the first row
                        ' whose running total reaches the draw gives the band. If no total reaches
                        ' it, Sno stays 0 and is treated as calm.
                        For St = 1 To 7
                            R += Val(Mid$(glTables_Weather(28 + St), 1 + (MoID - 1) * 3, 3))
                            If iRnd <= R Then
                                Sno = St
                                Exit For
                            End If
                        Next

                        Select Case Sno
                        Case 0
                            .Weather.WindS = 0
                            Sno = 1
                        Case 1
                            .Weather.WindS = 0
                        Case 2 : .Weather.WindS = 3 + fRand(4)
                        Case 3 : .Weather.WindS = 7 + fRand(5)
                        Case 4 : .Weather.WindS = 12 + fRand(6)
                        Case 5 : .Weather.WindS = 18 + fRand(6)
                        Case 6 : .Weather.WindS = 24 + fRand(7)
                        Case 7 : .Weather.WindS = 31 + fRand(7)
                        End Select
                    End If

                    ' Direction is drawn even for domes.
                    .Weather.WindD = fRand(8)

                    If .Weather.Dome = True Then
                        Rain = 0
                        NewStart = False
                    Else
                        If glUserOpt.College Then
                            ' sNoW is reused as the wet-day chance in percent: Wet 9 with Mo 30
                            ' gives 30. WetDays keeps the non-rain share; with RainPct 80 that is
                            ' 30 - 24 = 6, which later lowers the cold threshold.
                            sNoW = Math.Round(glWeatherProfilesC(ProfileID).Wet(.Month) / Mo * 100, 0)
                            WetDays = sNoW - (sNoW * glWeatherProfilesC(ProfileID).RainPct(.Month) / 100)
                        Else
                            sNoW = Math.Round(glWeatherProfilesP(ProfileID).Wet(.Month) / Mo * 100, 0)
                            WetDays = sNoW - (sNoW * glWeatherProfilesP(ProfileID).RainPct(.Month) / 100)
                        End If

                        iRnd = fRand(100)

                        ' A wet day gets precipitation only on a further draw of 25 or less.
                        ' Otherwise it just stays WetToday, which later drives the cloud cover.
                        If iRnd <= sNoW Then
                            .Weather.WetToday = True

                            iRnd = fRand(100)

                            If iRnd <= 25 Then

                                iRnd = fRand(100)

                                If glUserOpt.College Then

                                    ' RainPct decides rain versus snow. Snow also sets NewStart,
                                    ' which routes the intensity into sNoW, and Freeze, which
                                    ' forces the cold temperature branch.
                                    If iRnd <= glWeatherProfilesC(ProfileID).RainPct(.Month) Then
                                        Rain = glWeatherProfilesC(ProfileID).Rain(.Month)
                                        NewStart = False
                                    Else
                                        Rain = glWeatherProfilesC(ProfileID).sNoW(.Month) : NewStart = True : Freeze = True
                                    End If

                                Else

                                    If iRnd <= glWeatherProfilesP(ProfileID).RainPct(.Month) Then
                                        Rain = glWeatherProfilesP(ProfileID).Rain(.Month)
                                        NewStart = False
                                    Else
                                        Rain = glWeatherProfilesP(ProfileID).sNoW(.Month) : NewStart = True : Freeze = True
                                    End If

                                End If

                                If Rain > 0 Then

                                    iRnd = fRand(100)

                                    R = 0

                                    Num = Rain

                                    ' Intensity comes from rows 36 to 42 at column Num, the
                                    ' profile's level, summed the same way as the wind bands. Stp
                                    ' keeps the 1 from the reset when no total reaches the draw.
                                    For St = 1 To 7
                                        R += Val(Mid$(glTables_Weather(35 + St), 1 + (Num - 1) * 3, 3))
                                        If iRnd <= R Then
                                            Stp = St
                                            Exit For
                                        End If
                                    Next

                                End If

                            End If

                        End If
                    End If

                    ' Dry and dome games store Stp = 1 too, which the display reads as no
                    ' precipitation.
                    If NewStart = True Then .Weather.sNoW = Stp Else .Weather.Rain = Stp

                    Dim _weatherP As c_WeatherProfile

                    If glUserOpt.College = True Then
                        _weatherP = glWeatherProfilesC(ProfileID)
                    Else
                        _weatherP = glWeatherProfilesP(ProfileID)
                    End If

                    'Temp

                    If _weatherP.MaxTemp(.Month) < 70 Then
                        If ClimateAdj > 0 Then ClimateAdj = 0
                    End If

                    iRnd = fRand(Mo)
                    ' A draw over Mo at or below Cold minus WetDays makes the day cold. Heat is
                    ' tried only while Freeze is still false.
                    If iRnd <= _weatherP.Cold(.Month) - WetDays Then Freeze = True

                    If Freeze = False Then
                        iRnd = fRand(Mo)
                        If iRnd <= _weatherP.Hot(.Month) Then Heat = True
                    End If

                    If Freeze = True Then
                        ' With MinTemp 15 or below, the cold branch leaves Temp at 0 and the
                        ' general range sets it. Otherwise, with Min 30 and Max 60, Temp is
                        ' fRand(20) + 30 - 5.
                        If _weatherP.MinTemp(.Month) > 15 Then
                            If _weatherP.MaxTemp(.Month) - 10 - _weatherP.MinTemp(.Month) < 0 Then
                                Temp = _weatherP.MinTemp(.Month) + 10
                            Else
                                Temp = fRand(_weatherP.MaxTemp(.Month) - 10 - _weatherP.MinTemp(.Month)) + _weatherP.MinTemp(.Month)
                                Temp -= 5
                            End If
                        End If
                        ' Snow days warmer than 35 are pulled down to 28 plus fRand(7).
                        If NewStart = True And Temp > 35 Then
                            Temp = 28 + fRand(7)
                        End If
                    End If


                    If Heat = True Then
                        ' Months peaking under 90 get 85 plus fRand(5). Hotter months get 90 plus
                        ' fRand of the excess including ClimateAdj: a Max of 100 by day gives 90 +
                        ' fRand(15), and a negative excess gives exactly 90.
                        If _weatherP.MaxTemp(.Month) < 90 Then
                            Temp = 85 + fRand(5)
                        Else
                            If _weatherP.MaxTemp(.Month) + ClimateAdj - 90 < 0 Then
                                Temp = 90
                            Else
                                Temp = 90 + fRand(_weatherP.MaxTemp(.Month) + ClimateAdj - 90)
                            End If

                        End If
                    End If

                    ' Temp still 0 means no cold or hot branch set it. A night game with Min 40
                    ' and Max 60 gets 30 + fRand(20).
                    If Temp = 0 Then
                        Temp = _weatherP.MinTemp(.Month) + ClimateAdj
                        Temp += fRand(_weatherP.MaxTemp(.Month) - _weatherP.MinTemp(.Month))
                    End If

                    If Temp > _weatherP.MaxTemp(.Month) Then
                        ' Anything above the month's maximum is replaced by a value near it: Max +
                        ' 1 - fRand(3).
                        Temp = _weatherP.MaxTemp(.Month) + 1 - fRand(3)
                    End If


                    ' Domes always show 62 and keep the outdoor value in OutTemp.
                    If .Weather.Dome = True Then
                        .Weather.OutTemp = Temp
                        .Weather.Temp = 62
                    Else
                        .Weather.Temp = Temp

                        If Temp < 35 Then
                            ' Rain below 35 degrees becomes snow: the rain level moves to sNoW and
                            ' Rain drops to 1.
                            If NewStart = False Then
                                .Weather.sNoW = .Weather.Rain


                                If .Weather.Rain > 1 Then .Weather.Rain = .Weather.Rain
                                .Weather.Rain = 1
                            End If
                        End If
                    End If

                    If .Weather.Dome = True Then
                    ElseIf .Weather.WetToday = True Then
                        ' Wet days are mostly overcast: 81 of the 100 possible values of Int(Rnd()
                        ' * 100) give Cloud 2.
                        If Int(Rnd() * 100) <= 80 Then
                            .Weather.Cloud = 2
                        Else
                            .Weather.Cloud = 1
                        End If
                    Else
                        ' Dry-day odds remove the wet days' share from the profile counts. With
                        ' Wet 10, Cloudy 40, Clear 30 and Mo 30, Dur = 12 - 8 = 4 and Sp = 9 - 2 =
                        ' 7. A draw of 13 or less then gives Cloud 2, up to 36 gives Cloud 1, and
                        ' higher draws leave Cloud as the new record had it.
                        Dur = _weatherP.Wet(.Month) * 0.8
                        Sp = _weatherP.Wet(.Month) * 0.2
                        Dur = _weatherP.Cloudy(.Month) * Mo / 100 - Dur
                        If Dur < 0 Then Dur = 0

                        Sp = (100 - _weatherP.Clear(.Month) - _weatherP.Cloudy(.Month)) * Mo / 100 - Sp
                        If Sp < 0 Then Sp = 0

                        iRnd = fRand(100)

                        If iRnd <= Dur / Mo * 100 Then
                            .Weather.Cloud = 2

                        ElseIf iRnd <= (Dur + Sp) / Mo * 100 Then
                            .Weather.Cloud = 1
                        End If

                    End If

                    ' Any precipitation above level 1 forces full cloud.
                    If .Weather.Rain > 1 Or .Weather.sNoW > 1 Then .Weather.Cloud = 2

                    If .Weather.Rain = 0 And .Weather.sNoW = 0 Then .Weather.Rain = 0

                    If .Weather.Rain > 1 And .Weather.sNoW > 1 Then .Weather.Rain = .Weather.Rain

                    If .Weather.Rain > 1 And .Weather.Temp < 35 Then .Weather.Rain = .Weather.Rain

                    ' Snow with a temperature above 35 forces the temperature to 28.
                    If .Weather.sNoW > 1 And .Weather.Temp > 35 Then .Weather.sNoW = .Weather.sNoW : .Weather.Temp = 28

                End If

            End With
        Next

    End Sub

    ''' <summary>
    ''' Needs the current game's forecast already stored by SetWeatherForecast.
    ''' </summary>
    Sub GetWeatherForecast()

        Dim i As Integer
        Dim fTemp As Single
        Dim W(9, 3) As Single
        Dim y As Integer

        Dim c As Integer
        Dim NewStart As Boolean
        Dim db As Integer

        ' With weather off, only the wind is cleared, and the modifier tables are left untouched.
        If glSeasonOpt.Weather = False Then glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindS = 0 : Exit Sub

        With glScheduleDB(glGA(glGlobal.RTSGame).id)


            ' Snow uses rows 15 + c and rain uses rows 8 + c. A level of 0 reads as 1, so a dry
            ' game uses the first row.
            If .Weather.sNoW > 0 Then
                NewStart = True
                c = .Weather.sNoW
            Else
                c = .Weather.Rain
            End If

            If c = 0 Then c = 1

            ' Temperature bands map to rows 22 to 28, from hottest to coldest.
            Select Case .Weather.Temp
                Case Is >= 85 : y = 0
                Case 70 To 84 : y = 1
                Case 55 To 69 : y = 2
                Case 40 To 54 : y = 3
                Case 25 To 39 : y = 4
                Case 10 To 24 : y = 5
                Case Else : y = 6
            End Select

            ' Wind bands map to rows 1 to 7.
            Select Case .Weather.WindS
                Case 0 To 3 : db = 1
                Case 4 To 7 : db = 2
                Case 8 To 12 : db = 3
                Case 13 To 18 : db = 4
                Case 19 To 24 : db = 5
                Case 24 To 31 : db = 6
                Case Else : db = 7
            End Select

            ' Each row holds nine three-digit fields: field i sits at characters 3i - 2 to 3i.
            For i = 1 To 9
                W(i, 1) = Val(Mid$(glTables_Weather(22 + y), 1 + (i - 1) * 3, 3))
            Next
            For i = 1 To 9
                W(i, 2) = Val(Mid$(glTables_Weather(db), 1 + (i - 1) * 3, 3))
            Next

            If NewStart = True Then
                For i = 1 To 9
                    W(i, 3) = Val(Mid$(glTables_Weather(14 + c), 1 + (i - 1) * 3, 3))
                Next
            Else
                For i = 1 To 9
                    W(i, 3) = Val(Mid$(glTables_Weather(7 + c), 1 + (i - 1) * 3, 3))
                Next
            End If

            '770 Rem Table 13 only: Add rain values to Wind adjustment.
            For i = 1 To 9
                ' Column 0 becomes the sum of the temperature, wind and precipitation columns.
                ' This reuses c, which is no longer needed.
                For c = 1 To 3
                    W(i, 0) = W(i, 0) + W(i, c)
                Next
            Next

            For i = 1 To 9
                glGame(glGlobal.RTSGame).Weather(i, 0) = W(i, 0)
                glGame(glGlobal.RTSGame).Weather(i, 1) = W(i, 1)
                glGame(glGlobal.RTSGame).Weather(i, 2) = W(i, 2)
                glGame(glGlobal.RTSGame).Weather(i, 3) = W(i, 3)
            Next

            If glGame(glGlobal.RTSGame).Weather(1, 0) <> 0 Then glGame(glGlobal.RTSGame).Weather(1, 0) = glGame(glGlobal.RTSGame).Weather(1, 0)

            ' Both teams scale precipitation field 1 by NoRatt: with 5 and 8, 0.2 * 5 * 8 / 4 * 10
            ' = 20.
            glGame(glGlobal.RTSGame).WeatherR(0) = Math.Round(0.2 * glGame(glGlobal.RTSGame).Weather(1, 3) * glGame(glGlobal.RTSGame).NoRatt(0) / 4 * 10, 0)
            glGame(glGlobal.RTSGame).WeatherR(1) = Math.Round(0.2 * glGame(glGlobal.RTSGame).Weather(1, 3) * glGame(glGlobal.RTSGame).NoRatt(1) / 4 * 10, 0)

            For i = 0 To 1
                ' With W(2,0) 3, W(3,0) 6 and W(4,0) 10, fTemp is 3 + 2 + 2 = 7.
                fTemp = glGame(glGlobal.RTSGame).Weather(2, 0) + glGame(glGlobal.RTSGame).Weather(3, 0) / 3 + glGame(glGlobal.RTSGame).Weather(4, 0) / 5
                RoundMe(fTemp, 0)

                If Math.Abs(fTemp) > 3 Then
                    Select Case fTemp
                        Case -8 To -4 : glGame(glGlobal.RTSGame).WeatherRun(i) = 1
                        Case -12 To -9 : glGame(glGlobal.RTSGame).WeatherRun(i) = 2
                        Case Is < -12 : glGame(glGlobal.RTSGame).WeatherRun(i) = 3
                        Case Is >= 4 : glGame(glGlobal.RTSGame).WeatherRun(i) = -1
                    End Select

                    ' Values from 4 to 6 in size subtract directly, and the slope doubles beyond
                    ' 6. For example, 9 lowers RF by 12, while -9 raises it by 12.
                    Select Case fTemp
                        Case 4, 5, 6, -4, -5, -6
                            glGame(glGlobal.RTSGame).Teams(i).RF -= fTemp
                        Case Is > 6
                            glGame(glGlobal.RTSGame).Teams(i).RF -= 6 + (fTemp - 6) * 2
                        Case Else
                            glGame(glGlobal.RTSGame).Teams(i).RF -= -6 + (fTemp + 6) * 2

                    End Select

                End If
                ' Quarterback numbers are reset for each team, whether or not RF changed.
                SetQBNumbers(i, False)
            Next

        End With
    End Sub


End Module
