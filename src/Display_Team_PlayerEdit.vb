' Builds and drives the season window's player editor, which keeps one player as two paired
' records: an offensive entry in glPlayersDB and a defensive entry in glDefDB. EditPlayer must run
' first: it resolves or creates both records, stores their indexes in module fields, swaps the
' team menu for editor buttons and calls ShowPlayerData to lay out the grid. Every later handler
' edits the records in place through those shared indexes, and the Calc routines rebuild the grid
' after re-rating. Save, Save and New, Delete and Cancel each end the session; all but Save and
' New return to the team menu.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Module Display_Team_PlayerEdit
    ''' <summary>
    ''' Index of the player's record in glPlayersDB; 0 means no record, and after EditPlayer it
    ''' always points at an existing entry.
    ''' </summary>
    Dim mOffID As Integer
    ''' <summary>
    ''' Index of the matching record in glDefDB, paired with mOffID in the same way.
    ''' </summary>
    Dim mDefID As Integer
    ''' <summary>
    ''' Indexes as they stood before EditPlayer appended any new records; 0 means that record had to
    ''' be created, and both are passed to fSavePlayer.
    ''' </summary>
    Dim mOldOffID As Integer
    Dim mOldDefID As Integer
    Dim mUseSacks As Boolean
    ''' <summary>
    ''' mODButton(0) and (1) hold the borders around the offensive and defensive position buttons,
    ''' so the quick-position handlers can relabel them without rebuilding the grid.
    ''' </summary>
    Dim Stacks(8) As StackPanel, mODButton(1) As Controls.Border

    ''' <summary>
    ''' pID &gt; 0 opens an offensive record, pID &lt; 0 opens defensive record -pID, and 0 starts a
    ''' new player; bSave asks for the database files to be written before editing begins.
    ''' </summary>
    Public Sub EditPlayer(ByVal bSave As Boolean, ByVal pID As Integer)
        glGlobal.PCNameC = "" : glGlobal.PCNameS = ""
        mOffID = 0 : mDefID = 0
        mOldOffID = 0 : mOldDefID = 0

        ' Each record stores the index of its partner in the other list (CrossDef or CrossSkill),
        ' so either side of an existing player can be the entry point.
        If pID > 0 Then
            mOffID = pID : mDefID = glPlayersDB(pID).CrossDef
            glGlobal.PCNameS = glPlayersDB(pID).sName
            glGlobal.PCNameC = glPlayersDB(pID).cName
        ElseIf pID < 0 Then
            mDefID = -pID : mOffID = glDefDB(-pID).CrossSkill
            glGlobal.PCNameS = glDefDB(-pID).sName
            glGlobal.PCNameC = glDefDB(-pID).cName
        End If

        mUseSacks = False

        ' A partner index past the end of its list is reset to 0, which makes the blocks below
        ' append a fresh record. Example: glDefDB.Count = 50 and CrossDef = 57 gives mDefID = 0,
        ' and a new defensive record lands at index 50.
        If mDefID > glDefDB.Count - 1 Then
            mDefID = 0
        End If
        If mOffID > glPlayersDB.Count - 1 Then
            mOffID = 0
        End If
        ' Captured before any record is appended, so a 0 here later tells fSavePlayer and
        ' AddPlayerEditTB that the offensive or defensive side is new.
        mOldOffID = mOffID
        mOldDefID = mDefID

        ' No offensive record exists yet: append one and, when a defensive partner exists, copy
        ' the fields both records share so the two halves describe the same person.
        If mOffID = 0 Then
            glPlayersDB.Add(New c_PlayersDB)
            mOffID = glPlayersDB.Count - 1
            glPlayersDB(mOffID).RB.Fumble = -1
            If mDefID > 0 Then
                glPlayersDB(mOffID).Age = glDefDB(mDefID).Age
                glPlayersDB(mOffID).cName = glDefDB(mDefID).cName
                glPlayersDB(mOffID).DraftYear = glDefDB(mDefID).DraftYear
                glPlayersDB(mOffID).DV = glDefDB(mDefID).DV
                glPlayersDB(mOffID).Games = glDefDB(mDefID).Games
                glPlayersDB(mOffID).GIn = glDefDB(mDefID).GIn
                glPlayersDB(mOffID).GOut = glDefDB(mDefID).GOut
                glPlayersDB(mOffID).id = glDefDB(mDefID).id
                glPlayersDB(mOffID).InjRat = glDefDB(mDefID).InjRat
                glPlayersDB(mOffID).InjThisSeason = glDefDB(mDefID).InjThisSeason
                ' Injured entries 0 to 20 and, below, RealStatsS and RealStatsT entries 0 to 70
                ' are copied, so those arrays need at least these bounds on both record types.
                For i As Int16 = 0 To 20
                    glPlayersDB(mOffID).Injured(i) = glDefDB(mDefID).Injured(i)
                Next
                glPlayersDB(mOffID).Rest = glDefDB(mDefID).Rest
                glPlayersDB(mOffID).sName = glDefDB(mDefID).sName
                glPlayersDB(mOffID).Team = glDefDB(mDefID).Team
                glPlayersDB(mOffID).UID = glDefDB(mDefID).UID
            Else
                glPlayersDB(mOffID).Team = glGlobal.Team
            End If
            For i As Int16 = 0 To 70
                glPlayersDB(mOffID).RealStatsS(i) = glDefDB(mDefID).RealStatsS(i)
                glPlayersDB(mOffID).RealStatsT(i) = glDefDB(mDefID).RealStatsT(i)
            Next
        End If

        ' Mirror of the block above: creates the defensive half when it is missing and copies the
        ' shared fields from the offensive record, which exists by now.
        If mDefID = 0 Then
            glDefDB.Add(New c_PlayersDefDB)
            mDefID = glDefDB.Count - 1
            If mOffID > 0 Then
                glDefDB(mDefID).Age = glPlayersDB(mOffID).Age
                glDefDB(mDefID).cName = glPlayersDB(mOffID).cName
                glDefDB(mDefID).DraftYear = glPlayersDB(mOffID).DraftYear
                glDefDB(mDefID).DV = glPlayersDB(mOffID).DV
                glDefDB(mDefID).Games = glPlayersDB(mOffID).Games
                glDefDB(mDefID).GIn = glPlayersDB(mOffID).GIn
                glDefDB(mDefID).GOut = glPlayersDB(mOffID).GOut
                glDefDB(mDefID).id = glPlayersDB(mOffID).id
                glDefDB(mDefID).InjRat = glPlayersDB(mOffID).InjRat
                glDefDB(mDefID).InjThisSeason = glPlayersDB(mOffID).InjThisSeason
                For i As Int16 = 0 To 20
                    glDefDB(mDefID).Injured(i) = glPlayersDB(mOffID).Injured(i)
                Next
                glDefDB(mDefID).Rest = glPlayersDB(mOffID).Rest
                glDefDB(mDefID).sName = glPlayersDB(mOffID).sName
                glDefDB(mDefID).Team = glPlayersDB(mOffID).Team
                glDefDB(mDefID).UID = glPlayersDB(mOffID).UID
            Else
                glPlayersDB(mOffID).Team = glGlobal.Team
            End If
            For i As Int16 = 0 To 70
                glDefDB(mDefID).RealStatsS(i) = glPlayersDB(mOffID).RealStatsS(i)
                glDefDB(mDefID).RealStatsT(i) = glPlayersDB(mOffID).RealStatsT(i)
            Next
        End If
        ' The files are written after any new records were appended, so they include the blank
        ' pair. Player_Edit_Cancel calls LSBinary on these same two paths with its flag set to
        ' True, which makes this write the point that cancelling works from.
        If bSave And glGlobal.SingleTeamDoing = 0 And glUserOpt.QuickEdit = False Then
            LSBinary(glPlayersDB, glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\player.s10", False)
            LSBinary(glDefDB, glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\def.s10", False)
        End If

        ' Hides the team menu, team picker and roster, then fills the menu strip with the four
        ' editor actions.
        glSeasonW.dp_menu.Visibility = Visibility.Collapsed
        glSeasonW.stk_teamMenu.Children.Clear()
        glSeasonW.stk_Team_Roster_Header.Children.Clear()
        glSeasonW.cmbTTeam.Visibility = Visibility.Collapsed
        glSeasonW.dp_teamRoster.Visibility = Visibility.Collapsed
        glSeasonW.stk_teamMenu.Children.Add(AddButton("Save and Close", 0, 58, 0, 0))
        glSeasonW.stk_teamMenu.Children.Add(AddButton("Save and New Player", 0, 59, 0, 0))
        glSeasonW.stk_teamMenu.Children.Add(AddButton("Delete Player", 0, 60, 0, 0, , , , , , , , , , True))
        glSeasonW.stk_teamMenu.Children.Add(AddButton("Close - NO SAVE", 0, 61, 0, 0, , , , , , , , , , True))

        Mouse.OverrideCursor = Cursors.Wait
        With glSeasonW.dp_TeamStuff
            .Children.Clear()
            ShowPlayerData()
        End With
        glSeasonW.sv_teamsummary.Visibility = Visibility.Visible
        Mouse.OverrideCursor = Nothing
    End Sub

    ''' <summary>
    ''' Writes the edited pair through fSavePlayer; on a False result the editor stays open so the
    ''' user can correct the data.
    ''' </summary>
    Public Sub Player_Edit_Save()
        If fSavePlayer(mOldOffID, mOffID, mOldDefID, mDefID) = False Then Exit Sub

        glSeasonW.cmbTTeam.Visibility = Visibility.Visible
        glSeasonW.dp_menu.Visibility = Visibility.Visible
        glSeasonW.sv_teamsummary.Visibility = Visibility.Collapsed
        ShowTeamMenu()
    End Sub

    ''' <summary>
    ''' After a successful save, reopens the editor with pID 0, which appends a new blank pair and
    ''' writes the files before showing it.
    ''' </summary>
    Public Sub Player_Edit_SaveNew()
        If fSavePlayer(mOldOffID, mOffID, mOldDefID, mDefID) = False Then Exit Sub

        EditPlayer(True, 0)
    End Sub

    ''' <summary>
    ''' RooMessage is expected to leave the user's choice in glGlobal.MessageReturn, where 1
    ''' confirms the deletion.
    ''' </summary>
    Public Sub Player_Delete()
        RooMessage("PLAYER DELETION", "This will permanently delete this player", "Are you sure", 1, True)
        If glGlobal.MessageReturn = 1 Then
            ' Index 0 is treated as "no record" throughout this module, so only real entries are
            ' removed.
            If mOffID > 0 Then glPlayersDB.RemoveAt(mOffID)
            If mDefID > 0 Then glDefDB.RemoveAt(mDefID)

            ' RemoveAt shifts every later entry down by one, so each defensive record's CrossSkill
            ' link is recomputed from index 1 onward.
            For i As Integer = 1 To glDefDB.Count - 1
                glDefDB(i).CrossSkill = CrossSkill(i, False)
            Next

            ' This writes a temporary team file only when SingleTeamDoing is above 1.
            If glGlobal.SingleTeamDoing > 1 Then SaveTempTeamFile()

            glSeasonW.cmbTTeam.Visibility = Visibility.Visible
            glSeasonW.dp_menu.Visibility = Visibility.Visible
            glSeasonW.sv_teamsummary.Visibility = Visibility.Collapsed
            ShowTeamMenu()
        End If
    End Sub

    ''' <summary>
    ''' Leaves without saving. In season mode (SingleTeamDoing = 0) both lists are reloaded from the
    ''' files, which discards the in-memory edits, new appended records included.
    ''' </summary>
    Public Sub Player_Edit_Cancel()
        If glGlobal.SingleTeamDoing = 0 Then
            LSBinary(glPlayersDB, glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\player.s10", True)
            LSBinary(glDefDB, glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\def.s10", True)
        End If

        glSeasonW.cmbTTeam.Visibility = Visibility.Visible
        glSeasonW.dp_menu.Visibility = Visibility.Visible
        glSeasonW.sv_teamsummary.Visibility = Visibility.Collapsed
        ShowTeamMenu()
    End Sub

    ''' <summary>
    ''' Rebuilds the editor grid from the current in-memory records; every Calc routine calls this
    ''' so freshly computed ratings show up.
    ''' </summary>
    Public Sub ReshowPlayerEdit()
        With glSeasonW.dp_TeamStuff
            .Children.Clear()
            ShowPlayerData()
        End With
    End Sub

    ''' <summary>
    ''' Draws the computed ratings for each role the player has. The iCol variable is passed in
    ''' AddGridTB's row position, so sections stack down rows 4 to 28, with a header, a label row
    ''' and a value row each. Sections are skipped when the role is off, for example RB.Pos = 0 or
    ''' zero kicking attempts.
    ''' </summary>
    Public Sub ShowPlayerRatingData(ByVal g As Grid)
        Dim iRow, iCol As Integer
        Dim s As String

        iRow = 10
        iCol = 5
        ' The QB block reuses the RB record for the rushing columns (RPG, RAT, LG) that sit beside
        ' the passing figures.
        If glPlayersDB(mOffID).QB.IsQB = True Then
            With glPlayersDB(mOffID).QB
                AddGridTB(g, "Quarterback", glGlobal.hbrush, iCol - 1, 0, "LB", 16, 1, 5)
                AddGridTB(g, "Atts", glGlobal.fBrush, iCol, 0, "CB")
                AddGridTB(g, "LPC", glGlobal.fBrush, iCol, 1, "CB")
                AddGridTB(g, "MLPC", glGlobal.fBrush, iCol, 2, "CB")
                AddGridTB(g, "MPC", glGlobal.fBrush, iCol, 3, "CB")
                AddGridTB(g, "MSPC", glGlobal.fBrush, iCol, 4, "CB")
                AddGridTB(g, "SPC", glGlobal.fBrush, iCol, 5, "CB")
                AddGridTB(g, "INT", glGlobal.fBrush, iCol, 6, "CB")
                AddGridTB(g, "HUR", glGlobal.fBrush, iCol, 7, "CB")
                AddGridTB(g, "SCR", glGlobal.fBrush, iCol, 8, "CB")
                AddGridTB(g, "SACK", glGlobal.fBrush, iCol, 9, "CB")
                AddGridTB(g, "RZP", glGlobal.fBrush, iCol, 10, "CB")

                AddGridTB(g, "RPG", glGlobal.fBrush, iCol + 2, 0, "CB")
                AddGridTB(g, "RAT", glGlobal.fBrush, iCol + 2, 1, "CB")
                AddGridTB(g, "LG", glGlobal.fBrush, iCol + 2, 2, "CB")
                AddGridTB(g, "WH", glGlobal.fBrush, iCol + 2, 3, "CB")
                AddGridTB(g, "SNK", glGlobal.fBrush, iCol + 2, 5, "CB")
                AddGridTB(g, "SCR", glGlobal.fBrush, iCol + 2, 6, "CB")

                AddGridTB(g, Format(.Atts, ""), glGlobal.fBrush, iCol + 1, 0)
                AddGridTB(g, Format(.PC(1), "#0.0"), glGlobal.fBrush, iCol + 1, 1)
                AddGridTB(g, Format(.PC(2), "#0.0"), glGlobal.fBrush, iCol + 1, 2)
                AddGridTB(g, Format(.PC(3), "#0.0"), glGlobal.fBrush, iCol + 1, 3)
                AddGridTB(g, Format(.PC(4), "#0.0"), glGlobal.fBrush, iCol + 1, 4)
                AddGridTB(g, Format(.PC(5), "#0.0"), glGlobal.fBrush, iCol + 1, 5)
                AddGridTB(g, Format(.Intercept, "#0.0"), glGlobal.fBrush, iCol + 1, 6)
                AddGridTB(g, Format(.HUR, ""), glGlobal.fBrush, iCol + 1, 7)
                AddGridTB(g, Format(.SCR, ""), glGlobal.fBrush, iCol + 1, 8)
                AddGridTB(g, Format(.Sack, "#0.0"), glGlobal.fBrush, iCol + 1, 9)
                AddGridTB(g, Format(.RZP, "#0.0"), glGlobal.fBrush, iCol + 1, 10)

                ' Sneak is shown as a lowercase letter: 1 gives "a", 2 gives "b".
                AddGridTB(g, LCase(Chr(64 + glPlayersDB(mOffID).QBRB.Sneak)), glGlobal.fBrush, iCol + 3, 5)
                AddGridTB(g, Format(glPlayersDB(mOffID).QBRB.Runs), glGlobal.fBrush, iCol + 3, 6)

            End With
            With glPlayersDB(mOffID).RB
                ' Carries per game are shown as a range when RPGAdd is 1 and get an "s" suffix
                ' when RPGS is 1. Example: RPG 12 with both flags set shows "11-12s".
                s = Format(.RPG)
                If .RPGAdd = 1 Then s = Format(.RPG - 1) & "-" & Format(.RPG)
                If .RPGS = 1 Then s = s & "s"
                AddGridTB(g, s, glGlobal.fBrush, iCol + 3, 0)
                s = Format(.Rat, "##0.0")
                s = "-"
                If .RPG > 0 Then
                    s = Format(.Rat, "#0.0")
                    If glPlayersDB(mOffID).QB.IsQB = False Then
                        s = Format(fGetRun(.BaseRat, glGlobal.Team))
                    End If
                    ' RatA adds "*". RatTD 1 adds "a+", and larger values map through Chr(63 +
                    ' RatTD): 2 gives "a", 3 gives "b".
                    If .RatA = 1 Then s = s & "*"
                    If .RatTD = 1 Then
                        s = s & "a+"
                    ElseIf .RatTD > 0 Then
                        s = s & LCase(Chr(63 + .RatTD))
                    End If
                    AddGridTB(g, s, glGlobal.fBrush, iCol + 3, 1)
                    s = Format(.LGR)
                    If .LGRD = 1 Then s = s & "d"
                    AddGridTB(g, s, glGlobal.fBrush, iCol + 3, 2)

                End If

            End With
        End If

        ' The running back section is shown when RB.Pos is nonzero and also lists receiving
        ' figures from the Rec record.
        If glPlayersDB(mOffID).RB.Pos > 0 Then
            AddGridTB(g, "Running Back", glGlobal.hbrush, iCol + 4, 0, "B", 16, 1, 5)

            AddGridTB(g, "RPG", glGlobal.fBrush, iCol + 5, 0, "CB")
            AddGridTB(g, "RAT", glGlobal.fBrush, iCol + 5, 1, "CB")
            AddGridTB(g, "LG", glGlobal.fBrush, iCol + 5, 2, "CB")
            AddGridTB(g, "WH", glGlobal.fBrush, iCol + 5, 3, "CB")
            AddGridTB(g, "Fum", glGlobal.fBrush, iCol + 5, 4, "CB")
            AddGridTB(g, "OPF", glGlobal.fBrush, iCol + 5, 5, "CB")
            AddGridTB(g, "OP%", glGlobal.fBrush, iCol + 5, 6, "CB")
            AddGridTB(g, "OPY", glGlobal.fBrush, iCol + 5, 7, "CB")
            With glPlayersDB(mOffID).RB
                s = Format(.RPG)
                If .RPGAdd = 1 Then s = Format(.RPG - 1) & "-" & Format(.RPG)
                If .RPGS = 1 Then s = s & "s"
                AddGridTB(g, s, glGlobal.fBrush, iCol + 6, 0)
                s = Format(.Rat, "##0.0")
                s = "-"
                If .RPG > 0 Then
                    s = Format(fGetRun(.BaseRat, glGlobal.Team))
                    s = Format(.Rat, "#0.0")
                    If .RatA = 1 Then s = s & "*"
                    If .RatTD = 1 Then
                        s = s & "a+"
                    ElseIf .RatTD > 0 Then
                        s = s & LCase(Chr(63 + .RatTD))
                    End If
                    AddGridTB(g, s, glGlobal.fBrush, iCol + 6, 1)
                    s = Format(.LGR)
                    If .LGRD = 1 Then s = s & "d"
                    AddGridTB(g, s, glGlobal.fBrush, iCol + 6, 2)

                    s = "-"
                    ' WH is shown as a letter through Chr(96 + WH), so 1 gives "a"; 0 shows "-".
                    If .WH > 0 Then s = Chr(96 + .WH)
                    AddGridTB(g, s, glGlobal.fBrush, iCol + 6, 3)

                    AddGridTB(g, Format(.FumbRat), glGlobal.fBrush, iCol + 6, 4)
                    ' The three option columns appear only when OptionF is positive; OptionY is
                    ' shown as an uppercase letter, so 1 gives "A".
                    If glPlayersDB(mOffID).RB.OptionF > 0 Then
                        s = Format(glPlayersDB(mOffID).RB.OptionF)
                        AddGridTB(g, s, glGlobal.fBrush, iCol + 6, 5)
                        s = Format(glPlayersDB(mOffID).RB.OptionP)
                        AddGridTB(g, s, glGlobal.fBrush, iCol + 6, 6)
                        s = Format(Chr(64 + glPlayersDB(mOffID).RB.OptionY))
                        AddGridTB(g, s, glGlobal.fBrush, iCol + 6, 7)

                    End If
                End If
            End With

            AddGridTB(g, "CPG", glGlobal.fBrush, iCol + 7, 0, "CB")
            AddGridTB(g, "PRR", glGlobal.fBrush, iCol + 7, 1, "CB")
            AddGridTB(g, "PCR", glGlobal.fBrush, iCol + 7, 2, "CB")
            AddGridTB(g, "Yards", glGlobal.fBrush, iCol + 7, 3, "CB")
            AddGridTB(g, "LG", glGlobal.fBrush, iCol + 7, 4, "CB")
            With glPlayersDB(mOffID).Rec
                If .CPG > 0 Then
                    s = Format(.CPG)
                    If .CPGAdd = 1 Then s = Format(.CPG - 1) & "-" & s
                    If .CPGS = 1 Then s = s & "s"
                    AddGridTB(g, s, glGlobal.fBrush, iCol + 8, 0)
                    ' PRR is shown as a lowercase letter, 1 giving "a"; PCR shows as short/long,
                    ' for example "3/5".
                    s = LCase(Chr(64 + .PRR))
                    AddGridTB(g, s, glGlobal.fBrush, iCol + 8, 1)
                    s = Format(.PCRS) & "/" & Format(.PCRL)
                    AddGridTB(g, s, glGlobal.fBrush, iCol + 8, 2)
                    s = Format(.Yds(1))
                    ' Yards show as a range only when the two bounds differ by more than 1.
                    ' Example: Yds(0)=8 and Yds(1)=12 shows "8-12" plus the fGetYdsPM suffix,
                    ' while 11 and 12 show just "12".
                    If .Yds(1) - .Yds(0) > 1 Then s = Format(.Yds(0)) & "-" & s
                    s = s & fGetYdsPM(.YDSPM)
                    AddGridTB(g, s, glGlobal.fBrush, iCol + 8, 3)
                    s = Format(.LGR)
                    AddGridTB(g, s, glGlobal.fBrush, iCol + 8, 4)

                End If
            End With
        End If

        ' Full receiving section, shown when Rec.Pos is nonzero; it adds the red-zone and EAR
        ' columns to the fields the RB section shows.
        If glPlayersDB(mOffID).Rec.Pos > 0 Then
            AddGridTB(g, "Receiving", glGlobal.hbrush, iCol + 9, 0, "B", 16, 1, 5)
            AddGridTB(g, "CPG", glGlobal.fBrush, iCol + 10, 0, "CB")
            AddGridTB(g, "PRR", glGlobal.fBrush, iCol + 10, 1, "CB")
            AddGridTB(g, "PCR", glGlobal.fBrush, iCol + 10, 2, "CB")
            AddGridTB(g, "Yards", glGlobal.fBrush, iCol + 10, 3, "CB")
            AddGridTB(g, "LG", glGlobal.fBrush, iCol + 10, 4, "CB")
            AddGridTB(g, "RZ", glGlobal.fBrush, iCol + 10, 5, "CB")
            AddGridTB(g, "EAR", glGlobal.fBrush, iCol + 10, 6, "CB")
            With glPlayersDB(mOffID).Rec
                Dim s2 As String = ""
                If .CPG > 0 Then
                    s2 = Format(.CPG)
                    If .CPGAdd = 1 Then s2 = Format(.CPG - 1) & "-" & s2
                    If .CPGS = 1 Then s2 = s2 & "s"
                    AddGridTB(g, s2, glGlobal.fBrush, iCol + 11, 0)
                    s2 = LCase(Chr(64 + .PRR))
                    AddGridTB(g, s2, glGlobal.fBrush, iCol + 11, 1)
                    s2 = Format(.PCRS) & "/" & Format(.PCRL)
                    AddGridTB(g, s2, glGlobal.fBrush, iCol + 11, 2)
                    s2 = Format(.Yds(1))
                    If .Yds(1) - .Yds(0) > 1 Then s2 = Format(.Yds(0)) & "-" & s2
                    s2 = s2 & fGetYdsPM(.YDSPM)
                    AddGridTB(g, s2, glGlobal.fBrush, iCol + 11, 3)
                    s2 = Format(.LGR)
                    AddGridTB(g, s2, glGlobal.fBrush, iCol + 11, 4)
                    ' The red-zone rating gets "+" for RZPlus 1 and "++" for RZPlus 2.
                    If .RZRat > 0 Then
                        s2 = Format(.RZRat)
                        If .RZPlus = 1 Then s2 = s2 & "+"
                        If .RZPlus = 2 Then s2 = s2 & "++"
                        AddGridTB(g, s2, glGlobal.fBrush, iCol + 11, 5)
                    End If
                    ' EAR is built as frequency, then a letter from "abcde" picked by EARRat, then
                    ' a sign from EARPlus. Example: EARFreq 4, EARRat 3, EARPlus 1 shows "4c+".
                    If .EARFreq > 0 Then
                        s2 = Mid("abcde", .EARRat, 1)
                        If .EARPlus = -1 Then s2 = s2 & "-"
                        If .EARPlus = 1 Then s2 = s2 & "+"
                        s2 = Format(.EARFreq) & s2
                        AddGridTB(g, s2, glGlobal.fBrush, iCol + 11, 6)
                    End If

                End If
            End With
        End If


        ' The kicking section appears when any of the field goal, kickoff or extra point attempt
        ' bases is nonzero.
        If glPlayersDB(mOffID).K.BaseFG_Att + glPlayersDB(mOffID).K.BaseKO_Att + glPlayersDB(mOffID).K.BaseXP_Att > 0 Then
            AddGridTB(g, "Kicking", glGlobal.hbrush, iCol + 12, 0, "B", 16, 1, 5)

            AddGridTB(g, "FG/XP/KO", glGlobal.fBrush, iCol + 13, 0, "CB")
            AddGridTB(g, "XP", glGlobal.fBrush, iCol + 13, 1, "CB")
            AddGridTB(g, "FG", glGlobal.fBrush, iCol + 13, 2, "CB")
            AddGridTB(g, "Long", glGlobal.fBrush, iCol + 13, 3, "CB")
            AddGridTB(g, "TB", glGlobal.fBrush, iCol + 13, 4, "CB")
            AddGridTB(g, "KOR", glGlobal.fBrush, iCol + 13, 5, "CB")
            With glPlayersDB(mOffID).K
                AddGridTB(g, Format(.BaseFG_Att) & "/" & Format(.BaseXP_Att) & "/" & Format(.BaseKO_Att), glGlobal.fBrush, iCol + 14, 0)
                AddGridTB(g, Format(.XP), glGlobal.fBrush, iCol + 14, 1)
                AddGridTB(g, Format(.R30), glGlobal.fBrush, iCol + 14, 2)
                AddGridTB(g, Format(.LNG), glGlobal.fBrush, iCol + 14, 3)
                AddGridTB(g, Format(.TB), glGlobal.fBrush, iCol + 14, 4)
                AddGridTB(g, Format(.KOR), glGlobal.fBrush, iCol + 14, 5)
            End With
        End If
        If glPlayersDB(mOffID).P.BaseP_Att > 0 Then
            AddGridTB(g, "Punting", glGlobal.hbrush, iCol + 15, 0, "B", 16, 1, 5)
            AddGridTB(g, "Num", glGlobal.fBrush, iCol + 16, 0, "CB")
            AddGridTB(g, "Rat", glGlobal.fBrush, iCol + 16, 1, "CB")
            AddGridTB(g, "LG", glGlobal.fBrush, iCol + 16, 2, "CB")
            AddGridTB(g, "Blk", glGlobal.fBrush, iCol + 16, 3, "CB")
            With glPlayersDB(mOffID).P
                AddGridTB(g, Format(.BaseP_Att), glGlobal.fBrush, iCol + 17, 0)
                AddGridTB(g, Format(.Rating), glGlobal.fBrush, iCol + 17, 1)
                AddGridTB(g, Format(.LG), glGlobal.fBrush, iCol + 17, 2)
                AddGridTB(g, Format(.Blk), glGlobal.fBrush, iCol + 17, 3)
            End With
        End If

        ' Kickoff and punt returns share rows 23 to 25: kickoff returns fill columns 0 to 3 and
        ' punt returns columns 5 to 9.
        If glPlayersDB(mOffID).KR.BaseKR_Att > 0 Then
            AddGridTB(g, "Kickoff Returns", glGlobal.hbrush, iCol + 18, 0, "B", 16, 1, 5)
            AddGridTB(g, "Num", glGlobal.fBrush, iCol + 19, 0, "CB")
            AddGridTB(g, "Rat", glGlobal.fBrush, iCol + 19, 1, "CB")
            AddGridTB(g, "LG", glGlobal.fBrush, iCol + 19, 2, "CB")
            AddGridTB(g, "TD", glGlobal.fBrush, iCol + 19, 3, "CB")
            With glPlayersDB(mOffID).KR
                AddGridTB(g, Format(.BaseKR_Att), glGlobal.fBrush, iCol + 20, 0)
                AddGridTB(g, Format(.Rat), glGlobal.fBrush, iCol + 20, 1)
                Dim s2 As String = Format(.LGR)
                If .LGRD = 1 Then s2 = s2 & "d"
                AddGridTB(g, s2, glGlobal.fBrush, iCol + 20, 2)
                AddGridTB(g, Format(.TD), glGlobal.fBrush, iCol + 20, 3)
            End With
        End If
        If glPlayersDB(mOffID).PR.BasePR_Att > 0 Then
            AddGridTB(g, "Punt Returns", glGlobal.hbrush, iCol + 18, 5, "B", 16, 1, 5)
            AddGridTB(g, "Num", glGlobal.fBrush, iCol + 19, 5, "CB")
            AddGridTB(g, "Rat", glGlobal.fBrush, iCol + 19, 6, "CB")
            AddGridTB(g, "LG", glGlobal.fBrush, iCol + 19, 7, "CB")
            AddGridTB(g, "TD", glGlobal.fBrush, iCol + 19, 8, "CB")
            AddGridTB(g, "FC", glGlobal.fBrush, iCol + 19, 9, "CB")
            With glPlayersDB(mOffID).PR
                AddGridTB(g, Format(.BasePR_Att), glGlobal.fBrush, iCol + 20, 5)
                AddGridTB(g, Format(.Rat), glGlobal.fBrush, iCol + 20, 6)
                Dim s2 As String = Format(.LGR)
                If .LGRD = 1 Then s2 = s2 & "d"
                AddGridTB(g, s2, glGlobal.fBrush, iCol + 20, 7)
                AddGridTB(g, Format(.TD), glGlobal.fBrush, iCol + 20, 8)
                AddGridTB(g, Format(.fc), glGlobal.fBrush, iCol + 20, 9)
            End With
        End If
        ' The defensive section reads the glDefDB partner, not the offensive record.
        If glDefDB(mDefID).Def.DefPos > 0 Then
            AddGridTB(g, "Defense", glGlobal.hbrush, iCol + 21, 0, "B", 16, 1, 5)
            AddGridTB(g, "Int", glGlobal.fBrush, iCol + 22, 0, "CB")
            AddGridTB(g, "Sack", glGlobal.fBrush, iCol + 22, 1, "CB")
            With glDefDB(mDefID).Def
                s = Format(.IntNum)
                ' IntRat picks a two-character slot from the grade string and trims it: 1 gives
                ' "a", 3 gives "c+", 4 gives "c", 8 gives "e". Example: IntNum 5 with IntRat 3
                ' shows "5c+".
                If .IntRat > 0 Then s = s & Trim(Mid("a b c+c d+d e+e ", 1 + (.IntRat - 1) * 2, 2))
                AddGridTB(g, s, glGlobal.fBrush, iCol + 23, 0)
                AddGridTB(g, Format(.SackNum), glGlobal.fBrush, iCol + 23, 1)
            End With

        End If
    End Sub

    ''' <summary>
    ''' Builds the whole editor grid: name and roster fields in row 1, position, starter and star
    ''' buttons in rows 1 and 2, quick-position rows, the Calc buttons, editable real-stat boxes
    ''' from row 4 at column 12, and finally the rating display.
    ''' </summary>
    Public Sub ShowPlayerData()
        Dim rc As Integer, td As String
        Dim g As New Grid
        SetGrid(g, 30, 22, glSeasonW.ActualHeight / 31, "1111111111111111111111111")

        g.Background = GetSkinBrushTBD()
        g.Background.Opacity = 0.6
        g.Margin = New Thickness(GetThickness(8))
        'call a new grid and put in the control
        glSeasonW.dp_TeamStuff.Children.Add(g)

        ' AddGridTB's fourth and fifth arguments are the row and the column here, so the headers
        ' run along row 0 and the matching edit boxes along row 1.
        AddGridTB(g, "First Name", glGlobal.hbrush, 0, 0, "L", 16, 1, 4)
        AddGridTB(g, "Surname", glGlobal.hbrush, 0, 4, "L", 16, 1, 4)
        AddGridTB(g, "IN", glGlobal.hbrush, 0, 8)
        AddGridTB(g, "OUT", glGlobal.hbrush, 0, 9)
        AddGridTB(g, "AGE", glGlobal.hbrush, 0, 10)
        AddGridTB(g, "INJ", glGlobal.hbrush, 0, 11)

        AddPlayerEditTB(g, 0, 1, 0, 4)
        AddPlayerEditTB(g, 1, 1, 4, 4)
        AddPlayerEditTB(g, 2, 1, 8, 1)
        AddPlayerEditTB(g, 3, 1, 9, 1)
        AddPlayerEditTB(g, 4, 1, 10, 1)
        AddPlayerEditTB(g, 5, 1, 11, 1)

        AddGridTB(g, "OL", glGlobal.hbrush, 1, 12)
        AddGridTB(g, "POS", glGlobal.hbrush, 0, 13)
        AddGridTB(g, "ST", glGlobal.hbrush, 0, 14)
        AddGridTB(g, "*/**", glGlobal.hbrush, 0, 15)

        ' The buttons on action 57 carry tags that match the cases in PlayerQBPos: 4 to 6 for the
        ' offensive position, starter and star, 7 to 9 for the defensive ones, and 10 to 18 for
        ' the Calc buttons.
        g.Children.Add(AddButton(UCase(fGetFullPos(glDefDB(mDefID).Def.OffPos, glGlobal.Team)), 4, 57, 1, 13, , , , , , , glSeasonW.ActualWidth / 40))
        ' The button just added is the grid's last child; it is stored here for OL_Quick, which
        ' relabels it through its Child.
        mODButton(0) = g.Children((g.Children.Count - 1))
        td = ""
        ' Any nonzero Starter value shows "ST"; Star 1 shows "*" and Star 2 shows "**".
        If glDefDB(mDefID).Def.Starter(0) Then td = "ST"
        g.Children.Add(AddButton(td, 5, 57, 1, 14, , , , , , , glSeasonW.ActualWidth / 40))
        td = ""
        If glDefDB(mDefID).Def.Star(0) = 1 Then
            td = "*"
        ElseIf glDefDB(mDefID).Def.Star(0) = 2 Then
            td = "**"
        End If
        g.Children.Add(AddButton(td, 6, 57, 1, 15, , , , , , , glSeasonW.ActualWidth / 40))

        g.Children.Add(AddButton("Calc All", 10, 57, 4, 20, , , , , , , glSeasonW.ActualWidth / 20, 2))
        g.Children.Add(AddButton("Calc QB", 11, 57, 6, 20, , , , , , , glSeasonW.ActualWidth / 20, 2))
        g.Children.Add(AddButton("Calc RB", 12, 57, 8, 20, , , , , , , glSeasonW.ActualWidth / 20, 2))
        g.Children.Add(AddButton("Calc Rec", 13, 57, 10, 20, , , , , , , glSeasonW.ActualWidth / 20, 2))
        g.Children.Add(AddButton("Calc K", 14, 57, 12, 20, , , , , , , glSeasonW.ActualWidth / 20, 2))
        g.Children.Add(AddButton("Calc P", 15, 57, 14, 20, , , , , , , glSeasonW.ActualWidth / 20, 2))
        g.Children.Add(AddButton("Calc KR", 16, 57, 16, 20, , , , , , , glSeasonW.ActualWidth / 20, 2))
        g.Children.Add(AddButton("Calc PR", 17, 57, 18, 20, , , , , , , glSeasonW.ActualWidth / 20, 2))
        g.Children.Add(AddButton("Calc Def", 18, 57, 20, 20, , , , , , , glSeasonW.ActualWidth / 20, 2))

        AddGridTB(g, "  Quick Pos", glGlobal.hbrush, Nothing, 16, "L", 16, 1, 10)

        ' The quick offensive-line buttons set OffPos straight to their tag (C 8, G 9, T 12, OL
        ' 7), the same values the position button cycles through in PlayerQBPos case 4.
        Dim sp As New StackPanel, q As Integer
        sp.Orientation = Orientation.Horizontal
        sp.HorizontalAlignment = HorizontalAlignment.Left
        Grid.SetRow(sp, 1) : Grid.SetColumn(sp, 16) : Grid.SetColumnSpan(sp, 10)
        g.Children.Add(sp)
        q = 8
        sp.Children.Add(AddButton("C", q, 109, 1, 16, , , , , , , glSeasonW.ActualWidth / 50))
        q += 1
        sp.Children.Add(AddButton("G", q, 109, 1, 17, , , , , , , glSeasonW.ActualWidth / 50))
        q = 12
        sp.Children.Add(AddButton("T", q, 109, 1, 18, , , , , , , glSeasonW.ActualWidth / 50))
        sp.Children.Add(AddButton("OL", 7, 109, 1, 19, , , , , , , glSeasonW.ActualWidth / 45))

        sp = New StackPanel
        sp.Orientation = Orientation.Horizontal
        sp.HorizontalAlignment = HorizontalAlignment.Left
        Grid.SetRow(sp, 2) : Grid.SetColumn(sp, 16) : Grid.SetColumnSpan(sp, 10)
        g.Children.Add(sp)
        q = 16
        ' The quick defensive buttons use tags DE 16, DT 17, LB 18, CB 22, S 25, DL 15 and DB 21,
        ' matching the cycle in PlayerQBPos case 7.
        sp.Children.Add(AddButton("DE", q, 110, 2, 16, , , , , , , glSeasonW.ActualWidth / 50))
        q += 1
        sp.Children.Add(AddButton("DT", q, 110, 2, 17, , , , , , , glSeasonW.ActualWidth / 50))
        q += 1
        sp.Children.Add(AddButton("LB", q, 110, 2, 18, , , , , , , glSeasonW.ActualWidth / 50))
        q = 22
        sp.Children.Add(AddButton("CB", q, 110, 2, 19, , , , , , , glSeasonW.ActualWidth / 50))
        q = 25
        sp.Children.Add(AddButton("S", q, 110, 2, 20, , , , , , , glSeasonW.ActualWidth / 50))
        sp.Children.Add(AddButton("DL", 15, 110, 2, 21, , , , , , , glSeasonW.ActualWidth / 50))
        sp.Children.Add(AddButton("DB", 21, 110, 2, 22, , , , , , , glSeasonW.ActualWidth / 50))

        AddGridTB(g, "Def", glGlobal.hbrush, 2, 12)
        g.Children.Add(AddButton(UCase(fGetFullPos(glDefDB(mDefID).Def.DefPos, glGlobal.Team)), 7, 57, 2, 13, , , , , , Nothing, glSeasonW.ActualWidth / 40))
        ' Stored for DL_Quick in the same way as mODButton(0).
        mODButton(1) = g.Children((g.Children.Count - 1))
        td = ""
        If glDefDB(mDefID).Def.Starter(1) Then td = "ST"
        g.Children.Add(AddButton(td, 8, 57, 2, 14, , , , , , , glSeasonW.ActualWidth / 40))
        td = ""
        If glDefDB(mDefID).Def.Star(1) = 1 Then
            td = "*"
        ElseIf glDefDB(mDefID).Def.Star(1) = 2 Then
            td = "**"
        End If
        g.Children.Add(AddButton(td, 9, 57, 2, 15, , , , , , , glSeasonW.ActualWidth / 40))


        Dim QBSacks As New CheckBox
        QBSacks.Foreground = glGlobal.fBrush : QBSacks.VerticalAlignment = VerticalAlignment.Bottom
        QBSacks.Margin = New Thickness(fGetMargin(15), 0, 0, 0) : Grid.SetRow(QBSacks, 4)
        Grid.SetColumnSpan(QBSacks, 3) : Grid.SetColumn(QBSacks, 16)
        g.Children.Add(QBSacks)
        Dim t As New TextBlock
        t.TextWrapping = TextWrapping.Wrap
        t.FontSize = GetFontSize(16, False)
        t.TextWrapping = TextWrapping.Wrap
        t.VerticalAlignment = VerticalAlignment.Center
        t.TextAlignment = TextAlignment.Left
        t.Text = "Do NOT Use team Sacks"
        ' IsChecked is set before the handlers are attached. Otherwise a checked start would fire
        ' Checked and flip UseSacks while the grid is being built.
        QBSacks.IsChecked = (glPlayersDB(mOffID).QB.UseSacks = 1)
        QBSacks.Content = t

        AddHandler QBSacks.Checked, AddressOf EditQBSacks_Click
        AddHandler QBSacks.Unchecked, AddressOf EditQBSacks_Click

        ' Test-only checkbox that toggles MrHill and re-rates the QB, RB and receiver roles.
        If glGlobal.Test Then
            QBSacks = New CheckBox
            QBSacks.Foreground = glGlobal.fBrush : QBSacks.VerticalAlignment = VerticalAlignment.Bottom
            QBSacks.Margin = New Thickness(fGetMargin(15), 0, 0, 0) : Grid.SetRow(QBSacks, 4)
            Grid.SetColumnSpan(QBSacks, 2) : Grid.SetColumn(QBSacks, 14)
            g.Children.Add(QBSacks)
            t = New TextBlock
            t.TextWrapping = TextWrapping.Wrap
            t.FontSize = GetFontSize(16, False)
            t.TextWrapping = TextWrapping.Wrap
            t.VerticalAlignment = VerticalAlignment.Center
            t.TextAlignment = TextAlignment.Left
            t.Text = "QB?"
            QBSacks.IsChecked = (glPlayersDB(mOffID).QB.MrHill = True)
            QBSacks.Content = t

            AddHandler QBSacks.Checked, AddressOf EditMrHill_Click
            AddHandler QBSacks.Unchecked, AddressOf EditMrHill_Click
        End If

        ' rc is a column here: labels go in row cc and values in row cc + 1, running across
        ' columns from rc.
        rc = 12 'Set start row
        Dim cc As Integer = 5
        AddGridTB(g, "Real Stats", glGlobal.hbrush, cc - 1, rc, "LB", 16, 1, 2)
        If glPlayersDB(mOffID).QB.IsQB = True Then
            g.Children.Add(AddButton("QB", 0, 57, cc + 1, rc, , , , , , Nothing, glSeasonW.ActualWidth / 40))
        Else
            g.Children.Add(AddButton("  ", 0, 57, cc + 1, rc, , , , , , Nothing, glSeasonW.ActualWidth / 40))
        End If
        AddGridTB(g, "Att", glGlobal.fBrush, cc, rc + 1)
        AddGridTB(g, "Cmp", glGlobal.fBrush, cc, rc + 2)
        AddGridTB(g, "Yds", glGlobal.fBrush, cc, rc + 3)
        AddGridTB(g, "TD", glGlobal.fBrush, cc, rc + 4)
        AddGridTB(g, "Int", glGlobal.fBrush, cc, rc + 5)
        AddGridTB(g, "Sk", glGlobal.fBrush, cc, rc + 6)
        AddGridTB(g, "SkY", glGlobal.fBrush, cc, rc + 7)
        ' Each two-digit group is a RealStatsT index, so "02030507080910" edits stats 2, 3, 5, 7,
        ' 8, 9 and 10 across columns 13 to 19 of row 6.
        ShowPlayerStatTB(g, cc + 1, rc + 1, "02030507080910") 'QB/RB

        AddGridTB(g, "POS", glGlobal.fBrush, cc + 2, rc)
        AddGridTB(g, "Rush", glGlobal.fBrush, cc + 2, rc + 1)
        AddGridTB(g, "Yds", glGlobal.fBrush, cc + 2, rc + 2)
        AddGridTB(g, "TD", glGlobal.fBrush, cc + 2, rc + 3)
        AddGridTB(g, "LG", glGlobal.fBrush, cc + 2, rc + 4)
        ShowPlayerStatTB(g, cc + 3, rc + 1, "12131516") 'RB
        ' Tag 1 button cycles RB.Pos; its caption comes from the team's short position name.
        g.Children.Add(AddButton(UCase(fGetPosShort(glPlayersDB(mOffID).RB.Pos, glPlayersDB(mOffID).Team)), 1, 57, cc + 3, rc, , , , , , Nothing, glSeasonW.ActualWidth / 40))

        AddGridTB(g, "POS", glGlobal.fBrush, cc + 4, rc)
        AddGridTB(g, "Rec", glGlobal.fBrush, cc + 4, rc + 1)
        AddGridTB(g, "Yds", glGlobal.fBrush, cc + 4, rc + 2)
        AddGridTB(g, "TD", glGlobal.fBrush, cc + 4, rc + 3)
        AddGridTB(g, "LG", glGlobal.fBrush, cc + 4, rc + 4)
        ShowPlayerStatTB(g, cc + 5, rc + 1, "17182021") 'Rec
        g.Children.Add(AddButton(UCase(fGetPosShort(glPlayersDB(mOffID).Rec.Pos, glPlayersDB(mOffID).Team)), 2, 57, cc + 5, rc, , , , , , Nothing, glSeasonW.ActualWidth / 40))

        AddGridTB(g, "FGM", glGlobal.fBrush, cc + 6, rc)
        AddGridTB(g, "FGA", glGlobal.fBrush, cc + 6, rc + 1)
        AddGridTB(g, "XPM", glGlobal.fBrush, cc + 6, rc + 2)
        AddGridTB(g, "XPA", glGlobal.fBrush, cc + 6, rc + 3)
        AddGridTB(g, "Lng", glGlobal.fBrush, cc + 6, rc + 4)
        AddGridTB(g, "KO", glGlobal.fBrush, cc + 6, rc + 5)
        AddGridTB(g, "TB", glGlobal.fBrush, cc + 6, rc + 6)
        AddGridTB(g, "Yds", glGlobal.fBrush, cc + 6, rc + 7)
        ' The kicking stats start one column earlier at rc, so eight values fit in columns 12 to
        ' 19.
        ShowPlayerStatTB(g, cc + 7, rc, "4243444541585960") 'K

        AddGridTB(g, "Num", glGlobal.fBrush, cc + 8, rc)
        AddGridTB(g, "Yds", glGlobal.fBrush, cc + 8, rc + 1)
        AddGridTB(g, "LG", glGlobal.fBrush, cc + 8, rc + 2)
        AddGridTB(g, "Blk", glGlobal.fBrush, cc + 8, rc + 3)
        AddGridTB(g, "TB", glGlobal.fBrush, cc + 8, rc + 4)
        AddGridTB(g, "I20", glGlobal.fBrush, cc + 8, rc + 5)
        AddGridTB(g, "NAvg", glGlobal.fBrush, cc + 8, rc + 6)
        ShowPlayerStatTB(g, cc + 9, rc, "33343536373839") 'P

        AddGridTB(g, "KOR", glGlobal.fBrush, cc + 10, rc)
        AddGridTB(g, "Yds", glGlobal.fBrush, cc + 10, rc + 1)
        AddGridTB(g, "LG", glGlobal.fBrush, cc + 10, rc + 2)
        AddGridTB(g, "TD", glGlobal.fBrush, cc + 10, rc + 3)
        ShowPlayerStatTB(g, cc + 11, rc, "28293132") 'KR

        AddGridTB(g, "PR", glGlobal.fBrush, cc + 12, rc)
        AddGridTB(g, "Yds", glGlobal.fBrush, cc + 12, rc + 1)
        AddGridTB(g, "LG", glGlobal.fBrush, cc + 12, rc + 2)
        AddGridTB(g, "TD", glGlobal.fBrush, cc + 12, rc + 3)
        AddGridTB(g, "FC", glGlobal.fBrush, cc + 12, rc + 4)
        ShowPlayerStatTB(g, cc + 13, rc, "2223262725") 'PR

        AddGridTB(g, "Sack", glGlobal.fBrush, cc + 14, rc)
        AddGridTB(g, "Saf", glGlobal.fBrush, cc + 14, rc + 1)
        AddGridTB(g, "Int", glGlobal.fBrush, cc + 14, rc + 2)
        AddGridTB(g, "Yds", glGlobal.fBrush, cc + 14, rc + 3)
        AddGridTB(g, "LG", glGlobal.fBrush, cc + 14, rc + 4)
        AddGridTB(g, "ITD", glGlobal.fBrush, cc + 14, rc + 5)
        AddGridTB(g, "OthTD", glGlobal.fBrush, cc + 14, rc + 6)
        ShowPlayerStatTB(g, cc + 15, rc, "46474849505154") 'Def

        ShowPlayerRatingData(g)
    End Sub

    ''' <summary>
    ''' Sets the offensive position directly from the clicked button's tag and updates the stored
    ''' position button's caption. ShowPlayerData must have run so that mODButton(0) is set.
    ''' </summary>
    Public Sub OL_Quick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim iPos As Integer = Val(CType(sender, FrameworkElement).Tag), b As Button
        b = mODButton(0).Child

        glDefDB(mDefID).Def.OffPos = iPos
        b.Content = UCase(fGetFullPos(glDefDB(mDefID).Def.OffPos, glGlobal.Team))
    End Sub

    ''' <summary>
    ''' Defensive counterpart of OL_Quick, using mODButton(1).
    ''' </summary>
    Public Sub DL_Quick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim iPos As Integer = Val(CType(sender, FrameworkElement).Tag), b As Button
        b = mODButton(1).Child

        glDefDB(mDefID).Def.DefPos = iPos
        b.Content = UCase(fGetFullPos(glDefDB(mDefID).Def.DefPos, glGlobal.Team))
    End Sub

    ''' <summary>
    ''' Fires on both Checked and Unchecked, so flipping between 0 and 1 keeps UseSacks in step with
    ''' the box as long as it starts at 0 or 1.
    ''' </summary>
    Public Sub EditQBSacks_Click()
        glPlayersDB(mOffID).QB.UseSacks = 1 - glPlayersDB(mOffID).QB.UseSacks
    End Sub

    ''' <summary>
    ''' Each Calc call rebuilds the grid, so the checkbox is recreated from the new value.
    ''' </summary>
    Public Sub EditMrHill_Click()
        glPlayersDB(mOffID).QB.MrHill = Not (glPlayersDB(mOffID).QB.MrHill)
        CalcQB()
        CalcRB()
        CalcRec()
    End Sub

    ''' <summary>
    ''' One handler for the editor's position and Calc buttons; the button's tag picks the action,
    ''' and each toggle updates only the button's own caption.
    ''' </summary>
    Public Sub PlayerQBPos(ByVal sender As Object, ByVal e As RoutedEventArgs)
        e.Handled = True

        Dim b As Button, iPos As Double, s As String = ""
        b = CType(sender, Button)

        iPos = Val(b.Tag)
        Select Case iPos
            ' Toggling IsQB relabels the button only; the QB ratings section appears or disappears
            ' on the next rebuild.
            Case 0
                glPlayersDB(mOffID).QB.IsQB = Not glPlayersDB(mOffID).QB.IsQB
                If glPlayersDB(mOffID).QB.IsQB = True Then
                    b.Content = "QB"
                Else
                    b.Content = ""
                End If
            ' RB.Pos cycles 0, 1, 2, 3, 4 and back to 0.
            Case 1
                glPlayersDB(mOffID).RB.Pos += 1
                If glPlayersDB(mOffID).RB.Pos > 4 Then glPlayersDB(mOffID).RB.Pos = 0
                b.Content = UCase(fGetPosShort(glPlayersDB(mOffID).RB.Pos, glPlayersDB(mOffID).Team))
            ' From 0 the receiver position cycles 0, 5, 6, 0, because 1 is skipped straight to 5
            ' and anything past 6 wraps to 0.
            Case 2
                glPlayersDB(mOffID).Rec.Pos += 1
                If glPlayersDB(mOffID).Rec.Pos > 6 Then glPlayersDB(mOffID).Rec.Pos = 0
                If glPlayersDB(mOffID).Rec.Pos = 1 Then glPlayersDB(mOffID).Rec.Pos = 5
                b.Content = UCase(fGetPosShort(glPlayersDB(mOffID).Rec.Pos, glPlayersDB(mOffID).Team))
            ' The remap keeps OffPos on the line positions: starting from 0 the cycle is 0, 8, 9,
            ' 12, 7, 0 (C, G, T, OL, none).
            Case 4
                With glDefDB(mDefID)
                    .Def.OffPos += 1
                    Select Case .Def.OffPos
                        Case 13 : .Def.OffPos = 7
                        Case 1 : .Def.OffPos = 8
                        Case 10 : .Def.OffPos = 12
                        Case 8 : .Def.OffPos = 0
                    End Select
                End With
                b.Content = UCase(fGetFullPos(glDefDB(mDefID).Def.OffPos, glGlobal.Team))
            ' Starter is flipped with 1 - x, which assumes it holds 0 or 1.
            Case 5
                glDefDB(mDefID).Def.Starter(0) = 1 - glDefDB(mDefID).Def.Starter(0)
                If glDefDB(mDefID).Def.Starter(0) = 1 Then s = "ST"
                b.Content = s
            ' Star cycles 0, 1, 2 and back to 0, shown as blank, "*" and "**".
            Case 6
                glDefDB(mDefID).Def.Star(0) += 1
                If glDefDB(mDefID).Def.Star(0) = 3 Then glDefDB(mDefID).Def.Star(0) = 0

                s = ""
                If glDefDB(mDefID).Def.Star(0) = 1 Then
                    s = "*"
                ElseIf glDefDB(mDefID).Def.Star(0) = 2 Then
                    s = "**"
                End If

                b.Content = s
            ' The remap walks DefPos through 0, 16, 17, 18, 22, 25, 15, 21 and back to 0, the same
            ' set as the quick defensive buttons.
            Case 7
                With glDefDB(mDefID)
                    .Def.DefPos += 1
                    Select Case .Def.DefPos
                        Case 16 : .Def.DefPos = 21
                        Case 22 : .Def.DefPos = 0
                        Case 1 : .Def.DefPos = 16
                        Case 19 : .Def.DefPos = 22
                        Case 23 : .Def.DefPos = 25
                        Case 26 : .Def.DefPos = 15
                    End Select
                End With
                b.Content = UCase(fGetFullPos(glDefDB(mDefID).Def.DefPos, glGlobal.Team))
            Case 8
                glDefDB(mDefID).Def.Starter(1) = 1 - glDefDB(mDefID).Def.Starter(1)
                If glDefDB(mDefID).Def.Starter(1) = 1 Then s = "ST"
                b.Content = s
            Case 9
                glDefDB(mDefID).Def.Star(1) += 1
                If glDefDB(mDefID).Def.Star(1) = 3 Then glDefDB(mDefID).Def.Star(1) = 0
                s = ""
                If glDefDB(mDefID).Def.Star(1) = 1 Then
                    s = "*"
                ElseIf glDefDB(mDefID).Def.Star(1) = 2 Then
                    s = "**"
                End If
                b.Content = s
            ' Calc All runs every rating routine in turn, and each one rebuilds the grid.
            Case 10 : CalcQB() : CalcRB() : CalcRec() : CalcK() : CalcP() : CalcKR() : CalcPR() : CalcDef()
            Case 11 : CalcQB()
            Case 12 : CalcRB()
            Case 13 : CalcRec()
            Case 14 : CalcK()
            Case 15 : CalcP()
            Case 16 : CalcKR()
            Case 17 : CalcPR()
            Case 18 : CalcDef()
        End Select
    End Sub

    ''' <summary>
    ''' SetRealGLs runs before the rating, which happens only if the player is marked QB; the grid
    ''' is redrawn either way.
    ''' </summary>
    Public Sub CalcQB()
        SetRealGLs()
        If glPlayersDB(mOffID).QB.IsQB = True Then RatePlayerQB(mOffID)
        ReshowPlayerEdit()
    End Sub
    Public Sub CalcRB()
        SetRealGLs()
        If glPlayersDB(mOffID).RB.Pos > 0 Then RatePlayerRB(mOffID)
        ReshowPlayerEdit()
    End Sub
    Public Sub CalcRec()
        SetRealGLs()
        If glPlayersDB(mOffID).Rec.Pos > 0 Then RatePlayerRec(mOffID)
        ReshowPlayerEdit()
    End Sub
    ''' <summary>
    ''' The kicking, punting and return routines run with no role check and without SetRealGLs.
    ''' </summary>
    Public Sub CalcK()
        RatePlayersK(mOffID)
        ReshowPlayerEdit()
    End Sub
    Public Sub CalcP()
        RatePlayersP(mOffID)
        ReshowPlayerEdit()
    End Sub
    Public Sub CalcKR()
        RatePlayersKR(mOffID) : ReshowPlayerEdit()
    End Sub
    Public Sub CalcPR()
        RatePlayersPR(mOffID) : ReshowPlayerEdit()
    End Sub
    ''' <summary>
    ''' The defensive rating works on the glDefDB partner index.
    ''' </summary>
    Public Sub CalcDef()
        RatePlayersDef(mDefID) : ReshowPlayerEdit()
    End Sub
    ''' <summary>
    ''' Adds one text box per two-digit stat index in StatString, placed left to right from iCol in
    ''' row iRow. Each box's tag holds its stat index for PlayerEditStatsChange.
    ''' </summary>
    Public Sub ShowPlayerStatTB(ByVal g As Grid, ByVal iRow As Integer, ByVal iCol As Integer, ByVal StatString As String)
        Dim iNumStats As Double, tb As TextBox, iStat As Integer

        ' Each stat takes two characters, so a 14-character string yields seven boxes.
        iNumStats = Len(StatString) / 2
        For i As Double = 1 To iNumStats
            iStat = Val(Mid(StatString, 1 + (i - 1) * 2, 2))
            tb = GetTextBox()
            tb.HorizontalAlignment = HorizontalAlignment.Center
            tb.HorizontalContentAlignment = HorizontalAlignment.Center

            ' The values are read from the offensive record when it exists; PlayerEditStatsChange
            ' keeps both records' RealStatsT equal anyway.
            If mOffID > 0 Then
                tb.Text = glPlayersDB(mOffID).RealStatsT(iStat)
            Else
                tb.Text = glDefDB(mDefID).RealStatsT(iStat)

            End If
            tb.Tag = Format(iStat)

            Grid.SetColumn(tb, iCol + i - 1)
            tb.Width = glSeasonW.ActualWidth / 35

            ' The text is filled before the handler is attached, so populating the box writes
            ' nothing back.
            AddHandler tb.TextChanged, AddressOf PlayerEditStatsChange
            Grid.SetRow(tb, iRow)
            g.Children.Add(tb)
        Next
    End Sub

    ''' <summary>
    ''' Writes the typed value into the same RealStatsT slot on both records. Val takes the leading
    ''' number, so "12a" stores 12 and non-numeric text stores 0.
    ''' </summary>
    Private Sub PlayerEditStatsChange(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        e.Handled = True
        Dim i As Integer = Val(CType(sender, FrameworkElement).Tag)
        glPlayersDB(mOffID).RealStatsT(i) = Val(sender.text)
        glDefDB(mDefID).RealStatsT(i) = Val(sender.text)
    End Sub

    ''' <summary>
    ''' iW selects the field: 0 first name, 1 surname, 2 games in, 3 games out, 4 age, 5 injury
    ''' rating. The names are left-aligned and the numbers centered.
    ''' </summary>
    Public Sub AddPlayerEditTB(ByVal g As Grid, ByVal iW As Integer, ByVal iRow As Integer, ByVal iCol As Integer, ByVal iColSpan As Integer)
        Dim t As TextBox = GetTextBox

        Select Case iW
            Case 0, 1 : t.HorizontalAlignment = HorizontalAlignment.Left : t.HorizontalContentAlignment = HorizontalAlignment.Left
            Case Else : t.HorizontalAlignment = HorizontalAlignment.Center : t.HorizontalContentAlignment = HorizontalAlignment.Center
        End Select

        Select Case iW
            ' When the player had an offensive record on opening the editor, that record supplies
            ' the value; otherwise the defensive record does.
            Case 0 : If mOldOffID > 0 Then t.Text = glPlayersDB(mOffID).cName Else t.Text = glDefDB(mDefID).cName
            Case 1 : If mOldOffID > 0 Then t.Text = glPlayersDB(mOffID).sName Else t.Text = glDefDB(mDefID).sName
            Case 2 : If mOldOffID > 0 Then t.Text = glPlayersDB(mOffID).GIn Else t.Text = glDefDB(mDefID).GIn
            Case 3 : If mOldOffID > 0 Then t.Text = glPlayersDB(mOffID).GOut Else t.Text = glDefDB(mDefID).GOut
            Case 4 : If mOldOffID > 0 Then t.Text = glPlayersDB(mOffID).Age Else t.Text = glDefDB(mDefID).Age
            Case 5 : If mOldOffID > 0 Then t.Text = glPlayersDB(mOffID).InjRat Else t.Text = glDefDB(mDefID).InjRat
        End Select

        ' The tag carries iW for PlayerEditDataChange, and the text was set before the handler is
        ' attached, so the initial fill triggers no write.
        t.Tag = Format(iW)
        AddHandler t.TextChanged, AddressOf PlayerEditDataChange
        t.Width = glSeasonW.ActualWidth / 35 * iColSpan
        Grid.SetRow(t, iRow) : Grid.SetColumnSpan(t, iColSpan) : Grid.SetColumn(t, iCol)
        g.Children.Add(t)
    End Sub

    ''' <summary>
    ''' Copies each edit into both halves of the pair so the shared fields stay identical; the name
    ''' fields store the raw text.
    ''' </summary>
    Private Sub PlayerEditDataChange(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        e.Handled = True
        Dim iWhich As Integer = Val(CType(sender, FrameworkElement).Tag)
        Select Case iWhich
            Case 0
                If mOffID > 0 Then glPlayersDB(mOffID).cName = sender.text
                If mDefID > 0 Then glDefDB(mDefID).cName = sender.text
            Case 1
                If mOffID > 0 Then glPlayersDB(mOffID).sName = sender.text
                If mDefID > 0 Then glDefDB(mDefID).sName = sender.text
            Case 2
                ' Numeric fields go through Val, so text with no leading number is stored as 0.
                If mOffID > 0 Then glPlayersDB(mOffID).GIn = Val(sender.text)
                If mDefID > 0 Then glDefDB(mDefID).GIn = Val(sender.text)
            Case 3
                If mOffID > 0 Then glPlayersDB(mOffID).GOut = Val(sender.text)
                If mDefID > 0 Then glDefDB(mDefID).GOut = Val(sender.text)
            Case 4
                If mOffID > 0 Then glPlayersDB(mOffID).Age = Val(sender.text)
                If mDefID > 0 Then glDefDB(mDefID).Age = Val(sender.text)
            Case 5
                If mOffID > 0 Then glPlayersDB(mOffID).InjRat = Val(sender.text)
                If mDefID > 0 Then glDefDB(mDefID).InjRat = Val(sender.text)
        End Select
    End Sub

End Module
