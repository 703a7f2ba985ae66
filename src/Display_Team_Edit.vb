' Provides the season screen's team editor, which edits one entry of glTeamDB (the one at
' glGlobal.Team) in place. TeamEdit rebuilds the panel from that record. Every control carries a
' Tag naming the field it mirrors, and the change handlers use that Tag to write each edit
' straight back into the record. Save and Cancel either write the whole team table to disk or
' reload it, using a temporary team file when glGlobal.SingleTeamDoing is above zero and the
' season's team.s10 file otherwise. Template, average-load, rating and new-stadium actions change
' the record and then call TeamEdit(False) to redraw without saving.
Imports System.IO
Imports System.IO.Compression
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports System.Console

Imports Bass.Net
Imports Ionic.Zip
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Documents
Imports System.Windows.Controls
Module Display_Team_Edit

    ''' <summary>
    ''' Entry point that opens the editor and saves the current team table before the panel is
    ''' drawn.
    ''' </summary>
    Public Sub Team_Edit()
        TeamEdit(True)
    End Sub

    ''' <summary>
    ''' Copies the typed W/L/T into the record, optionally persists the whole team table, then swaps
    ''' the season menu for the editor panel and rebuilds it from glTeamDB(glGlobal.Team). The other
    ''' actions in this module call it with bSave False, so edits stay in memory until Save or
    ''' Cancel.
    ''' </summary>
    Public Sub TeamEdit(bSave As Boolean)


        ' W, L and T are typed into offensive stat slots 37, 38 and 39 (see the first offensive
        ' ShowStatTB row). Here they are copied into the record fields of the edited team before
        ' anything is written.
        glTeamDB(glGlobal.Team).win = glTeamDB(glGlobal.Team).StatsO(37)
        glTeamDB(glGlobal.Team).Loss = glTeamDB(glGlobal.Team).StatsO(38)
        glTeamDB(glGlobal.Team).Tie = glTeamDB(glGlobal.Team).StatsO(39)

        ' The False passed to LSBinary here pairs with SaveTempTeamFile in the other branch, and
        ' the True passed in Team_Edit_Cancel pairs with LoadTempTeamFile, so the last argument
        ' selects the direction of the transfer.
        If bSave Then
            If glGlobal.SingleTeamDoing > 0 Then
                SaveTempTeamFile()
            Else
                LSBinary(glTeamDB, glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\team.s10", False)
            End If
        End If

        ' Hides the normal menu, the team selector and the roster so that only the editor and its
        ' two menu buttons are visible while editing.
        glSeasonW.dp_menu.Visibility = Visibility.Collapsed
        glSeasonW.stk_teamMenu.Children.Clear()
        glSeasonW.stk_Team_Roster_Header.Children.Clear()
        glSeasonW.cmbTTeam.Visibility = Visibility.Collapsed
        glSeasonW.dp_teamRoster.Visibility = Visibility.Collapsed

        glSeasonW.stk_teamMenu.Children.Add(AddButton("Save Changes", "0", 48, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
        ' Team_Edit_Save sets SingleTeamDoing to 4 after writing the temp file, so once a
        ' single-team edit has been saved, later redraws show only Save Changes.
        If glGlobal.SingleTeamDoing <> 4 Then
            glSeasonW.stk_teamMenu.Children.Add(AddButton("Cancel Changes", "0", 49, 0, 0, True, False, False, False, 1, 0, 0, 1, False, True, False, False, 1, ""))
        End If

        ' The wait cursor covers the full grid rebuild and is cleared once the summary view is
        ' made visible.
        Mouse.OverrideCursor = Cursors.Wait
        With glSeasonW.dp_TeamStuff
            .Children.Clear()
            ShowTeamData()
        End With

        glSeasonW.sv_teamsummary.Visibility = Visibility.Visible
        Mouse.OverrideCursor = Nothing
    End Sub

    ''' <summary>
    ''' Leaves the editor by restoring the menu and team selector and hiding the editor view. It
    ''' saves only on the single-team path.
    ''' </summary>
    Public Sub Team_Edit_Save()

        glSeasonW.cmbTTeam.Visibility = Visibility.Visible
        glSeasonW.dp_menu.Visibility = Visibility.Visible
        glSeasonW.sv_teamsummary.Visibility = Visibility.Collapsed

        ' Only SingleTeamDoing values above 1 write the temp file here. A value of 1 leaves the
        ' editor with its in-memory edits unsaved.
        If glGlobal.SingleTeamDoing > 1 Then
            SaveTempTeamFile()
            glGlobal.SingleTeamDoing = 4
        End If

        ' The header is redrawn because name, colours and short name may have changed during the
        ' edit.
        DisplayTeamHeader()

        ShowTeamMenu()

    End Sub

    Public Sub UpdaterealTotalsg()

    End Sub
    ''' <summary>
    ''' Throws away the in-memory edits by reloading the whole team table from the same source that
    ''' saving uses, then returns to the team menu.
    ''' </summary>
    Public Sub Team_Edit_Cancel()

        If glGlobal.SingleTeamDoing > 0 Then
            LoadTempTeamFile()
        Else
            LSBinary(glTeamDB, glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\team.s10", True)
        End If

        glSeasonW.cmbTTeam.Visibility = Visibility.Visible
        glSeasonW.dp_menu.Visibility = Visibility.Visible
        glSeasonW.sv_teamsummary.Visibility = Visibility.Collapsed

        ShowTeamMenu()

    End Sub

    ''' <summary>
    ''' Builds the editor grid. Row 0 holds identity headers and row 1 their text boxes. Rows 3 and
    ''' 4 show derived ratings as read-only text, rows 6–9 hold coaches, stadium and colour buttons,
    ''' column 18 holds the option checkboxes, rows 10–12 hold season averages, and rows 13 and
    ''' below hold the raw stats. Each editable box is bound to its record field through its Tag.
    ''' </summary>
    Public Sub ShowTeamData()
        Dim aStats() As String
        Dim g As Grid
        Dim cmb As ComboBox
        Dim cmbI As ComboBoxItem
        Dim temp As TextBlock
        Dim iLimit As Integer
        Dim iStadium As Integer
        Dim c As c_TeamDB
        Dim i As Integer
        Dim chk As CheckBox

        ' The grid is added to dp_TeamStuff before it is populated, and TeamEdit clears that panel
        ' first, so each rebuild replaces the previous grid.
        g = New Grid
        SetGrid(g, 30, 22, (glSeasonW.ActualHeight / 31), "11111111111111111111")
        g.Background = GetSkinBrushTBD()
        g.Background.Opacity = 0.6
        g.Margin = New Thickness(GetThickness(8))
        glSeasonW.dp_TeamStuff.Children.Add(g)

        'make text headers 
        AddGridTB(g, "Year", glGlobal.hbrush, 0, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Name", glGlobal.hbrush, 0, 1, "L", 16, 1, 4, "", "", 0, 0, 0)
        AddGridTB(g, "Nickname", glGlobal.hbrush, 0, 5, "L", 16, 1, 4, "", "", 0, 0, 0)
        AddGridTB(g, "AKA", glGlobal.hbrush, 0, 9, "L", 16, 1, 4, "", "", 0, 0, 0)
        AddGridTB(g, "Short", glGlobal.hbrush, 0, 13, "L", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "SOS", glGlobal.hbrush, 0, 14, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "ATT%", glGlobal.hbrush, 0, 15, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "RPMix", glGlobal.hbrush, 0, 16, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Pace", glGlobal.hbrush, 0, 17, "C", 16, 1, 1, "", "", 0, 0, 0)

        'add team tbs
        AddTeamEditTB(g, 0, 1, 0, 1)
        AddTeamEditTB(g, 1, 1, 1, 4)
        AddTeamEditTB(g, 2, 1, 5, 4)
        AddTeamEditTB(g, 3, 1, 9, 4)
        AddTeamEditTB(g, 4, 1, 13, 1)
        AddTeamEditTB(g, 5, 1, 14, 1)
        AddTeamEditTB(g, 6, 1, 15, 1)
        AddTeamEditTB(g, 19, 1, 16, 1)
        AddTeamEditTB(g, 20, 1, 17, 1)

        ' These labels and the values in row 4 below are display-only TextBlocks. They change only
        ' when something recomputes the record and the grid is rebuilt, for example Calc Def
        ' calling RateTeam and then TeamEdit.
        aStats = Split("Run D*PC*LPD*YDS*INT*SACK*Off F*Lost*Def F*Rec*Pen*CGF*KOR*PR*RZ", "*")

        For i = 0 To UBound(aStats)

            AddGridTB(g, aStats(i), glGlobal.fBrush, 3, i, "C", 16, 1, 1, "", "", 0, 0, 0)

        Next i

        ' Holds the record read through glTeamDB for the display-only row. Editable controls still
        ' write through glTeamDB(glGlobal.Team) in their handlers.
        c = glTeamDB(glGlobal.Team)

        AddGridTB(g, Format(c.RunDef, "#0.0"), glGlobal.fBrush, 4, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(c.PC, "#0.0"), glGlobal.fBrush, 4, 1, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(c.MLPD, "") & "\" & Format(c.LPD, ""), glGlobal.fBrush, 4, 2, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, c.Yds, glGlobal.fBrush, 4, 3, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(c.Intercept, "#0.0"), glGlobal.fBrush, 4, 4, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(c.Sack, "#0.0"), glGlobal.fBrush, 4, 5, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(c.OffFumb, "#0.0"), glGlobal.fBrush, 4, 6, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(c.OffFumbL, "#0.0"), glGlobal.fBrush, 4, 7, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(c.DefFumb, "#0.0"), glGlobal.fBrush, 4, 8, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(c.DefFumbL, "#0.0"), glGlobal.fBrush, 4, 9, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(c.Pen, "#0.0"), glGlobal.fBrush, 4, 10, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(c.CGF, "#0.0"), glGlobal.fBrush, 4, 11, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(c.KOR, "#0.0"), glGlobal.fBrush, 4, 12, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(c.PR, "#0.0"), glGlobal.fBrush, 4, 13, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, Format(c.YPP, "#0.0"), glGlobal.fBrush, 4, 14, "C", 16, 1, 1, "", "", 0, 0, 0)


        ' Calc Def runs TeamCalcDef, which validates the inputs, rates the team and redraws this
        ' grid with the new row 4 values.
        g.Children.Add(AddButton(" Calc Def ", "0", 56, 3, 15, True, False, False, False, 1, 0, 0, 2, False, False, False, False, 1, ""))

        AddGridTB(g, "First Name", glGlobal.hbrush, 6, 2, "L", 16, 1, 4, "", "", 0, 0, 0)
        AddGridTB(g, "Surname", glGlobal.hbrush, 6, 6, "L", 16, 1, 4, "", "", 0, 0, 0)
        AddGridTB(g, "IN", glGlobal.hbrush, 6, 10, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "OUT", glGlobal.hbrush, 6, 11, "C", 16, 1, 1, "", "", 0, 0, 0)

        ' For coach i, the selectors are 6+i, 9+i, 12+i and 15+i, which map to index i-1 of
        ' CoachC, CoachS, CoachIN and CoachOUT. For example, i=2 fills row 8 from element 1 of
        ' each array.
        For i = 1 To 3


            AddGridTB(g, "Coach " & Format(i, "") & ":", glGlobal.hbrush, 6 + i, 0, "L", 16, 1, 4, "", "", 0, 0, 0)

            AddTeamEditTB(g, 6 + i, 6 + i, 2, 4)
            AddTeamEditTB(g, 9 + i, 6 + i, 6, 4)
            AddTeamEditTB(g, 12 + i, 6 + i, 10, 1)
            AddTeamEditTB(g, 15 + i, 6 + i, 11, 1)


        Next i

        ' Checkboxes sit in rows 0–4 of column 18. Each one's Tag "1" to "5" tells EditTeam_Click
        ' which flag to flip.
        For i = 1 To 5

            chk = New CheckBox
            chk.Foreground = glGlobal.fBrush
            chk.VerticalAlignment = VerticalAlignment.Bottom
            chk.Margin = New Thickness(fGetMargin(15), 0, 0, 0)

            Grid.SetRow(chk, i - 1)
            Grid.SetColumn(chk, 18)
            Grid.SetColumnSpan(chk, 5)

            g.Children.Add(chk)

            temp = New TextBlock
            temp.TextWrapping = TextWrapping.Wrap
            temp.FontSize = GetFontSize(16, False)
            temp.TextWrapping = TextWrapping.Wrap
            temp.VerticalAlignment = VerticalAlignment.Center
            temp.TextAlignment = TextAlignment.Left

            Select Case i
                Case 1
                    temp.Text = "Limited Formation"
                    chk.IsChecked = glTeamDB(glGlobal.Team).Y50
                Case 2
                    temp.Text = "Single Wing"
                    chk.IsChecked = glTeamDB(glGlobal.Team).SingleWing
                Case 3
                    temp.Text = "Single RB"
                    chk.IsChecked = glTeamDB(glGlobal.Team).SingleRB
                Case 4
                    temp.Text = "QB By Qtr"
                    ' QBByQtr is numeric, so the box is ticked only when it equals exactly 1.
                    chk.IsChecked = glTeamDB(glGlobal.Team).QBByQtr = 1
                Case 5
                    temp.Text = "Draft Team"
                    chk.IsChecked = glTeamDB(glGlobal.Team).Draft
            End Select

            chk.Content = temp
            chk.Tag = Format(i, "")
            ' The handlers are attached after IsChecked is set, so setting the initial state does
            ' not run EditTeam_Click. This matters because that handler flips the stored flag
            ' instead of reading IsChecked.
            AddHandler chk.Checked, AddressOf EditTeam_Click
            AddHandler chk.Unchecked, AddressOf EditTeam_Click

        Next i

        AddGridTB(g, "Stadium", glGlobal.hbrush, 6, 12, "L", 16, 1, 4, "", "", 0, 0, 0)
        g.Children.Add(AddButton(" New Stadium ", "0", 51, 8, 12, True, False, False, False, 1, 0, 0, 2, False, False, False, True, 1, ""))
        g.Children.Add(AddButton(" Foreground Color ", "0", 52, 9, 12, True, False, False, False, 1, 0, 0, 2, False, False, False, True, 1, ""))
        g.Children.Add(AddButton(" Background Color ", "0", 54, 9, 14, True, False, False, False, 1, 0, 0, 2, False, False, False, True, 1, ""))
        g.Children.Add(AddButton(" From Template ", "0", 128, 9, 16, True, False, False, False, 1, 0, 0, 2, False, False, False, True, 1, ""))


        ' The stadium picker lists stadiums in the order given by the sort arrays. Each item's Tag
        ' holds the real stadium index.
        cmb = GetNewComboBox()
        cmb.Background = New SolidColorBrush(glSkin.Back_L)
        cmb.Margin = New Thickness(2)
        cmb.FontSize = GetFontSize(14, False)
        cmb.Foreground = System.Windows.Media.Brushes.Black
        cmb.HorizontalAlignment = HorizontalAlignment.Left
        g.Children.Add(cmb)
        Grid.SetRow(cmb, 7)
        Grid.SetColumn(cmb, 12)
        Grid.SetColumnSpan(cmb, 6)

        cmbI = New ComboBoxItem
        cmb.MinWidth = glSeasonW.ActualWidth / 10
        ' SortStadiums is called before the loop below reads glStadiumSortC or glStadiumSortP for
        ' the same pro or college mode.
        SortStadiums(glUserOpt.College)

        iLimit = glStadiumsPDB.Count - 1
        If glUserOpt.College Then iLimit = glStadiumsCDB.Count - 1

        ' Sort positions start at 1, so combo item i-1 corresponds to sort position i.
        ' EditTeamStadium relies on this offset when it adds 1 to SelectedIndex.
        For i = 1 To iLimit

            cmbI = New ComboBoxItem
            cmbI.FontSize = GetFontSize(14, False)
            cmbI.Margin = New Thickness(2, 2, 5, 2)
            cmbI.Foreground = System.Windows.Media.Brushes.Black
            cmbI.Background = New SolidColorBrush(glSkin.Back_L)
            iStadium = 0
            If glUserOpt.College Then
                iStadium = glStadiumSortC(i)
            Else
                iStadium = glStadiumSortP(i)
            End If
            cmbI.Content = GetStadiumName(iStadium)
            cmbI.Tag = iStadium
            cmb.Items.Add(cmbI)


            ' Preselects the team's current stadium. If no listed stadium matches, SelectedIndex
            ' keeps its default.
            If iStadium = glTeamDB(glGlobal.Team).Stadium Then
                cmb.SelectedIndex = i - 1
            End If


        Next i

        If cmb.SelectedIndex = 0 Then cmb.SelectedIndex = 0

        ' The handler is attached only after preselection, so filling the combo does not overwrite
        ' the team's stadium.
        AddHandler cmb.SelectionChanged, AddressOf EditTeamStadium

        AddGridTB(g, "Season Averages", glGlobal.hbrush, 10, 0, "L", 16, 1, 4, "", "", 0, 0, 0)

        ' Label i sits above the box with selector 21+i, which maps to Avg_Stats(i). PC% (1), Int%
        ' (3) and Lost% (7) are shown and entered times 100.
        aStats = Split("Run Avg*PC%*YPC*Int%*Sack%*Pass TD%*Fumb/G*Lost%*Pen/G*Rush TD%*KR Avg*PR Avg*YPP Avg", "*")

        For i = 0 To UBound(aStats)

            AddGridTB(g, aStats(i), glGlobal.fBrush, 11, i, "C", 16, 1, 1, "", "", 0, 0, 0)
            AddTeamEditTB(g, 21 + i, 12, i, 1)

        Next i

        ' Load runs TeamAvgLoad, which fills Avg_Stats from the season averages file for the
        ' team's Year and then redraws.
        g.Children.Add(AddButton("Load", "0", 55, 12, 13, True, False, False, False, 1, 0, 0, 2, False, False, False, False, 1, ""))

        ShowTeamEditStats(g)

    End Sub

    ''' <summary>
    ''' Applies a team's entry from the colours template file. It matches on the team name for
    ''' college teams and on "Name Nickname" for pro teams, ignoring case, then refreshes the header
    ''' and grid without saving.
    ''' </summary>
    Public Sub TeamEdit_Template()

        Dim file As FileStream
        Dim Allofthem As StreamReader
        Dim sStr As String
        Dim aStr() As String
        Dim b As Boolean
        Dim Name As String

        Name = "ColorsNewPro.dat"

        If glUserOpt.College Then Name = "ColorsNewCollege.dat"

        file = New FileStream(glPath & "data\Updates\" & Name, FileMode.Open, FileAccess.Read)

        b = False

        Allofthem = New StreamReader(file)
        ' Stops at the first matching line. If no line matches, the record is left unchanged but
        ' the redraw still happens.
        Do While Allofthem.EndOfStream = False And b = False

            sStr = Allofthem.ReadLine()
            aStr = Split(sStr, ",")

            If glUserOpt.College Then

                If LCase(aStr(0)) = LCase(glTeamDB(glGlobal.Team).Name) Then b = True
            Else

                If LCase(aStr(0)) = LCase(glTeamDB(glGlobal.Team).Name & " " & glTeamDB(glGlobal.Team).Nickname) Then b = True

            End If

            If b = True Then

                ' Column 1 gives the foreground colour. Column 2 gives both the background and the
                ' H colour for both elements 0 and 1. Column 3 gives the short name.
                glTeamDB(glGlobal.Team).FColour(0) = Val(aStr(1))
                glTeamDB(glGlobal.Team).BColour(0) = Val(aStr(2))
                glTeamDB(glGlobal.Team).HColour(0) = Val(aStr(2))
                glTeamDB(glGlobal.Team).FColour(1) = Val(aStr(1))
                glTeamDB(glGlobal.Team).BColour(1) = Val(aStr(2))
                glTeamDB(glGlobal.Team).HColour(1) = Val(aStr(2))
                glTeamDB(glGlobal.Team).sName = aStr(3)

                ' Pro lines carry an AKA in column 4. College teams instead take their Name as
                ' AKA.
                If glUserOpt.College = False Then

                    glTeamDB(glGlobal.Team).AKA = aStr(4)

                Else
                    glTeamDB(glGlobal.Team).AKA = glTeamDB(glGlobal.Team).Name

                End If

            End If


        Loop

        Allofthem.Close()
        file.Close()

        DisplayTeamHeader()

        TeamEdit(False)
    End Sub

    ''' <summary>
    ''' Rates the team only when every required input is non-zero and a stadium is set. Otherwise it
    ''' shows an error and leaves the record unrated. On success, RateTeam fills the derived values
    ''' and TeamEdit(False) redraws so row 4 shows them.
    ''' </summary>
    Public Sub TeamCalcDef()
        Dim i As Integer
        Dim b As Boolean

        b = True

        With glTeamDB(glGlobal.Team)

            ' Avg_Stats 0–12 must all be non-zero except index 5 and index 9, which by the label
            ' order in ShowTeamData are Pass TD% and Rush TD%.
            For i = 0 To 12

                If i <> 9 And i <> 5 Then
                    If .Avg_Stats(i) = 0 Then b = False

                End If

            Next i

            For i = 0 To 11

                ' The string is a packed list of two-digit StatsO indices, and step i reads
                ' characters 1+2i and 2+2i. The loop bound must equal half the string length: 12
                ' here for 24 characters, and 10 below for 20.
                If .StatsO(Val(Mid("011820210809101215162225", 1 + (i * 2), 2))) = 0 Then b = False

            Next i

            For i = 0 To 9

                If .StatsD(Val(Mid("01202108091012141516", 1 + (i * 2), 2))) = 0 Then b = False

            Next i

            ' A season with no games (W+L+T = 0) counts as incomplete, and W/L/T are checked
            ' together as a sum.
            If .StatsO(37) + .StatsO(38) + .StatsO(39) = 0 Then b = False

            If b = False Then

                RooMessage("ERROR", "Incomplete Stats", "Please ensure all stats with a yellow heading have been entered", 2, True)
                Exit Sub
            End If

            ' The stadium check runs after the stats check, so only the first failing condition is
            ' reported.
            If .Stadium = 0 Then

                RooMessage("ERROR", "No Stadium", "Please ensure you have allocated a stadium to the team", 2, True)
                Exit Sub

            End If

        End With

        RateTeam(glGlobal.Team)

        TeamEdit(False)

    End Sub


    ''' <summary>
    ''' Lays out the raw stat entry area from row 13. Offense uses columns 0–11 and defense uses
    ''' columns 12 and up. Each header row is followed by a row of boxes built by ShowStatTB, whose
    ''' index string must list the stats in the same column order as the headers above it.
    ''' </summary>
    Public Sub ShowTeamEditStats(g As Grid)
        Dim iRow As Integer

        iRow = 13

        'offense
        AddGridTB(g, "Offense", glGlobal.hbrush, iRow, 0, "LB", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "Pts", glGlobal.hbrush, iRow + 1, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Tot TD", glGlobal.fBrush, iRow + 1, 1, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "1stD R", glGlobal.fBrush, iRow + 1, 2, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "1stD P", glGlobal.fBrush, iRow + 1, 3, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "1stD Pn", glGlobal.fBrush, iRow + 1, 4, "C", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "W", glGlobal.hbrush, iRow + 1, 5, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "L", glGlobal.hbrush, iRow + 1, 6, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "T", glGlobal.hbrush, iRow + 1, 7, "CB", 16, 1, 1, "", "", 0, 0, 0)


        AddGridTB(g, "Pen", glGlobal.hbrush, iRow + 3, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Pen Y", glGlobal.fBrush, iRow + 3, 1, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Fum", glGlobal.hbrush, iRow + 3, 2, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Lost", glGlobal.hbrush, iRow + 3, 3, "CB", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "Pass Att", glGlobal.hbrush, iRow + 5, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Cmp", glGlobal.hbrush, iRow + 5, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Gr Yds", glGlobal.hbrush, iRow + 5, 2, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "TD", glGlobal.fBrush, iRow + 5, 3, "C", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "Sacks", glGlobal.hbrush, iRow + 5, 4, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Sk Yds", glGlobal.fBrush, iRow + 5, 5, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Int", glGlobal.fBrush, iRow + 5, 6, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Long", glGlobal.fBrush, iRow + 5, 7, "C", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "Rush Att", glGlobal.hbrush, iRow + 7, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Yds", glGlobal.hbrush, iRow + 7, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "TD", glGlobal.fBrush, iRow + 7, 2, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Long", glGlobal.fBrush, iRow + 7, 3, "C", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "XPM", glGlobal.fBrush, iRow + 9, 0, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "XPA", glGlobal.fBrush, iRow + 9, 1, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "FGM", glGlobal.fBrush, iRow + 9, 2, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "FGA", glGlobal.fBrush, iRow + 9, 3, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Long", glGlobal.fBrush, iRow + 9, 4, "C", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "Punt Att", glGlobal.fBrush, iRow + 9, 5, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Yds", glGlobal.fBrush, iRow + 9, 6, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "TB", glGlobal.fBrush, iRow + 9, 7, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Blk", glGlobal.fBrush, iRow + 9, 8, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "In 20", glGlobal.fBrush, iRow + 9, 9, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Long", glGlobal.fBrush, iRow + 9, 10, "C", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "KR Att", glGlobal.hbrush, iRow + 11, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Yds", glGlobal.fBrush, iRow + 11, 1, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "TD", glGlobal.fBrush, iRow + 11, 2, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Long", glGlobal.fBrush, iRow + 11, 3, "C", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "PR Att", glGlobal.hbrush, iRow + 11, 4, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Yds", glGlobal.fBrush, iRow + 11, 5, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "TD", glGlobal.fBrush, iRow + 11, 6, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Long", glGlobal.fBrush, iRow + 11, 7, "C", 16, 1, 1, "", "", 0, 0, 0)

        ' The sixth to eighth offensive boxes in this row are StatsO 37–39, the W/L/T slots that
        ' TeamEdit copies into win, Loss and Tie.
        ShowStatTB(g, True, iRow + 2, "0103040506373839")
        ShowStatTB(g, True, iRow + 4, "18192021")
        ShowStatTB(g, True, iRow + 6, "0809101112131447")
        ShowStatTB(g, True, iRow + 8, "15161746")
        ShowStatTB(g, True, iRow + 10, "3334353649282930313248")
        ShowStatTB(g, True, iRow + 12, "2526275022232451")



        ' Defense rows reuse most of the offensive index strings but omit the trailing entries, so
        ' each defensive row has fewer columns than its offensive row.
        AddGridTB(g, "Defense", glGlobal.hbrush, iRow, 12, "LB", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "Pts", glGlobal.hbrush, iRow + 1, 12, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Tot TD", glGlobal.fBrush, iRow + 1, 13, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "1stD R", glGlobal.fBrush, iRow + 1, 14, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "1stD P", glGlobal.fBrush, iRow + 1, 15, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "1stD Pn", glGlobal.fBrush, iRow + 1, 16, "C", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "Pen", glGlobal.fBrush, iRow + 3, 12, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Pen Y", glGlobal.fBrush, iRow + 3, 13, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Fum", glGlobal.hbrush, iRow + 3, 14, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Lost", glGlobal.hbrush, iRow + 3, 15, "CB", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "Pass Att", glGlobal.hbrush, iRow + 5, 12, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Cmp", glGlobal.hbrush, iRow + 5, 13, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Gr Yds", glGlobal.hbrush, iRow + 5, 14, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "TD", glGlobal.fBrush, iRow + 5, 15, "C", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "Sacks", glGlobal.hbrush, iRow + 5, 16, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Sk Yds", glGlobal.fBrush, iRow + 5, 17, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Int", glGlobal.hbrush, iRow + 5, 18, "CB", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "Rush Att", glGlobal.hbrush, iRow + 7, 12, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Yds", glGlobal.hbrush, iRow + 7, 13, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "TD", glGlobal.fBrush, iRow + 7, 14, "C", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "XPM", glGlobal.fBrush, iRow + 9, 12, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "XPA", glGlobal.fBrush, iRow + 9, 13, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "FGM", glGlobal.fBrush, iRow + 9, 14, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "FGA", glGlobal.fBrush, iRow + 9, 15, "C", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "Punt Att", glGlobal.fBrush, iRow + 9, 16, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Yds", glGlobal.fBrush, iRow + 9, 17, "C", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "KR Att", glGlobal.hbrush, iRow + 11, 12, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Yds", glGlobal.fBrush, iRow + 11, 13, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "TD", glGlobal.fBrush, iRow + 11, 14, "C", 16, 1, 1, "", "", 0, 0, 0)

        AddGridTB(g, "PR Att", glGlobal.hbrush, iRow + 11, 15, "CB", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "Yds", glGlobal.fBrush, iRow + 11, 16, "C", 16, 1, 1, "", "", 0, 0, 0)
        AddGridTB(g, "TD", glGlobal.fBrush, iRow + 11, 17, "C", 16, 1, 1, "", "", 0, 0, 0)

        ShowStatTB(g, False, iRow + 2, "0103040506")
        ShowStatTB(g, False, iRow + 4, "18192021")
        ShowStatTB(g, False, iRow + 6, "08091011121314")
        ShowStatTB(g, False, iRow + 8, "151617")
        ShowStatTB(g, False, iRow + 10, "333435362829")
        ShowStatTB(g, False, iRow + 12, "252627222324")

    End Sub

    ''' <summary>
    ''' Creates one text box per two-digit index in StatString, reading from StatsO when Off is True
    ''' and from StatsD otherwise. Boxes go in consecutive columns of iRow, starting at 0 for
    ''' offense and at 12 for defense.
    ''' </summary>
    Public Sub ShowStatTB(g As Grid, Off As Boolean, iRow As Integer, StatString As String)
        Dim num As Double
        Dim iCol As Double
        Dim x As Integer
        Dim t As TextBox

        ' With an odd-length string, num has a fractional part and the For loop stops at the whole
        ' part, so the trailing digit is ignored.
        num = Len(StatString) / 2

        For iCol = 1 To num

            ' For example, iCol=3 reads characters 5–6. With "18192021" that gives index 20,
            ' placed in column 2 for offense or column 14 for defense.
            x = Val(Mid(StatString, 1 + (iCol - 1) * 2, 2))

            t = GetTextBox()
            t.HorizontalAlignment = HorizontalAlignment.Center
            t.HorizontalContentAlignment = HorizontalAlignment.Center

            ' The Tag "O:n" or "D:n" is how TeamEditStatsChange finds which array and index to
            ' update.
            If Off Then
                t.Text = glTeamDB(glGlobal.Team).StatsO(x)
                t.Tag = "O:" & Format(x, "")
                Grid.SetColumn(t, iCol - 1)
            Else
                t.Text = glTeamDB(glGlobal.Team).StatsD(x)
                t.Tag = "D:" & Format(x, "")
                Grid.SetColumn(t, iCol - 1 + 12)
            End If

            t.Width = glSeasonW.ActualWidth / 35
            ' The Text is set before the handler is attached, so filling the grid does not trigger
            ' a write-back.
            AddHandler t.TextChanged, AddressOf TeamEditStatsChange

            Grid.SetRow(t, iRow)
            g.Children.Add(t)


        Next iCol


    End Sub

    ''' <summary>
    ''' Loads the 13 season averages for the team's Year from the pro or college averages file into
    ''' Avg_Stats(0..12), then redraws. Each line is the year followed by 13 comma-separated values.
    ''' </summary>
    Public Sub TeamAvgLoad()


        Dim file As FileStream
        Dim Allofthem As StreamReader
        Dim sStr As String
        Dim aStr() As String

        Dim b As Boolean
        Dim i As Integer

        ' The pro branch and the college branch are the same apart from the file path. The pro
        ' branch exits early so the college code runs only in college mode.
        If glUserOpt.College = False Then

            file = New FileStream(glPath & "data\Ratings\Pro_Season_Avgs.dat", FileMode.Open, FileAccess.Read)

            b = False

            Allofthem = New StreamReader(file)
            Do While Allofthem.EndOfStream = False And b = False

                sStr = Allofthem.ReadLine()
                aStr = Split(sStr, ",")

                ' Only the first line whose first field equals Year is used. If no line matches,
                ' Avg_Stats stays as it was.
                If aStr(0) = glTeamDB(glGlobal.Team).Year Then

                    For i = 0 To 12

                        glTeamDB(glGlobal.Team).Avg_Stats(i) = Val(aStr(i + 1))
                    Next

                    b = True

                End If


            Loop

            Allofthem.Close()
            file.Close()

            TeamEdit(False)

            Exit Sub
        End If

        file = New FileStream(glPath & "data\Ratings\College_Season_Avgs.dat", FileMode.Open, FileAccess.Read)

        b = False

        Allofthem = New StreamReader(file)
        Do While Allofthem.EndOfStream = False And b = False

            sStr = Allofthem.ReadLine()
            aStr = Split(sStr, ",")

            If aStr(0) = glTeamDB(glGlobal.Team).Year Then

                For i = 0 To 12

                    glTeamDB(glGlobal.Team).Avg_Stats(i) = Val(aStr(i + 1))
                Next

                b = True

            End If


        Loop

        Allofthem.Close()
        file.Close()

        TeamEdit(False)

    End Sub

    ''' <summary>
    ''' Returns the first element of the team's foreground (1), background (2) or H (3) colour as a
    ''' WPF Color. Any other iWhich leaves RGB at 0 before conversion.
    ''' </summary>
    Public Function GetTeamColor(t As Integer, iWhich As Integer) As Color
        Dim RGB As Long

        Select Case iWhich
            Case 1
                RGB = glTeamDB(t).FColour(0)
            Case 2
                RGB = glTeamDB(t).BColour(0)
            Case 3
                RGB = glTeamDB(t).HColour(0)
        End Select

        Return Color.FromRgb(fRGB_R(RGB), fRGB_G(RGB), fRGB_B(RGB))

    End Function

    ''' <summary>
    ''' Lets the user pick a foreground colour, starting from the current one. On OK the colour is
    ''' stored in both FColour elements, and the header is redrawn whether or not the dialog was
    ''' accepted.
    ''' </summary>
    Public Sub cmdTeamForeground_Click(sender As Object, e As RoutedEventArgs)
        Dim aStr() As String
        aStr = Split(CStr(CType(sender, FrameworkElement).Tag), ":")

        Dim dlg = New ColorPickerControls.Dialogs.ColorPickerStandardDialog()
        dlg.InitialColor = GetTeamColor(glGlobal.Team, 1)

        dlg.WindowStartupLocation = WindowStartupLocation.CenterScreen

        If dlg.ShowDialog = True Then

            ' Packs the colour with red in the low byte: B*65536 + G*256 + R. For example, pure
            ' red (255,0,0) is stored as 255 and pure blue is stored as 16711680.
            glTeamDB(glGlobal.Team).FColour(0) = (dlg.SelectedColor.B * 256 * 256) + (dlg.SelectedColor.G * 256) + dlg.SelectedColor.R
            glTeamDB(glGlobal.Team).FColour(1) = (dlg.SelectedColor.B * 256 * 256) + (dlg.SelectedColor.G * 256) + dlg.SelectedColor.R

        End If
        DisplayTeamHeader()
    End Sub
    ''' <summary>
    ''' Same flow as the foreground picker, but for BColour. HColour is left as it is, even though
    ''' the template sets it equal to the background.
    ''' </summary>
    Public Sub cmdTeamBackground_Click(sender As Object, e As RoutedEventArgs)
        Dim aStr() As String
        aStr = Split(CStr(CType(sender, FrameworkElement).Tag), ":")

        Dim dlg = New ColorPickerControls.Dialogs.ColorPickerStandardDialog()
        dlg.InitialColor = GetTeamColor(glGlobal.Team, 2)

        dlg.WindowStartupLocation = WindowStartupLocation.CenterScreen

        If dlg.ShowDialog = True Then

            glTeamDB(glGlobal.Team).BColour(0) = (dlg.SelectedColor.B * 256 * 256) + (dlg.SelectedColor.G * 256) + dlg.SelectedColor.R
            glTeamDB(glGlobal.Team).BColour(1) = (dlg.SelectedColor.B * 256 * 256) + (dlg.SelectedColor.G * 256) + dlg.SelectedColor.R

        End If
        DisplayTeamHeader()
    End Sub
    ''' <summary>
    ''' Opens the stadium editor for a new stadium. If it returns 1, the team is assigned the last
    ''' index of the current stadium list, and the grid is rebuilt so the combo includes and selects
    ''' it.
    ''' </summary>
    Public Sub cmdTeamStadiumNew_Click()

        ShowEditStadium(0)
        If glGlobal.MessageReturn = 1 Then
            If glUserOpt.College Then
                glTeamDB(glGlobal.Team).Stadium = glStadiumsCDB.Count - 1
            Else
                glTeamDB(glGlobal.Team).Stadium = glStadiumsPDB.Count - 1

            End If
            TeamEdit(False)
        End If
    End Sub

    ''' <summary>
    ''' Maps the combo position back to a real stadium index. For example, selecting the first item
    ''' (index 0) gives sort position 1 and stores glStadiumSortC(1) or glStadiumSortP(1).
    ''' </summary>
    Public Sub EditTeamStadium(sender As Object, e As SelectionChangedEventArgs)

        ' The value written here is only an intermediate sort position and is overwritten on the
        ' next line with the real stadium index.
        glTeamDB(glGlobal.Team).Stadium = sender.selectedindex + 1

        If glUserOpt.College Then
            glTeamDB(glGlobal.Team).Stadium = glStadiumSortC(glTeamDB(glGlobal.Team).Stadium)
        Else
            glTeamDB(glGlobal.Team).Stadium = glStadiumSortP(glTeamDB(glGlobal.Team).Stadium)
        End If
    End Sub

    ''' <summary>
    ''' Flips the flag named by the checkbox Tag. It does not read IsChecked, so it depends on each
    ''' Checked or Unchecked event matching a real change from the state set in ShowTeamData.
    ''' </summary>
    Public Sub EditTeam_Click(sender As Object, e As RoutedEventArgs)

        Select Case CType(sender, FrameworkElement).Tag
            Case "1"
                glTeamDB(glGlobal.Team).Y50 = Not glTeamDB(glGlobal.Team).Y50
            Case "2"
                glTeamDB(glGlobal.Team).SingleWing = Not glTeamDB(glGlobal.Team).SingleWing
            Case "3"
                glTeamDB(glGlobal.Team).SingleRB = Not glTeamDB(glGlobal.Team).SingleRB
            Case "4"
                ' Flips a 0/1 number: 1 becomes -(0) = 0, and 0 becomes -(-1) = 1.
                glTeamDB(glGlobal.Team).QBByQtr = -(glTeamDB(glGlobal.Team).QBByQtr - 1)
            Case "5"
                glTeamDB(glGlobal.Team).Draft = Not glTeamDB(glGlobal.Team).Draft
        End Select
    End Sub

    ''' <summary>
    ''' Creates one editable box for field selector iW of the current team, places it at (iRow,
    ''' iCol) spanning iColSpan columns, and tags it with iW so TeamEditDataChange updates the same
    ''' field. The two Select Case blocks here and in TeamEditDataChange must list the same
    ''' selectors.
    ''' </summary>
    Public Sub AddTeamEditTB(g As Grid, iW As Integer, iRow As Integer, iCol As Integer, iColSpan As Integer)
        Dim t As TextBox

        t = GetTextBox()

        ' Name-like fields (name, nickname, AKA, short name and coach first and last names) are
        ' left-aligned, and numeric fields are centred.
        Select Case iW
            Case 1, 2, 3, 4, 7, 8, 9, 10, 11, 12
                t.HorizontalAlignment = HorizontalAlignment.Left
                t.HorizontalContentAlignment = HorizontalAlignment.Left
            Case Else
                t.HorizontalAlignment = HorizontalAlignment.Center
                t.HorizontalContentAlignment = HorizontalAlignment.Center
        End Select

        With glTeamDB(glGlobal.Team)

            Select Case iW
                Case 0
                    t.Text = .Year
                Case 1
                    t.Text = .Name
                Case 2
                    t.Text = .Nickname
                Case 3
                    t.Text = .AKA
                Case 4
                    t.Text = .sName
                Case 5
                    t.Text = .SAGSOS
                Case 6
                    t.Text = .Attendance
                Case 7 To 9
                    t.Text = .CoachC(iW - 7)
                Case 10 To 12
                    t.Text = .CoachS(iW - 10)
                Case 13 To 15
                    t.Text = .CoachIN(iW - 13)
                Case 16 To 18
                    t.Text = .CoachOUT(iW - 16)
                Case 19
                    t.Text = .RCAdj
                Case 20
                    t.Text = .PlayAdj
                ' Selectors 21–33 map to Avg_Stats(iW - 21).
                Case 21, 23, 25, 26, 27, 29 To 33
                    t.Text = Format(.Avg_Stats(iW - 21), "#0.00")
                ' These three averages are held as fractions and shown times 100. For example,
                ' 0.585 shows as 58.50, and TeamEditDataChange divides by 100 to store it back.
                Case 22, 24, 28
                    t.Text = Format(.Avg_Stats(iW - 21) * 100, "#0.00")
            End Select

        End With

        t.Tag = Format(iW, "")
        AddHandler t.TextChanged, AddressOf TeamEditDataChange
        ' The width scales with the span, at one thirty-fifth of the window width per column,
        ' matching the stat boxes.
        t.Width = glSeasonW.ActualWidth / 35 * iColSpan

        Grid.SetRow(t, iRow)
        Grid.SetColumnSpan(t, iColSpan)
        Grid.SetColumn(t, iCol)
        g.Children.Add(t)

    End Sub

    ''' <summary>
    ''' Writes an edited stat box into StatsO or StatsD using its Tag. Non-numeric text becomes 0
    ''' through Val.
    ''' </summary>
    Private Sub TeamEditStatsChange(sender As Object, e As TextChangedEventArgs)

        e.Handled = True

        Dim aStr() As String
        aStr = Split(CStr(CType(sender, FrameworkElement).Tag), ":")

        With glTeamDB(glGlobal.Team)

            If aStr(0) = "O" Then
                .StatsO(Val(aStr(1))) = Val(sender.text)
            Else
                .StatsD(Val(aStr(1))) = Val(sender.text)
            End If

        End With

        ' SetRealTotals is called once with offense first and once with defense first, so each
        ' table is passed in both argument positions after every keystroke.
        SetRealTotals(glTeamDB(glGlobal.Team).StatsO, glTeamDB(glGlobal.Team).StatsD)
        SetRealTotals(glTeamDB(glGlobal.Team).StatsD, glTeamDB(glGlobal.Team).StatsO)

    End Sub

    ''' <summary>
    ''' Writes an edited identity, coach, adjustment or average box back into the field chosen by
    ''' its Tag. Text fields are stored as typed, and numeric fields go through Val, so an empty or
    ''' non-numeric entry stores 0.
    ''' </summary>
    Private Sub TeamEditDataChange(sender As Object, e As TextChangedEventArgs)

        e.Handled = True

        Dim Index As Integer

        Index = Val(CType(sender, FrameworkElement).Tag)

        With glTeamDB(glGlobal.Team)

            Select Case Index
                Case 0
                    .Year = sender.text
                Case 1
                    .Name = sender.text
                Case 2
                    .Nickname = sender.text
                Case 3
                    .AKA = sender.text
                Case 4
                    .sName = sender.text
                Case 5
                    .SAGSOS = Val(sender.text)
                Case 6
                    .Attendance = Val(sender.text)
                Case 7 To 9
                    .CoachC(Index - 7) = sender.text
                Case 10 To 12
                    .CoachS(Index - 10) = sender.text
                Case 13 To 15
                    .CoachIN(Index - 13) = Val(sender.text)
                Case 16 To 18
                    .CoachOUT(Index - 16) = Val(sender.text)
                Case 19
                    .RCAdj = Val(sender.text)
                Case 20
                    .PlayAdj = Val(sender.text)
                Case 21, 23, 25, 26, 27, 29 To 33
                    .Avg_Stats(Index - 21) = Val(sender.text)
                ' This reverses the times-100 display in AddTeamEditTB. For example, typing 58.5
                ' stores 0.585.
                Case 22, 24, 28
                    .Avg_Stats(Index - 21) = Val(sender.text) / 100
            End Select

        End With


    End Sub


End Module
