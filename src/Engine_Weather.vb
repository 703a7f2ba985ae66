''' <summary>
''' Turns the current game's wind and temperature into play-by-play text, a kick-distance adjustment
''' and mud marks on the field. Each routine reads the weather of the game at glGlobal.RTSGame,
''' either from its schedule entry or through fGetGameWeather(0), and most return early when the
''' season's weather option is off. Wind speed is grouped into the same bands throughout (1 to 3, 4
''' to 12, 13 to 24, above 24). Direction codes 2 and 6 run end zone to end zone, 4 and 8 sideline
''' to sideline, and 1, 3, 5 and 7 from a corner. Whether the team with the ball faces the wind
''' depends on its side: codes 1 to 3 count as into the wind for a team not on the left, and 5 to 7
''' for a team on the left.
''' </summary>
Module Engine_Weather

    ''' <summary>
    ''' Builds the in-game wind phrase from the side of the team with the ball, and returns an empty
    ''' string when weather is off or the speed is 0. For example, speed 15 and direction 2 with the
    ''' possessing team not on the left gives "Into a strong wind", while direction 6 for that team
    ''' gives "With a strong wind". Codes 4, 8 and any other code fall to the sideline-to-sideline
    ''' text, which ignores speed.
    ''' </summary>
    Function GetWindDes() As String

        '2/2/16
        'Return a wind text description based on the input
        Dim tW As String = ""
        Dim Ahead As Boolean = False
        Dim wDes As String = ""
        Dim g As c_Game = glGame(glGlobal.RTSGame)

        'No weather
        If glSeasonOpt.Weather = False Or glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindS = 0 Then Return tW

        Select Case glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindS
            Case 1 To 3
                wDes = "very mild"
            Case 4 To 12
                wDes = "mild"
            Case 13 To 24
                wDes = "strong"
            Case Is > 24
                wDes = "very strong"
        End Select

        ' Same test as fIntoWind, but it reads the schedule entry rather than fGetGameWeather(0);
        ' codes 4 and 8 leave Ahead False.
        Select Case glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindD
            Case 1 To 3
                If g.Left(g.Poss) = False Then Ahead = True
            Case 5 To 7
                If g.Left(g.Poss) Then Ahead = True
        End Select

        tW = ""

        Select Case glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindD
            Case 2, 6
                If Ahead Then
                    tW = "Into a " & wDes & " wind"
                Else
                    tW = "With a " & wDes & " wind"
                End If
            Case 1, 3, 5, 7
                If Ahead Then
                    tW = "Into a " & wDes & " crosswind"
                Else
                    tW = "With a " & wDes & " crosswind"
                End If
            Case Else
                tW = "Crosswind from sideline to sideline"
        End Select

        g = Nothing

        Return tW

    End Function

    ''' <summary>
    ''' True only when weather is on, the speed is outside 0 to 3, and the direction is end to end
    ''' or from a corner, so a sideline-to-sideline wind never counts.
    ''' </summary>
    Function fWindFactor() As Boolean

        'No weather
        If glSeasonOpt.Weather = False Then Return False

        Select Case glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindS
            Case 0 To 3
                Return False
        End Select

        Select Case glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindD
            Case 1 To 3, 5 To 7
                Return True
        End Select

        Return False

    End Function

    ''' <summary>
    ''' Coin-toss version: it describes the wind by field axis only, without regard to who has the
    ''' ball, and unlike GetWindDes it gives text for speeds 0 to 3. The band word starts the phrase
    ''' in lower case, so speed 30 with direction 4 gives "very strong crosswind from sideline to
    ''' sideline".
    ''' </summary>
    Function GetTossWindDes() As String

        '10/21/19
        'Return a wind text description based on the input
        Dim tW As String = ""
        Dim Ahead As Boolean = False
        Dim wDes As String = ""
        Dim g As c_Game = glGame(glGlobal.RTSGame)

        If glSeasonOpt.Weather = False Then Return tW

        Select Case glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindS
            Case 0
                tW = "Calm conditions"
            Case 1 To 3
                tW = "Little or no wind"
            Case Else
                Select Case glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindS
                    Case 4 To 12
                        wDes = "mild"
                    Case 13 To 24
                        wDes = "strong"
                    Case Is > 24
                        wDes = "very strong"
                End Select

                Select Case glScheduleDB(glGA(glGlobal.RTSGame).id).Weather.WindD
                    Case 2, 6
                        tW = wDes & " endzone to endzone wind"
                    Case 1, 3, 5, 7
                        tW = wDes & " crosswind from the corner"
                    Case Else
                        tW = wDes & " crosswind from sideline to sideline"
                End Select

                g = Nothing
        End Select

        Return tW

    End Function

    ''' <summary>
    ''' Fills g.Play.KickAdj for weather entry sW: slots 1 and 3 copy g.Weather(sW, 1) and
    ''' g.Weather(sW, 3), slot 2 is a wind share of g.Weather(sW, 2), and slot 0 is the sum of the
    ''' three.
    ''' </summary>
    Sub KickAdj(ByVal sW As Object)

        Dim fInto As Boolean
        Dim iAdj As Single
        Dim dis As Single
        Dim g As c_Game = glGame(glGlobal.RTSGame)

        If glSeasonOpt.Weather = False Then Exit Sub
        Select Case fGetGameWeather(0).WindD
            Case 1 To 3
                If g.Left(g.Poss) = False Then fInto = True
            Case 5 To 7
                If g.Left(g.Poss) Then fInto = True
        End Select

        ' Base factor is full for end-to-end wind, three quarters from a corner and half across;
        ' any other code leaves 0, so slot 2 becomes 0.
        Select Case fGetGameWeather(0).WindD
            Case 2, 6
                iAdj = -1
            Case 1, 3, 5, 7
                iAdj = -0.75
            Case 4, 8
                iAdj = -0.5
        End Select
        ' Into the wind and across the field turn the factor positive, while a following wind
        ' keeps it negative; a positive g.Weather(sW, 2) then forces it positive anyway. Example:
        ' direction 2 with the wind and a value of 8 gives -1, then 1, so slot 2 is 8.
        If iAdj = -0.5 Or fInto = True Then iAdj = -iAdj

        If g.Weather(sW, 2) > 0 Then
            iAdj = Math.Abs(iAdj)
        End If
        g.Play.KickAdj(1) = g.Weather(sW, 1)
        'Adjust distance
        dis = iAdj * g.Weather(sW, 2)
        RoundMe(dis, 0)
        g.Play.KickAdj(2) = dis
        g.Play.KickAdj(3) = g.Weather(sW, 3)
        g.Play.KickAdj(0) = g.Play.KickAdj(1) + g.Play.KickAdj(2) + g.Play.KickAdj(3)

        g = Nothing

    End Sub

    ''' <summary>
    ''' Kickoff commentary, skipped for dome games. The key joins a direction prefix and a speed
    ''' band, so speed 15, direction 2, into the wind gives "IntoStrong" with connector "and". A
    ''' following wind switches the connector to "but". Below 40 degrees a second "Temp" line is
    ''' added, joined by that connector.
    ''' </summary>
    Sub KOWeatherComm()

        Dim tW As String = ""
        Dim tS As String = ""
        Dim tC As String = "and"
        Dim g As c_Game = glGame(glGlobal.RTSGame)

        'No weather
        If glSeasonOpt.Weather = False Or fGetGameWeather(0).Dome = True Then Exit Sub

        Select Case fGetGameWeather(0).WindS
            Case 4 To 12
                tS = "Mild"
            Case 13 To 24
                tS = "Strong"
            Case Is > 24
                tS = "VeryStrong"
        End Select

        Select Case fGetGameWeather(0).WindD
            Case 2, 6
                If fIntoWind() = True Then
                    tW = "Into" & tS
                Else
                    tW = "With" & tS
                    tC = "but"
                End If
            Case 4, 8
                tW = "Cross" & tS
            Case Else
                If fIntoWind() = True Then
                    tW = "IntoCross" & tS
                Else
                    tW = "WithCross" & tS
                    tC = "but"
                End If
        End Select
        ' Runs after the direction switch, so light wind overrides any key built above, including
        ' one left with an empty band suffix.
        If fGetGameWeather(0).WindS < 4 Then
            tW = "None"
            tC = "but"
        End If

        ShowComm("Kick\Weather", tW, "", False, False)
        If fGetGameWeather(0).Temp < 40 Then
            ShowComm("Kick\Weather", "Temp", tC, False, False)
        End If

        g = Nothing

    End Sub

    ''' <summary>
    ''' Codes 4, 8 and any code outside 1 to 7 return False. Example: direction 6 with the
    ''' possessing team on the left returns True.
    ''' </summary>
    Function fIntoWind() As Boolean

        Dim fInto As Boolean = False

        Select Case fGetGameWeather(0).WindD
            Case 1 To 3
                If glGame(glGlobal.RTSGame).Left(glGame(glGlobal.RTSGame).Poss) = False Then fInto = True
            Case 5 To 7
                If glGame(glGlobal.RTSGame).Left(glGame(glGlobal.RTSGame).Poss) Then fInto = True
        End Select

        Return fInto

    End Function

    ''' <summary>
    ''' Marks the ground a play crossed in the rain: a mud patch where it started and one where it
    ''' ended, sYL and sYL + sYds in the yards of side sT. Patches are kept in the game's Mud list as
    ''' fractions of the field, across from the left end and down from the top, so they stay put
    ''' when the teams change ends or the window is resized; the whole list is then drawn on
    ''' cnv_mud for a game on screen, each patch taking one of the three mud pictures in turn.
    ''' </summary>
    Sub SetMud(ByVal sYL As Integer, ByVal sYds As Integer, ByVal sT As Integer)
        With glGame(glGlobal.RTSGame)
            ' Marks both ends of the play, each clamped to 0 through 100 before mapping.
            For Each iYL As Integer In New Integer() {sYL, sYL + sYds}
                If iYL < 0 Then iYL = 0
                If iYL > 100 Then iYL = 100
                ' The same mapping as the formation markers: the 10 yards of end zone are 1/12 of
                ' the canvas, and a side not playing left runs the other way.
                Dim x As Double = 0.08333 + iYL / 120
                If .Left(sT) = False Then x = 1 - x
                ' The depth is 30 plus fRand(40), divided by 100.
                .Mud.Add(New Point(x, (30 + fRand(40)) / 100))
            Next

            ' Patches are still recorded during unwatched auto-play, so they appear the next time
            ' the list is drawn.
            If .AutoPlay = True And .Viewing = False Then Exit Sub
            Dim w As Double = glSeasonW.cnv_field.ActualWidth / 24
            ' The canvas is cleared and every patch is redrawn, so the Mud list, not the canvas,
            ' holds the state.
            glSeasonW.cnv_mud.Children.Clear()
            For i As Integer = 0 To .Mud.Count - 1
                Dim img As New Image
                img.Source = glGlobal.Mud(i Mod 3)
                img.Width = w
                img.Stretch = Stretch.Uniform
                img.IsHitTestVisible = False
                ' Stored fractions are scaled by the field canvas's current size and shifted by
                ' half of w to centre the picture; w is used for both axes.
                Canvas.SetLeft(img, .Mud(i).X * glSeasonW.cnv_field.ActualWidth - w / 2)
                Canvas.SetTop(img, .Mud(i).Y * glSeasonW.cnv_field.ActualHeight - w / 2)
                glSeasonW.cnv_mud.Children.Add(img)
            Next
        End With
    End Sub

End Module
