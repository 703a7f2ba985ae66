''' <summary>
''' Builds the one-line weather text shown for a scheduled game from the values the forecast stored
''' in glScheduleDB. Outdoor games list temperature, sky, any rain or snow, then wind; dome games
''' read only "Dome.", with no temperature or wind.
''' </summary>
Module Weather_Display

    Function fGetWeather(ByVal sID As Integer) As String

        ' With the season's weather option off, callers get an empty string rather than a
        ' forecast.
        If glSeasonOpt.Weather = False Then Return ""

        With glScheduleDB(sID).Weather

            If .Dome = False Then
                fGetWeather = "Temp: " & Format$(.Temp, "") & "°."

                Select Case .Cloud
                    Case 0 : fGetWeather &= " Clear Skies"
                    Case 1 : fGetWeather &= " Partly Cloudy"
                    Case 2 : fGetWeather &= " Cloudy"
                End Select

                ' Rain and snow levels below 2 add nothing, so the 1 that SetWeatherForecast
                ' stores for a dry game prints no precipitation.
                Select Case .Rain
                    Case 2 : fGetWeather &= ", Drizzle"
                    Case 3 : fGetWeather &= ", Light Rain"
                    Case 4 : fGetWeather &= ", Steady Rain"
                    Case 5 : fGetWeather &= ", Rain"
                    Case 6 : fGetWeather &= ", Heavy Rain"
                    Case 7 : fGetWeather &= ", Downpour"
                End Select

                Select Case .sNoW
                    Case 2 : fGetWeather &= ", Snow Flakes"
                    Case 3 : fGetWeather &= ", Light Snow"
                    Case 4 : fGetWeather &= ", Steady Snow"
                    Case 5 : fGetWeather &= ", Snow"
                    Case 6 : fGetWeather &= ", Heavy Snow"
                    Case 7 : fGetWeather &= ", White Out"
                End Select
                fGetWeather &= "."

            Else
                fGetWeather = "Dome."
            End If


            ' Wind is left out for domes, matching the zero wind speed the forecast gives them.
            If .Dome = False Then
                If .WindS = 0 Then
                    fGetWeather &= " Calm."
                Else
                    fGetWeather &= " Wind " & Format$(.WindS, "") & " mph."
                End If
            End If

        End With

    End Function

End Module
