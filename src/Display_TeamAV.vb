' Builds the team availability screen: a grid with one row per player and one column per team
' game, where each game cell shows and can toggle an injury or start state. ShowTeamAV runs a
' fixed sequence. It draws the four tab buttons and the opponent header, then FindAV fills the
' module-level AVP list and QBAtt for the chosen tab, SortAV orders that list, and ShowAV renders
' it. Clicks on game cells go to Team_Inj_Click, which edits the Injured array of glPlayersDB or
' glDefDB and redraws through ShowAV using the same AVP. Offensive skill and special teams rows
' read glPlayersDB, while offensive line and defense rows read glDefDB.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Input

Module Display_TeamAV
    ''' <summary>
    ''' Sum of pass attempts over the team's quarterbacks, reset and filled by FindAV and read by
    ''' ShowAV for the QB column figure; it is only read for group 1 rows, which only the offense
    ''' tab creates.
    ''' </summary>
    Dim QBAtt As Integer
    ''' <summary>
    ''' Rows to display, shared by FindAV, SortAV and ShowAV. Each entry holds three values: Data(0)
    ''' is the record index into glPlayersDB or glDefDB, Data(1) the display group number, and
    ''' Data(2) the sort key, higher first inside a group.
    ''' </summary>
    Dim AVP As New System.Collections.ObjectModel.Collection(Of c_Stats1_COL)
    ''' <summary>
    ''' ID is the tab number 1 to 4, in the order of the labels below. FindAV must run before SortAV
    ''' and ShowAV, because ShowAV expects the entries of each group to sit next to each other.
    ''' </summary>
    Public Sub ShowTeamAV(ID As Integer)
        Mouse.OverrideCursor = Cursors.Wait

        'This displays a list of players in order, with each player having attributes
        'in other classes, that map to these attributes.

        'Show Header
        With Globals.glSeasonW.stk_TeamAV_Header
            .Children.Clear()
            Dim s = Split("Offense:Special Teams:Offensive Line:Defense", ":")
            For t = 1 To 4
                ' s(t - 1) maps button 1 to "Offense" through button 4 to "Defense"; the third
                ' argument is True only for the button matching ID.
                .Children.Add(MenuBorder(Format(t, ""), s(t - 1), t = ID, "TEAMAV", 0, 0, False))
            Next
        End With

        ShowAVHeader(ID)

        FindAV(ID)
        Globals.glSeasonW.sv_av_Transactions.ScrollToTop()
        SortAV()
        ShowAV()

        Mouse.OverrideCursor = Nothing
    End Sub

    Public Sub TeamAV_Click(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
        ' Val turns the Tag text into the tab number; a non-numeric Tag gives 0, which FindAV
        ' sends down the offense branch with no matching case, so no rows are shown.
        ShowTeamAV(Val(CType(sender, FrameworkElement).Tag))
    End Sub


    ''' <summary>
    ''' Sizes the columns as shares of the window width in thirtieths: column 0 (name) gets 4,
    ''' column 1 (position) 1.5, column 2 (injury figure) 1, and each game column 3 to 22 gets 1, so
    ''' 26.5 thirtieths in all. For example, a window 900 wide gives 120, 45 and 30. The header grid
    ''' and the body grid both go through this method, so their columns line up. The grid must
    ''' already have at least 23 column definitions.
    ''' </summary>
    Sub FormatAVGrid(g As Grid)

        'FOrmat Grid
        Dim iPlayers = 30
        g.ColumnDefinitions(0).Width = New GridLength(Globals.glSeasonW.ActualWidth / iPlayers * 4)
        g.ColumnDefinitions(1).Width = New GridLength(Globals.glSeasonW.ActualWidth / iPlayers * 1.5)
        g.ColumnDefinitions(2).Width = New GridLength(Globals.glSeasonW.ActualWidth / iPlayers * 1)
        For y = 3 To 22
            g.ColumnDefinitions(y).Width = New GridLength(Globals.glSeasonW.ActualWidth / iPlayers)
        Next
        ' Opacity is set on the new brush itself, so only the background is half transparent, not
        ' the cells drawn on top.
        Dim temp = New SolidColorBrush(Globals.glSkin.Back_D)
        g.Background = temp
        g.Background.Opacity = 0.5

    End Sub
    ''' <summary>
    ''' Fills header rows 0 and 1: row 1 holds the column titles and the opponent short names, and
    ''' row 0 holds the "@" marker above games where the team is listed first. The first game lands
    ''' in column 3 and the twentieth in column 22.
    ''' </summary>
    Sub ShowAVHeader(ID As Integer)
        Dim iFH = 15

        SetGrid(Globals.glSeasonW.g_Team_AV_Header, 2, 23, 0, "41111111111111111111111")
        FormatAVGrid(Globals.glSeasonW.g_Team_AV_Header)
        AddGridTB(Globals.glSeasonW.g_Team_AV_Header, "Player", glGlobal.hbrush, 1, 0, "L", iFH, 1, 1, "", "", 0, 0, 0)
        AddGridTB(Globals.glSeasonW.g_Team_AV_Header, "Pos", glGlobal.hbrush, 1, 1, "L", iFH, 1, 1, "", "", 0, 0, 0)
        ' On the offense tab, column 2 gets no heading here; ShowAV writes "ST" and "Inj" into it
        ' on the quarterback and running back group rows instead.
        If ID <> 1 Then AddGridTB(Globals.glSeasonW.g_Team_AV_Header, "Inj", glGlobal.hbrush, 1, 2, "C", iFH, 1, 1, "", "", 0, 0, 0)


        Dim gamecount, iTotalGames As Integer
        ' GetTeamGames fills gamecount and iTotalGames; this method only uses iTotalGames, to pad
        ' the header out to the full game count.
        GetTeamGames(gamecount, iTotalGames, Globals.glGlobal.Team, 0)
        Dim GamesShown = 0

        Dim sTemp, t2 As String
        sTemp = ""
        t2 = ""
        ' Walks the schedule in the order given by glScheduleNos, starting at index 1, and counts
        ' only games involving glGlobal.Team. GamesShown is the column offset, so the nth such
        ' game sits in column 2 + n.
        For y = 1 To Globals.glScheduleDB.Count - 1
            sTemp = ""
            ' When the team is t(0), the opponent is t(1) and the column is marked "@"; an
            ' opponent of zero or less shows "TBA".
            If Globals.glScheduleDB(glScheduleNos(y)).t(0) = glGlobal.Team Then
                t2 = "@"
                If Globals.glScheduleDB(glScheduleNos(y)).t(1) > 0 Then
                    sTemp = fGetYearNameS(Globals.glScheduleDB(glScheduleNos(y)).t(1))
                Else
                    sTemp = "TBA"
                End If
                GamesShown = GamesShown + 1
            End If
            ' Mirror case with the team as t(1): the opponent is t(0), and t2 is cleared so no "@"
            ' carries over from an earlier game.
            If Globals.glScheduleDB(glScheduleNos(y)).t(1) = glGlobal.Team Then
                t2 = ""
                If Globals.glScheduleDB(glScheduleNos(y)).t(0) > 0 Then
                    sTemp = fGetYearNameS(Globals.glScheduleDB(glScheduleNos(y)).t(0))
                Else
                    sTemp = "TBA"
                End If
                GamesShown = GamesShown + 1
            End If
            ' sTemp stays empty for games without the team, so those schedule entries add no
            ' column.
            If sTemp <> "" Then
                AddGridTB(Globals.glSeasonW.g_Team_AV_Header, t2, glGlobal.hbrush, 0, 2 + GamesShown, "C", iFH, 1, 1, "", "", 0, 0, 0)
                AddGridTB(Globals.glSeasonW.g_Team_AV_Header, sTemp, glGlobal.hbrush, 1, 2 + GamesShown, "C", iFH, 1, 1, "", "", 0, 0, 0)
            End If
        Next

        ' Pads with "TBA" columns when the schedule holds fewer of the team's games than
        ' GetTeamGames reports; for example, 12 shown and 14 total adds TBA in columns 15 and 16.
        If GamesShown < iTotalGames Then
            For y = GamesShown + 1 To iTotalGames
                AddGridTB(Globals.glSeasonW.g_Team_AV_Header, "TBA", glGlobal.hbrush, 1, 2 + y, "C", iFH, 1, 1, "", "", 0, 0, 0)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns True when offensive player UID was not on the roster for the Game-th game of Team.
    ''' Games are counted in glScheduleDB index order from 1. The player is out when that game's
    ''' week is before GIn or, with a nonzero GOut, after GOut. For example, GIn 3 and GOut 0 give
    ''' True for a week 2 game and False from week 3 on. A Game beyond the team's schedule finds no
    ''' match and returns False. ShowAV skips the cell when the result is True.
    ''' </summary>
    Public Function INOUT(UID As Integer, Team As Integer, Game As Integer) As Boolean
        INOUT = False
        Dim TGame = 0
        For count = 1 To Globals.glScheduleDB.Count - 1
            With Globals.glScheduleDB(count)
                If .t(0) = Team Or .t(1) = Team Then
                    TGame = TGame + 1
                    If TGame = Game Then
                        INOUT = glPlayersDB(UID).GIn > .Week Or (glPlayersDB(UID).GOut <> 0 And glPlayersDB(UID).GOut < .Week)
                        If INOUT Then Return True
                        Exit Function

                    End If
                End If
            End With
        Next
    End Function

    ''' <summary>
    ''' Same roster test as INOUT, applied to glDefDB records for offensive line and defense rows.
    ''' </summary>
    Public Function INOUTD(UID As Integer, Team As Integer, Game As Integer) As Boolean
        INOUTD = False
        Dim TGame = 0
        For count = 1 To Globals.glScheduleDB.Count - 1
            With Globals.glScheduleDB(count)
                If .t(0) = Team Or .t(1) = Team Then
                    TGame = TGame + 1
                    If TGame = Game Then
                        INOUTD = glDefDB(UID).GIn > .Week Or (glDefDB(UID).GOut <> 0 And glDefDB(UID).GOut < .Week)
                        Exit Function

                    End If
                End If
            End With
        Next
    End Function
    ''' <summary>
    ''' Rebuilds the body grid from AVP, which must already be filled and sorted. Team_Inj_Click
    ''' calls this method on its own after a state change, so rows and order stay as they were and
    ''' only cell states are read again. RecalcInjuries runs before any row is drawn.
    ''' </summary>
    Sub ShowAV()

        'Format Grid
        SetGrid(Globals.glSeasonW.g_Team_AV, 0, 23, 0, "41111111111111111111111")
        FormatAVGrid(Globals.glSeasonW.g_Team_AV)
        RecalcInjuries()
        Dim gamecount, iTotalGames As Integer
        Dim iFH = 15
        GetTeamGames(gamecount, iTotalGames, Globals.glGlobal.Team, 0)
        Dim GamesShown = 0
        ' iRowCount is the last row index used; it starts at -1 so the first added row is 0, and
        ' each AddGridRow below is paired with one increment so text lands on the row just added.
        Dim iRowCount As Integer = -1

        Dim str, strsub As String
        For iP = 0 To AVP.Count - 1
            ' GamesShown is reused here to hold the current group number. It starts at 0, so the
            ' first entry always opens a group, and because SortAV keeps each group together, each
            ' group gets exactly one heading row.
            If AVP(iP).Data(1) <> GamesShown Then
                GamesShown = AVP(iP).Data(1)
                str = "" : strsub = ""
                Select Case AVP(iP).Data(1)
                    Case 1
                        str = "Quarterbacks" : strsub = "ST"
                    Case 2
                        str = "Running Backs" : strsub = "Inj"
                    Case 3
                        str = "Tight Ends"
                        ' "Ends" replaces the usual name when the season option Y50 is set, or
                        ' when the team is not a Draft team and has its own Y50 flag; Not binds
                        ' tighter than And, which binds tighter than Or.
                        If glSeasonOpt.Y50 Or Not glTeamDB(Globals.glGlobal.Team).Draft And glTeamDB(Globals.glGlobal.Team).Y50 Then str = "Ends"
                    Case 4
                        str = "Wide Receivers"
                        If glSeasonOpt.Y50 Or Not glTeamDB(Globals.glGlobal.Team).Draft And glTeamDB(Globals.glGlobal.Team).Y50 Then str = "Flankers"

                    Case 5
                        str = "Punters"
                    Case 6
                        str = "Kickers"
                    Case 7
                        str = "Punt Returners"
                    Case 8
                        str = "Kick Returners"
                    Case 9
                        str = "Centers"
                    Case 10
                        str = "Guards"
                    Case 11
                        str = "Tackles"
                    Case 12
                        str = "Offensive Line"
                    Case 13
                        str = "Defensive Ends"
                    Case 14
                        str = "Defensive Tackles"
                    Case 15
                        str = "Defensive Line"
                    Case 16
                        str = "Linebackers"
                    Case 17
                        str = "Cornerbacks"
                    Case 18
                        str = "Safeties"
                    Case 19
                        str = "Defensive Backs"
                End Select
                iRowCount = iRowCount + 1

                ' Group heading rows are one thirtieth of the window height; player rows are one
                ' twenty-fifth.
                AddGridRow(Globals.glSeasonW.g_Team_AV, Globals.glSeasonW.ActualHeight / 30)
                AddGridTB(Globals.glSeasonW.g_Team_AV, str, glGlobal.hbrush, iRowCount, 0, "LB", iFH, 1, 1, "", "", 0, 0, 0)
                AddGridTB(Globals.glSeasonW.g_Team_AV, strsub, glGlobal.hbrush, iRowCount, 2, "C", iFH, 1, 1, "", "", 0, 0, 0)
            End If


            'Show Row
            iRowCount = iRowCount + 1

            AddGridRow(Globals.glSeasonW.g_Team_AV, Globals.glSeasonW.ActualHeight / 25)
            ' Groups 9 to 19 come from FindAV's offensive line and defense branches and index
            ' glDefDB; groups 1 to 8 index glPlayersDB. Continue For stops the row from being
            ' drawn a second time below.
            If AVP(iP).Data(1) > 8 Then

                With glDefDB(AVP(iP).Data(0))
                    AddGridTB(Globals.glSeasonW.g_Team_AV, fGetNameP(.UID), glGlobal.fBrush, iRowCount, 0, "L", iFH, 1, 1, "", "", 0, 0, 0)
                    AddGridTB(Globals.glSeasonW.g_Team_AV, fGetPosStringD(AVP(iP).Data(0)), glGlobal.fBrush, iRowCount, 1, "L", iFH, 1, 1, "", "", 0, 0, 0)
                    'Is Functional - Then show the times probally injured on team
                    '#RATING On team_av
                    Dim InjCount As Integer = 0
                    For inj = 1 To 20
                        If .Injured(inj) > 0 Then InjCount = InjCount + 1
                    Next
                    ' Counts the team games, located through fFindWeek, whose week falls between
                    ' GIn and GOut, where a GOut of 0 means still on the team; iTotalGames -
                    ' iCount is then the number of games the player was absent.
                    Dim iCount = 0
                    For y = 1 To iTotalGames
                        Dim iWeek = fFindWeek(Globals.glGlobal.Team, y)
                        If .GIn <= iWeek Then
                            If .GOut >= iWeek Or .GOut = 0 Then iCount = iCount + 1
                        End If
                    Next
                    ' The column 2 text is InjThisSeason over InjRat reduced by the games absent.
                    ' For example, 14 games, 10 on the roster, InjRat 6 and InjThisSeason 1 give
                    ' "1 / 2". When the reduced figure is 0, the text is blank.
                    Dim sPer As String = Format(.InjThisSeason, "") & " / " & Format(.InjRat - (iTotalGames - iCount), "")
                    If .InjRat - (iTotalGames - iCount) = 0 Then sPer = ""
                    Dim bNonFunctional = False
                    ' Groups 9 to 12 need KeyOff and the defense groups need KeyDef; a row without
                    ' the flag keeps its name and position but gets no column 2 text and no game
                    ' cells.
                    Select Case AVP(iP).Data(1)
                        Case 9 To 12
                            If Not (.Def.KeyOff) Then bNonFunctional = True
                        Case Else
                            If Not (.Def.KeyDef) Then bNonFunctional = True

                    End Select
                    If Not bNonFunctional Then AddGridTB(Globals.glSeasonW.g_Team_AV, sPer, glGlobal.fBrush, iRowCount, 2, "C", iFH, 1, 1, "", "", 0, 0, 0)

                    ' One cell per game the player was on the roster for, placed in column c + 2
                    ' so game 1 sits in column 3, as in the header.
                    For c = 1 To iTotalGames
                        If Not INOUTD(AVP(iP).Data(0), Globals.glGlobal.Team, c) = True Then
                            Dim bOK = fOKToInjure(.UID, Globals.glGlobal.Team, c)
                            ' The Tag encodes kind, record index and game as "2:index:game", where
                            ' kind 2 tells Team_Inj_Click to use glDefDB; an empty tag makes the
                            ' cell read-only.
                            Dim sCanClick As String = "2:" & Format(AVP(iP).Data(0), "") & ":" & Format(c, "")
                            ' When fOKToInjure refuses, a cell in state 0 or -1 cannot change, but
                            ' a cell already in another state stays clickable so it can be cleared
                            ' back to 0.
                            If Not bOK And (.Injured(c) = 0 Or .Injured(c) = -1) Then sCanClick = ""
                            If c < gamecount Then sCanClick = ""
                            Dim bArchived = False
                            ' Games before gamecount are drawn as archived and are never
                            ' clickable; glGlobal.TeamFromGame makes every cell read-only.
                            If c < gamecount Then
                                sCanClick = "" : bArchived = True
                            End If
                            If glGlobal.TeamFromGame Then sCanClick = ""
                            If Not bNonFunctional Then Call ShowAVBorder(Globals.glSeasonW.g_Team_AV, iRowCount, c + 2, bArchived, .Injured(c), sCanClick)
                        End If
                    Next
                End With
                Continue For
            End If
            ' Offense and special teams rows from glPlayersDB, built the same way as above except
            ' for the quarterback figure and the tag kinds.
            With glPlayersDB(AVP(iP).Data(0))
                AddGridTB(Globals.glSeasonW.g_Team_AV, fGetNameP(.UID), glGlobal.fBrush, iRowCount, 0, "L", iFH, 1, 1, "", "", 0, 0, 0)
                AddGridTB(Globals.glSeasonW.g_Team_AV, fGetPosStringO(AVP(iP).Data(0)), glGlobal.fBrush, iRowCount, 1, "L", iFH, 1, 1, "", "", 0, 0, 0)
                'Is Functional - Then show the times probally injured on team
                '#RATING On team_av
                Dim InjCount As Integer = 0
                For inj = 1 To 20
                    If .Injured(inj) > 0 Then InjCount = InjCount + 1
                Next
                Dim iCount = 0
                For y = 1 To iTotalGames
                    Dim iWeek = fFindWeek(Globals.glGlobal.Team, y)
                    If .GIn <= iWeek Then
                        If .GOut >= iWeek Or .GOut = 0 Then iCount = iCount + 1
                    End If
                Next
                Dim sPer As String = Format(.InjThisSeason, "") & " / " & Format(.InjRat - (iTotalGames - iCount), "")
                If .InjRat - (iTotalGames - iCount) = 0 Then sPer = ""
                ' Quarterback rows replace the injury text with a share of games: the player's
                ' ATTS over the team total QBAtt, times iTotalGames, rounded. For example, 300 of
                ' 450 attempts over 14 games gives 9.33, shown as "9". A team total of 0 shows "0"
                ' instead of dividing.
                If AVP(iP).Data(1) = 1 Then sPer = If(QBAtt = 0, "0", Format(Math.Round(.QB.ATTS / QBAtt * iTotalGames, 0), ""))
                AddGridTB(Globals.glSeasonW.g_Team_AV, sPer, glGlobal.fBrush, iRowCount, 2, "C", iFH, 1, 1, "", "", 0, 0, 0)

                For c = 1 To iTotalGames
                    If Not INOUT(AVP(iP).Data(0), Globals.glGlobal.Team, c) = True Then
                        Dim bOK = fOKToInjure(.UID, Globals.glGlobal.Team, c)
                        ' Kind 1 tags toggle an injury; quarterbacks get kind 3, which
                        ' Team_Inj_Click cycles through the -1 state instead.
                        Dim sCanClick As String = "1:" & Format(AVP(iP).Data(0), "") & ":" & Format(c, "")
                        If AVP(iP).Data(1) = 1 Then
                            sCanClick = "3:" & Format(AVP(iP).Data(0), "") & ":" & Format(c, "")
                        End If
                        ' For quarterbacks, the kind 3 tag is restored even when fOKToInjure
                        ' refuses, so a QB cell in state 0 or -1 stays clickable; the archived and
                        ' TeamFromGame checks below can still clear it.
                        If Not bOK And (.Injured(c) = 0 Or .Injured(c) = -1) Then
                            sCanClick = ""
                            If AVP(iP).Data(1) = 1 Then sCanClick = "3:" & Format(AVP(iP).Data(0), "") & ":" & Format(c, "")
                        End If
                        Dim bArchived = False
                        If c < gamecount Then
                            sCanClick = "" : bArchived = True
                        End If
                        If glGlobal.TeamFromGame Then sCanClick = ""
                        ' Unlike defensive rows, offensive rows always draw their cells, with no
                        ' key-player check.
                        Call ShowAVBorder(Globals.glSeasonW.g_Team_AV, iRowCount, c + 2, bArchived, .Injured(c), sCanClick)
                    End If
                Next
            End With
        Next
    End Sub

    ''' <summary>
    ''' Handles a click on a game cell. The Tag built in ShowAV splits into kind, record index and
    ''' game number, and the game number indexes the Injured array directly.
    ''' </summary>
    Public Sub Team_Inj_Click(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
        Dim stemp = Split(CType(sender, FrameworkElement).Tag, ":")
        If stemp(0) = 1 Then
            'Injure Player
            Select Case glPlayersDB(stemp(1)).Injured(stemp(2))
                ' Kind 1: a cell in state 0 or -1 becomes 1, and any other state, such as 1, 2 or
                ' -3, goes back to 0.
                Case -1, 0
                    glPlayersDB(stemp(1)).Injured(stemp(2)) = 1
                Case Else
                    glPlayersDB(stemp(1)).Injured(stemp(2)) = 0
            End Select
        ElseIf stemp(0) = 3 Then
            Select Case glPlayersDB(stemp(1)).Injured(stemp(2))
                Case -1
                    glPlayersDB(stemp(1)).Injured(stemp(2)) = 0
                ' Kind 3, for quarterbacks: -1 returns to 0, and any other nonzero state goes to
                ' 0. A 0 becomes -1, and every other glPlayersDB record on the same team has its
                ' -1 for that game reset to 0, so -1 stays with one player per team in each game.
                Case 0
                    glPlayersDB(stemp(1)).Injured(stemp(2)) = -1
                    For plrcount = 1 To glPlayersDB.Count - 1
                        If plrcount <> Val(stemp(1)) Then
                            If glPlayersDB(plrcount).Team = glPlayersDB(Val(stemp(1))).Team Then
                                If glPlayersDB(plrcount).Injured(stemp(2)) = -1 Then glPlayersDB(plrcount).Injured(stemp(2)) = 0
                            End If
                        End If
                    Next
                Case Else
                    glPlayersDB(stemp(1)).Injured(stemp(2)) = 0
            End Select
        Else
            'As Above, but non-offensive Player
            Select Case glDefDB(stemp(1)).Injured(stemp(2))
                Case -1, 0
                    glDefDB(stemp(1)).Injured(stemp(2)) = 1
                Case Else
                    glDefDB(stemp(1)).Injured(stemp(2)) = 0
            End Select
        End If
        ' Only the body is redrawn; AVP and the header stay as they are.
        ShowAV()
    End Sub

    ''' <summary>
    ''' Draws one game cell as a square border sized to one thirty-fifth of the window height,
    ''' colored by the Injured state. 0 or -1 is dark green, 1 dark orange, 2 indian red, and -3
    ''' indian red with a green left half; other values get no background. CanClick becomes the Tag
    ''' and, when it is not empty, the click handler is attached.
    ''' </summary>
    Sub ShowAVBorder(g As Grid, Row As Integer, Col As Integer, Archived As Boolean, Color As Integer, CanClick As String)

        Dim b As New Border
        b.Width = Globals.glSeasonW.ActualHeight / 35
        b.SnapsToDevicePixels = True
        b.BorderBrush = Brushes.White

        'Work out size of Row 
        Dim x As Integer = Globals.glSeasonW.ActualHeight / 25
        Dim Half = 0
        Dim Letter As String = ""
        b.Tag = CanClick
        ' Read-only cells are marked "x", archived cells drop the letter, and state -1 puts "S" in
        ' front, so a read-only -1 cell shows "Sx" and an archived -1 cell shows "S".
        If CanClick <> "" Then
            AddHandler b.MouseDown, AddressOf Team_Inj_Click

        Else
            Letter = "x"
        End If
        If Archived Then Letter = ""
        b.BorderThickness = New Thickness(1)
        Select Case Color
            Case -1, 0
                b.Background = Brushes.DarkGreen
                If Color = -1 Then
                    Letter = "S" & Letter
                End If
            Case -3
                b.Background = Brushes.IndianRed
                Half = 1
            Case 1
                b.Background = Brushes.DarkOrange
            Case 2
                b.Background = Brushes.IndianRed
                Half = 0
        End Select
        b.Height = b.Width
        b.Margin = New Thickness(1)
        Grid.SetRow(b, Row)
        Grid.SetColumn(b, Col)

        Dim g2 As New Grid
        g2.SnapsToDevicePixels = True
        g2.Margin = New Thickness(0)
        b.Padding = New Thickness(0)
        g2.ColumnDefinitions.Add(New ColumnDefinition())
        g2.ColumnDefinitions.Add(New ColumnDefinition())

        ' The green border sits in column 0 of the inner two-column grid by default, so it covers
        ' the left half of the cell.
        If Half = 1 Then
            Dim b2 As New Border
            b2.Background = Brushes.Green
            g2.Children.Add(b2)
        End If
        b.Child = g2


        If Letter <> "" Then

            Dim tb As New TextBlock
            tb.FontSize = GetFontSize(14, False)
            tb.Foreground = Brushes.White
            tb.Text = Letter
            tb.FontWeight = FontWeights.Bold
            tb.TextAlignment = TextAlignment.Center
            ' Measures the text to center it vertically: the top padding is half the gap between
            ' the row height x and the text height. For example, a row of 40 and text of 18 give
            ' padding 11, while text taller than the row gives 0.
            tb.Measure(New Size(GetFontWidth(GetFontSize(14, False), Letter), GetFontHeight(GetFontSize(14, False))))
            Dim h2 As Integer = tb.DesiredSize.Height
            Dim diff2 As Integer = (x - h2) / 2
            If diff2 < 0 Then diff2 = 0
            tb.Padding = New Thickness(0, diff2, 0, 0)
            tb.Height = x
            tb.HorizontalAlignment = HorizontalAlignment.Stretch
            tb.VerticalAlignment = VerticalAlignment.Center
            g2.Children.Add(tb)
            Grid.SetColumnSpan(tb, 2)

        End If
        g.Children.Add(b)


        ' Archived cells are drawn dimmer.
        If Archived Then b.Opacity = 0.7

    End Sub


    ''' <summary>
    ''' Builds a backslash-separated list of roles for glPlayersDB record iP, in this order: QB, the
    ''' RB and Rec position names from fGetFullPos, then K, P, KR and PR when base attempts exist,
    ''' then the positions of linked glDefDB record CrossDef when it is in range. For example, an RB
    ''' who also returns kicks gives the RB position name followed by "\KR".
    ''' </summary>
    Function fGetPosStringO(iP As Integer)
        ' strchk is an Object passed to AddSlash's ByRef String parameter, so the added slash is
        ' copied back into it.
        Dim strchk As Object = ""
        With glPlayersDB(iP)
            If .QB.IsQB Then strchk = "QB"
            If .RB.Pos > 0 Then
                AddSlash(strchk)
                strchk = strchk & fGetFullPos(.RB.Pos, Globals.glGlobal.Team)
            End If
            If .Rec.Pos > 0 Then
                AddSlash(strchk)
                strchk = strchk & fGetFullPos(.Rec.Pos, Globals.glGlobal.Team)
            End If
            If .K.BaseFG_Att + .K.BaseKO_Att + .K.BaseXP_Att > 0 Then
                AddSlash(strchk)
                strchk = strchk & "K"
            End If
            If .P.BaseP_Att > 0 Then
                AddSlash(strchk)
                strchk = strchk & "P"
            End If
            If .KR.BaseKR_Att > 0 Then
                AddSlash(strchk)
                strchk = strchk & "KR"
            End If
            If .PR.BasePR_Att > 0 Then
                AddSlash(strchk)
                strchk = strchk & "PR"
            End If
            If .CrossDef > 0 And .CrossDef <= glDefDB.Count - 1 Then
                With glDefDB(.CrossDef)
                    If .Def.OffPos > 0 Then
                        AddSlash(strchk)
                        strchk = strchk & fGetFullPos(.Def.OffPos, Globals.glGlobal.Team)
                    End If
                    If .Def.DefPos > 0 Then
                        AddSlash(strchk)
                        strchk = strchk & fGetFullPos(.Def.DefPos, Globals.glGlobal.Team)
                    End If
                End With
            End If
        End With
        fGetPosStringO = strchk
    End Function
    ''' <summary>
    ''' Mirror of fGetPosStringO for glDefDB record iP: the roles of linked glPlayersDB record
    ''' CrossSkill come first, then this record's OffPos and DefPos names.
    ''' </summary>
    Function fGetPosStringD(iP As Integer)
        Dim strchk As Object = ""
        With glDefDB(iP)
            If .CrossSkill > 0 Then
                With glPlayersDB(.CrossSkill)
                    If .QB.IsQB Then strchk = "QB"
                    If .RB.Pos > 0 Then
                        AddSlash(strchk)
                        strchk = strchk & fGetFullPos(.RB.Pos, Globals.glGlobal.Team)
                    End If
                    If .Rec.Pos > 0 Then
                        AddSlash(strchk)
                        strchk = strchk & fGetFullPos(.Rec.Pos, Globals.glGlobal.Team)
                    End If
                    If .K.BaseFG_Att + .K.BaseKO_Att + .K.BaseXP_Att > 0 Then
                        AddSlash(strchk)
                        strchk = strchk & "K"
                    End If
                    If .P.BaseP_Att > 0 Then
                        AddSlash(strchk)
                        strchk = strchk & "P"
                    End If
                    If .KR.BaseKR_Att > 0 Then
                        AddSlash(strchk)
                        strchk = strchk & "KR"
                    End If
                    If .PR.BasePR_Att > 0 Then
                        AddSlash(strchk)
                        strchk = strchk & "PR"
                    End If
                End With
            End If

            If .Def.OffPos > 0 Then
                AddSlash(strchk)
                strchk = strchk & fGetFullPos(.Def.OffPos, Globals.glGlobal.Team)
            End If
            If .Def.DefPos > 0 Then
                AddSlash(strchk)
                strchk = strchk & fGetFullPos(.Def.DefPos, Globals.glGlobal.Team)

            End If
        End With
        fGetPosStringD = strchk
    End Function

    ''' <summary>
    ''' Adds a separator only after existing text, so a list never starts with a backslash.
    ''' </summary>
    Sub AddSlash(ByRef text As String)
        If text <> "" Then
            text = text & "\"
        End If
    End Sub

    ''' <summary>
    ''' Refills AVP for tab iWhich, taking only records of glGlobal.Team with GOut above -1. iWhich
    ''' 1 and 2 scan glPlayersDB, while 3 and 4 scan glDefDB. One player can yield several entries,
    ''' such as a QB who is also listed at RB. iCount tracks the index of the entry just added so
    ''' its Data slots can be set.
    ''' </summary>
    Sub FindAV(iWhich As Integer)
        Dim iCount As Integer = -1
        QBAtt = 0
        AVP.Clear()
        'Get Offense
        If iWhich < 3 Then
            For p = 1 To glPlayersDB.Count - 1
                With Globals.glPlayersDB(p)
                    If .Team = Globals.glGlobal.Team And .GOut > -1 Then
                        Select Case iWhich
                            Case 1
                                If .QB.IsQB Then
                                    iCount = iCount + 1
                                    AVP.Add(New c_Stats1_COL(2))
                                    AVP(iCount).Data(0) = p
                                    AVP(iCount).Data(1) = 1
                                    AVP(iCount).Data(2) = .QB.ATTS
                                    QBAtt = QBAtt + .QB.ATTS
                                End If
                                If .RB.Pos > 0 Then
                                    iCount = iCount + 1
                                    AVP.Add(New c_Stats1_COL(2))
                                    AVP(iCount).Data(0) = p
                                    AVP(iCount).Data(1) = 2
                                    ' RB key: with RPGS 0 and RPG 12 the key is 112, and with RPGS
                                    ' 1 it is 12, so the RPGS term dominates the order while RPG
                                    ' stays under 100.
                                    AVP(iCount).Data(2) = (1 - .RB.RPGS) * 100 + .RB.RPG
                                End If

                                If .Rec.Pos > 0 Then
                                    iCount = iCount + 1
                                    AVP.Add(New c_Stats1_COL(2))
                                    AVP(iCount).Data(0) = p
                                    ' The receiver group is Rec.Pos minus 2; ShowAV names groups 3
                                    ' and 4 as tight ends and wide receivers.
                                    AVP(iCount).Data(1) = .Rec.Pos - 2
                                    ' Receiver key: the (1 - CPGS) term weighs 100, each unit of
                                    ' CPG weighs 10, and (1 - CPGAdd) breaks ties.
                                    AVP(iCount).Data(2) = (1 - .Rec.CPGS) * 100 + .Rec.CPG * 10 + (1 - .Rec.CPGAdd)
                                End If

                            Case 2

                                If .P.P_Att > 0 Then
                                    iCount = iCount + 1
                                    AVP.Add(New c_Stats1_COL(2))
                                    AVP(iCount).Data(0) = p
                                    AVP(iCount).Data(1) = 5
                                    AVP(iCount).Data(2) = .P.P_Att
                                End If
                                ' A kicker qualifies with any kickoff, field goal or extra point
                                ' attempt, but is ranked by field goal attempts alone.
                                If .K.KO_Att + .K.FG_Att + .K.XP_Att > 0 Then
                                    iCount = iCount + 1
                                    AVP.Add(New c_Stats1_COL(2))
                                    AVP(iCount).Data(0) = p
                                    AVP(iCount).Data(1) = 6
                                    AVP(iCount).Data(2) = .K.FG_Att
                                End If
                                If .PR.PR_Att > 0 Then
                                    iCount = iCount + 1
                                    AVP.Add(New c_Stats1_COL(2))
                                    AVP(iCount).Data(0) = p
                                    AVP(iCount).Data(1) = 7
                                    AVP(iCount).Data(2) = .PR.PR_Att
                                End If
                                If .KR.KR_Att > 0 Then
                                    iCount = iCount + 1
                                    AVP.Add(New c_Stats1_COL(2))
                                    AVP(iCount).Data(0) = p
                                    AVP(iCount).Data(1) = 8
                                    AVP(iCount).Data(2) = .KR.KR_Att
                                End If

                        End Select
                    End If
                End With
            Next
        Else
            For p = 1 To glDefDB.Count - 1
                With Globals.glDefDB(p)
                    If .Team = Globals.glGlobal.Team And .GOut > -1 Then
                        Select Case iWhich
                            Case 3
                                If .Def.OffPos > 0 Then


                                    iCount = iCount + 1
                                    AVP.Add(New c_Stats1_COL(2))
                                    AVP(iCount).Data(0) = p
                                    ' OffPos codes map to groups: 8 to centers (9), 9 to 11 to
                                    ' guards (10), 12 to 14 to tackles (11), and 7 to group 12,
                                    ' "Offensive Line".
                                    Select Case .Def.OffPos
                                        Case 8
                                            AVP(iCount).Data(1) = 9
                                        Case 9 To 11
                                            AVP(iCount).Data(1) = 10
                                        Case 12 To 14
                                            AVP(iCount).Data(1) = 11
                                        Case 7
                                            AVP(iCount).Data(1) = 12
                                    End Select
                                    Dim stemp As Integer = 0
                                    If .Def.KeyOff = True Then stemp = stemp + 100
                                    ' Key players get 100 added, so they sort ahead of the others;
                                    ' within each set, a lower InjRat ranks higher. For example, a
                                    ' KeyOff player with InjRat 20 scores 180, and a non-key
                                    ' player with InjRat 5 scores 95.
                                    AVP(iCount).Data(2) = 100 - .InjRat + stemp
                                End If
                            Case 4
                                If .Def.DefPos > 0 Then
                                    iCount = iCount + 1
                                    AVP.Add(New c_Stats1_COL(2))
                                    AVP(iCount).Data(0) = p
                                    ' DefPos codes map to groups: 16 to 13, 17 to 14, 15 to 15, 18
                                    ' to 20 to linebackers (16), 22 to 24 to cornerbacks (17), 25
                                    ' to 27 to safeties (18), and 21 to defensive backs (19).
                                    Select Case .Def.DefPos
                                        Case 16
                                            AVP(iCount).Data(1) = 13
                                        Case 17
                                            AVP(iCount).Data(1) = 14
                                        Case 15
                                            AVP(iCount).Data(1) = 15
                                        Case 18 To 20
                                            AVP(iCount).Data(1) = 16
                                        Case 22 To 24
                                            AVP(iCount).Data(1) = 17
                                        Case 25 To 27
                                            AVP(iCount).Data(1) = 18
                                        Case 21
                                            AVP(iCount).Data(1) = 19
                                    End Select

                                    Dim stemp As Integer = 0
                                    If .Def.KeyDef = True Then stemp = stemp + 100
                                    AVP(iCount).Data(2) = 100 - .InjRat + stemp
                                End If
                        End Select
                    End If
                End With
            Next
        End If
    End Sub

    ''' <summary>
    ''' Bubble sort of AVP, ascending by group Data(1) and, within a group, descending by key
    ''' Data(2); passes repeat until one makes no swap. Equal entries are never swapped, so they
    ''' keep their FindAV order. With zero or one entry the inner loop does not run, and the sort
    ''' ends after one pass.
    ''' </summary>
    Sub SortAV()
        Dim blnSorted As Boolean = True
        Do
            blnSorted = True
            For i As Integer = 0 To AVP.Count - 2
                Dim blnSwap As Boolean = False
                If AVP(i).Data(1) > AVP(i + 1).Data(1) Then blnSwap = True
                If AVP(i).Data(1) = AVP(i + 1).Data(1) Then
                    If AVP(i).Data(2) < AVP(i + 1).Data(2) Then blnSwap = True
                End If

                If blnSwap Then
                    blnSorted = False

                    blnSwap = False

                    'Swap
                    Dim temp As New c_Stats1_COL(2)
                    temp.Data(0) = AVP(i).Data(0)
                    temp.Data(1) = AVP(i).Data(1)
                    temp.Data(2) = AVP(i).Data(2)
                    AVP(i).Data(0) = AVP(i + 1).Data(0)
                    AVP(i).Data(1) = AVP(i + 1).Data(1)
                    AVP(i).Data(2) = AVP(i + 1).Data(2)
                    AVP(i + 1).Data(0) = temp.Data(0)
                    AVP(i + 1).Data(1) = temp.Data(1)
                    AVP(i + 1).Data(2) = temp.Data(2)


                End If
            Next
        Loop Until blnSorted = True
    End Sub

End Module
