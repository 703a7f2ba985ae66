' Sets up and builds new seasons in two stages. CreateSeason(iW) records the chosen format, resets
' the shared global lists through ClearSeason, lays out conferences, divisions and team slots on
' glSeasonCreation, and opens the matching setup screen. In Edit mode it first reads a template
' season's files. The parameterless CreateSeason later reads those slots back to build the season:
' options, folders, teams and players, a schedule from SetCreateSchedule, the ID and reset passes,
' then the save, while a progress window shows each stage. Most lists keep a blank entry at index
' 0, so Count - 1 is the number of real entries.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Create_Season
#Region "Global Variables"
    ''' <summary>
    ''' Progress window for the build stage; CreateSeason() replaces it with a new instance on each
    ''' run and closes it once saving is done.
    ''' </summary>
    Dim msg As New w_message
#End Region
    ''' <summary>
    ''' Stage one: iW picks the format named in the Case labels, and each branch fills
    ''' glSeasonCreation and the conference and division lists before opening a setup screen. In
    ''' Edit mode the branches read files from the template season folder named by Template.
    ''' </summary>
    Sub CreateSeason(iW As Integer)
        ' Type is kept so the parameterless CreateSeason and SetCreateSchedule can branch on the
        ' same format later.
        glSeasonCreation.Type = iW
        Select Case iW
            ' Formats 6, 8 and 10 set HR, which makes SetCreateSchedule add a second pass with
            ' sides swapped for divisions of fewer than 11 teams.
            Case 6, 8, 10
                glSeasonCreation.HR = True
        End Select
        Select Case iW
            Case 0 'Free Format 5 yrs
                Create_Display_FreeFormat.ShowFreeFormat(True)
            Case 1 'Free Format 1 yr
                Create_Display_FreeFormat.ShowFreeFormat(False)
            Case 2 'Team Round Robin
                ClearSeason()
                ' 21 slots: slot 1 is the featured team and slots 2 to 21 are its opponents, each
                ' filled opponent slot giving one game when CreateSeason builds the schedule.
                glSeasonCreation.NoTeams = 21
                glConfDB.Add(New c_ConfDB)
                glConfDB(glConfDB.Count - 1).Name = "Single Team Season"
                glConfDB(glConfDB.Count - 1).sName = "ST"
                glDivDB.Add(New c_DivDB)
                ' After ClearSeason the division list holds only its blank entry, so after this
                ' Add Count - 1 is 1 and the name is Division 1; the conference added above is
                ' also index 1, matching Conf = 1.
                glDivDB(glDivDB.Count - 1).Name = "Division " & Format(glDivDB.Count - 1)
                glDivDB(glDivDB.Count - 1).sName = "Div " & Format(glDivDB.Count - 1)
                glDivDB(glDivDB.Count - 1).Conf = 1
                For iA = 1 To 21
                    glSeasonCreation.TeamConf(iA) = 1
                    glSeasonCreation.TeamDiv(iA) = 1
                Next
                ' TeamNo(conf, n) holds the team count of the nth division within a conference;
                ' here all 21 slots sit in conference 1, division 1.
                glSeasonCreation.TeamNo(1, 1) = 21
                ' Edit mode loads the template's schedule and teams so the setup screen opens with
                ' the earlier choices filled in.
                If glSeasonCreation.Edit = True Then
                    Dim sF = glUserPath & fSeasonDir() & "\" & glSeasonCreation.Template
                    LSBinary(glScheduleDB, sF & "\schedule.s10", True)
                    LSBinary(glTeamDB, sF & "\team.s10", True)
                    ' Each loaded team keeps its own index as TeamID and the template name as its
                    ' year, so CreateSeason reloads the same teams.
                    For iA = 1 To glTeamDB.Count - 1
                        glSeasonCreation.TeamID(iA) = iA
                        glSeasonCreation.TeamYear(iA) = glSeasonCreation.Template
                    Next
                    ' Game iA's flags are stored at index iA, which CreateSeason reads back as the
                    ' flags of opponent slot iA + 1. Neutral games keep their stadium; otherwise
                    ' Home is set when team 1 sits in t(1), the side whose stadium a non-neutral
                    ' game uses.
                    For iA = 1 To glScheduleDB.Count - 1
                        If glScheduleDB(iA).Neutral = True Then
                            glSeasonCreation.Neutral(iA) = True
                            glSeasonCreation.Stadium(iA) = glScheduleDB(iA).Stadium
                        Else
                            If glScheduleDB(iA).t(1) = 1 Then glSeasonCreation.Home(iA) = True
                        End If
                    Next
                End If
                ShowSeasonCreation()
            Case 4 'Division
                ClearSeason()
                ' 62 slots for a playoff bracket; this branch opens ShowPlayoffCreation rather
                ' than the season screen.
                glSeasonCreation.NoTeams = 62
                glConfDB.Add(New c_ConfDB)
                glConfDB(glConfDB.Count - 1).Name = "Playoff"
                glConfDB(glConfDB.Count - 1).sName = "Pl"
                glDivDB.Add(New c_DivDB)
                glDivDB(glDivDB.Count - 1).Name = "Division " & Format(glDivDB.Count - 1)
                glDivDB(glDivDB.Count - 1).sName = "Div " & Format(glDivDB.Count - 1)
                glDivDB(glDivDB.Count - 1).Conf = 1
                ' The template options loaded here supply Playoff_TeamsOriginal, which decides
                ' below which slots receive a team.
                If glSeasonCreation.Edit = True Then
                    Dim sF = glUserPath & fSeasonDir() & "\" & glSeasonCreation.Template
                    LSBinary(glTeamDB, sF & "\team.s10", True)
                    LSBinary(glSeasonOpt, sF & "\options.s10", True)
                End If
                Dim [iF] As Integer
                Dim iG As Integer
                For iA = 1 To 62
                    glSeasonCreation.TeamConf(iA) = 1
                    glSeasonCreation.TeamDiv(iA) = 1
                    If glSeasonCreation.Edit = True Then
                        ' Playoff_TeamsOriginal is read as three-character fields, one per slot,
                        ' so slot 3 reads characters 7 to 9. A field above zero marks a filled
                        ' slot, and filled slots take the loaded teams in order through iG: the
                        ' third filled slot gets team 3 whatever its slot number.
                        [iF] = Val(Mid(glSeasonOpt.Playoff_TeamsOriginal, 1 + ((iA - 1) * 3), 3))
                        If [iF] > 0 Then
                            iG += 1
                            glSeasonCreation.TeamID(iA) = iG
                            glSeasonCreation.Seeds(iA) = glTeamDB(iG).Seed
                            ' A single positive seed turns seeding on for the whole bracket.
                            If glTeamDB(iG).Seed > 0 Then glSeasonCreation.Seeding = True
                            glSeasonCreation.TeamYear(iA) = glSeasonCreation.Template
                        End If
                    End If
                Next
                ShowPlayoffCreation()
            Case 12 'Head to Head
                ClearSeason()
                ' Two slots only; HTHGames and HTHHome set below drive the game list that
                ' SetCreateSchedule builds for this format.
                glSeasonCreation.NoTeams = 2
                glConfDB.Add(New c_ConfDB)
                glConfDB(glConfDB.Count - 1).Name = "Head to Head"
                glConfDB(glConfDB.Count - 1).sName = "HTH"
                glDivDB.Add(New c_DivDB)
                glDivDB(glDivDB.Count - 1).Name = "Division " & Format(glDivDB.Count - 1)
                glDivDB(glDivDB.Count - 1).sName = "Div " & Format(glDivDB.Count - 1)
                glDivDB(glDivDB.Count - 1).Conf = 1
                For iA = 1 To 2
                    glSeasonCreation.TeamConf(iA) = 1
                    glSeasonCreation.TeamDiv(iA) = 1
                Next
                glSeasonCreation.TeamNo(1, 1) = 2
                If glSeasonCreation.Edit = True Then
                    Dim sF = glUserPath & fSeasonDir() & "\" & glSeasonCreation.Template
                    LSBinary(glScheduleDB, sF & "\schedule.s10", True)
                    glSeasonCreation.TeamID(1) = 1
                    glSeasonCreation.TeamID(2) = 2
                    glSeasonCreation.TeamYear(1) = glSeasonCreation.Template
                    glSeasonCreation.TeamYear(2) = glSeasonCreation.Template
                    ' The blank schedule entry at index 0 is not counted, so a template with 8
                    ' games gives HTHGames 8.
                    glSeasonCreation.HTHGames = glScheduleDB.Count - 1
                    ' True when the first two games have the same team in t(0), meaning the
                    ' template did not alternate sides; SetCreateSchedule then gives every game
                    ' the same sides.
                    glSeasonCreation.HTHHome = glScheduleDB(1).t(0) = glScheduleDB(2).t(0)
                End If
                ShowSeasonCreation()
            Case 3 'Tourney
                ' The draw screen runs first: a MessageReturn of 0 goes on with setup, and any
                ' other value abandons creation, clears the global year and calls BrightScreen.
                ShowTourneyDraw()
                If glGlobal.MessageReturn = 0 Then
                    ClearSeason()
                    ' Up to 128 slots; CreateSeason turns only slots that have a TeamID into
                    ' teams, numbered in slot order.
                    glSeasonCreation.NoTeams = 128
                    glConfDB.Add(New c_ConfDB)
                    glConfDB(glConfDB.Count - 1).Name = "Tournament"
                    glConfDB(glConfDB.Count - 1).sName = "Tn"
                    glDivDB.Add(New c_DivDB)
                    glDivDB(glDivDB.Count - 1).Name = "Division " & Format(glDivDB.Count - 1)
                    glDivDB(glDivDB.Count - 1).sName = "Div " & Format(glDivDB.Count - 1)
                    glDivDB(glDivDB.Count - 1).Conf = 1
                    For iA = 1 To 128
                        glSeasonCreation.TeamConf(iA) = 1
                        glSeasonCreation.TeamDiv(iA) = 1
                    Next
                    glSeasonCreation.TeamNo(1, 1) = 128
                    If glSeasonCreation.Edit = True Then
                        Dim sF = glUserPath & fSeasonDir() & "\" & glSeasonCreation.Template
                        LSBinary(glTeamDB, sF & "\team.s10", True)
                        For iA = 1 To glTeamDB.Count - 1
                            glSeasonCreation.TeamID(iA) = iA
                            glSeasonCreation.TeamYear(iA) = glSeasonCreation.Template
                        Next
                    End If
                    If glSeasonCreation.Edit = True Then
                        Dim sF = glUserPath & fSeasonDir() & "\" & glSeasonCreation.Template
                        LSBinary(glTeamDB, sF & "\Team.s10", True)
                        For iA = 1 To glTeamDB.Count - 1
                            glSeasonCreation.TeamID(iA) = iA
                            glSeasonCreation.TeamYear(iA) = glSeasonCreation.Template
                        Next
                    End If
                    ShowSeasonCreation()
                Else
                    glGlobal.Year = ""
                    BrightScreen()
                End If
            Case 5 To 10 'World Cups
                ClearSeason()
                ' World Cup formats: 5 and 6 use 8 teams in 2 groups, 7 and 8 use 16 in 4 groups,
                ' and 9 and 10 use 32 in 8 groups across two conferences. Slots run group by
                ' group, four to a group.
                glConfDB.Add(New c_ConfDB)
                glConfDB(glConfDB.Count - 1).Name = "World Cup "
                glConfDB(glConfDB.Count - 1).sName = "WC"
                Select Case iW
                    Case 5, 6
                        glSeasonCreation.NoTeams = 8
                        For iA = 1 To 2
                            glDivDB.Add(New c_DivDB)
                            glDivDB(glDivDB.Count - 1).Name = "Division " & Format(glDivDB.Count - 1)
                            glDivDB(glDivDB.Count - 1).sName = "Div " & Format(glDivDB.Count - 1)
                            glDivDB(glDivDB.Count - 1).Conf = 1
                            For [iF] = 1 To 4
                                ' Slot = iF + (iA - 1) * 4, so group 2 holds slots 5 to 8.
                                glSeasonCreation.TeamConf([iF] + ((iA - 1) * 4)) = 1
                                glSeasonCreation.TeamDiv([iF] + ((iA - 1) * 4)) = iA
                            Next
                        Next
                        glSeasonCreation.TeamNo(1, 1) = 4
                        glSeasonCreation.TeamNo(1, 2) = 4
                    Case 7, 8
                        glSeasonCreation.NoTeams = 16
                        For iA = 1 To 4
                            glDivDB.Add(New c_DivDB)
                            glDivDB(glDivDB.Count - 1).Name = "Division " & Format(glDivDB.Count - 1)
                            glDivDB(glDivDB.Count - 1).sName = "Div " & Format(glDivDB.Count - 1)
                            glDivDB(glDivDB.Count - 1).Conf = 1
                            For [iF] = 1 To 4
                                glSeasonCreation.TeamConf([iF] + ((iA - 1) * 4)) = 1
                                glSeasonCreation.TeamDiv([iF] + ((iA - 1) * 4)) = iA
                            Next
                        Next
                        glSeasonCreation.TeamNo(1, 1) = 4
                        glSeasonCreation.TeamNo(1, 2) = 4
                        glSeasonCreation.TeamNo(1, 3) = 4
                        glSeasonCreation.TeamNo(1, 4) = 4
                    Case 9, 10
                        glSeasonCreation.NoTeams = 32
                        ' A second conference at index 2 holds groups 5 to 8.
                        glConfDB.Add(New c_ConfDB)
                        glConfDB(glConfDB.Count - 1).Name = "World Cup 1"
                        glConfDB(glConfDB.Count - 1).sName = "WC1"
                        For iA = 1 To 4
                            glDivDB.Add(New c_DivDB)
                            glDivDB(glDivDB.Count - 1).Name = "Division " & Format(glDivDB.Count - 1)
                            glDivDB(glDivDB.Count - 1).sName = "Div " & Format(glDivDB.Count - 1)
                            glDivDB(glDivDB.Count - 1).Conf = 1
                            For [iF] = 1 To 4
                                glSeasonCreation.TeamConf([iF] + ((iA - 1) * 4)) = 1
                                glSeasonCreation.TeamDiv([iF] + ((iA - 1) * 4)) = iA
                            Next
                        Next
                        For iA = 5 To 8
                            glDivDB.Add(New c_DivDB)
                            glDivDB(glDivDB.Count - 1).Name = "Division " & Format(glDivDB.Count - 1)
                            glDivDB(glDivDB.Count - 1).sName = "Div " & Format(glDivDB.Count - 1)
                            glDivDB(glDivDB.Count - 1).Conf = 2
                            For [iF] = 1 To 4
                                ' Group 5 covers slots 17 to 20. TeamNo below uses each group's
                                ' position within conference 2 (1 to 4), not its overall division
                                ' number.
                                glSeasonCreation.TeamConf([iF] + ((iA - 1) * 4)) = 2
                                glSeasonCreation.TeamDiv([iF] + ((iA - 1) * 4)) = iA
                            Next
                        Next
                        glSeasonCreation.TeamNo(1, 1) = 4
                        glSeasonCreation.TeamNo(1, 2) = 4
                        glSeasonCreation.TeamNo(1, 3) = 4
                        glSeasonCreation.TeamNo(1, 4) = 4
                        glSeasonCreation.TeamNo(2, 1) = 4
                        glSeasonCreation.TeamNo(2, 2) = 4
                        glSeasonCreation.TeamNo(2, 3) = 4
                        glSeasonCreation.TeamNo(2, 4) = 4
                End Select
                ShowSeasonCreation()
            Case 11 'Free Agent Year
                ' Free Agent Year loads every file of the template season, not only teams, so the
                ' new season starts from its conferences, divisions, schedule and options.
                If glSeasonCreation.Edit = True Then Create_FA.SetFreeAgents()
                glGlobal.Year = glSeasonCreation.Template
                Dim sF = glUserPath & fSeasonDir() & "\" & glGlobal.Year
                ' Of the rules read from XML only BaseYear is kept; the parameterless CreateSeason
                ' resets the rules and rebuilds the options from that year.
                DeSerializexml(glSeasonRules, sF & "\rules.xml")
                glSeasonCreation.BaseYear = glSeasonRules.BaseYear
                LSBinary(glTeamDB, sF & "\team.s10", True)
                LSBinary(glDivDB, sF & "\div.s10", True)
                LSBinary(glConfDB, sF & "\conf.s10", True)
                LSBinary(glScheduleDB, sF & "\schedule.s10", True)
                LSBinary(glSeasonOpt, sF & "\options.s10", True)
                ' When the template has any games, the first game's date becomes the default start
                ' date.
                If glScheduleDB.Count - 1 > 0 Then
                    glSeasonCreation.Day = glScheduleDB(1).Day
                    glSeasonCreation.Month = glScheduleDB(1).Month
                    glSeasonCreation.Year = glScheduleDB(1).Year
                End If
                ' NoSeasonteams keeps the full team count while NoTeams may shrink to FreeTeams;
                ' in college Edit mode CreateSeason adds the teams past FreeTeams back as extra
                ' teams.
                glSeasonCreation.NoSeasonteams = glTeamDB.Count - 1
                glSeasonCreation.NoTeams = glTeamDB.Count - 1
                ' Outside Edit mode FreeTeams comes from the template options; in Edit mode it
                ' keeps whatever value glSeasonCreation already holds.
                If glSeasonCreation.Edit = False Then
                    glSeasonCreation.FreeTeams = glSeasonOpt.FreeTeams
                    If glSeasonCreation.FreeTeams > 0 Then glSeasonCreation.NoTeams = glSeasonCreation.FreeTeams
                End If
                If glSeasonCreation.Edit And glSeasonCreation.FreeTeams > 0 Then glSeasonCreation.NoTeams = glSeasonCreation.FreeTeams
                ' Rebuilds the slot layout from the loaded teams. iC counts the divisions met so
                ' far that belong to conference iA, so TeamNo(iA, iC) counts teams by the
                ' division's position within its conference. Example: with divisions 1 and 2 in
                ' conference 1 and division 3 in conference 2, a team in division 3 adds to
                ' TeamNo(2, 1). Index 0 of both lists is part of the scan.
                For iA = 0 To glConfDB.Count - 1
                    Dim iC As Integer = 0
                    For iB = 0 To glDivDB.Count - 1
                        If glDivDB(iB).Conf = iA Then iC += 1
                        For iG = 1 To glTeamDB.Count - 1
                            If glTeamDB(iG).Conf = iA Then
                                If glTeamDB(iG).Div = iB Then
                                    glSeasonCreation.TeamConf(iG) = iA
                                    glSeasonCreation.TeamDiv(iG) = iB
                                    glSeasonCreation.TeamNo(iA, iC) += 1
                                    If glSeasonCreation.Edit = True Then
                                        glSeasonCreation.TeamID(iG) = iG
                                        glSeasonCreation.TeamYear(iG) = glSeasonCreation.Template
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                ShowSeasonCreation()
        End Select
    End Sub

    ''' <summary>
    ''' Swaps in new rules and option objects and empties the shared lists, leaving one blank entry
    ''' at index 0 in the player, defensive, team, conference and division lists. Both schedule
    ''' lists stay empty; CreateSeason adds their blank entry when it builds.
    ''' </summary>
    Sub ClearSeason()
#Region "Create Blank Database"
        glSeasonRules = New c_SeasonRulesDB
        glSeasonOpt = New c_SeasonOptionsDB
        glGlobalOpt = New c_GlobalOptionsDB
        glPlayersDB.Clear()
        glPlayersDB.Add(New c_PlayersDB)
        glDefDB.Clear()
        glDefDB.Add(New c_PlayersDefDB)
        glTeamDB.Clear()
        glTeamDB.Add(New c_TeamDB)
        glTeamDB(glTeamDB.Count - 1).PlayCalling = New c_PlayCalling
        glScheduleDB.Clear()
        glScheduleNos.Clear()
        glConfDB.Clear()
        glConfDB.Add(New c_ConfDB)
        glDivDB.Clear()
        glDivDB.Add(New c_DivDB)
#End Region
    End Sub

    ''' <summary>
    ''' Stage two, run after setup: builds and saves the season described by glSeasonCreation. The
    ''' steps run in a fixed order because each one reads what the step before it left in the global
    ''' lists and options.
    ''' </summary>
    Sub CreateSeason()
#Region "Create Blank Database"
        ' The global year, and so the season folder, is named after the creation name.
        glGlobal.Year = glSeasonCreation.Name
        glSeasonRules = New c_SeasonRulesDB
        glSeasonOpt = New c_SeasonOptionsDB
#End Region
#Region "Get Year Settings"
        glSeasonRules.BaseYear = glSeasonCreation.BaseYear
        ' Year defaults are applied first, so for Free Agent Year or Edit the template options
        ' loaded next take their place.
        OptionsFromYearSet()
        If glSeasonCreation.Type = 11 Or glSeasonCreation.Edit = True Then LSBinary(glSeasonOpt, glUserPath & fSeasonDir() & "\" & glSeasonCreation.Template & "\options.s10", True)
#End Region
#Region "Playoff Settings"
        Select Case glSeasonCreation.Type
            Case 3
                ' Tournaments ask for the final's stadium at this point and store it as
                ' Playoff_Stadium.
                ShowPlayoffStadium()
                glSeasonOpt.Playoff_Stadium = glSeasonCreation.ChampStadium
        End Select
#End Region
#Region "World Cup Settings"
        Select Case glSeasonCreation.Type
            Case 5, 6
                ' World Cup sizes store a negative Playoff_Stadium; any negative value later
                ' selects the other glTBDiv layout.
                glSeasonOpt.Playoff_Stadium = -80
            Case 7, 8
                glSeasonOpt.Playoff_Stadium = -160
            Case 9, 10
                glSeasonOpt.Playoff_Stadium = -320
        End Select
#End Region
#Region "Set Interface"
        ' Each run creates a new progress window: a rounded border around a grid with a title row
        ' and two text rows. It is one third of the season window wide and 5.5 row units high,
        ' where a row unit is 1/30 of the season window height.
        msg = New w_message
        With msg
            Dim gRd As New Grid
            .bdr_message.Child = gRd
            SetMsgFormat(msg)
            .bdr_message.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
            .AllowsTransparency = True
            .Background = New SolidColorBrush(Colors.Transparent)
            .bdr_message.CornerRadius = New CornerRadius(GetThickness(30), GetThickness(30), GetThickness(10), GetThickness(10))
            .bdr_message.Background = GetSkinBrushTB()
            SetGrid(gRd, 4, 1, glSeasonW.ActualHeight / 30, "11")
            .HorizontalAlignment = Windows.HorizontalAlignment.Center
            .Width = (glSeasonW.ActualWidth / 3)
            .Height = ((glSeasonW.ActualHeight / 30) * 5.5)
            For iA = 0 To 4
                Dim rw As New RowDefinition
                gRd.RowDefinitions.Add(rw)
            Next
            AddGridTB(gRd, "Season Creation", New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gRd, "", glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            AddGridTB(gRd, "", glGlobal.fBrush, 2, 0, "CI", 16, 1, 1, "", "", 0, 0, 0)
            ' The last child in the grid after the calls above becomes the progress line. Each
            ' later stage writes its text there and refreshes it.
            glGlobal.V9Msg = gRd.Children(gRd.Children.Count - 1)
            .Owner = glSeasonW
            .SizeToContent = SizeToContent.Height
            ' DimScreen here pairs with the BrightScreen call at the end of the method.
            DimScreen()
            .Show()
        End With
        glGlobal.V9Msg.Text = "Creating"
        glGlobal.V9Msg.Refresh()
#End Region
#Region "Create Season"
        ' Create Season
        glSeasonOpt.Day = glSeasonCreation.Day
        ' The round-robin schedule below dates its first game from these option values.
        glSeasonOpt.Month = glSeasonCreation.Month
        glSeasonOpt.Year = glSeasonCreation.Year
        'Create season
        If glSeasonCreation.Type = 3 Then
            ' Tournaments always use playoff games with overtime and carry over the draw chosen on
            ' the draw screen.
            glSeasonOpt.Playoff = True
            glSeasonRules.OT = True
            glSeasonOpt.Tourney = True
            glSeasonOpt.Draw = glSeasonCreation.Draw
        End If
        If glSeasonCreation.Type = 12 Then
            glSeasonOpt.HTH = True
        End If
        glGlobalOpt.SATLineGames = 20
        LoadGlobalOptions()
        ' A season folder with the same name is deleted first unless editing; the folder and its
        ' Boxscore, SaveGame and Stats subfolders are then created.
        If Directory.Exists(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year) And glSeasonCreation.Edit = False Then DeleteSeason(glGlobal.Year)
        CreateDir(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year)
        CreateDir(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Boxscore")
        CreateDir(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\SaveGame")
        CreateDir(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Stats")
#End Region
#Region "Load Season, Team and Schedule"
        ' Lists are emptied again with their blank index 0 entries, schedule lists included, so
        ' appended teams and games start at index 1.
        glPlayersDB.Clear()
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
        ' In Edit mode a Free Agent Year builds its free agents before any team is added.
        If glSeasonCreation.Edit = True And glSeasonCreation.Type = 11 Then Create_FA.CreateFreeAgents()
        If glSeasonCreation.Type = 2 Then
            ' Round robin: iTm maps each slot to a team index; the array runs 0 to 21 so slots 1
            ' to 21 fit, and 0 means no team yet.
            Dim iTm(21) As Integer
            ' Only the featured team counts as a free team in this format; the FreeTeams
            ' assignment after the build skips type 2.
            glSeasonOpt.FreeTeams = 1
            ' Slot 1 always becomes team 1. When fTeamFile returns False, the team and its players
            ' come from the slot's year and numeric ID; otherwise the file-based calls take the ID
            ' itself.
            If fTeamFile(glSeasonCreation.TeamID(1)) = False Then
                AddTeam(glSeasonCreation.TeamYear(1), Val(glSeasonCreation.TeamID(1)))
            Else
                AddTeamFile(glSeasonCreation.TeamID(1))
            End If
            ' Each add appends one team, so slot 1's team sits at index 1.
            glTeamDB(1).id = 1
            glTeamDB(1).Conf = glSeasonCreation.TeamConf(1)
            glTeamDB(1).Div = glSeasonCreation.TeamDiv(1)
            If fTeamFile(glSeasonCreation.TeamID(1)) = False Then
                AddTeamPlayers(glSeasonCreation.TeamYear(1), Val(glSeasonCreation.TeamID(1)), 1, False)
            Else
                AddTeamFilePlayers(glSeasonCreation.TeamID(1), 1, False)
            End If
            Dim iI = 1
            ' Blank slots are skipped. Opponents are compared from slot 2 on, and one with the
            ' same ID and year as an earlier opponent reuses that index: if slots 3 and 5 pick the
            ' same team, iTm(5) = iTm(3), so it is added once but still played twice.
            For iA = 2 To glSeasonCreation.NoTeams
                If glSeasonCreation.TeamID(iA) <> "" Then
                    glGlobal.V9Msg.Text = "Adding Teams"
                    For iB = 2 To iA - 1
                        If glSeasonCreation.TeamID(iA) = glSeasonCreation.TeamID(iB) Then
                            If glSeasonCreation.TeamYear(iA) = glSeasonCreation.TeamYear(iB) Then
                                iTm(iA) = iTm(iB)
                                Exit For
                            End If
                        End If
                    Next
                    ' A new team takes the next index after the last one added, starting at 2.
                    If iTm(iA) = 0 Then
                        iI += 1
                        iTm(iA) = iI
                        If fTeamFile(glSeasonCreation.TeamID(iA)) = False Then
                            AddTeam(glSeasonCreation.TeamYear(iA), Val(glSeasonCreation.TeamID(iA)))
                        Else
                            AddTeamFile(glSeasonCreation.TeamID(iA))
                        End If
                        glTeamDB(iI).id = iI
                        glTeamDB(iI).Conf = glSeasonCreation.TeamConf(iA)
                        glTeamDB(iI).Div = glSeasonCreation.TeamDiv(iA)
                        If fTeamFile(glSeasonCreation.TeamID(iA)) = False Then
                            AddTeamPlayers(glSeasonCreation.TeamYear(iA), Val(glSeasonCreation.TeamID(iA)), iI, False)
                        Else
                            AddTeamFilePlayers(glSeasonCreation.TeamID(iA), iI, False)
                        End If
                    End If
                End If
            Next
            ' One game per filled opponent slot, in slot order. Week equals the game's index in
            ' the list, so the nth game falls in week n.
            For iA = 2 To 21
                If iTm(iA) > 0 Then
                    glScheduleDB.Add(New c_ScheduleDB)
                    glScheduleNos.Add(glScheduleDB.Count - 1)
                    With glScheduleDB(glScheduleDB.Count - 1)
                        .Week = glScheduleDB.Count - 1
                        ' Week 1 takes the option date; each later week adds seven days to the
                        ' previous game's date.
                        If .Week = 1 Then
                            .Day = glSeasonOpt.Day
                            .Month = glSeasonOpt.Month
                            .Year = glSeasonOpt.Year
                        Else
                            .Month = glScheduleDB(glScheduleDB.Count - 2).Month
                            .Year = glScheduleDB(glScheduleDB.Count - 2).Year
                            ' February has 29 days only in leap years. For example, 28 Sep + 7 = 35,
                            ' which exceeds 30, so the date becomes 5 Oct.
                            .Day = glScheduleDB(glScheduleDB.Count - 2).Day + 7
                            Dim iThurs As Integer = 0
                            Select Case .Month
                                Case 2
                                    iThurs = 28
                                    ' Leap test: divisible by 4 and not by 100, unless also
                                    ' divisible by 400, so a century year not divisible by 400
                                    ' keeps 28 days.
                                    If .Year Mod 4 = 0 And (.Year Mod 100 <> 0 Or .Year Mod 400 = 0) Then iThurs = 29
                                Case 4, 6, 9, 11
                                    iThurs = 30
                                Case Else
                                    iThurs = 31
                            End Select
                            If .Day > iThurs Then
                                .Month += 1
                                ' At year end, 25 Dec + 7 gives 32, above 31, so the month becomes
                                ' 13 and then January of the next year, day 1.
                                If .Month = 13 Then
                                    .Month = 1
                                    .Year += 1
                                End If
                                .Day -= iThurs
                            End If
                        End If

                        ' Home and Neutral are read at iA - 1, matching how the Edit load stored
                        ' game n's flags at index n. Team 1 takes t(1) when it hosts or the game
                        ' is neutral.
                        If glSeasonCreation.Home(iA - 1) = True Or glSeasonCreation.Neutral(iA - 1) = True Then
                            .t(1) = 1
                            .t(0) = iTm(iA)
                        Else
                            .t(0) = 1
                            .t(1) = iTm(iA)
                        End If
                        .Neutral = glSeasonCreation.Neutral(iA - 1)
                        ' Neutral games keep the stadium chosen during setup; other games use the
                        ' t(1) team's stadium.
                        If .Neutral Then
                            .Stadium = glSeasonCreation.Stadium(iA - 1)
                        Else
                            .Stadium = glTeamDB(.t(1)).Stadium
                        End If
                    End With
                End If
            Next
        Else
            If glSeasonCreation.Type = 3 Then 'Tourney
                ' Tournament: only filled slots become teams, numbered 1, 2, 3 in slot order, so
                ' gaps in the draw close up.
                Dim iTm As Integer = 0
                For iA = 1 To glSeasonCreation.NoTeams
                    If glSeasonCreation.TeamID(iA) <> "" Then
                        glGlobal.V9Msg.Text = "Adding Teams"
                        iTm += 1
                        If fTeamFile(glSeasonCreation.TeamID(iA)) = False Then
                            AddTeam(glSeasonCreation.TeamYear(iA), Val(glSeasonCreation.TeamID(iA)))
                        Else
                            AddTeamFile(glSeasonCreation.TeamID(iA))
                        End If
                        glTeamDB(iTm).id = iTm
                        glTeamDB(iTm).Conf = glSeasonCreation.TeamConf(iA)
                        glTeamDB(iTm).Div = glSeasonCreation.TeamDiv(iA)
                        If fTeamFile(glSeasonCreation.TeamID(iA)) = False Then
                            AddTeamPlayers(glSeasonCreation.TeamYear(iA), Val(glSeasonCreation.TeamID(iA)), iTm, False)
                        Else
                            AddTeamFilePlayers(glSeasonCreation.TeamID(iA), iTm, False)
                        End If
                    End If
                Next
            Else
                ' All other formats add every slot from 1 to NoTeams without a blank check.
                ' Because each add appends one team, slot iA becomes team iA.
                For iA = 1 To glSeasonCreation.NoTeams
                    glGlobal.V9Msg.Text = "Adding Team " & Format(iA) & " of " & Format(glSeasonCreation.NoTeams)
                    glGlobal.V9Msg.Refresh()
                    If fTeamFile(glSeasonCreation.TeamID(iA)) = False Then
                        AddTeam(glSeasonCreation.TeamYear(iA), Val(glSeasonCreation.TeamID(iA)))
                    Else
                        AddTeamFile(glSeasonCreation.TeamID(iA))
                    End If
                    glTeamDB(iA).id = iA
                    glTeamDB(iA).Conf = glSeasonCreation.TeamConf(iA)
                    glTeamDB(iA).Div = glSeasonCreation.TeamDiv(iA)
                    If fTeamFile(glSeasonCreation.TeamID(iA)) = False Then
                        AddTeamPlayers(glSeasonCreation.TeamYear(iA), Val(glSeasonCreation.TeamID(iA)), iA, False)
                    Else
                        AddTeamFilePlayers(glSeasonCreation.TeamID(iA), iA, False)
                    End If
                Next
                ' College Edit mode re-adds the teams past FreeTeams from the current year,
                ' outside any conference or division (both 0). Example: with FreeTeams 3 and
                ' NoSeasonteams 5, teams 4 and 5 are added as extra team 1 of 2 and 2 of 2.
                If glUserOpt.College = True And glSeasonCreation.Edit = True Then
                    For iA = glSeasonCreation.FreeTeams + 1 To glSeasonCreation.NoSeasonteams
                        glGlobal.V9Msg.Text = "Adding Extra Team " & Format(iA - glSeasonCreation.FreeTeams) & " of " & Format(glSeasonCreation.NoSeasonteams - glSeasonCreation.FreeTeams)
                        glGlobal.V9Msg.Refresh()
                        AddTeam(glGlobal.Year, iA)
                        glTeamDB(iA).id = glTeamDB.Count - 1
                        glTeamDB(iA).Conf = 0
                        glTeamDB(iA).Div = 0
                        AddTeamPlayers(glGlobal.Year, iA, glTeamDB.Count - 1, False)
                    Next
                End If
                ' The schedule reads the stadiums of the teams just added, so it is built only
                ' after them.
                SetCreateSchedule()
            End If
        End If
        ' Every format except round robin counts all teams in the list as free teams, extra
        ' college teams included.
        If glSeasonCreation.Type <> 2 Then glSeasonOpt.FreeTeams = glTeamDB.Count - 1
        ' Regional Divisions
        If glSeasonOpt.Playoff_Stadium < 0 Then
            ' Negative Playoff_Stadium (World Cups) fills glTBDiv with 1, 10 and 11 followed by
            ' zeros; other seasons get 1 to 11 in order and zeros for 12 to 20.
            For iA = 1 To 20
                glTBDiv(iA) = 0
            Next
            glTBDiv(1) = 1
            glTBDiv(2) = 10
            glTBDiv(3) = 11
        Else
            For iA = 1 To 11
                glTBDiv(iA) = iA
            Next
            For iA = 12 To 20
                glTBDiv(iA) = 0
            Next
        End If
#End Region
#Region "World Cup Divisions"
        ' glTBWC is the same for every format: 1 to 10 in order, then zeros for 11 to 20.
        For iA = 1 To 10
            glTBWC(iA) = iA
        Next
        For iA = 11 To 20
            glTBWC(iA) = 0
        Next
#End Region
        glGlobal.V9Msg.Text = "Resetting"
        glGlobal.V9Msg.Refresh()
#Region "Reset ID, Set Weather, Update Options and Rules, Set Schedule, Cap etc"
        ' OldBB is set opposite to BB, so the two always differ when FinishOptions runs.
        glSeasonOpt.OldBB = Not glSeasonOpt.BB
        FinishOptions()
        ' Update Step 2
        ResetUIDFull()
        CrossUID()
        DisplayUID()
        ' CrossSkill is worked out for each defensive entry from index 1 up after the ID passes
        ' above; the blank entry 0 is left alone.
        For iA = 1 To glDefDB.Count - 1
            glDefDB(iA).CrossSkill = CrossSkill(iA, False)
        Next
        ' ResetSeason runs only once teams, schedule and options are all in place.
        ResetSeason(False, False, False, False, False)
#End Region
        glGlobal.V9Msg.Text = "Saving"
        glGlobal.V9Msg.Refresh()
#Region "Save Season, Team and Schedule"
        glSeasonOpt.Day = glSeasonOpt.Day
        ' Saving comes after every reset pass, so the written files hold the final state;
        ' GetSeasons follows the save.
        LoadSaveSeason(False, False)
        GetSeasons()
#End Region
        ' Closes the progress window, switches the view with HideShow(7) and shows the season
        ' tools; BrightScreen matches the earlier DimScreen.
        msg.Close()
        HideShow(7)
        ShowSeasonTools()
        BrightScreen()
    End Sub

    ''' <summary>
    ''' Builds or copies the schedule for the current format. Edit mode copies the template
    ''' schedule; otherwise types 1 and 5 to 10 generate games from glLFSchedule, type 11 copies the
    ''' template and type 12 builds a head-to-head series. Other types get no games from this
    ''' method.
    ''' </summary>
    Sub SetCreateSchedule()
        If glSeasonCreation.Edit = True Then
            Dim sF = glUserPath & fSeasonDir() & "\" & glSeasonCreation.Template
            LSBinary(glScheduleDB, sF & "\schedule.s10", True)
            LSBinary(glScheduleNos, sF & "\schedulenos.s10", True)
            For iA = 1 To glScheduleDB.Count - 1
                ' Stadiums are refreshed from the newly added teams, with the t(1) team's stadium
                ' as the venue.
                glScheduleDB(iA).Stadium = glTeamDB(glScheduleDB(iA).t(1)).Stadium
            Next
        Else
            Select Case glSeasonCreation.Type
                Case 1, 5 To 10
                    Dim iDiv As Integer
                    ' For each division, iL is the first team index in it and iM its team count.
                    ' The offsets below assume the division's teams sit at consecutive indexes
                    ' starting at iL.
                    For iA = 1 To glDivDB.Count - 1
                        Dim iL As Integer = 0
                        Dim iM As Integer = 0
                        For iC = 1 To glTeamDB.Count - 1
                            If glTeamDB(iC).Div = iA Then
                                If iL = 0 Then iL = iC
                                iM += 1
                            End If
                        Next
                        Dim iWk As Integer = 0
                        iDiv = 0
                        ' Scans glLFSchedule rows 0 to 1328. Each row holds size, week, first team
                        ' and second team as comma-separated numbers, and only rows whose size
                        ' equals iM are used. Example: teams 5 to 8 (iL 5, iM 4) and the row
                        ' 4,2,1,3 give a week-2 game with t(0) 5 and t(1) 7.
                        Do
                            Dim sTemp() As String
                            sTemp = Split(glLFSchedule(iDiv), ",")
                            If Val(sTemp(0)) = iM Then
                                glScheduleDB.Add(New c_ScheduleDB)
                                glScheduleNos.Add(glScheduleDB.Count - 1)
                                With glScheduleDB(glScheduleDB.Count - 1)
                                    .Weather.Cloud = -99
                                    .t(0) = Val(sTemp(2)) + iL - 1
                                    .t(1) = Val(sTemp(3)) + iL - 1
                                    .Week = Val(sTemp(1))
                                    .Stadium = glTeamDB(.t(1)).Stadium
                                    ' iWk ends as the week of the last matching row, which becomes
                                    ' the week offset for the return pass.
                                    iWk = .Week
                                End With
                            End If
                            iDiv += 1
                        Loop Until iDiv = 1329
                        ' HR formats with divisions under 11 teams play every pairing again with
                        ' sides swapped. Weeks are shifted by iWk, so with iWk 3 a row for week 1
                        ' becomes week 4.
                        If glSeasonCreation.HR = True And iM < 11 Then
                            iDiv = 0
                            Do
                                Dim sTemp() As String
                                sTemp = Split(glLFSchedule(iDiv), ",")
                                If Val(sTemp(0)) = iM Then
                                    glScheduleDB.Add(New c_ScheduleDB)
                                    glScheduleNos.Add(glScheduleDB.Count - 1)
                                    With glScheduleDB(glScheduleDB.Count - 1)
                                        .Weather.Cloud = -99
                                        .t(0) = Val(sTemp(3)) + iL - 1
                                        .t(1) = Val(sTemp(2)) + iL - 1
                                        .Week = Val(sTemp(1)) + iWk
                                        .Stadium = glTeamDB(.t(1)).Stadium
                                    End With
                                End If
                                iDiv += 1
                            Loop Until iDiv = 1329
                        End If
                    Next
                    ' SetScheduleNumbers runs before dating, and games are dated in the
                    ' glScheduleNos order it leaves.
                    SetScheduleNumbers()
                    ' Date walk: the date moves on seven days each time the week changes,
                    ' including at the first game, so week 1 falls a week after the chosen start.
                    ' Example: a start of 28 Feb in a non-leap year gives 35, above 28, so week 1
                    ' is 7 Mar. Games in the same week share its date.
                    Dim iLwk As Integer = 0
                    Dim iDy As Integer = glSeasonCreation.Day
                    Dim iMnth As Integer = glSeasonCreation.Month
                    Dim iYr As Integer = glSeasonCreation.Year
                    Dim iNoDays As Integer = 0
                    For iA = 1 To glScheduleDB.Count - 1
                        With glScheduleDB(glScheduleNos(iA))
                            If iLwk <> .Week Then
                                iDy += 7
                                Select Case iMnth
                                    Case 2
                                        iNoDays = 28
                                        If iYr Mod 4 = 0 And (iYr Mod 100 <> 0 Or iYr Mod 400 = 0) Then iNoDays = 29
                                    Case 4, 6, 9, 11
                                        iNoDays = 30
                                    Case Else
                                        iNoDays = 31
                                End Select
                                If iDy > iNoDays Then
                                    iDy -= iNoDays
                                    iMnth += 1
                                    If iMnth = 13 Then
                                        iMnth = 1
                                        iYr += 1
                                    End If
                                End If
                                iLwk = .Week
                            End If
                            .Day = iDy
                            .Month = iMnth
                            .Year = iYr
                        End With
                    Next
                Case 11
                    Dim sF = glUserPath & fSeasonDir() & "\" & glSeasonCreation.Template
                    LSBinary(glScheduleDB, sF & "\schedule.s10", True)
                    LSBinary(glScheduleNos, sF & "\schedulenos.s10", True)
                    For iA = 1 To glScheduleDB.Count - 1
                        glScheduleDB(iA).Stadium = glTeamDB(glScheduleDB(iA).t(1)).Stadium
                    Next
                    ' Dates are redone only when the option start date differs from the first
                    ' template game's date.
                    If glSeasonOpt.Day <> glScheduleDB(1).Day Or glSeasonOpt.Month <> glScheduleDB(1).Month Or glSeasonOpt.Year <> glScheduleDB(1).Year Then SetScheduleDates()
                Case 12
                    ' iS1 and iS2 are half and a quarter of HTHGames, rounded to whole numbers,
                    ' and games split into four weeks by index. With 8 games, games 1-2 are week
                    ' 1, 3-4 week 2, 5-6 week 3 and 7-8 week 4. Every game carries the same start
                    ' date.
                    For iA = 1 To glSeasonCreation.HTHGames
                        Dim iS1 As Integer = glSeasonCreation.HTHGames / 2
                        Dim iS2 As Integer = glSeasonCreation.HTHGames / 4
                        glScheduleDB.Add(New c_ScheduleDB)
                        glScheduleNos.Add(glScheduleDB.Count - 1)
                        With glScheduleDB(glScheduleDB.Count - 1)
                            ' Unless HTHHome is set, odd-numbered games have team 2 in t(0) and
                            ' team 1 in t(1). With HTHHome set, every game has team 1 in t(0).
                            If iA Mod 2 = 0 Or glSeasonCreation.HTHHome = True Then
                                .t(0) = 1
                                .t(1) = 2
                            Else
                                .t(0) = 2
                                .t(1) = 1
                            End If
                            .Stadium = glTeamDB(.t(1)).Stadium
                            Select Case glScheduleDB.Count - 1
                                Case Is <= iS2
                                    .Week = 1
                                Case Is <= iS1
                                    .Week = 2
                                Case Is <= iS2 + iS1
                                    .Week = 3
                                Case Else
                                    .Week = 4
                            End Select
                            .Day = glSeasonCreation.Day
                            .Month = glSeasonCreation.Month
                            .Year = glSeasonCreation.Year
                        End With
                    Next
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Re-dates a loaded schedule from the option start date: the first game takes that date and
    ''' each later game copies the game before it. A game whose week differs from the running
    ''' counter moves the counter on by one and adds seven days through AddDay7. Dates line up only
    ''' when games are ordered by week and week numbers rise by one, and index 1 must exist.
    ''' </summary>
    Sub SetScheduleDates()
        Dim iLwk As Integer = 1
        With glScheduleDB(1)
            .Day = glSeasonOpt.Day
            .Month = glSeasonOpt.Month
            .Year = glSeasonOpt.Year
        End With
        For iA = 2 To glScheduleDB.Count - 1
            With glScheduleDB(iA)
                If iLwk = .Week Then
                    .Day = glScheduleDB(iA - 1).Day
                    .Month = glScheduleDB(iA - 1).Month
                    .Year = glScheduleDB(iA - 1).Year
                Else
                    iLwk += 1
                    .Day = glScheduleDB(iA - 1).Day
                    .Month = glScheduleDB(iA - 1).Month
                    .Year = glScheduleDB(iA - 1).Year
                    AddDay7(glScheduleDB(iA))
                End If
            End With
        Next
    End Sub
End Module
