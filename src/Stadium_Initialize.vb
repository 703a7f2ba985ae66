' Builds the window title for the game being played, then sets the late-game hurry state and
' either starts play straight away or opens the game preview. Exhibitions show each team's year
' and AKA. Season games show the league year, each team from fGetYearTeam, and win-loss records
' outside the playoffs. A neutral site uses "vs" and any other game uses "at". A client/server tag
' is added when online, and a date is added when the schedule has a month.
Imports System.Windows

Module Stadium_Initialize

    Public Sub InitialiseGame()
        Dim s As String = ""
        With glGA(glGlobal.RTSGame)
            If glSeasonOpt.Exhibition = True Then
                s = "Exhibition Game "
                s &= Trim(glTeamDB(.TeamID(0)).Year) & " " & Trim(glTeamDB(.TeamID(0)).AKA)
                If glScheduleDB(.id).Neutral = True Then s &= " vs " Else s &= " at "
                s &= Trim(glTeamDB(.TeamID(1)).Year) & " " & Trim(glTeamDB(.TeamID(1)).AKA)
            Else
                ' Regular-season example: "<year> - (10-5-1) <team> at <team> (8-8) ", with the
                ' records left out during playoffs.
                s = glGlobal.Year & " - "                                                        ' Year
                If glSeasonOpt.Playoff = False Then                                                           ' Team Records
                    s = s & "(" & Format(glStandingsDB(.TeamID(0)).W, "") & "-" & Format(glStandingsDB(.TeamID(0)).L, "")
                    ' The tie count is added only when T > 0, so 10-5-0 shows as "(10-5)" and
                    ' 10-5-1 shows as "(10-5-1)".
                    If glStandingsDB(.TeamID(0)).T > 0 Then s = s & "-" & Format(glStandingsDB(.TeamID(0)).T, "")
                    s &= ") "
                End If
                s &= fGetYearTeam(.TeamID(0))
                If glScheduleDB(.id).Neutral = True Then s &= " vs " Else s &= " at "
                s &= fGetYearTeam(.TeamID(1))
                If glSeasonOpt.Playoff = False Then
                    s = s & " (" & Format(glStandingsDB(.TeamID(1)).W, "") & "-" & Format(glStandingsDB(.TeamID(1)).L, "")
                    If glStandingsDB(.TeamID(1)).T > 0 Then s = s & "-" & Format(glStandingsDB(.TeamID(1)).T, "")
                    s &= ") "
                End If
            End If
            ' In a single-line If the Else belongs to the inner If, so nothing is added when not
            ' connected; a connected client gets " [Client]" and a connected server gets "
            ' [Server]".
            If glInternet.Connected = True Then If glInternet.AmIClient = True Then s &= " [Client]" Else s &= " [Server]"
            ' The date is added only when the scheduled Month is above 0 and fgetDateGA returns a
            ' non-empty string.
            If glScheduleDB(.id).Month > 0 Then
                Dim sDate As String = fgetDateGA()
                If sDate <> "" Then s &= " on " & sDate
            End If
            glSeasonW.Title = s

            SetYearGame()                                                                   ' set GS Year Game

            '---  Trend Arrow  ---
            If (.Quarter = 2 And glGame(glGlobal.RTSGame).Seconds <= 300) Or
               (.Quarter = 3 And glGlobalOpt.Hurry3 = True) Or
               .Quarter = 4 Or
               (.Quarter = 5 And glGame(glGlobal.RTSGame).Seconds <= 300 And glSeasonOpt.Playoff = False) Then
                ' Outside takes the sHurry entry for the team in possession. This happens in Q2 at
                ' 300 Seconds or fewer, in Q3 only with the Hurry3 option, in all of Q4, and in Q5
                ' at 300 Seconds or fewer outside the playoffs.
                glGame(glGlobal.RTSGame).Outside = glGame(glGlobal.RTSGame).sHurry(glGame(glGlobal.RTSGame).Poss)
            End If

            '---  Start Game Preview
            If glGlobal.PreviewGame = False Then
                ' Without a preview, the preview panel is hidden, the field is redrawn, TempTime
                ' is reset to 0, and play starts through FallThrough and FireComm; with a preview,
                ' play waits on the preview and its exit setup.
                glSeasonW.g_Preview2.Visibility = Visibility.Hidden
                glSeasonW.cnv_field.Refresh()
                glGlobal.TempTime = 0
                FallThrough(False)
                FireComm(False)
            Else
                Preview_Click()
                SetPreviewExit()
            End If
        End With
    End Sub


    ''' <summary>
    ''' Redraws the scoreboard and then the field.
    ''' </summary>
    Public Sub UpdateStadium()
        DisplayScoreboard(False)
        UpdateField()
    End Sub

End Module
