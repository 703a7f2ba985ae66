' Builds the team roster screen in the season window: a header strip of tabs and context buttons,
' then one of four roster views chosen by glGlobal.RosterMenu. ShowTeamRoster redraws the header
' and dispatches to the view builders, which fill stk_Team_Roster with grids wrapped in
' GetRosterBorder borders. Each section builder first calls GetRosterPlayers or GetRosterDef and
' then reads rows through the shared glSortNo array, so that array only holds the current
' section's entries until the next such call. The module also exports the current team to a file,
' handles the header buttons, and blocks leaving the defense tab while ratings are flagged as
' imbalanced.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Partial Module Display_TeamRoster
    ''' <summary>
    ''' Passed to fGetPYear for every player name; ShowTeamRoster resets it to False on each redraw,
    ''' and nothing in this module sets it True.
    ''' </summary>
    Dim mDraft As Boolean
    Dim msg As w_message
    Dim mTeam As Integer
    Dim mOffID As Integer = 0
    Dim mDefID As Integer = 0


    ''' <summary>
    ''' Rebuilds both the header and the body on every call, so any change to the glGlobal flags
    ''' shows up on the next redraw.
    ''' </summary>
    Public Sub ShowTeamRoster()
        ' A RosterMenu of 0 is treated as the offense tab; values outside 1 to 4 match no case
        ' below and leave the body as it was.
        If glGlobal.RosterMenu = 0 Then glGlobal.RosterMenu = 1

        System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait
        mDraft = False
        With glSeasonW.stk_Team_Roster_Header
            .Children.Clear()
            .Height = glSeasonW.ActualHeight / 36
            'Header

            Dim mMax As Integer = 3
            ' The label string has four entries, but the Future PV tab is only created when that
            ' option is on.
            If glSeasonOpt.FuturePV Then mMax = 4
            For I = 1 To mMax
                Dim tSplit() As String = Split("Offense:OL/Defense:Real Stats:Future PV", ":")
                ' The first argument is the tab number as text, and the third marks the tab equal
                ' to RosterMenu.
                .Children.Add(Library_WPFDisplay.MenuBorder(Format(I, ""), tSplit(I - 1), I = glGlobal.RosterMenu, "ROSTER", glSeasonW.ActualWidth / 16, 0, False))
            Next

            ' New Player and Export appear only when editing a team outside the game, trade and
            ' draft flows, and not in single-team mode 1.
            If glGlobal.TeamFromGame = False And glGlobal.Trading = False And glGlobal.Drafting = False And glGlobal.SingleTeamDoing <> 1 Then
                .Children.Add(AddButton(" New Player ", "9", 70, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
                .Children.Add(AddButton(" Export to File ", "9", 127, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
            End If
            ' Stricter than the check above: Recalc Ratings needs the defense tab (RosterMenu 2)
            ' and SingleTeamDoing exactly 0.
            If glGlobal.TeamFromGame = False And glGlobal.Trading = False And glGlobal.RosterMenu = 2 And glGlobal.Drafting = False And glGlobal.SingleTeamDoing = 0 Then
                .Children.Add(AddButton(" Recalc Ratings ", "9", 71, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
            End If


            ' Buttons created with 89 carry tags "0" to "7", which match the cases handled by
            ' Draft_team_Return.
            If glGlobal.Drafting = True And glGlobal.SingleTeamDoing <> 1 Then
                .Children.Add(AddButton(" Return to Draft ", "0", 89, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
            End If
            If glGlobal.Trading = True And glGlobal.SingleTeamDoing <> 1 Then
                .Children.Add(AddButton(" Return to Trading Screen ", "7", 89, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
                ' While trading, the main menu dock is collapsed, so the header button is the way
                ' back to the trade screen.
                glSeasonW.dp_menu.Visibility = Windows.Visibility.Collapsed
            End If

            If glGlobal.SingleTeamDoing = 1 Then
                .Children.Add(AddButton(" Close ", "1", 89, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
                ' Forcing Drafting to True hides the team totals and real-team rows and disables
                ' the imbalance check; the Close button (tag 1) sets it back to False.
                glGlobal.Drafting = True
            End If
            ' Any value above 1 offers the save choices; Cancel (tag 6) shares the reset done for
            ' Close.
            If glGlobal.SingleTeamDoing > 1 Then
                .Children.Add(AddButton(" Save to SAT+View ", "2", 89, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
                .Children.Add(AddButton(" Save To SAT+Exit ", "3", 89, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
                .Children.Add(AddButton(" Save To Temp ", "4", 89, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
                .Children.Add(AddButton(" Save to Temp+Exit ", "5", 89, 0, 0, True, False, False, False, 1, 0, 0, 1, False, False, False, False, 1, ""))
                .Children.Add(AddButton(" Cancel ", "6", 89, 0, 0, True, False, False, False, 1, 0, 0, 1, False, True, False, False, 1, ""))
            End If
        End With


        Select Case glGlobal.RosterMenu
            Case 1
                ShowActualRoster()

            Case 2
                ShowDefensiveRoster()

            Case 3
                ShowRealStatsRoster()

            Case 4
                ShowFuturePV()

        End Select
        System.Windows.Input.Mouse.OverrideCursor = Nothing

    End Sub

    ''' <summary>
    ''' Lays out three columns: skill positions 1 to 7, line groups 1 to 4, and defensive groups 5
    ''' to 11.
    ''' </summary>
    Public Sub ShowFuturePV()
        With glSeasonW.stk_Team_Roster
            .Children.Clear()

            Dim mGrid As New Grid
            ' The width string has one digit per column, matching the column count before it; only
            ' the first three columns are filled.
            SetGrid(mGrid, 1, 4, 0, "8881")
            .Children.Add(mGrid)

            Dim mStk1 As New StackPanel
            mGrid.Children.Add(mStk1)
            With mStk1

                .Children.Add(FuturePVDisplay("QUARTERBACKS", 1))
                .Children.Add(FuturePVDisplay("RUNNING BACKS", 2))
                .Children.Add(FuturePVDisplay("RECEIVERS", 3))
                .Children.Add(FuturePVDisplay("KO RETURNERS", 4))
                .Children.Add(FuturePVDisplay("PUNT RETURNERS", 5))
                .Children.Add(FuturePVDisplay("KICKERS", 6))
                .Children.Add(FuturePVDisplay("PUNTERS", 7))

            End With
            mStk1 = New StackPanel
            mGrid.Children.Add(mStk1)
            Grid.SetColumn(mStk1, 1)
            With mStk1

                .Children.Add(FuturePVDisplayOL(1))
                .Children.Add(FuturePVDisplayOL(2))
                .Children.Add(FuturePVDisplayOL(3))
                .Children.Add(FuturePVDisplayOL(4))

            End With
            mStk1 = New StackPanel
            mGrid.Children.Add(mStk1)
            Grid.SetColumn(mStk1, 2)
            With mStk1

                For I = 5 To 11
                    .Children.Add(FuturePVDisplayOL(I))
                Next

            End With
        End With
    End Sub
    ''' <summary>
    ''' Builds one Future PV table for group iWhich from glDefDB: a header row, then one row per
    ''' entry with current PV and five future years.
    ''' </summary>
    Public Function FuturePVDisplayOL(ByVal iWhich As Integer) As Border
        GetRosterDef(iWhich)

        Dim mBorder As New Border
        ' Returns before GetRosterBorder, so an empty group yields a plain Border with no margin,
        ' padding or background and takes no visible space.
        If UBound(glSortNo) = 0 Then Return mBorder

        mBorder = GetRosterBorder()

        Dim mGrid As New Grid
        SetGrid(mGrid, 99, 7, 0, "4111111")
        mBorder.Child = mGrid

        Dim tSplit() As String = Split("HEADER*PV*+1*+2*+3*+4*+5", "*")
        Dim tStr As String = ""
        ' CENTERS is the default, so it covers iWhich 1 and any value not listed below.
        tStr = "CENTERS"
        If iWhich = 2 Then tStr = "GUARDS"
        If iWhich = 3 Then tStr = "TACKLES"
        If iWhich = 4 Then tStr = "OFFENSIVE LINE"
        If iWhich = 5 Then tStr = "DEFENSIVE ENDS"
        If iWhich = 6 Then tStr = "DEFENSIVE TACKLES"
        If iWhich = 7 Then tStr = "DEFENSIVE LINE"
        If iWhich = 8 Then tStr = "LINEBACKERS"
        If iWhich = 9 Then tStr = "CORNERBACKS"
        If iWhich = 10 Then tStr = "SAFETIES"
        If iWhich = 11 Then tStr = "DEFENSIVE BACKS"

        ' The "HEADER" placeholder is replaced by the group label; the other labels stay as PV and
        ' +1 to +5.
        tSplit(0) = tStr
        For I = 0 To UBound(tSplit)
            ' The label column is left-aligned and the rest are centered; the span is always 1.
            Dim tAlign As String = "CBU"
            Dim tSpan As Integer = 1
            If I = 0 Then
                tAlign = "LBU"
            End If

            AddGridTB(mGrid, tSplit(I), New SolidColorBrush(glSkin.High), 0, I, tAlign, 16, 1, tSpan, "", "", 0, 0, 0)

        Next

        ' Grid row 0 holds the header, so entries start at row 1, and slot 0 of glSortNo is never
        ' read.
        For I = 1 To UBound(glSortNo)
            With glDefDB(glSortNo(I))
                Dim tStr1 As String = Trim(.cName) & " " & Trim(.sName) & fGetPYear(.UID, mDraft)
                AddGridTB(mGrid, tStr1, New SolidColorBrush(glSkin.Fore), I, 0, "L>", 16, 1, 1, "", "", 0, 0, 0)

                tStr1 = Format(.PV, "")
                AddGridTB(mGrid, tStr1, New SolidColorBrush(glSkin.Fore), I, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)

                For i2 = 1 To 5
                    ' FYPV holds five 3-character fields, and year i2 starts at character
                    ' 1+(i2-1)*3; for example, year 3 reads characters 7 to 9. A blank, short or
                    ' non-numeric field gives 0 through Val and is shown as "-".
                    Dim tPV As Integer = Val(Mid(.FYPV, 1 + (i2 - 1) * 3, 3))
                    If tPV = 0 Then
                        AddGridTB(mGrid, "-", New SolidColorBrush(glSkin.Fore), I, i2 + 1, "C", 16, 1, 1, "", "", 0, 0, 0)
                    Else
                        AddGridTB(mGrid, tPV, New SolidColorBrush(glSkin.Fore), I, i2 + 1, "C", 16, 1, 1, "", "", 0, 0, 0)
                    End If
                Next
            End With
        Next
        Return mBorder
    End Function

    ''' <summary>
    ''' Same table as FuturePVDisplayOL but reads glPlayersDB. There is no early return, so a
    ''' position with no players still shows its header row. The first column is wider here (6
    ''' against 4).
    ''' </summary>
    Public Function FuturePVDisplay(ByVal Header As String, ByVal Code As Integer) As Border
        Dim mBorder As Border = GetRosterBorder()

        Dim mGrid As New Grid
        SetGrid(mGrid, 99, 7, 0, "6111111")
        mBorder.Child = mGrid

        ' Called after the border is built; the row loop below reads glSortNo as this call leaves
        ' it.
        GetRosterPlayers(Code)
        Dim tSplit() As String = Split("HEADER*PV*+1*+2*+3*+4*+5", "*")

        tSplit(0) = Header
        For I = 0 To UBound(tSplit)
            Dim tAlign As String = "CBU"
            Dim tSpan As Integer = 1
            If I = 0 Then
                tAlign = "LBU"
            End If
            AddGridTB(mGrid, tSplit(I), New SolidColorBrush(glSkin.High), 0, I, tAlign, 16, 1, tSpan, "", "", 0, 0, 0)

        Next

        For I = 1 To UBound(glSortNo)
            With glPlayersDB(glSortNo(I))
                Dim tStr1 As String = Trim(.cName) & " " & Trim(.sName) & fGetPYear(.UID, mDraft)
                AddGridTB(mGrid, tStr1, New SolidColorBrush(glSkin.Fore), I, 0, "L>", 16, 1, 1, "", "", 0, 0, 0)

                tStr1 = Format(.PV, "")
                AddGridTB(mGrid, tStr1, New SolidColorBrush(glSkin.Fore), I, 1, "CB", 16, 1, 1, "", "", 0, 0, 0)

                For i2 = 1 To 5
                    Dim tPV As Integer = Val(Mid(.FYPV, 1 + (i2 - 1) * 3, 3))
                    If tPV = 0 Then
                        AddGridTB(mGrid, "-", New SolidColorBrush(glSkin.Fore), I, i2 + 1, "C", 16, 1, 1, "", "", 0, 0, 0)
                    Else
                        AddGridTB(mGrid, tPV, New SolidColorBrush(glSkin.Fore), I, i2 + 1, "C", 16, 1, 1, "", "", 0, 0, 0)
                    End If
                Next
            End With
        Next
        Return mBorder
    End Function
    ''' <summary>
    ''' Collects the current team record, its players and defensive entries, and its stadium into a
    ''' c_TeamFile, then writes it with LSBinary into a folder chosen by year.
    ''' </summary>
    Public Sub Team_Export()
        Dim mTF As New c_TeamFile
        mTF.Team = glTeamDB(glGlobal.Team)

        ' Both loops start at 1 and stop at Count - 1, so slot 0 of each table is never exported.
        For I = 1 To glPlayersDB.Count - 1
            If glPlayersDB(I).Team <> glGlobal.Team Then Continue For

            mTF.Players.Add(glPlayersDB(I))
        Next

        For I = 1 To glDefDB.Count - 1
            If glDefDB(I).Team <> glGlobal.Team Then Continue For

            mTF.Def.Add(glDefDB(I))
        Next


        ' The College option selects both the stadium table and, below, the root folder (teams_C
        ' or teams).
        If glUserOpt.College Then
            mTF.Stadium = glStadiumsCDB(glTeamDB(glGlobal.Team).Stadium)
        Else
            mTF.Stadium = glStadiumsPDB(glTeamDB(glGlobal.Team).Stadium)
        End If


        Dim mPath As String = glUserPath & "\teams_C\"
        If glUserOpt.College = False Then mPath = glUserPath & "\teams\"

        ' Val turns a blank or non-numeric Year into 0, which goes to Other. Years up to 1999
        ' share range folders, 2000 to 2025 get their own folder, and later years fall to Other.
        ' For example, "1987" goes to 1980-1989, "1995" to 1995-1999 and "2026" to Other.
        Select Case Val(glTeamDB(glGlobal.Team).Year)
            Case Is = 0
                mPath = mPath & "Other"

            Case Is <= 1949
                mPath = mPath & "1900-1949"
            Case Is <= 1959
                mPath = mPath & "1950-1959"

            Case Is <= 1969
                mPath = mPath & "1960-1969"

            Case Is <= 1979
                mPath = mPath & "1970-1979"

            Case Is <= 1989
                mPath = mPath & "1980-1989"

            Case Is <= 1994
                mPath = mPath & "1990-1994"

            Case Is <= 1999
                mPath = mPath & "1995-1999"

            Case Is = 2000
                mPath = mPath & "2000"

            Case Is = 2001
                mPath = mPath & "2001"
            Case Is = 2002
                mPath = mPath & "2002"
            Case Is = 2003
                mPath = mPath & "2003"
            Case Is = 2004
                mPath = mPath & "2004"
            Case Is = 2005
                mPath = mPath & "2005"
            Case Is = 2006
                mPath = mPath & "2006"
            Case Is = 2007
                mPath = mPath & "2007"
            Case Is = 2008
                mPath = mPath & "2008"
            Case Is = 2009
                mPath = mPath & "2009"
            Case Is = 2010
                mPath = mPath & "2010"
            Case Is = 2011
                mPath = mPath & "2011"
            Case Is = 2012
                mPath = mPath & "2012"
            Case Is = 2013
                mPath = mPath & "2013"
            Case Is = 2014
                mPath = mPath & "2014"
            Case Is = 2015
                mPath = mPath & "2015"
            Case Is = 2016
                mPath = mPath & "2016"
            Case Is = 2017
                mPath = mPath & "2017"
            Case Is = 2018
                mPath = mPath & "2018"
            Case Is = 2019
                mPath = mPath & "2019"
            Case Is = 2020
                mPath = mPath & "2020"
            Case Is = 2021
                mPath = mPath & "2021"
            Case Is = 2022
                mPath = mPath & "2022"
            Case Is = 2023
                mPath = mPath & "2023"
            Case Is = 2024
                mPath = mPath & "2024"
            Case Is = 2025
                mPath = mPath & "2025"

            Case Else
                mPath = mPath & "Other"

        End Select

        ' The file name is Year_Name_Nickname.T10, built from the team fields as they are.
        LSBinary(mTF, mPath & "\" & mTF.Team.Year & "_" & mTF.Team.Name & "_" & mTF.Team.Nickname & ".T10", False)

    End Sub

    ''' <summary>
    ''' Handles the header buttons created with 89. A non-numeric Tag gives 0 through Val and
    ''' behaves like Return to Draft.
    ''' </summary>
    Public Sub Draft_team_Return(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Select Case CInt(Val(CType(sender, FrameworkElement).Tag))

            Case 0
                GetDraftFilter()
                ShowDraftPlayers()
                HideShow(HSS.DraftPlayerScreen)
            ' Close and Cancel clear the draft, single-team and game-origin flags before returning
            ' to the main screen.
            Case 1, 6
                glGlobal.Drafting = False
                glGlobal.SingleTeamDoing = 0
                glGlobal.TeamFromGame = False
                HideShow(HSS.MainScreen)
            Case 2
                ' Cases 2 and 4 change no flags and no screen here, unlike their +Exit
                ' counterparts 3 and 5.
                SaveTeamToSAT(2)
            Case 3
                SaveTeamToSAT(3)

                ' Case 3 clears SingleTeamDoing but leaves Drafting and the current screen
                ' unchanged.
                glGlobal.SingleTeamDoing = 0
            Case 4
                SaveTempTeamFile()
            Case 5
                SaveTempTeamFile()
                glGlobal.Drafting = False
                glGlobal.SingleTeamDoing = 0
                ShowDraftTools()
                HideShow(HSS.MainScreen)
            Case 7
                ' Trading is cleared before switching, so the next roster redraw no longer shows
                ' the trade button or collapses the menu.
                glGlobal.Trading = False
                HideShow(HSS.Trading)

        End Select

    End Sub
    ''' <summary>
    ''' Recomputes key ratings through the draft or regular path, then runs AdjustDR and SetPV
    ''' before redrawing. The redraw resets RosterImbalance, so a clean rebuild clears the warning.
    ''' </summary>
    Public Sub RecalcKey_Click()
        If glTeamDB(glGlobal.Team).Draft Then
            GetKeyDefDraft(False, False, glGlobal.Team, True)
        Else
            GetKeyDef(False, 0)
        End If
        AdjustDR(False, False)
        SetPV(False)
        ShowDefensiveRoster()
    End Sub

    ''' <summary>
    ''' Has no As clause, so it returns a Boolean boxed as Object. It only blocks, with a message,
    ''' when an imbalance is flagged outside drafting.
    ''' </summary>
    Public Function fCheckRosterImbalance()
        If glGlobal.RosterImbalance = True And glGlobal.Drafting = False Then
            RooMessage("Roster Imbalance", "The key player totals do not match with the team defensive ratings.", "Return to the roster screen and right/left-click the ratings to clear the imbalance, or click the 'Recalc Ratings' button which will automatically re-balance the key player ratings.", 2, True)
            Return True
        Else
            Return False
        End If
    End Function
    Public Sub TeamRoster_Click(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Marks the click handled so it does not bubble to parent elements.
        e.Handled = True
        Dim mVal As Integer = Val(CType(sender, FrameworkElement).Tag)
        ' The check runs only when leaving the defense tab; while an imbalance is flagged, even
        ' clicking that tab again is blocked.
        If glGlobal.RosterMenu = 2 Then
            If fCheckRosterImbalance() Then Exit Sub
        End If


        glGlobal.RosterMenu = mVal
        ShowTeamRoster()
    End Sub


    ''' <summary>
    ''' Clears RosterImbalance before the sections are built, so a True value afterwards can only
    ''' come from this rebuild.
    ''' </summary>
    Public Sub ShowDefensiveRoster()
        With glSeasonW.stk_Team_Roster
            .Children.Clear()
            glGlobal.RosterImbalance = False
            .Width = glSeasonW.ActualWidth
            Dim mGrid As New Grid
            .Children.Add(mGrid)
            SetGrid(mGrid, 1, 2, 0, "45")
            Dim mStk As New StackPanel
            mGrid.Children.Add(mStk)
            ' The total rows appear only for a non-draft team outside drafting and single-team
            ' mode, the same rule used for the defensive totals below.
            If glTeamDB(glGlobal.Team).Draft = False And glGlobal.Drafting = False And glGlobal.SingleTeamDoing = 0 Then
                mStk.Children.Add(RosterOLTotal())
            End If
            mStk.Children.Add(RosterOL(1))
            mStk.Children.Add(RosterOL(2))
            mStk.Children.Add(RosterOL(3))
            mStk.Children.Add(RosterOL(4))

            mStk = New StackPanel
            Grid.SetColumn(mStk, 1)
            mGrid.Children.Add(mStk)
            If glTeamDB(glGlobal.Team).Draft = False And glGlobal.Drafting = False And glGlobal.SingleTeamDoing = 0 Then
                mStk.Children.Add(RosterDLTotal())
            End If
            For I = 1 To 7
                mStk.Children.Add(RosterDef(I))
            Next
        End With

    End Sub

    ''' <summary>
    ''' Two columns in a 8:4 ratio: offense sections on the left and the defensive stats on the
    ''' right. The real-team row is skipped while drafting.
    ''' </summary>
    Public Sub ShowRealStatsRoster()
        With glSeasonW.stk_Team_Roster
            .Children.Clear()
            .Width = glSeasonW.ActualWidth
            Dim mGrid As New Grid
            .Children.Add(mGrid)
            SetGrid(mGrid, 1, 2, 0, "84")
            Dim mStk As New StackPanel
            mGrid.Children.Add(mStk)
            If glGlobal.Drafting = False Then
                mStk.Children.Add(RosterRealteam())
            End If
            mStk.Children.Add(RosterRealQB())
            mStk.Children.Add(RosterRealRB())
            mStk.Children.Add(RosterRealRec())
            mStk.Children.Add(RosterRealKR())
            mStk.Children.Add(RosterRealpr())
            mStk.Children.Add(RosterRealK())
            mStk.Children.Add(RosterRealP())


            mStk = New StackPanel
            Grid.SetColumn(mStk, 1)
            mGrid.Children.Add(mStk)
            mStk.Children.Add(RosterRealDef())
        End With
    End Sub

    ''' <summary>
    ''' A single column: the team row, then each offensive and special-teams section in order.
    ''' </summary>
    Public Sub ShowActualRoster()
        With glSeasonW.stk_Team_Roster
            .Children.Clear()

            .Width = glSeasonW.ActualWidth

            .Children.Add(RosterTeam())
            .Children.Add(RosterQB())
            .Children.Add(RosterRB())
            .Children.Add(RosterWR())
            .Children.Add(RosterKR())
            .Children.Add(RosterPR())
            .Children.Add(RosterK())
            .Children.Add(RosterP())

        End With

    End Sub
    ''' <summary>
    ''' Spacing scales with window height. At 900 px the top margin is 2, the bottom margin 8 and
    ''' the bottom padding 10. Each call makes a new brush, so setting Opacity to 0.6 affects only
    ''' this border.
    ''' </summary>
    Public Function GetRosterBorder() As Border
        Dim mBorder As New Border
        mBorder.Margin = New Thickness(GetThickness(3), glSeasonW.ActualHeight / 90 * 0.2, GetThickness(3), glSeasonW.ActualHeight / 90 * 0.8)
        mBorder.Padding = New Thickness(0, 0, 0, glSeasonW.ActualHeight / 90)

        mBorder.Background = New SolidColorBrush(Colors.Black)
        mBorder.VerticalAlignment = Windows.VerticalAlignment.Top
        mBorder.Background.Opacity = 0.6
        Return mBorder
    End Function
    ''' <summary>
    ''' Builds iAdd+1 columns, each 1/28 of the window width, except column 0, which is five units
    ''' wide. At 1400 px and iAdd 4, column 0 is 250 and the other four are 50 each.
    ''' </summary>
    Public Function GetRosterRealGrid(ByVal iAdd As Integer) As Grid
        Dim mGrid As New Grid
        For I = 0 To iAdd
            Dim mCol As New ColumnDefinition
            mCol.Width = New System.Windows.GridLength(glSeasonW.ActualWidth / 28)
            If I = 0 Then
                mCol.Width = New System.Windows.GridLength(glSeasonW.ActualWidth / 28 * 5)
            End If
            mGrid.ColumnDefinitions.Add(mCol)
        Next
        Return mGrid
    End Function
    ''' <summary>
    ''' Builds 23+iAdd columns of one unit (1/28 width each), with column 5 widened to five units
    ''' unless iAdd is 4. Both iAdd 0 (22+5 units) and iAdd 4 (27 units) total 27/28 of the width,
    ''' while iAdd 1 fills the full width.
    ''' </summary>
    Public Function GetRosterGrid(Optional ByVal iAdd As Integer = 0) As Grid
        'Default starts at 22 real and adjusts from there.
        Dim mGrid As New Grid
        For I = 0 To 22 + iAdd

            Dim mCol As New ColumnDefinition
            mCol.Width = New System.Windows.GridLength(glSeasonW.ActualWidth / 28)
            If I = 5 And iAdd <> 4 Then
                mCol.Width = New System.Windows.GridLength(glSeasonW.ActualWidth / 28 * 5)
            End If
            mGrid.ColumnDefinitions.Add(mCol)
        Next
        Return mGrid
    End Function

End Module
