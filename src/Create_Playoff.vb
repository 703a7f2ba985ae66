' Builds a standalone playoff season from the glSeasonCreation settings, working entirely through
' shared global collections and option objects. CreatePlayoff shows a progress window, replaces
' the season options and rules, clears the team, player, defence and schedule lists, loads each
' chosen team and its players, records which bracket slot each team occupies in Playoff_Teams,
' then resets and saves the season. fTeamFile decides for each team whether it is loaded from a
' user file or by year and ID. SetPlayoffSchedule dates the 31 playoff games and reads
' Playoff_TeamsOriginal, so that copy must be filled before it is called.
Imports System.IO
Imports System.Windows.Controls
Imports System.Windows.Media

Module Create_Playoff
    ''' <summary>
    ''' Module-level so the window built in CreatePlayoff can be closed at its end; it is only
    ''' replaced and closed when bAP is False.
    ''' </summary>
    Dim msg As New w_message
    ''' <summary>
    ''' With bAP True no window is built, so glGlobal.V9Msg must already point at a text block from
    ''' an earlier call; bAuto skips the stadium prompt and the closing season-tools display.
    ''' </summary>
    Public Sub CreatePlayoff(Optional ByVal bAuto As Boolean = False, Optional ByVal bWCup As Boolean = False, Optional ByVal bAP As Boolean = False)
        Dim s1 As Integer
        Dim s2 As Integer

        If bAP = False Then

            msg = New w_message
            With msg
                .bdr_message.Child = New Grid
                SetMsgFormat(msg)
                .AllowsTransparency = True
                .Background = New SolidColorBrush(Colors.Transparent)
                SetGrid(.bdr_message.Child, 4, 1, glSeasonW.ActualHeight / 30, "11")

                .HorizontalAlignment = Windows.HorizontalAlignment.Center
                .Width = (glSeasonW.ActualWidth / 3)
                ' The height unit is the season window's height over 30, and the message is 5.5
                ' units tall; for example, a 600-high season window gives 20-unit rows and a
                ' 110-high message.
                .Height = (glSeasonW.ActualHeight / 30) * 5.5


                For ctr As Integer = 0 To 4
                    Dim newRow1 As New RowDefinition()
                    CType(.bdr_message.Child, Grid).RowDefinitions.Add(newRow1)
                Next

                AddGridTB(.bdr_message.Child, _
                                      "Playoff Creation", _
        New SolidColorBrush(glSkin.High), 0, 0, "CB", _
        16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(.bdr_message.Child, _
                                    "", _
                                    glGlobal.fBrush, 1, 0, "CB", _
                                    16, 1, 1, "", "", 0, 0, 0)
                AddGridTB(.bdr_message.Child, _
                                    "", _
                                    glGlobal.fBrush, 2, 0, "CI", _
                                    16, 1, 1, "", "", 0, 0, 0)
                ' Takes the most recently added child of the grid, the row-2 text block, as the
                ' target for every later status update.
                glGlobal.V9Msg = CType(.bdr_message.Child, Grid).Children(CType(.bdr_message.Child, Grid).Children.Count - 1)


                .Owner = glSeasonW
                DimScreen()
                .Show()
            End With
        End If


        glGlobal.V9Msg.Text = "Creating"
        glGlobal.V9Msg.Refresh()
        'save playoff details as a season file
        glGlobal.Year = glSeasonCreation.Name

        'make the season rules file with the old defaults
        glSeasonRules = New c_SeasonRulesDB
        glSeasonOpt = New c_SeasonOptionsDB
        ' BaseYear is set before OptionsFromYearSet runs, on the freshly created rules and options
        ' objects.
        glSeasonRules.BaseYear = glSeasonCreation.BaseYear
        OptionsFromYearSet()

        'dates
        glSeasonOpt.Day = glSeasonCreation.Day
        glSeasonOpt.Month = glSeasonCreation.Month
        glSeasonOpt.Year = glSeasonCreation.Year
        glSeasonOpt.Playoff = True

        'no neutral flag for the cup
        If bWCup = True Then
            glSeasonOpt.OverRideHFA_ON = True
        End If

        'which stadium?
        If bAuto = False Then ShowPlayoffStadium()
        If bWCup = True Then
            ' For the cup the stadium is stored negated, so the sign marks the cup case and the
            ' magnitude still gives the stadium.
            glSeasonOpt.Playoff_Stadium = -glSeasonCreation.ChampStadium
        Else
            glSeasonOpt.Playoff_Stadium = glSeasonCreation.ChampStadium
        End If

        'byes
        glSeasonOpt.ByeWeek = glSeasonCreation.Bye

        'make sure that theres lots of games (ie so that last game doesn't trigger top project)
        glGlobalOpt.SATLineGames = 20
        LoadGlobalOptions()

        'create the season directory if necessary
        If Directory.Exists(glUserPath & Library_SAT.fGetSeasonDir() & "\" & glGlobal.Year) = True And glSeasonCreation.Edit = False Then DeleteSeason(glGlobal.Year)
        ' When editing, an existing folder is kept rather than deleted; these calls then build the
        ' season folder and its Boxscore, SaveGame and Stats subfolders.
        CreateDir(glUserPath & Library_SAT.fGetSeasonDir() & "\" & glGlobal.Year)
        CreateDir(glUserPath & Library_SAT.fGetSeasonDir() & "\" & glGlobal.Year & "\Boxscore")
        CreateDir(glUserPath & Library_SAT.fGetSeasonDir() & "\" & glGlobal.Year & "\SaveGame")
        CreateDir(glUserPath & Library_SAT.fGetSeasonDir() & "\" & glGlobal.Year & "\Stats")

        'reset core dbs
        glPlayersDB.Clear()
        ' Each list gets a blank entry at index 0, so real teams, players and games start at 1;
        ' glTeamDB(s2) below relies on this.
        glPlayersDB.Add(New c_PlayersDB)
        glDefDB.Clear()
        glDefDB.Add(New c_PlayersDefDB)
        glTeamDB.Clear()
        glTeamDB.Add(New c_TeamDB)
        glTeamDB(glTeamDB.Count - 1).PlayCalling = New c_PlayCalling
        glScheduleDB.Clear()
        glScheduleDB.Add(New c_ScheduleDB)
        glScheduleNos.Clear()
        glScheduleNos.Add(0)

        glSeasonOpt.Playoff = True
        'save the init pl str
        glSeasonOpt.Playoff_Teams = ""
        ' 186 characters make 62 three-digit slots, all "000" to start; SetPlayoffSchedule reads
        ' slots 1 to 60.
        For i = 1 To 186
            glSeasonOpt.Playoff_Teams += "0"
        Next

        'add teams
        s2 = 0
        For s1 = 1 To glSeasonCreation.NoTeams
            If glSeasonCreation.TeamYear(s1) <> "" Then
                s2 = s2 + 1

                ' Writes the running team number into slot s1; for example, if slot 2 is empty and
                ' slot 3 holds the second real team, characters 7 to 9 become "002".
                Mid(glSeasonOpt.Playoff_Teams, 1 + ((s1 - 1) * 3), 3) = Right("000" & Format(s2, ""), 3)

                glGlobal.V9Msg.Text = "Adding Team " & Format(s1, "") & " of " & Format(glSeasonCreation.NoTeams, "")
                glGlobal.V9Msg.Refresh()

                ' A team ID containing the user path is loaded as a team file; any other is
                ' treated as a numeric ID with its year.
                If fTeamFile(glSeasonCreation.TeamID(s1)) = False Then
                    AddTeam(glSeasonCreation.TeamYear(s1), Val(glSeasonCreation.TeamID(s1)))
                Else
                    AddTeamFile(glSeasonCreation.TeamID(s1))
                End If

                ' Assumes the add call above appended exactly one team, so index s2 is the team
                ' just loaded.
                glTeamDB(s2).id = s2
                glTeamDB(s2).Conf = glSeasonCreation.TeamConf(s1)
                glTeamDB(s2).Div = glSeasonCreation.TeamDiv(s1)
                If glSeasonCreation.Seeding = True Then
                    glTeamDB(s2).Seed = glSeasonCreation.Seeds(s1)
                Else
                    glTeamDB(s2).Seed = 0
                End If

                'cos the file may overwrite it all.
                If fTeamFile(glSeasonCreation.TeamID(s1)) = False Then
                    ' Passing s2 attaches the players to the team just added at that index.
                    AddTeamPlayers(glSeasonCreation.TeamYear(s1), Val(glSeasonCreation.TeamID(s1)), s2, False)
                Else
                    AddTeamFilePlayers(glSeasonCreation.TeamID(s1), s2, False)
                End If
            Else
                ' Empty creation slots stay "000", and s2 does not advance, so team numbers stay
                ' contiguous.
                Mid(glSeasonOpt.Playoff_Teams, 1 + ((s1 - 1) * 3), 3) = "000"
            End If
        Next

        ' The untouched copy is what SetPlayoffSchedule reads to find which rounds hold teams.
        glSeasonOpt.Playoff_TeamsOriginal = glSeasonOpt.Playoff_Teams

        'rounds
        For s1 = 1 To 5
            glSeasonOpt.Playoff_Round(s1) = glSeasonCreation.RoundName(s1)
        Next

        'make sure OT is on
        glSeasonRules.OT = True


        ' Must follow the copy into Playoff_TeamsOriginal and the ByeWeek setting, both of which
        ' it reads.
        SetPlayoffSchedule()

        If bAuto = True And bWCup = True Then
        End If

        ' Sets OldBB to the opposite of BB, so the two always differ here.
        glSeasonOpt.OldBB = Not (glSeasonOpt.BB)
        ' Counts loaded teams only, leaving out the placeholder at index 0.
        glSeasonOpt.FreeTeams = glTeamDB.Count - 1
        FinishOptions()

        glGlobal.V9Msg.Text = "Resetting"
        glGlobal.V9Msg.Refresh()

        ResetUIDFull()
        CrossUID()
        DisplayUID()
        ' Cross skill is recomputed for every defensive player from index 1, after the UID resets.
        For i = 1 To glDefDB.Count - 1
            glDefDB(i).CrossSkill = CrossSkill(i, False)
        Next

        'reset season
        ResetSeason(False, False, False, False, False)

        'set current day as first
        glSeasonOpt.CurrentWeek = glSeasonOpt.StartWeek

        glGlobal.V9Msg.Text = "Saving"
        glGlobal.V9Msg.Refresh()

        LoadSaveSeason(False, False)

        GetSeasons()
        ' Only closes the window and brightens the screen when this call created the window.
        If bAP = False Then
            msg.Close()
            If bAuto = False Then
                HideShow(7)
                ShowSeasonTools()
            End If
            BrightScreen()
        End If

    End Sub
    Public Function fTeamFile(ByVal FN As String) As Boolean
        Dim i As Integer

        ' InStr is 1-based and returns 0 when the path is absent, so any position above 0 means FN
        ' contains glUserPath.
        i = InStr(FN, glUserPath)
        Return i > 0

    End Function
    ''' <summary>
    ''' Rebuilds the schedule as 32 entries (0 unused) and dates four rounds after the first: games
    ''' 1-16, 17-24, 25-28, 29-30 and the final 31.
    ''' </summary>
    Public Sub SetPlayoffSchedule()
        'get max wk 
        'for xbox, each rd will be a wk. 26/4/2007.
        Dim bDone As Boolean
        Dim bRD As Boolean
        Dim d As Integer
        Dim m As Integer
        Dim y As Integer
        Dim mxd As Integer


        'calculate the pl dates
        glScheduleDB.Clear()
        glScheduleNos.Clear()

        ' glScheduleNos gets 0 to 31, matching each schedule entry's index.
        For s3 = 0 To 31
            glScheduleDB.Add(New c_ScheduleDB)
            glScheduleNos.Add(s3)
        Next

        'sched it 1 wk for the sec round (everything else is called when there are teams)
        For s3 = 1 To 16
            ' First-round games are all dated on the creation date itself.
            glScheduleDB(s3).Day = glSeasonCreation.Day
            glScheduleDB(s3).Month = glSeasonCreation.Month
            glScheduleDB(s3).Year = glSeasonCreation.Year

            glScheduleDB(s3).Weather.Cloud = -99
        Next
        bDone = False

        'check if theres at least 1 bye
        bRD = False
        ' Slots 1 to 32, twice the 16 first-round games, are checked; any occupied slot pushes the
        ' next round a week later, otherwise it shares the first-round date.
        For tm = 1 To 32
            If Val(Mid(glSeasonOpt.Playoff_TeamsOriginal, (1 + ((tm - 1) * 3)), 3)) > 0 Then
                bDone = True
                bRD = True
            End If
        Next

        'conf rd
        d = glSeasonCreation.Day
        m = glSeasonCreation.Month
        y = glSeasonCreation.Year
        If bDone = True Then d = d + 7
        bDone = False

        ' The day may pass the month's end by up to a week, so one rollover is enough; for
        ' example, 28 February 2001 plus 7 gives 35, above 28, so it becomes 7 March.
        Select Case m
            Case 2
                mxd = 28
                ' February has 29 days only in leap years (not 1800 or 1900, but 2000).
                If y Mod 4 = 0 And (y Mod 100 <> 0 Or y Mod 400 = 0) Then
                    mxd = 29
                End If
            Case 4, 6, 9, 11
                mxd = 30
            Case Else
                mxd = 31
        End Select
        If d > mxd Then
            d = d - mxd
            m = m + 1
            ' Rolling past December moves to January of the next year.
            If m = 13 Then
                m = 1
                y = y + 1
            End If
        End If

        For s3 = 17 To 24
            glScheduleDB(s3).Day = d
            glScheduleDB(s3).Month = m
            glScheduleDB(s3).Year = y

            glScheduleDB(s3).Weather.Cloud = -99
        Next

        'check if theres at least 1 bye
        For tm = 33 To 48
            ' Slots 33 to 48, twice the 8 second-round games, decide the next gap.
            If Val(Mid(glSeasonOpt.Playoff_TeamsOriginal, (1 + ((tm - 1) * 3)), 3)) > 0 Then
                bDone = True
                bRD = True
            End If
        Next
        'conf champ

        If bRD = True Then bDone = True
        ' Once any earlier round held teams, bRD stays True, so every later round is a week after
        ' the one before.
        If bDone = True Then d = d + 7
        bDone = False

        Select Case m
            Case 2
                mxd = 28
                If y Mod 4 = 0 And (y Mod 100 <> 0 Or y Mod 400 = 0) Then
                    mxd = 29
                End If
            Case 4, 6, 9, 11
                mxd = 30
            Case Else
                mxd = 31
        End Select
        If d > mxd Then
            d = d - mxd
            m = m + 1
            If m = 13 Then
                m = 1
                y = y + 1
            End If
        End If
        For s3 = 25 To 28
            glScheduleDB(s3).Day = d
            glScheduleDB(s3).Month = m
            glScheduleDB(s3).Year = y

            glScheduleDB(s3).Weather.Cloud = -99
        Next

        'check if theres at least 1 bye
        For tm = 49 To 56
            ' Slots 49 to 56 cover the four games of the third round.
            If Val(Mid(glSeasonOpt.Playoff_TeamsOriginal, (1 + ((tm - 1) * 3)), 3)) > 0 Then
                bDone = True
                bRD = True
            End If
        Next

        'conf champ

        If bRD = True Then bDone = True
        If bDone = True Then d = d + 7
        bDone = False


        Select Case m
            Case 2
                mxd = 28
                If y Mod 4 = 0 And (y Mod 100 <> 0 Or y Mod 400 = 0) Then
                    mxd = 29
                End If
            Case 4, 6, 9, 11
                mxd = 30
            Case Else
                mxd = 31
        End Select
        If d > mxd Then
            d = d - mxd
            m = m + 1
            If m = 13 Then
                m = 1
                y = y + 1
            End If
        End If
        For s3 = 29 To 30
            glScheduleDB(s3).Day = d
            glScheduleDB(s3).Month = m
            glScheduleDB(s3).Year = y

            glScheduleDB(s3).Weather.Cloud = -99
        Next

        'check if theres at least 1 bye
        For tm = 57 To 60
            ' Slots 57 to 60 cover the two games before the final.
            If Val(Mid(glSeasonOpt.Playoff_TeamsOriginal, (1 + ((tm - 1) * 3)), 3)) > 0 Then
                bDone = True
                bRD = True
            End If
        Next

        If bRD = True Then bDone = True
        If bDone = True Then
            d = d + 7
        End If
        bDone = False

        ' A bye week adds a further 7 days before the final only, and both additions are applied
        ' before the single month rollover check below.
        If glSeasonOpt.ByeWeek = True Then
            d = d + 7
        End If
        Select Case m
            Case 2
                mxd = 28
                If y Mod 4 = 0 And (y Mod 100 <> 0 Or y Mod 400 = 0) Then
                    mxd = 29
                End If
            Case 4, 6, 9, 11
                mxd = 30
            Case Else
                mxd = 31
        End Select
        If d > mxd Then
            d = d - mxd
            m = m + 1
            If m = 13 Then
                m = 1
                y = y + 1
            End If
        End If

        ' The final is the only game in its round, so this loop runs once.
        For s3 = 31 To 31
            glScheduleDB(s3).Day = d
            glScheduleDB(s3).Month = m
            glScheduleDB(s3).Year = y

            glScheduleDB(s3).Weather.Cloud = -99
        Next

    End Sub
End Module
