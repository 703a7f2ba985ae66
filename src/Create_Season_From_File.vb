' Builds a new season from comma-separated text files kept in one folder per season under "Season
' Creation" (or "Season Creation_C" when glUserOpt.College is set). ShowCreateFromFile fills
' mSeasons with those folder names and shows them in a modal chooser; CreateFromFileChange records
' the picked index in mSel, and CreateSeasonFromFile uses mSeasons(mSel) to read the setup, team,
' optional adjustment and schedule files into the global databases, then recomputes derived values
' and saves. mSeasons must therefore be filled before CreateSeasonFromFile indexes it.
' CreateCreateFiles writes the setup and schedule files in the same layout the loader reads, and
' the remaining routines reload one schedule or patch defensive stats and coaches from fixed
' files.
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Module Create_Season_From_File
    ''' <summary>
    ''' Season folder names in the order GetDirectories returned them; position i matches combo box
    ''' item i, so mSel indexes both.
    ''' </summary>
    Private mSeasons As New Collection(Of String)
    Private Msg As New W_Message
    ''' <summary>
    ''' Index into mSeasons of the chosen season; reset to 0 each time the chooser opens, matching
    ''' the combo box's initial SelectedIndex.
    ''' </summary>
    Private mSel As Integer
    Public Sub ShowCreateFromFile()

        Dim tpath As String
        tpath = glUserPath & "Season Creation\"
        If glUserOpt.College Then tpath = glUserPath & "Season Creation_C\"
        Dim tDir As New DirectoryInfo(tpath)
        ' Each subfolder is one season; GetDirectories throws DirectoryNotFoundException if the
        ' base folder is absent.
        Dim dir As DirectoryInfo() = tDir.GetDirectories
        ' Cleared first so opening the chooser again does not append the same folders a second
        ' time.
        mSeasons.Clear()
        For Each d In dir
            mSeasons.Add(d.Name)
        Next

        ' Reset here because SelectedIndex = 0 below is set before the SelectionChanged handler is
        ' attached, so that initial selection never reaches CreateFromFileChange.
        mSel = 0
        Msg = New W_Message
        With Msg
            Dim mgd As New Grid
            SetMsgFormat(Msg)
            .bdr_message.Child = mgd
            .AllowsTransparency = True
            .Background = New SolidColorBrush(Colors.Transparent)
            ' Five rows: title in row 0, combo box in row 1, buttons in row 3; rows 2 and 4 are
            ' fixed spacers one thirtieth of the season window height, the others size
            ' automatically.
            For i As Integer = 0 To 4
                Dim rd As New RowDefinition
                If i = 2 Or i = 4 Then
                    rd.Height = New GridLength(glSeasonW.ActualHeight / 30)
                End If
                mgd.RowDefinitions.Add(rd)
            Next
            AddGridTB(mgd, "Season Creation", New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 1, , , 0)
            Dim mCB As ComboBox
            mCB = GetNewComboBox()
            mCB.Background = New SolidColorBrush(glSkin.Back_L)
            mCB.Margin = New Thickness(GetThickness(5), 0, GetThickness(5), 0)
            mCB.FontSize = GetFontSize(14)
            mCB.Foreground = Brushes.Black
            Grid.SetRow(mCB, 1)
            mgd.Children.Add(mCB)
            Dim cbi As New ComboBoxItem
            For i As Integer = 0 To mSeasons.Count - 1
                cbi = New ComboBoxItem
                cbi.FontSize = GetFontSize(14)
                cbi.Margin = New Thickness(2, 2, 5, 2)
                cbi.Foreground = Brushes.Black
                cbi.Background = New SolidColorBrush(glSkin.Back_L)
                cbi.Content = mSeasons(i)
                mCB.Width = glSeasonW.ActualWidth / 8
                cbi.Visibility = Visibility.Visible
                mCB.Items.Add(cbi)
            Next i
            ' Set before AddHandler so the handler does not fire for the initial selection; mSel
            ' was already set to 0 to match.
            mCB.SelectedIndex = 0
            AddHandler mCB.SelectionChanged, AddressOf CreateFromFileChange
            Dim spa As New StackPanel
            Grid.SetRow(spa, 3)
            Grid.SetColumnSpan(spa, 2)

            spa.Orientation = Orientation.Horizontal
            spa.HorizontalAlignment = HorizontalAlignment.Center
            mgd.Children.Add(spa)
            ' The Create button is built with "1" and Cancel with "2"; CreateSeasonFromFile reads
            ' the clicked element's Tag and only acts on 1.
            spa.Children.Add(AddButton("Create", "1", 125, , , True, False, , , , , glSeasonW.ActualWidth / 10, 1, False, True))
            spa.Children.Add(AddButton("Cancel", "2", 125, , , True, False, , , , , glSeasonW.ActualWidth / 10, 1, False, False))
            .SizeToContent = SizeToContent.WidthAndHeight
        End With
        DimScreen()
        Msg.Owner = glSeasonW
        ' ShowDialog blocks until the chooser is closed, which CreateSeasonFromFile does first for
        ' either button.
        Msg.ShowDialog()
    End Sub
    Public Sub CreateSeasonFromFile(sender As Object, e As RoutedEventArgs)
        ' The chooser is closed and the screen restored for every tag; only tag 1 goes on to build
        ' a season, any other tag just dismisses.
        e.Handled = True
        Msg.Close()
        BrightScreen()
        ' Val turns a missing or non-numeric Tag into 0, which matches no Case, so nothing further
        ' happens.
        Select Case CInt(Val(DirectCast(sender, FrameworkElement).Tag))
            Case 1
                ' A second, progress window is opened with Show rather than ShowDialog so this
                ' routine keeps running and can update its status text while loading.
                Msg = New W_Message
                With Msg
                    Dim mgd As New Grid
                    .bdr_message.Child = mgd
                    SetMsgFormat(Msg)
                    .bdr_message.HorizontalAlignment = HorizontalAlignment.Center
                    .AllowsTransparency = True
                    .Background = New SolidColorBrush(Colors.Transparent)
                    .bdr_message.CornerRadius = New CornerRadius(GetThickness(30), GetThickness(30), GetThickness(10), GetThickness(10))
                    .bdr_message.Background = GetSkinBrushTB()
                    SetGrid(mgd, 4, 2, glSeasonW.ActualHeight / 30, "11")
                    .HorizontalAlignment = HorizontalAlignment.Center
                    .Width = glSeasonW.ActualWidth / 4
                    .Height = glSeasonW.ActualHeight / 30 * 5.5

                    For i As Integer = 0 To 4
                        Dim rd As New RowDefinition
                        mgd.RowDefinitions.Add(rd)
                    Next
                    AddGridTB(mgd, "Season Creation", New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 1, , , 0)
                    AddGridTB(mgd, "", glGlobal.fBrush, 1, 0, "CB", 16, 1, 1, , , 0)
                    AddGridTB(mgd, "", glGlobal.fBrush, 2, 0, "CI", 16, 1, 1, , , 0)
                    ' The most recently added child, the text block placed in row 2 by the
                    ' previous call, is kept in glGlobal.V9Msg; every later step writes its stage
                    ' name there and calls Refresh so it repaints during the long load.
                    glGlobal.V9Msg = mgd.Children(mgd.Children.Count - 1)
                    .Owner = glSeasonW
                    .Show()
                    DimScreen()
                End With

                Dim tpath As String
                tpath = glUserPath & "Season Creation\"
                If glUserOpt.College Then tpath = glUserPath & "Season Creation_C\"
                ' The setup file is checked before anything is cleared or deleted, so a missing
                ' file leaves the current season and its folder untouched.
                If Not File.Exists(tpath & mSeasons(mSel) & "\" & mSeasons(mSel) & "_Setup.txt") Then
                    Msg.Close()
                    BrightScreen()
                    RooMessage("Setup Issue", mSeasons(mSel) & "_Setup.txt", "Does not exist")
                    Exit Sub
                End If
                ClearSeason()
                ' The season's year is the folder name as text; it names the output folder and,
                ' through Val, chooses the team folder below.
                glGlobal.Year = mSeasons(mSel)
                LoadGlobalOptions()
                'Read data
                If Directory.Exists(glUserPath & fGetSeasonDir & "\" & glGlobal.Year) Then DeleteDirectory(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year)
                CreateDir(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year)
                CreateDir(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Boxscore")
                CreateDir(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\SaveGame")
                CreateDir(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year & "\Stats")

                ' Each database is emptied and given one blank entry at index 0, so real players,
                ' teams and games start at index 1 and every loop in this module runs from 1; an
                ' index of 0 elsewhere means no entry.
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
                ' glScheduleNos is kept parallel to glScheduleDB: index 0 placeholder here, then
                ' one entry per game holding that game's index.
                glScheduleNos.Add(0)

                glGlobal.V9Msg.Text = "Setup File"
                glGlobal.V9Msg.Refresh()


                Dim mfile As String
                mfile = mSeasons(mSel) & "\" & mSeasons(mSel) & "_Setup.txt"
                ' The setup file was checked above, before the season folder was deleted and
                ' recreated.
                Dim maFile As New FileStream(tpath & mfile, FileMode.Open)
                Dim s(0) As String
                Dim ms As New StreamReader(maFile)

                ' The first line holds three counts, for example "2,8,32": then 2 conference
                ' lines, 8 division lines and 32 team lines follow in that order, each read with
                ' one ReadLine.
                s = Split(ms.ReadLine, ",")
                Dim maxc, maxd, maxt As Integer
                maxc = Val(s(0))
                maxd = Val(s(1))
                maxt = Val(s(2))
                For i As Integer = 1 To maxc
                    s = Split(ms.ReadLine, ",")
                    glConfDB.Add(New c_ConfDB)
                    With glConfDB(glConfDB.Count - 1)
                        .Name = s(0)
                        .sName = s(1)
                    End With
                Next i

                For i As Integer = 1 To maxd
                    s = Split(ms.ReadLine, ",")
                    glDivDB.Add(New c_DivDB)
                    With glDivDB(glDivDB.Count - 1)
                        .Name = s(0)
                        ' Division line layout: name, conference number, short name.
                        .Conf = Val(s(1))
                        .sName = s(2)
                    End With
                Next i
                ' Counted during team loading as teams whose conference is above 0; for college
                ' this count is replaced later by a division-based one.
                glSeasonOpt.FreeTeams = 0
                Dim mpath As String
                ' Team files are looked up in a folder chosen from the year, for example "1985"
                ' gives "1980-1989", "2010" gives "2010", while a non-numeric year such as
                ' "Custom" (Val 0) or any year after 2025 gives "Other"; any number below 1950
                ' other than 0 falls into "1900-1949".
                mpath = glUserPath & "\teams_C\"
                If glUserOpt.College = False Then mpath = glUserPath & "\teams\"
                Select Case Val(glGlobal.Year)
                    Case 0
                        mpath = mpath & "Other"
                    Case Is <= 1949
                        mpath = mpath & "1900-1949"
                    Case Is <= 1959
                        mpath = mpath & "1950-1959"
                    Case Is <= 1969
                        mpath = mpath & "1960-1969"
                    Case Is <= 1979
                        mpath = mpath & "1970-1979"
                    Case Is <= 1989
                        mpath = mpath & "1980-1989"
                    Case Is <= 1994
                        mpath = mpath & "1990-1994"
                    Case Is <= 1999
                        mpath = mpath & "1995-1999"
                    Case 2000
                        mpath = mpath & "2000"
                    Case 2001
                        mpath = mpath & "2001"
                    Case 2002
                        mpath = mpath & "2002"
                    Case 2003
                        mpath = mpath & "2003"
                    Case 2004
                        mpath = mpath & "2004"
                    Case 2005
                        mpath = mpath & "2005"
                    Case 2006
                        mpath = mpath & "2006"
                    Case 2007
                        mpath = mpath & "2007"
                    Case 2008
                        mpath = mpath & "2008"
                    Case 2009
                        mpath = mpath & "2009"
                    Case 2010
                        mpath = mpath & "2010"
                    Case 2011
                        mpath = mpath & "2011"
                    Case 2012
                        mpath = mpath & "2012"
                    Case 2013
                        mpath = mpath & "2013"
                    Case 2014
                        mpath = mpath & "2014"
                    Case 2015
                        mpath = mpath & "2015"
                    Case 2016
                        mpath = mpath & "2016"
                    Case 2017
                        mpath = mpath & "2017"
                    Case 2018
                        mpath = mpath & "2018"
                    Case 2019
                        mpath = mpath & "2019"
                    Case 2020
                        mpath = mpath & "2020"
                    Case 2021
                        mpath = mpath & "2021"
                    Case 2022
                        mpath = mpath & "2022"
                    Case 2023
                        mpath = mpath & "2023"
                    Case 2024
                        mpath = mpath & "2024"
                    Case 2025
                        mpath = mpath & "2025"
                    Case Else
                        mpath = mpath & "Other"
                End Select


                ' Team line layout: team file base name, conference, division; the base name gets
                ' ".t10" appended inside the folder chosen above.
                For i As Integer = 1 To maxt
                    s = Split(ms.ReadLine, ",")
                    glGlobal.V9Msg.Text = "Team " & Format(i, "") & " of " & Format(maxt, "")
                    glGlobal.V9Msg.Refresh()
                    ' A missing team file is reported and skipped, and loading continues, so later
                    ' teams take lower indexes than their line position.
                    If Not File.Exists(mpath & "\" & s(0) & ".t10") Then
                        RooMessage("Team Issue", s(0), "Does not exist")
                    Else
                        AddTeamFile(mpath & "\" & s(0) & ".t10")
                        ' The last entry of glTeamDB is taken as the team just loaded, so its id
                        ' equals its index in glTeamDB.
                        With glTeamDB(glTeamDB.Count - 1)
                            .id = glTeamDB.Count - 1
                            .Conf = Val(s(1))
                            .Div = Val(s(2))
                            .Year = glGlobal.Year
                            If .Conf > 0 Then glSeasonOpt.FreeTeams += 1
                        End With
                        AddTeamFilePlayers(mpath & "\" & s(0) & ".t10", glTeamDB.Count - 1)
                    End If
                Next i
                ms.Close()
                maFile.Close()
                ' Only for the 2025 pro season: each InoutNew line is first name, surname, team
                ' AKA, games out, games in, optional new first name, optional new surname.
                If glGlobal.Year = "2025" And Not glUserOpt.College Then
                    mfile = mSeasons(mSel) & "\InoutNew.txt"

                    If File.Exists(tpath & mfile) Then
                        maFile = New FileStream(tpath & mfile, FileMode.Open)
                        ms = New StreamReader(maFile)
                        Do Until ms.EndOfStream
                            s = Split(ms.ReadLine, ",")
                            ' The offensive and defensive player lists are searched separately, so
                            ' a matching name is updated once in each list; within a list only the
                            ' first player matching name and team AKA is changed.
                            For i As Integer = 1 To glPlayersDB.Count - 1
                                With glPlayersDB(i)
                                    If .sName = s(1) And .cName = s(0) Then
                                        If glTeamDB(.Team).AKA = s(2) Then
                                            .GOut = Val(s(3))
                                            .GIn = Val(s(4))
                                            ' An empty replacement field leaves the current name
                                            ' as it is.
                                            If s(5) <> "" Then .cName = s(5)
                                            If s(6) <> "" Then .sName = s(6)
                                            Exit For
                                        End If
                                    End If
                                End With
                            Next i

                            For i As Integer = 1 To glDefDB.Count - 1
                                With glDefDB(i)
                                    If .sName = s(1) And .cName = s(0) Then
                                        If glTeamDB(.Team).AKA = s(2) Then
                                            .GOut = Val(s(3))
                                            .GIn = Val(s(4))
                                            If s(5) <> "" Then .cName = s(5)
                                            If s(6) <> "" Then .sName = s(6)
                                            Exit For
                                        End If
                                    End If
                                End With
                            Next i
                        Loop
                        ms.Close()
                        maFile.Close()
                    End If

                End If
                If glGlobal.Year = "2025" And Not glUserOpt.College Then
                    ' Each ProBowl line is full player name, full team name ("Name Nickname") and
                    ' two star values for a defender; lines that match no defender are written to
                    ' ProBowlOutput.txt, which FileMode.Create empties on every run.
                    If File.Exists(tpath & mSeasons(mSel) & "\ProBowl.txt") Then
                        mfile = mSeasons(mSel) & "\ProBowl.txt"
                        maFile = New FileStream(tpath & mfile, FileMode.Open)
                        ms = New StreamReader(maFile)
                        Dim mManFile As New FileStream(tpath & mSeasons(mSel) & "\ProBowlOutput.txt", FileMode.Create)
                        Dim writeM As New StreamWriter(mManFile)
                        Do Until ms.EndOfStream
                            s = Split(ms.ReadLine, ",")
                            Dim mfound As Boolean = False
                            For i As Integer = 1 To glDefDB.Count - 1
                                With glDefDB(i)
                                    If .cName & " " & .sName = s(0) Then
                                        If glTeamDB(.Team).Name & " " & glTeamDB(.Team).Nickname = s(1) Then
                                            .Def.Star(0) = Val(s(2))
                                            .Def.Star(1) = Val(s(3))
                                            mfound = True
                                            Exit For
                                        End If
                                    End If

                                End With
                            Next i
                            If Not mfound Then
                                writeM.WriteLine(s(0) & " " & s(1))
                            End If
                        Loop
                        ms.Close()
                        maFile.Close()

                        writeM.Close()
                        mManFile.Close()
                    End If
                End If
                ms.Close()
                maFile.Close()

                glGlobal.V9Msg.Text = "Schedule"
                glGlobal.V9Msg.Refresh()
                ' Schedule lines are read after all teams are loaded because each game resolves
                ' its two team names to team indexes.
                mfile = mSeasons(mSel) & "\" & mSeasons(mSel) & "_Schedule.txt"
                maFile = New FileStream(tpath & mfile, FileMode.Open)
                ms = New StreamReader(maFile)
                Do Until ms.EndOfStream
                    s = Split(ms.ReadLine, ",")
                    ' UBound above 7 means at least nine fields; shorter lines such as blanks are
                    ' skipped. Layout: week, day, month, year, first team, second team, neutral
                    ' flag, night flag, game name, optional stadium (college only). For example
                    ' "1,10,9,2023,A,B,0,1," gives Neutral False, Night True and an empty Name.
                    If UBound(s) > 7 Then
                        glScheduleDB.Add(New c_ScheduleDB)
                        glScheduleNos.Add(glScheduleDB.Count - 1)
                        With glScheduleDB(glScheduleDB.Count - 1)
                            .Week = Val(s(0))
                            .Day = Val(s(1))
                            .Month = Val(s(2))
                            .Year = Val(s(3))
                            .Neutral = (s(6) = "1")
                            .Night = (s(7) = "1")
                            .Name = s(8)
                            If glUserOpt.College = True AndAlso UBound(s) > 8 Then
                                ' A stadium field of 0 or text leaves Stadium at 0 so the default
                                ' below applies.
                                If Val(s(9)) > 0 Then .Stadium = Val(s(9))
                            End If
                            ' Any game with a non-empty name is marked NoConf.
                            If .Name <> "" Then .NoConf = True
                            ' College teams are matched on Name alone, pro teams on "Name
                            ' Nickname"; both sides are lowercased, and the first matching team
                            ' index wins.
                            For i As Integer = 1 To glTeamDB.Count - 1
                                Dim mn As String
                                mn = LCase(glTeamDB(i).Name)
                                If glUserOpt.College = False Then mn = LCase(glTeamDB(i).Name) & " " & LCase(glTeamDB(i).Nickname)
                                If mn = LCase(s(4)) Then
                                    .t(0) = i
                                    Exit For
                                End If
                            Next i
                            For i As Integer = 1 To glTeamDB.Count - 1
                                Dim mn As String
                                mn = LCase(glTeamDB(i).Name)
                                If glUserOpt.College = False Then mn = LCase(glTeamDB(i).Name) & " " & LCase(glTeamDB(i).Nickname)
                                If mn = LCase(s(5)) Then
                                    .t(1) = i
                                    Exit For
                                End If
                            Next i
                            ' An unmatched name leaves that slot at 0 and is reported, but the
                            ' game is kept; with t(1) at 0 the stadium is then read from the blank
                            ' team at index 0.
                            If .t(0) = 0 Or .t(1) = 0 Then RooMessage("Schedule Issue", "Problem with Schedule #" & Format(glScheduleDB.Count - 1, ""))
                            ' Without its own stadium a game takes the stadium of the team in
                            ' t(1).
                            If .Stadium = 0 Then .Stadium = glTeamDB(.t(1)).Stadium
                        End With
                    End If
                Loop
                ms.Close()
                maFile.Close()
                glGlobal.V9Msg.Text = "SOS and Coach"
                glGlobal.V9Msg.Refresh()

                ' Entries 1 to 11 of glTBDiv and 1 to 10 of glTBWC are set to their own index, and
                ' the remaining entries up to 20 are zeroed.
                For i As Integer = 1 To 11
                    glTBDiv(i) = i
                Next
                For i As Integer = 12 To 20
                    glTBDiv(i) = 0
                Next
                For i As Integer = 1 To 10
                    glTBWC(i) = i
                Next
                For i As Integer = 11 To 20
                    glTBWC(i) = 0
                Next

                glGlobal.V9Msg.Text = "Resetting"
                glGlobal.V9Msg.Refresh()


                glSeasonRules.BaseYear = glGlobal.Year

                ' Season options are derived from the base year, using the college or pro routine,
                ' before FinishOptions completes them.
                If glUserOpt.College = True Then OptionsFromYearC(glSeasonRules.BaseYear) Else OptionsFromYear(glSeasonRules.BaseYear)
                glSeasonOpt.OldBB = Not (glSeasonOpt.BB)
                glSeasonOpt.KeepQBStarts = True
                FinishOptions()

                ' The routines in the team loop take no team argument, so glGlobal.Team is set to
                ' each team before they run.
                ResetUIDFull()
                CrossUID()
                DisplayUID()
                For tem As Integer = 1 To glTeamDB.Count - 1
                    glGlobal.Team = tem
                    AdjustDR(True)
                    GetKeyDef()
                    AdjustRBRun()
                    SetPV()
                Next
                For i As Integer = 1 To glDefDB.Count - 1
                    glDefDB(i).CrossSkill = CrossSkill(i)
                Next
                LoadIO()
                LoadQBStarts()

                'Reset here
                ResetSeason(glSeasonOpt.KeepInj, glSeasonOpt.KeepQBStarts)
                ' Pro only: every pair of offensive players, and separately of defensive players,
                ' with the same first name and surname is written to _Dup.txt as two lines; each
                ' pair is visited as (i, i2) and again as (i2, i), so one duplicate name yields
                ' four lines.
                If Not glUserOpt.College Then
                    mfile = mSeasons(mSel) & "\" & mSeasons(mSel) & "_Dup.txt"

                    Dim mfileO As New FileStream(tpath & mfile, FileMode.Create)
                    Dim mwrite As New StreamWriter(mfileO)
                    For i As Integer = 1 To glPlayersDB.Count - 1
                        For i2 As Integer = 1 To glPlayersDB.Count - 1
                            If i <> i2 Then
                                With glPlayersDB(i)
                                    If .cName = glPlayersDB(i2).cName Then
                                        If .sName = glPlayersDB(i2).sName Then
                                            mwrite.WriteLine(.cName & "," & .sName & "," & glTeamDB(.Team).AKA & "," & .GIn & "," & .GOut)
                                            mwrite.WriteLine(glPlayersDB(i2).cName & "," & glPlayersDB(i2).sName & "," & glTeamDB(glPlayersDB(i2).Team).AKA & "," & glPlayersDB(i2).GIn & "," & glPlayersDB(i2).GOut)


                                        End If
                                    End If
                                End With
                            End If
                        Next
                    Next
                    For i As Integer = 1 To glDefDB.Count - 1
                        For i2 As Integer = 1 To glDefDB.Count - 1
                            If i <> i2 Then
                                With glDefDB(i)
                                    If .cName = glDefDB(i2).cName Then
                                        If .sName = glDefDB(i2).sName Then
                                            mwrite.WriteLine(.cName & "," & .sName & "," & glTeamDB(.Team).AKA & "," & .GIn & "," & .GOut)
                                            mwrite.WriteLine(glDefDB(i2).cName & "," & glDefDB(i2).sName & "," & glTeamDB(glDefDB(i2).Team).AKA & "," & glDefDB(i2).GIn & "," & glDefDB(i2).GOut)


                                        End If
                                    End If
                                End With
                            End If
                        Next
                    Next

                    mwrite.Close()
                    mfileO.Close()
                End If
                ' For college, FreeTeams is recounted as teams whose division is above 0,
                ' replacing the conference-based count taken during loading.
                If glUserOpt.College = True Then
                    glSeasonOpt.FreeTeams = 0
                    For i As Integer = 1 To glTeamDB.Count - 1
                        If glTeamDB(i).Div > 0 Then glSeasonOpt.FreeTeams += 1
                    Next
                    Debug.Print("Free Teams: " & glSeasonOpt.FreeTeams)
                End If

                glGlobal.V9Msg.Text = "Saving"
                glGlobal.V9Msg.Refresh()
                ' Pro 2024 only: team colours are overwritten from the update colour file.
                If glUserOpt.College = False And glGlobal.Year = "2024" Then
                    ColorsFromTemplate()
                End If


                ' The built season is saved, the season list refreshed, and only then is the
                ' progress window closed.
                LoadSaveSeason(False)
                GetSeasons()
                Msg.Close()
                BrightScreen()
        End Select
    End Sub
    ''' <summary>
    ''' For each team the colour file is opened again from its start and read until a line whose
    ''' first field equals the team's "Name Nickname", compared in lowercase; field 1 becomes the F
    ''' colour and field 2 both the B and H colours, the same for entries 0 and 1. A team with no
    ''' matching line keeps its colours.
    ''' </summary>
    Public Sub ColorsFromTemplate()
        Dim mfile As String
        mfile = "ColorsNewPro.dat"

        For i As Integer = 1 To glTeamDB.Count - 1
            Dim maFile As New FileStream(glPath & "data\Updates\" & mfile, FileMode.Open, FileAccess.Read)
            Dim ms As StreamReader
            Dim tFound As Boolean = False
            ms = New StreamReader(maFile)
            Do Until ms.EndOfStream = True Or tFound
                Dim ma() As String = Split(ms.ReadLine, ",")
                If LCase(ma(0)) = LCase(glTeamDB(i).Name & " " & glTeamDB(i).Nickname) Then tFound = True
                If tFound Then
                    glTeamDB(i).FColour(0) = Val(ma(1))
                    glTeamDB(i).BColour(0) = Val(ma(2))
                    glTeamDB(i).HColour(0) = Val(ma(2))

                    glTeamDB(i).FColour(1) = Val(ma(1))
                    glTeamDB(i).BColour(1) = Val(ma(2))
                    glTeamDB(i).HColour(1) = Val(ma(2))

                End If
            Loop
            ms.Close()
            maFile.Close()
        Next
    End Sub
    ''' <summary>
    ''' Writes the current season back out as _Setup.txt and _Schedule.txt in the layout
    ''' CreateSeasonFromFile reads; the folder named by the year must already exist under the
    ''' creation path, and FileMode.Create overwrites existing files.
    ''' </summary>
    Public Sub CreateCreateFiles()
        Dim mfile As String
        mfile = glGlobal.Year & "\" & glGlobal.Year & "_Setup.txt"
        Dim tpath As String
        tpath = glUserPath & "Season Creation\"
        If glUserOpt.College Then tpath = glUserPath & "Season Creation_C\"
        Dim maFile As New FileStream(tpath & mfile, FileMode.Create)
        Dim ms As New StreamWriter(maFile)
        ' Header counts exclude the blank entry at index 0, matching the loader's 1-based loops.
        ms.WriteLine(glConfDB.Count - 1 & "," & glDivDB.Count - 1 & "," & glTeamDB.Count - 1)
        For i As Integer = 1 To glConfDB.Count - 1
            ms.WriteLine(glConfDB(i).Name & "," & glConfDB(i).sName)
        Next
        For i As Integer = 1 To glDivDB.Count - 1
            ' A division whose name is a single space is written with its conference's name and
            ' short name instead.
            If glDivDB(i).Name = " " Then
                ms.WriteLine(glConfDB(glDivDB(i).Conf).Name & "," & glDivDB(i).Conf & "," & glConfDB(glDivDB(i).Conf).sName)

            Else
                ms.WriteLine(glDivDB(i).Name & "," & glDivDB(i).Conf & "," & glDivDB(i).sName)
            End If
        Next
        For i As Integer = 1 To glTeamDB.Count - 1
            ' The team key "Year_Name_Nickname" is what the loader uses as a team file base name,
            ' so a matching .t10 file must exist in the year's team folder.
            ms.WriteLine(glTeamDB(i).Year & "_" & glTeamDB(i).Name & "_" & glTeamDB(i).Nickname & "," & glTeamDB(i).Conf & "," & glTeamDB(i).Div)
        Next
        ms.Close()
        maFile.Close()

        mfile = glGlobal.Year & "\" & glGlobal.Year & "_Schedule.txt"
        maFile = New FileStream(tpath & mfile, FileMode.Create)
        ms = New StreamWriter(maFile)
        For i As Integer = 1 To glScheduleDB.Count - 1
            With glScheduleDB(i)
                Dim ms1 As String
                ms1 = .Week & "," & .Day & "," & .Month & "," & .Year & ","
                If glUserOpt.College Then
                    ' Team names are written as the loader matches them: Name alone for college,
                    ' "Name Nickname" for pro.
                    ms1 = ms1 & glTeamDB(.t(0)).Name & "," & glTeamDB(.t(1)).Name & ","
                Else
                    ms1 = ms1 & glTeamDB(.t(0)).Name & " " & glTeamDB(.t(0)).Nickname & "," & glTeamDB(.t(1)).Name & " " & glTeamDB(.t(1)).Nickname & ","
                End If
                If .Neutral = True Then
                    ms1 = ms1 & "1,"
                Else
                    ms1 = ms1 & "0,"
                End If
                If .Night = True Then
                    ms1 = ms1 & "1,"
                Else
                    ms1 = ms1 & "0,"
                End If
                ' The trailing ",0" makes ten fields, so the line passes the loader's UBound check
                ' and the stadium field of 0 is ignored there, keeping the default from the second
                ' team.
                ms1 = ms1 & .Name & ",0"
                ms.WriteLine(ms1)
            End With
        Next
        ms.Close()
        maFile.Close()

    End Sub
    ''' <summary>
    ''' Receives the chooser's combo box selection; sender is used late-bound, so its selectedindex
    ''' is looked up at run time.
    ''' </summary>
    Public Sub CreateFromFileChange(sender As Object, e As SelectionChangedEventArgs)
        e.Handled = True
        ' A negative index (no selection) keeps the previous mSel.
        If sender.selectedindex < 0 Then Exit Sub
        mSel = sender.selectedindex
    End Sub
    ''' <summary>
    ''' Replaces the schedule with the 2017 file from the non-college creation folder, parsing each
    ''' line exactly as the schedule step of CreateSeasonFromFile does; teams must already be loaded
    ''' so names resolve to indexes.
    ''' </summary>
    Public Sub Fix2017Schedule()
        glScheduleDB.Clear()
        glScheduleDB.Add(New c_ScheduleDB)
        glScheduleNos.Clear()
        glScheduleNos.Add(0)

        Dim mfile As String
        mfile = glUserPath & "Season Creation\2017\2017_Schedule.txt"
        Dim maFile As New FileStream(mfile, FileMode.Open)
        Dim ms As New StreamReader(maFile)

        Do Until ms.EndOfStream
            Dim s() As String = Split(ms.ReadLine, ",")
            If UBound(s) > 7 Then
                glScheduleDB.Add(New c_ScheduleDB)
                glScheduleNos.Add(glScheduleDB.Count - 1)
                With glScheduleDB(glScheduleDB.Count - 1)
                    .Week = Val(s(0))
                    .Day = Val(s(1))
                    .Month = Val(s(2))
                    .Year = Val(s(3))
                    .Neutral = (s(6) = "1")
                    .Night = (s(7) = "1")
                    .Name = s(8)
                    If glUserOpt.College = True AndAlso UBound(s) > 8 Then
                        If Val(s(9)) > 0 Then .Stadium = Val(s(9))
                    End If
                    If .Name <> "" Then .NoConf = True
                    For i As Integer = 1 To glTeamDB.Count - 1
                        Dim mn As String
                        mn = LCase(glTeamDB(i).Name)
                        If glUserOpt.College = False Then mn = LCase(glTeamDB(i).Name) & " " & LCase(glTeamDB(i).Nickname)
                        If mn = LCase(s(4)) Then
                            .t(0) = i
                            Exit For
                        End If
                    Next i
                    For i As Integer = 1 To glTeamDB.Count - 1
                        Dim mn As String
                        mn = LCase(glTeamDB(i).Name)
                        If glUserOpt.College = False Then mn = LCase(glTeamDB(i).Name) & " " & LCase(glTeamDB(i).Nickname)
                        If mn = LCase(s(5)) Then
                            .t(1) = i
                            Exit For
                        End If
                    Next i
                    If .t(0) = 0 Or .t(1) = 0 Then RooMessage("Schedule Issue", "Problem with Schedule #" & Format(glScheduleDB.Count - 1, ""))
                    If .Stadium = 0 Then .Stadium = glTeamDB(.t(1)).Stadium
                End With
            End If
        Loop
        ms.Close()
        maFile.Close()

    End Sub
    Public Sub Fix2015()

        ' One flag per team index, set for each team whose defender was updated below.
        Dim mTemp(glTeamDB.Count - 1) As Boolean

        Dim mfile As String
        ' Each line is team name, first name, surname and two values stored at position 48 and 49
        ' of both RealStatsS and RealStatsT; only the first defender matching team name and both
        ' names is updated and re-rated, and unmatched lines are printed to the debug output.
        mfile = glUserPath & "\StatTeam_C\Data\2015_Ints.txt"
        Dim maFile As New FileStream(mfile, FileMode.Open)
        Dim ms As New StreamReader(maFile)
        Do Until ms.EndOfStream
            Dim ma As String = (ms.ReadLine)
            Dim s() As String = Split(ma, ",")
            Dim mfound As Boolean = False
            For i As Integer = 1 To glDefDB.Count - 1
                With glDefDB(i)
                    If glTeamDB(.Team).Name = s(0) Then
                        If .cName = s(1) Then
                            If .sName = s(2) Then
                                .RealStatsS(48) = Val(s(3))
                                .RealStatsS(49) = Val(s(4))
                                .RealStatsT(48) = Val(s(3))
                                .RealStatsT(49) = Val(s(4))
                                Database_Rate_Players.RatePlayersDef(i)
                                mTemp(.Team) = True
                                mfound = True
                                Exit For
                            End If
                        End If
                    End If
                End With
            Next i
            If Not mfound Then Debug.Print(ma)
        Loop
        ms.Close()
        maFile.Close()

        ' Team-level values are recomputed for every team after the ratings change, with
        ' glGlobal.Team set before each parameterless call.
        For i As Integer = 1 To glTeamDB.Count - 1
            glGlobal.Team = i
            AdjustDR(False)
            GetKeyDef()
            SetPV()
        Next
        ' Each coach line is team name followed by three coach fields stored in entry 0; teams are
        ' matched on Name only and unmatched lines go to the debug output.
        mfile = glUserPath & "\StatTeam_C\Data\2015_Coaches.txt"
        maFile = New FileStream(mfile, FileMode.Open)
        ms = New StreamReader(maFile)
        Do Until ms.EndOfStream
            Dim s() As String = Split(ms.ReadLine, ",")
            Dim mfound As Boolean = False
            For i As Integer = 1 To glTeamDB.Count - 1
                With glTeamDB(i)
                    If .Name = s(0) Then
                        .CoachC(0) = s(1)
                        .CoachS(0) = s(2)
                        .CoachN(0) = s(3)
                        mfound = True
                        Exit For
                    End If
                End With
            Next i
            If Not mfound Then Debug.Print(s(0) & "," & s(1) & "," & s(2) & "," & s(3))
        Loop
        ms.Close()
        maFile.Close()
    End Sub
End Module
