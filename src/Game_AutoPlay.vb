' Runs games automatically from the season window. AP_Click reads the clicked element's Tag and
' clears the navigation and autoplay panels. It then starts AutoPlayGame for a day, a week or a
' whole season, runs a quick-play pass that records per-team statistics, sets the stop flag, or
' hands off to the real-time setup or resume code. AutoPlayGame calls fPlayNext and SetFixtures in
' a loop and keeps a running game count, which UpdateQPDisplay or the status text shows as
' progress. The handler and the loop share glGlobal.APStop, glGlobal.AP, glGlobal.Lock and
' glSeasonOpt.NextGame.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Module Game_AutoPlay

    ''' <summary>
    ''' The Tag string chooses the action; a Tag that matches no case only clears the panels and
    ''' releases the lock.
    ''' </summary>
    Public Sub AP_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim lTag As Object = CType(sender, FrameworkElement).Tag

        glSeasonW.stk_nav.Children.Clear()
        glSeasonW.stk_autoplay.Children.Clear()

        glSeasonW.stk_nav.Refresh()
        glSeasonW.stk_autoplay.Refresh()

        Select Case lTag
            Case "AP_Day"
                AutoPlayGame(True, False)
            Case "AP_Week"
                AutoPlayGame(False, True)
            Case "AP_Season"
                AutoPlayGame(False)
            Case "AP_Quick"
                ' Quick play resizes the collection arrays. glTestPunt gets one row per free team
                ' and six columns, and the two grids run 0 to 100 by 0 to 20, though row and
                ' column 0 are never printed below.
                ReDim glTestPunt(glSeasonOpt.FreeTeams, 5)
                ReDim glTestPuntNew(100, 20)
                ReDim glTestPuntSuccess(100, 20)

                Library_AllProjects.KillFile(glUserPath & "2022-Overtime.txt")
                For ilTeam As Integer = 1 To glSeasonOpt.FreeTeams
                    ' Columns 0 and 1 take each team's figures before the run and columns 2 and 3
                    ' the totals after it, so these must be read before AutoPlayGame starts.
                    glTestPunt(ilTeam, 0) = glTeamDB(ilTeam).StatsD(28)
                    glTestPunt(ilTeam, 1) = glTeamDB(ilTeam).StatsO(22)
                    glTeamDB(ilTeam).KOFCChance = 0
                Next

                AutoPlayGame(False, False, True)

                For ilTeam As Integer = 1 To glSeasonOpt.FreeTeams
                    glTestPunt(ilTeam, 2) = glTStatsD(50, ilTeam)
                    glTestPunt(ilTeam, 3) = glTStatsO(88, ilTeam)
                Next

                Test_Track.OutputTestPunt()

                For ilTeam As Integer = 1 To 100
                    Dim llText As String = ""
                    For ilPY As Integer = 1 To 20
                        llText &= glTestPuntNew(ilTeam, ilPY) & ","
                    Next
                    Debug.Print(llText)

                Next
                Debug.Print("----------------")
                For ilTeam As Integer = 1 To 100
                    Dim llText As String = ""
                    For ilPY As Integer = 1 To 20
                        llText &= glTestPuntSuccess(ilTeam, ilPY) & ","
                    Next
                    Debug.Print(llText)

                Next
            Case "AP_Stop"
                ' Only sets the flag; AutoPlayGame tests it at the end of each pass, so the game
                ' in progress still finishes.
                glGlobal.APStop = True
            Case "RTS"
                Mouse.OverrideCursor = Cursors.Wait
                SetupRTS()
            Case "RTS_Resume"
                RTS_Resume.ResumeRTS()
            Case "Import"

        End Select

        ' Runs after every case, so the lock is released once the chosen action returns.
        glGlobal.Lock = False

    End Sub
    ''' <summary>
    ''' Plays games in schedule order from glSeasonOpt.NextGame. sDayOnly stops when the next game's
    ''' Day differs from the first game's, and sWeekOnly when its Week differs from the current
    ''' game's. QP and APFile turn off the per-game redraw; APFile also skips the button clearing
    ''' and the final save.
    ''' </summary>
    Public Sub AutoPlayGame(ByVal sDayOnly As Boolean, Optional ByVal sWeekOnly As Boolean = False, Optional ByVal QP As Boolean = False, Optional ByVal APFile As Boolean = False)
        Dim LoopAgain As Boolean
        Dim ilTD As Integer
        Dim ilMonth As Integer

        Dim ilGame As Integer
        Dim NoofGames As Integer

        Dim ilWeek As Integer
        Dim ilResult As Integer

        SetFixtures()
        If glSeasonOpt.NextGame > glScheduleDB.Count - 1 Then
            Exit Sub
        End If

        ' Starts the counter at the number of already archived games, so progress reads as a
        ' season total. For example, 37 archived plus 3 played gives 40, which triggers a QP
        ' update because 40 Mod 10 = 0.
        For ilGame = 1 To glScheduleDB.Count - 1
            If glScheduleDB(glScheduleNos(ilGame)).Archived = True Then
                NoofGames += 1
            End If

        Next

        glGlobal.APStop = False

        ' Autoplay never starts a game that involves a ControlNew team, a demo game after week 2,
        ' or a game already started.
        If glTeamDB(glScheduleDB(glSeasonOpt.NextGame).t(0)).ControlNew = True Then Exit Sub
        If glTeamDB(glScheduleDB(glSeasonOpt.NextGame).t(1)).ControlNew = True Then Exit Sub
        If glRegister.Demo Then If glScheduleDB(glSeasonOpt.NextGame).Week > 2 Then Exit Sub


        If fGAStarted(glSeasonOpt.NextGame) Then Exit Sub

        glGlobal.AP = True

        If APFile = False Then ClearAPButtons()

        ilTD = glScheduleDB(glSeasonOpt.NextGame).Day
        ilMonth = glScheduleDB(glSeasonOpt.NextGame).Month

        LoopAgain = True

        Do
            ilResult = fPlayNext(False, True)

            If ilResult > 0 Then LoopAgain = False

            SetFixtures()

            NoofGames += 1

            If QP = True And NoofGames Mod 10 = 0 Then
                UpdateQPDisplay(NoofGames)
                DoEvents()
            End If

            If APFile = True And NoofGames Mod 50 = 0 Then
                glGlobal.V9Msg.Text = glGlobal.Year & ": " & Format(NoofGames, "") & " / " & Format(glScheduleDB.Count - 1, "")
                DoEvents()
            End If

            If glRegister.Demo Then If glScheduleDB(glSeasonOpt.NextGame).Week > 2 Then LoopAgain = False
            ' Clamps NextGame to the last index so the lookups below stay in range after the final
            ' game; an archived next game also ends play.
            If glSeasonOpt.NextGame > glScheduleDB.Count - 1 Then
                glSeasonOpt.NextGame = glScheduleDB.Count - 1
                LoopAgain = False
            Else
                If glScheduleDB(glSeasonOpt.NextGame).Archived = True Then LoopAgain = False
            End If
            If sDayOnly = True And LoopAgain = True Then

                If glScheduleDB(glSeasonOpt.NextGame).Day <> ilTD Then
                    LoopAgain = False
                End If

            End If

            glSeasonOpt.CurrentWeek = glScheduleDB(glGA(glGlobal.RTSGame).id).Week

            If sWeekOnly = True And LoopAgain = True Then
                ilWeek = glScheduleDB(glGA(glGlobal.RTSGame).id).Week

                glSeasonOpt.CurrentWeek = ilWeek

                If ilWeek <> glScheduleDB(glSeasonOpt.NextGame).Week Then
                    LoopAgain = False
                End If
            End If
            ' The checks that guard the first game are repeated for each following one, so play
            ' halts just before a human-controlled or already started game.
            If LoopAgain = True Then
                If glTeamDB(glScheduleDB(glSeasonOpt.NextGame).t(0)).ControlNew = True Then LoopAgain = False
                If glTeamDB(glScheduleDB(glSeasonOpt.NextGame).t(1)).ControlNew = True Then LoopAgain = False
            End If
            If LoopAgain = True Then If fGAStarted(glSeasonOpt.NextGame) Then LoopAgain = False

            If QP = False And APFile = False Then
                ShowSchedule(False, True)
                ClearAPButtons()
                glSeasonW.Refresh()
                DoEvents()
            End If

        Loop Until LoopAgain = False Or glGlobal.APStop = True

        ' Ordinary play and quick play clear the stop flag, save the season and redraw; APFile
        ' runs skip this step.
        If APFile = False Then

            glGlobal.APStop = False
            LoadSaveSeason(False, False)
            glGlobal.AP = False

            ShowSchedule(False, False)
        End If

        If fSeasonOver() Then SetSeasonMenu(1)

    End Sub
    ''' <summary>
    ''' Writes "iP / total" into the first TextBlock in the autoplay panel; if the panel holds no
    ''' TextBlock, nothing is shown.
    ''' </summary>
    Public Sub UpdateQPDisplay(ByVal iP As Integer)

        For ilCtr As Integer = 0 To glSeasonW.stk_autoplay.Children.Count - 1
            If glSeasonW.stk_autoplay.Children(ilCtr).GetType.FullName = GetType(TextBlock).FullName Then
                Dim T As TextBlock = glSeasonW.stk_autoplay.Children(ilCtr)
                T.Text = " Press S to stop Autoplay.  Progress: " & Format(iP, "") & " / " & Format(glScheduleDB.Count - 1, "") & " "

                Exit For

            End If
        Next

        DoEvents()

    End Sub
End Module
