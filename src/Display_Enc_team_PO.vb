' Rebuilds the game list in glSeasonW.dp_EncTeamStuff from every game in glEncGamesP where either
' side's franchise is glGlobal.Team. Games are grouped into bordered stack panels, one per run of
' consecutive games sharing a Year. Each panel sits in its own row of a single outer grid. Each
' game gets a grid row with the team, opponent, result letter, score, date, stadium, name,
' optional "@" and "(OT)" markers and a Boxscore link. That link passes the game's list index to
' Display_Enc_Team.EncBoxScore_Click through its tag. The whole view is rebuilt on every call.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Module Display_Enc_team_PO

    Public Sub ShowEncTeamPO()

        '############################################################################################################
        'Update W - Player

        '############################################################################################################

        'Local Storage for Performance

        Dim i As Integer

        ' i holds the year of the group being filled; starting at 0 means the first game with a
        ' nonzero Year opens a group.
        i = 0

        '############################################################################################################

        Dim ds As DockPanel = glSeasonW.dp_EncTeamStuff

        ' Clearing first keeps repeated calls from stacking duplicate lists.
        ds.Children.Clear()

        Dim UP1 As New Grid
        ds.Children.Add(UP1)

        Dim LinesCounter As Integer = -1

        Dim sp_Year As New StackPanel

        '############################################################################################################
        'This is how to add things at particular positions
        Dim EncGameCounter As Integer

        ' The loop starts at index 1, so entry 0 of glEncGamesP is never shown; with fewer than
        ' two entries only the empty outer grid remains.
        For EncGameCounter = 1 To glEncGamesP.Count - 1

            Dim EncGame1 As c_EncGames = glEncGamesP(EncGameCounter)

            Dim flop As Integer = 0

            ' Or (not OrElse) evaluates both sides, so both Teams lookups always run.
            If glEncTeams(EncGame1.Teams(0)).Franchise = glGlobal.Team Or _
            glEncTeams(EncGame1.Teams(1)).Franchise = glGlobal.Team Then

                ' flop marks the user's side: 0 when Teams(0) is theirs, 1 when Teams(1) is; if
                ' both match, flop ends as 1.
                If glEncTeams(EncGame1.Teams(1)).Franchise = glGlobal.Team Then
                    flop = 1
                End If

                Dim GridGame1 As New Grid

                SetGrid(GridGame1, 0, 10, CSng(glSeasonW.ActualHeight / 30), "4121441663")

                ' A group opens whenever Year differs from the previous shown game's, so grouping
                ' relies on year order; years A, B, A produce three panels.
                If EncGame1.Year <> i Then

                    sp_Year = New StackPanel

                    Dim b1 As New Border

                    b1.BorderBrush = glGlobal.fBrush
                    b1.BorderThickness = New Thickness(GetThickness(2))
                    b1.Background = GetSkinBrushTBD()
                    b1.Background.Opacity = 0.6
                    UP1.Children.Add(b1)

                    b1.Child = sp_Year

                    LinesCounter = LinesCounter + 1

                    b1.Width = glSeasonW.ActualWidth * 0.9
                    sp_Year.Width = glSeasonW.ActualWidth * 0.9

                    b1.Margin = New Thickness(GetThickness(5))

                    b1.SetValue(DockPanel.DockProperty, Dock.Top)

                    sp_Year.HorizontalAlignment = HorizontalAlignment.Left

                    ' Each group panel takes a new row of UP1 so the panels stack vertically.
                    AddGridRow(UP1, 0)
                    b1.SetValue(Grid.RowProperty, UP1.RowDefinitions.Count - 1)

                    i = EncGame1.Year

                    ' The year header goes on an extra first row of the game grid that opened the
                    ' group, so that game's own row comes after it.
                    AddGridRow(GridGame1, 0)
                    AddGridTB(GridGame1, glEncYear(EncGame1.Year).Name, glGlobal.hbrush, GridGame1.RowDefinitions.Count - 1, 0, "LB", 18, 1, 10, "", "", 0, 0.0F, 0.0F)

                End If

                sp_Year.Children.Add(GridGame1)

                ' sp_Year.Width is set only when a group opens, so every game in the group gets
                ' the same width.
                GridGame1.Width = sp_Year.Width * 0.98

                ' Example: Teams = (X, Mine) and Score = (14, 21) give flop 1, tScore 21 and
                ' oScore 14, which shows "W" and "21-14".
                Dim tScore As Integer = EncGame1.Score(flop)
                Dim oScore As Integer = EncGame1.Score(1 - flop)

                AddGridRow(GridGame1, 0)
                ' Every later cell uses RowDefinitions.Count - 1, so it lands on the row just
                ' added, below any year header.
                AddGridTB(GridGame1, glEncTeams(EncGame1.Teams(flop)).AKA, glGlobal.fBrush, GridGame1.RowDefinitions.Count - 1, 0, "L", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                AddGridTB(GridGame1, glEncTeams(EncGame1.Teams(1 - flop)).AKA, glGlobal.fBrush, GridGame1.RowDefinitions.Count - 1, 5, "L", 16, 1, 1, "", "", 0, 0.0F, 0.0F)

                If tScore > oScore Then
                    'Win
                    AddGridTB(GridGame1, "W", glGlobal.hbrush, GridGame1.RowDefinitions.Count - 1, 1, "CB", 20, 1, 1, "", "", 0, 0.0F, 0.0F)
                ElseIf tScore = oScore Then
                    'Tie
                    AddGridTB(GridGame1, "T", glGlobal.fBrush, GridGame1.RowDefinitions.Count - 1, 1, "CB", 18, 1, 1, "", "", 0, 0.0F, 0.0F)
                Else
                    'Loss
                    AddGridTB(GridGame1, "L", glGlobal.fBrush, GridGame1.RowDefinitions.Count - 1, 1, "CB", 20, 1, 1, "", "", 0, 0.0F, 0.0F)
                End If

                AddGridTB(GridGame1, Format(tScore, "") & "-" & Format(oScore, ""), glGlobal.fBrush, GridGame1.RowDefinitions.Count - 1, 2, "C", 16, 1, 1, "", "", 0, 0.0F, 0.0F)

                AddGridTB(GridGame1, glStadiumsPDB(EncGame1.Stadium).Name, glGlobal.fBrush, GridGame1.RowDefinitions.Count - 1, 7, "L", 16, 1, 1, "", "", 0, 0.0F, 0.0F)

                ' A game with GameID 31 has its name drawn in hbrush instead of fBrush.
                If EncGame1.GameID = 31 Then

                    AddGridTB(GridGame1, EncGame1.Name, glGlobal.hbrush, GridGame1.RowDefinitions.Count - 1, 8, "L", 16, 1, 1, "", "", 0, 0.0F, 0.0F)

                Else

                    AddGridTB(GridGame1, EncGame1.Name, glGlobal.fBrush, GridGame1.RowDefinitions.Count - 1, 8, "L", 16, 1, 1, "", "", 0, 0.0F, 0.0F)

                End If

                ' The date is taken from Display_Enc_Team.fGetEncScheduleDate and shown as short
                ' day name, short month name, day and year.
                Dim tDate As Date = Display_Enc_Team.fGetEncScheduleDate(glEncGamesP(EncGameCounter))

                Dim sDate = fGetDayNameShort(tDate.DayOfWeek) & ", " & fGetMonthNameShort(tDate.Month) & " " & Format(tDate.Day, "") & ", " & Format(tDate.Year, "")

                AddGridTB(GridGame1, sDate, glGlobal.fBrush, GridGame1.RowDefinitions.Count - 1, 4, "L", 16, 1, 1, "", "", 0, 0.0F, 0.0F)

                ' "@" is left out only when the user's team is Teams(1), the game isn't Neutral
                ' and GameID isn't 31; the empty Then branch holds that case.
                If flop = 1 And EncGame1.Neutral = False And EncGame1.GameID <> 31 Then
                Else
                    AddGridTB(GridGame1, "@", glGlobal.fBrush, GridGame1.RowDefinitions.Count - 1, 6, "C", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                End If

                If EncGame1.OT Then
                    AddGridTB(GridGame1, "(OT)", glGlobal.fBrush, GridGame1.RowDefinitions.Count - 1, 3, "CB", 16, 1, 1, "", "", 0, 0.0F, 0.0F)
                End If

                Dim tb As New TextBlock
                tb.FontSize = GetFontSize(15, False)
                tb.Cursor = Cursors.Hand
                tb.Text = "Boxscore"
                ' The tag "P:" plus the loop index, e.g. "P:7", is how the click handler finds the
                ' game; changing this format means changing EncBoxScore_Click to match.
                tb.Tag = "P:" & Format(EncGameCounter, "")
                tb.TextDecorations = TextDecorations.Underline
                tb.FontStyle = FontStyles.Italic
                tb.HorizontalAlignment = HorizontalAlignment.Center
                tb.TextAlignment = TextAlignment.Center
                AddHandler tb.MouseDown, AddressOf Display_Enc_Team.EncBoxScore_Click
                tb.TextWrapping = TextWrapping.Wrap
                tb.Margin = New Thickness(8, 2, 0, 2)
                tb.Foreground = New SolidColorBrush(glSkin.High)
                tb.SetValue(Grid.RowProperty, GridGame1.RowDefinitions.Count - 1)
                tb.SetValue(Grid.ColumnProperty, 9)
                GridGame1.Children.Add(tb)

            End If

            EncGame1 = Nothing

        Next

        ds = Nothing

    End Sub


End Module
