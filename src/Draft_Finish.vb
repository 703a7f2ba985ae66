' Finishes a draft. EndDraft clears team game stats and opens a modal post-draft dialog built by
' ShowPostDraft, whose checkboxes and text boxes set this module's flags and attempt caps. It then
' applies the chosen steps and rebuilds the season data. The flags mDummyPlayers, mDeletePlayers
' and mOptimize and the caps in mOptimizeAtts are shared state: EndDraft resets them before the
' dialog opens, the event handlers change them while it is open, and EndDraft reads them after
' ShowDialog returns. OptimizeDraft trims each team's special-teams attempts to those caps,
' highest-valued players first, and TeamTypeDraft derives each team's Type from passing, rushing
' and receiving grades.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Module Draft_Finish
    ''' <summary>
    ''' Dialog window kept at module level so Draft_Options_Click can close the same instance
    ''' ShowPostDraft opened; ShowPostDraft replaces it with a new window on each call.
    ''' </summary>
    Dim msg As New w_message
    ''' <summary>
    ''' Set from the post-draft checkboxes and read by EndDraft only after the modal dialog returns.
    ''' Each starts False and its box starts unchecked, so the handlers can simply toggle on every
    ''' Checked and Unchecked event and flag and box stay in step.
    ''' </summary>
    Dim mDeletePlayers As Boolean
    Dim mDummyPlayers As Boolean
    Dim mOptimize As Boolean
    ''' <summary>
    ''' Attempt caps by slot: 1 kick returns, 2 punt returns, 3 punts, 4 field goals, 5 extra
    ''' points, matching the label order in ShowPostDraft; slot 0 is unused. A cap of 0 or less
    ''' makes OptimizeDraft skip that category.
    ''' </summary>
    Dim mOptimizeAtts(5) As Integer

#Region "End Draft"
    ''' <summary>
    ''' Runs the end-of-draft sequence either for a single-team draft, where only team 1 is finished
    ''' and exported with Team_Export, or for a full season draft, which is saved as a season. It
    ''' then refreshes the season list and returns to the main screen.
    ''' </summary>
    Sub EndDraft()
        '################################################################################
        '29Dec10 - Issue 193 - Add Team Settings Post-Draft
        '29Dec10 - Issue 211 - All Star Team Selection
        '29Dec10 - Issue 205 - Delete 0 Team Players On End Draft
        '10Jan10 - Issue 829 - Add Keys on Sort of Files
        '11Dec12 - Issue 940 - Rookies not dropping to free agents
        '################################################################################
        mDeletePlayers = False
        ' The flags are reset before ShowPostDraft builds its unchecked boxes, so each draft
        ' starts with every option off.
        mDummyPlayers = False
        mOptimize = False

        ' Default caps are reloaded on every call. ShowPostDraft copies these values into its text
        ' boxes, so this must run before the dialog is shown.
        mOptimizeAtts(1) = 40
        mOptimizeAtts(2) = 30
        mOptimizeAtts(3) = 40
        mOptimizeAtts(4) = 20
        mOptimizeAtts(5) = 20
        '************************************************************************************************
        'ENDS the draft. Determining the order of the teams, adding in unselected players, allocating CPU
        'between a human team and the computer teams.
        '************************************************************************************************
        Dim b As Integer
        '_____________________________________________________________________________
        '29Dec10 - Issue 592 - New Usage Screen
        '_____________________________________________________________________________
        For k As Integer = 0 To glTeamDB.Count - 1
            ' Clears each team's accumulated stat arrays (indexes 0 to 90) and adjustment fields
            ' so play starts from zero.
            With glTeamDB(k)
                For o As Integer = 0 To 90
                    .StatsO(o) = 0
                    .StatsD(o) = 0
                Next
                .PR = 0
                .KOR = 0
                ' OffFumb takes the season fumble base, falling back to 40 when that base is 0.
                ' The base itself is then also defaulted to 40, so on the first team both checks
                ' apply and later teams read the stored 40.
                .OffFumb = glSeasonOpt.Fumb_Base
                If .OffFumb = 0 Then .OffFumb = 40
                If glSeasonOpt.Fumb_Base = 0 Then glSeasonOpt.Fumb_Base = 40
                .FumbleAdj = 0
                .CGF = 0
                .DefFumb = 0
                .DefFumbL = 0
                .OffFumbL = 50
                .Pen = 0
                .DefRCAdj = 0
                .RCAdj = 0
                .YPP = 0
            End With
        Next

        ' Single-team draft. Key defs, UIDs, cross skills, the season reset and team types are all
        ' built before the dialog opens. The dialog shows only the optimize section here, because
        ' the dummy and delete checkboxes are hidden for single-team drafts.
        If glDraft.SingleTeam Then
            GetKeyDefDraft(True, False, 0, False)
            'Write files
            ResetUIDFull()
            CrossUID()
            DisplayUID()
            ' CrossSkill is recomputed for each defensive entry from index 1; index 0 is skipped,
            ' as in the other loops over these lists.
            For i = 1 To glDefDB.Count - 1
                glDefDB(i).CrossSkill = CrossSkill(i, True)
            Next

            ResetSeason(False, False, False, False, False)
            TeamTypeDraft()
            ShowPostDraft()
            glGlobal.Team = 1
            'Select a team
            glTeamDB(1).Draft = True
            ' Runs after ShowPostDraft returns, so it uses the caps typed into the dialog.
            If mOptimize Then OptimizeDraft()

            Dim defs As Integer
            Dim SOS As Single
            ' In college play, team 1's SAGSOS becomes the mean of SOS/100 over its entries marked
            ' KeyOff or KeyDef, rounded to 2 places. For example, SOS values 95 and 105 give (0.95
            ' + 1.05) / 2 = 1.00. With no such entries SAGSOS is left unchanged.
            If glUserOpt.College Then
                For b = 1 To glDefDB.Count - 1
                    If glDefDB(b).Team = 1 Then
                        If glDefDB(b).Def.KeyOff Or glDefDB(b).Def.KeyDef Then
                            defs += 1
                            SOS += CSng(glDefDB(b).SOS / 100)
                        End If
                    End If
                Next
                If defs > 0 Then glTeamDB(1).SAGSOS = CSng(Math.Round(SOS / defs, 2))
            End If

            ' glGlobal.Team is set to 1 immediately before Team_Export so the export targets the
            ' drafted team.
            glGlobal.Team = 1 : Team_Export()
            'Delete Directory - otherwise, as a team game, it will add the latest position to teh database
            If IO.Directory.Exists(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year) Then DeleteDirectory(glUserPath & fGetSeasonDir() & "\" & glGlobal.Year)
        Else
            ' Season draft. The dialog comes first, so dummy players, deletion and optimization
            ' all act on the rosters before key defs, UIDs and team types are rebuilt from the
            ' final lists.
            ShowPostDraft()
            If mDummyPlayers Then AddDummyPlayers()
            If mDeletePlayers Then DeleteZeroTeamPlayers()
            If mOptimize Then OptimizeDraft()

            GetKeyDefDraft(True, False, 0, False)
            ' The year's draft work file is removed once the draft is finished; the path is built
            ' under the user's season directory.
            KillFile(glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\draft.s10")
            ResetUIDFull()
            CrossUID()
            DisplayUID()
            For i = 1 To glDefDB.Count - 1
                glDefDB(i).CrossSkill = CrossSkill(i, True)
            Next
            ResetSeason(False, False, False, False, False)

            ' Ids are renumbered after ResetSeason so that each entry's id equals its list index
            ' from 1 onward.
            For i = 1 To glPlayersDB.Count - 1
                glPlayersDB(i).id = i
            Next
            For i = 1 To glDefDB.Count - 1
                glDefDB(i).id = i
            Next
            TeamTypeDraft()

            ' The Draft flag is set before LoadSaveSeason so that call sees it already set.
            glSeasonOpt.Draft = True
            LoadSaveSeason(False, False)
        End If

        ' After either branch, the season list is refreshed, the current year and drafting state
        ' are cleared, and the main screen is rebuilt.
        GetSeasons()

        glGlobal.Year = ""
        glGlobal.MainToOpt = False
        glGlobal.Drafting = False
        SetUpMainScreen()
    End Sub
    ''' <summary>
    ''' Handles each team and each of the five capped categories in turn. It gathers the players
    ''' with attempts, scores them, and cuts attempts so the team total does not exceed the cap,
    ''' serving higher scores first. Each category block repeats the same collect, sort and allocate
    ''' pattern with its own value formula and option index.
    ''' </summary>
    Sub OptimizeDraft()
        Dim i As Integer
        Dim a As Integer
        Dim team As Integer
        Dim count As Integer
        Dim key() As Integer
        Dim pv() As Long
        Dim Achieved As Long
        Dim Temp As Long
        Dim Actual As Single
        Dim Adj As Integer
        Dim TotalAtt As Integer
        Dim Swap As Boolean
        Dim iKey As Integer
        Dim iPV As Long
        Dim TDC As Single
        Dim added As Single

        For team = 1 To glTeamDB.Count - 1

            'KR
            If mOptimizeAtts(1) > 0 Then
                ' key and pv are 1-based parallel arrays rebuilt per category: key holds the
                ' player's list index and pv that player's value. Slot 0 stays unused.
                count = 0
                ReDim key(0)
                ReDim pv(0)
                TotalAtt = 0
                For i = 1 To glPlayersDB.Count - 1
                    With glPlayersDB(i)
                        If .Team = team And .KR.KR_Att > 0 Then
                            ' Stores the pre-optimization attempt count only when none is stored
                            ' yet, so an earlier stored base is not overwritten.
                            If .KR.BaseKR_Att = 0 Then .KR.BaseKR_Att = .KR.KR_Att
                            count = count + 1
                            ReDim Preserve key(count)
                            ReDim Preserve pv(count)
                            key(count) = i
                            ' Achieved comes from a fixed table of four-character fields. Mid
                            ' takes the field starting at 1 + LGR * 4, so LGR 0 reads the first
                            ' field and LGR 1 the second; LGRD chooses which of the two tables is
                            ' used.
                            If .KR.LGRD <> 0 Then
                                Achieved = CLng(Microsoft.VisualBasic.Val(Mid("0000000000000000077008800990111013051475", 1 + .KR.LGR * 4, 4)))
                            Else
                                Achieved = CLng(Microsoft.VisualBasic.Val(Mid("0210031005100570067007500790092010001120", 1 + .KR.LGR * 4, 4)))
                            End If
                            TDC = 0
                            ' TD is capped at 100 and written back. Each TD above 3 adds 70 to
                            ' TDC.
                            If .KR.TD > 100 Then .KR.TD = 100
                            If .KR.TD > 3 Then
                                TDC = (.KR.TD - 3) * 70
                            End If
                            ' Temp is a raw score. It is standardised against the mean and
                            ' deviation at option index 8, then mapped to 100 plus 20 per
                            ' deviation and scaled by PVAdj. For example, a Temp one deviation
                            ' above the mean gives Actual = 1 and pv = 120 * PVAdj(8), rounded.
                            Temp = CLng(((10 * 78) + (100 * .KR.Rat) + Achieved + TDC) / 100)
                            'AV of 79 = 100
                            'ADPV = (XPV * XV) + (AV * AV)
                            Actual = (Temp - glOptions.PVMean(8)) / glOptions.PVSTD(8)
                            'PV = (78 * XV) + (100 * AV)
                            pv(count) = CLng(Math.Round((100 + (Actual * 20)) * glOptions.PVAdj(8)))
                            ' TotalAtt sums the collected players' attempts for comparison with
                            ' the cap.
                            TotalAtt = TotalAtt + .KR.KR_Att
                        End If
                    End With
                Next

                ' Sorting is skipped when the team is already within the cap. The allocation below
                ' then changes nothing, because the running total never passes the cap.
                If TotalAtt > mOptimizeAtts(1) Then
                    ' Descending bubble sort on pv that carries key along. Swap starts True each
                    ' pass and any exchange clears it, so the loop ends after a pass with no
                    ' exchanges.
                    Do
                        Swap = True
                        For a = 1 To count - 1
                            If pv(a) < pv(a + 1) Then
                                Swap = False
                                iPV = pv(a)
                                pv(a) = pv(a + 1)
                                pv(a + 1) = iPV
                                iKey = key(a)
                                key(a) = key(a + 1)
                                key(a + 1) = iKey
                            End If
                        Next
                    Loop While Swap = False
                End If
                ' Greedy allocation down the sorted list, where Adj is the attempts already
                ' granted. With cap 40 and attempts 30, 25, 10: the first keeps 30 (Adj 30), the
                ' second is cut to 10 (Adj 40), and the third, reached with Adj equal to the cap,
                ' drops to 0.
                Adj = 0
                For i = 1 To count
                    If mOptimizeAtts(1) = Adj Then
                        glPlayersDB(key(i)).KR.KR_Att = 0
                    ElseIf glPlayersDB(key(i)).KR.KR_Att + Adj > mOptimizeAtts(1) Then
                        glPlayersDB(key(i)).KR.KR_Att = mOptimizeAtts(1) - Adj
                        Adj = mOptimizeAtts(1)
                    Else
                        Adj = Adj + glPlayersDB(key(i)).KR.KR_Att
                    End If

                Next

            End If
            ' Punt returns use the same collect, sort and allocate steps with cap slot 2 and
            ' option index 9.
            If mOptimizeAtts(2) > 0 Then
                count = 0
                ReDim key(0)
                ReDim pv(0)
                TotalAtt = 0
                For i = 1 To glPlayersDB.Count - 1
                    With glPlayersDB(i)
                        If .Team = team And .PR.PR_Att > 0 Then
                            If .PR.BasePR_Att = 0 Then .PR.BasePR_Att = .PR.PR_Att
                            count = count + 1
                            ReDim Preserve key(count)
                            ReDim Preserve pv(count)
                            key(count) = i
                            ' TD is capped at 100 before it feeds TDC at 25 per TD.
                            If .PR.TD > 100 Then .PR.TD = 100
                            If .PR.LGRD <> 0 Then
                                Achieved = CLng(Microsoft.VisualBasic.Val(Mid("0000000000000490061007600910103011101110", 1 + .PR.LGR * 4, 4)))
                            Else
                                Achieved = CLng(Microsoft.VisualBasic.Val(Mid("0090019003100410051006100710083009300990", 1 + .PR.LGR * 4, 4)))
                            End If
                            TDC = .PR.TD * 25
                            ' The punt-return score is scaled by fc/10 after the /100 step, so fc
                            ' 10 leaves it unchanged and fc 5 halves it.
                            Temp = CLng(((10 * -10) + (100 * .PR.Rat) + Achieved + TDC) / 100 * .PR.fc / 10)
                            'AV of 79 = 100
                            'ADPV = (XPV * XV) + (AV * AV)
                            Actual = (Temp - glOptions.PVMean(9)) / glOptions.PVSTD(9)
                            'PV = (78 * XV) + (100 * AV)
                            pv(count) = CLng(Math.Round((100 + (Actual * 20)) * glOptions.PVAdj(9)))
                            TotalAtt = TotalAtt + .PR.PR_Att
                        End If
                    End With
                Next

                If TotalAtt > mOptimizeAtts(2) Then
                    Do
                        Swap = True
                        For a = 1 To count - 1
                            If pv(a) < pv(a + 1) Then
                                Swap = False
                                iPV = pv(a)
                                pv(a) = pv(a + 1)
                                pv(a + 1) = iPV
                                iKey = key(a)
                                key(a) = key(a + 1)
                                key(a + 1) = iKey
                            End If
                        Next
                    Loop While Swap = False
                End If
                Adj = 0
                For i = 1 To count
                    With glPlayersDB(key(i)).PR
                        If mOptimizeAtts(2) = Adj Then
                            .PR_Att = 0
                        ElseIf .PR_Att + Adj > mOptimizeAtts(2) Then
                            .PR_Att = mOptimizeAtts(2) - Adj
                            Adj = mOptimizeAtts(2)
                        Else
                            Adj = Adj + .PR_Att
                        End If

                    End With
                Next

            End If
            ' Punts use cap slot 3 and option index 7.
            If mOptimizeAtts(3) > 0 Then
                count = 0
                ReDim key(0)
                ReDim pv(0)
                TotalAtt = 0
                For i = 1 To glPlayersDB.Count - 1
                    With glPlayersDB(i)
                        If .Team = team And .P.P_Att > 0 Then
                            If .P.BaseP_Att = 0 Then .P.BaseP_Att = .P.P_Att
                            count = count + 1
                            ReDim Preserve key(count)
                            ReDim Preserve pv(count)
                            key(count) = i
                            ' added is 0 when Blk is 0 and (Blk - 101) * 120 when Blk is positive.
                            If .P.Blk = 0 Then added = 0
                            If .P.Blk > 0 Then added = (.P.Blk - 101) * 120

                            ' LG counts at half the weight of Rating in the raw punt score.
                            Temp = CLng(((10 * 341) + (100 * .P.Rating) + (50 * .P.LG) + added) / 100)
                            'AV of 79 = 100
                            'ADPV = (XPV * XV) + (AV * AV)
                            Actual = (Temp - glOptions.PVMean(7)) / glOptions.PVSTD(7)
                            'PV = (78 * XV) + (100 * AV)
                            pv(count) = CLng(Math.Round((100 + (Actual * 20)) * glOptions.PVAdj(7)))
                            TotalAtt = TotalAtt + .P.P_Att
                        End If
                    End With
                Next

                If TotalAtt > mOptimizeAtts(3) Then
                    Do
                        Swap = True
                        For a = 1 To count - 1
                            If pv(a) < pv(a + 1) Then
                                Swap = False
                                iPV = pv(a)
                                pv(a) = pv(a + 1)
                                pv(a + 1) = iPV
                                iKey = key(a)
                                key(a) = key(a + 1)
                                key(a + 1) = iKey
                            End If
                        Next
                    Loop While Swap = False
                End If
                Adj = 0
                For i = 1 To count
                    With glPlayersDB(key(i)).P
                        If mOptimizeAtts(3) = Adj Then
                            .P_Att = 0
                        ElseIf .P_Att + Adj > mOptimizeAtts(3) Then
                            .P_Att = mOptimizeAtts(3) - Adj
                            Adj = mOptimizeAtts(3)
                        Else
                            Adj = Adj + .P_Att
                        End If

                    End With
                Next
            End If
            ' Field goals use cap slot 4 and option index 6. The raw score is 0.9 * R30 + LNG -
            ' 49, rounded to a whole number by CLng.
            If mOptimizeAtts(4) > 0 Then
                count = 0
                ReDim key(0)
                ReDim pv(0)
                TotalAtt = 0
                For i = 1 To glPlayersDB.Count - 1
                    With glPlayersDB(i)
                        If .Team = team And .K.FG_Att > 0 Then
                            If .K.BaseFG_Att = 0 Then .K.BaseFG_Att = .K.FG_Att
                            count = count + 1
                            ReDim Preserve key(count)
                            ReDim Preserve pv(count)
                            key(count) = i
                            Temp = CLng((9 * .K.R30 / 10) + .K.LNG - 49)
                            'AV of 79 = 100
                            'ADPV = (XPV * XV) + (AV * AV)
                            Actual = (Temp - glOptions.PVMean(6)) / glOptions.PVSTD(6)
                            'PV = (78 * XV) + (100 * AV)
                            pv(count) = CLng(Math.Round((100 + (Actual * 20)) * glOptions.PVAdj(6)))
                            TotalAtt = TotalAtt + .K.FG_Att
                        End If
                    End With
                Next

                If TotalAtt > mOptimizeAtts(4) Then
                    Do
                        Swap = True
                        For a = 1 To count - 1
                            If pv(a) < pv(a + 1) Then
                                Swap = False
                                iPV = pv(a)
                                pv(a) = pv(a + 1)
                                pv(a + 1) = iPV
                                iKey = key(a)
                                key(a) = key(a + 1)
                                key(a + 1) = iKey
                            End If
                        Next
                    Loop While Swap = False
                End If
                Adj = 0
                For i = 1 To count
                    With glPlayersDB(key(i)).K
                        If mOptimizeAtts(4) = Adj Then
                            .FG_Att = 0
                        ElseIf .FG_Att + Adj > mOptimizeAtts(4) Then
                            .FG_Att = mOptimizeAtts(4) - Adj
                            Adj = mOptimizeAtts(4)
                        Else
                            Adj = Adj + .FG_Att
                        End If

                    End With
                Next
            End If
            ' Extra points use cap slot 5. pv is the kicker's XP value taken directly, with no
            ' standardisation, so the sort orders kickers by XP alone.
            If mOptimizeAtts(5) > 0 Then
                count = 0
                ReDim key(0)
                ReDim pv(0)
                TotalAtt = 0
                For i = 1 To glPlayersDB.Count - 1
                    With glPlayersDB(i)
                        If .Team = team And .K.XP_Att > 0 Then
                            If .K.BaseXP_Att = 0 Then .K.BaseXP_Att = .K.XP_Att
                            count = count + 1
                            ReDim Preserve key(count)
                            ReDim Preserve pv(count)
                            key(count) = i
                            pv(count) = .K.XP
                            TotalAtt = TotalAtt + .K.XP_Att
                        End If
                    End With
                Next

                If TotalAtt > mOptimizeAtts(5) Then
                    Do
                        Swap = True
                        For a = 1 To count - 1
                            If pv(a) < pv(a + 1) Then
                                Swap = False
                                iPV = pv(a)
                                pv(a) = pv(a + 1)
                                pv(a + 1) = iPV
                                iKey = key(a)
                                key(a) = key(a + 1)
                                key(a + 1) = iKey
                            End If
                        Next
                    Loop While Swap = False
                End If
                Adj = 0
                For i = 1 To count
                    With glPlayersDB(key(i)).K
                        If mOptimizeAtts(5) = Adj Then
                            .XP_Att = 0
                        ElseIf .XP_Att + Adj > mOptimizeAtts(5) Then
                            .XP_Att = mOptimizeAtts(5) - Adj
                            Adj = mOptimizeAtts(5)
                        Else
                            Adj = Adj + .XP_Att
                        End If

                    End With
                Next

            End If
        Next
    End Sub
    ''' <summary>
    ''' Removes every player and defensive entry whose Team is below 1, starting at index 1 so entry
    ''' 0 is never tested. It then renumbers ids 1 to Count - 1 to match list positions.
    ''' </summary>
    Sub DeleteZeroTeamPlayers()
        Dim count As Integer
        '*******************************************************
        'Deletes Zero team players
        '*******************************************************

        count = 0
        Do
            count += 1
            ' After RemoveAt the next entry shifts into this index, so count steps back and the
            ' same index is tested again. If the last entry is removed, count drops to the new
            ' last index and the Until test ends the loop.
            If glPlayersDB(count).Team < 1 Then
                glPlayersDB.RemoveAt(count)
                count -= 1
            End If
        Loop Until count = glPlayersDB.Count - 1

        'And makes all the Player id's 1 to end...whatever End is
        For count = 1 To glPlayersDB.Count - 1
            glPlayersDB(count).id = count
        Next

        ' The same removal and renumbering is repeated for glDefDB.
        count = 0
        Do
            count += 1
            If glDefDB(count).Team < 1 Then
                glDefDB.RemoveAt(count)
                count -= 1
            End If
        Loop Until count = glDefDB.Count - 1

        'And makes all the Player id's 1 to end...whatever End is
        For count = 1 To glDefDB.Count - 1
            glDefDB(count).id = count
        Next
    End Sub
    ''' <summary>
    ''' Tag "1" toggles mDummyPlayers and Tag "2" toggles mDeletePlayers; other tags change nothing.
    ''' The event is marked handled so it goes no further.
    ''' </summary>
    Sub Draft_Close_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        e.Handled = True
        Select Case CType(sender, System.Windows.FrameworkElement).Tag
            Case "1"
                mDummyPlayers = Not mDummyPlayers
            Case "2"
                mDeletePlayers = Not mDeletePlayers
        End Select
    End Sub
    ''' <summary>
    ''' Wired to both Checked and Unchecked of the Optimize box, so each click flips the flag.
    ''' </summary>
    Sub Draft_Optimize_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        e.Handled = True
        mOptimize = Not mOptimize
    End Sub
#End Region
#Region "Post Draft"
    ''' <summary>
    ''' The Tag (1 to 5) on each text box selects the mOptimizeAtts slot. Every text change writes
    ''' the current value, and Val turns non-numeric text into 0, which makes OptimizeDraft skip
    ''' that category.
    ''' </summary>
    Sub TB_Opt_Change(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        e.Handled = True
        mOptimizeAtts(Val(CType(sender, System.Windows.FrameworkElement).Tag)) = CInt(Val(sender.text))
    End Sub
    ''' <summary>
    ''' Closes the module-level dialog, which lets ShowDialog in ShowPostDraft return.
    ''' </summary>
    Sub Draft_Options_Click()
        msg.Close()
    End Sub
    ''' <summary>
    ''' Builds and shows the modal post-draft options dialog. The caller blocks until it closes, and
    ''' the chosen options are left in the module fields.
    ''' </summary>
    Sub ShowPostDraft()
        '###############################################################
        '29Dec10 - Issue 211 - Add All Star Draft Optioning HERE
        '29Dec10 - Issue 193 - Add Team Options
        '10Jan13 - Issue 984 - Add Increase Players Fix HERE
        '###############################################################
        Dim rowcount As Integer = 15
        msg = New w_message
        With msg
            .bdr_message.Child = Nothing
            SetMsgFormat(msg)
            .Width = glSeasonW.ActualWidth / 3
            ' The height matches the grid rows: 12 rows of ActualHeight/30, rows 2 and 4 at /10
            ' and row 7 at /6. For an ActualHeight of 900 that is 360 + 90 + 90 + 150 = 690, the
            ' same as 14 * 30 + 3 * 90.
            .Height = (glSeasonW.ActualHeight / 30 * (rowcount - 1)) + ((glSeasonW.ActualHeight / 10) * 3)
            Dim grid As New System.Windows.Controls.Grid

            .bdr_message.Child = grid
            Dim ctl1 As System.Windows.Controls.CheckBox
            Dim ctltb As System.Windows.Controls.TextBlock
            Dim grid2 As System.Windows.Controls.Grid
            Dim stack As System.Windows.Controls.StackPanel
            For a = 1 To rowcount
                Dim ro As New System.Windows.Controls.RowDefinition
                ro.Height = New GridLength(glSeasonW.ActualHeight / 30)
                grid.RowDefinitions.Add(ro)
            Next

            grid.Margin = New Thickness(GetThickness(2))
            ' The taller rows hold wrapped explanations: rows 2 and 4 for the two checkbox
            ' descriptions and row 7 for the optimize description.
            grid.RowDefinitions(2).Height = New GridLength(glSeasonW.ActualHeight / 10)
            grid.RowDefinitions(4).Height = New GridLength(glSeasonW.ActualHeight / 10)
            grid.ColumnDefinitions.Add(New System.Windows.Controls.ColumnDefinition)
            grid.RowDefinitions(7).Height = New GridLength(glSeasonW.ActualHeight / 6)
            AddGridTB(grid, "Draft Options", New SolidColorBrush(glSkin.High), 0, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            ' Only season drafts get the dummy and delete checkboxes. They go in rows 1 and 3 (a *
            ' 2 - 1), each above its description.
            If Not glDraft.SingleTeam Then
                For a = 1 To 2
                    ctl1 = New System.Windows.Controls.CheckBox
                    ctl1.Foreground = glGlobal.fBrush
                    ctl1.VerticalAlignment = VerticalAlignment.Bottom
                    ctl1.Margin = New Thickness(fGetMargin(15), 0, 0, 0)
                    System.Windows.Controls.Grid.SetRow(ctl1, a * 2 - 1)
                    grid.Children.Add(ctl1)

                    ctltb = New TextBlock
                    ctltb.TextWrapping = TextWrapping.Wrap
                    ctltb.FontSize = GetFontSize(16, False)
                    ctltb.TextWrapping = TextWrapping.Wrap
                    ctltb.VerticalAlignment = VerticalAlignment.Center
                    ctltb.TextAlignment = TextAlignment.Left
                    Select Case a
                        Case 1
                            ctltb.Text = "Add Rookie Players to Team"
                            ctl1.IsChecked = False
                        Case 2
                            ctltb.Text = "Delete Non-Selected Players"
                            ctl1.IsChecked = False
                    End Select
                    ctl1.Content = ctltb

                    ' Draft_Close_Click tells the two boxes apart by this Tag.
                    ctl1.Tag = Format(a, "")
                    AddHandler ctl1.Checked, AddressOf Draft_Close_Click
                    AddHandler ctl1.Unchecked, AddressOf Draft_Close_Click

                Next
                AddGridTB(grid, "If selected, SAT will fill rosters with rookie players to ensure minumum players and attempts are available for the team to function correctly.  This should be left checked unless you are sure you have filled all teams to these minimums.", New SolidColorBrush(glSkin.Fore), 2, 0, "LIW", 14, 1, 1, "", "", 0, 0, 0)
                AddGridTB(grid, "If selected, SAT will delete all players from the database who have not been selected for a team.  This will reduce the size of the season, but will effectively remove all free-agency players.", New SolidColorBrush(glSkin.Fore), 4, 0, "LIW", 14, 1, 1, "", "", 0, 0, 0)

            End If

            AddGridTB(grid, "Optimising Special Teams Attempts", New SolidColorBrush(glSkin.High), 5, 0, "CB", 16, 1, 1, "", "", 0, 0, 0)
            '##########################################################################
            '10Jan13 - Issue 984 - Add Increase Players Fix HERE
            '##########################################################################
            ctl1 = New System.Windows.Controls.CheckBox
            ctl1.Foreground = glGlobal.fBrush
            ctl1.VerticalAlignment = VerticalAlignment.Bottom
            ctl1.Margin = New Thickness(fGetMargin(15), 0, 0, 0)
            System.Windows.Controls.Grid.SetRow(ctl1, 6)
            grid.Children.Add(ctl1)

            ctltb = New TextBlock
            ctltb.TextWrapping = TextWrapping.Wrap
            ctltb.FontSize = GetFontSize(16, False)
            ctltb.TextWrapping = TextWrapping.Wrap
            ctltb.VerticalAlignment = VerticalAlignment.Center
            ctltb.TextAlignment = TextAlignment.Left
            ctltb.Text = "Optimize"
            ctl1.IsChecked = False
            ctl1.Content = ctltb

            ' Both events go to the same toggle handler.
            AddHandler ctl1.Checked, AddressOf Draft_Optimize_Click
            AddHandler ctl1.Unchecked, AddressOf Draft_Optimize_Click

            AddGridTB(grid, "When drafting players, sometimes you draft a player as a RB or WR who has special teams attempts but is of lower quality that the specialists you drafted.  In this case SAT will total all the ATTs and allocate returns during a game based on this ratio.  Optimising the roster will adjust the ATTs so that your top players get as many returns as their ratings allow.  To optimise you need to set a total return value (and kick value) which SAT will balance to. These optimisations can be changed on the roster screen.", New SolidColorBrush(glSkin.Fore), 7, 0, "LIW", 14, 1, 1, "", "", 0, 0, 0)

            grid2 = New System.Windows.Controls.Grid
            ' A 3-row by 4-column sub-grid at row 8, spanning four rows: labels go in columns 0
            ' and 2 and text boxes in columns 1 and 3.
            SetGrid(grid2, 3, 4, glSeasonW.ActualHeight / 30, "1111")
            System.Windows.Controls.Grid.SetRow(grid2, 8)
            System.Windows.Controls.Grid.SetRowSpan(grid2, 4)
            grid.Children.Add(grid2)
            ' Items 1 to 3 go down the left pair of columns in rows 0 to 2, and items 4 and 5 go
            ' down the right pair in rows 0 and 1. The label string splits on "*" into five names
            ' in slot order.
            For a = 1 To 5
                Dim tb As System.Windows.Controls.TextBox = GetTextBox()
                Dim strData() As String
                strData = Split("  KO Returns*  Punt Returns*  Punts*  Field Goals*  Extra Points", "*")

                If a > 3 Then
                    AddGridTB(grid2, strData(a - 1), New SolidColorBrush(glSkin.Fore), a - 4, 2, "LB", 16, 1, 1, "", "", 0, 0, 0)
                Else
                    AddGridTB(grid2, strData(a - 1), New SolidColorBrush(glSkin.Fore), a - 1, 0, "LB", 16, 1, 1, "", "", 0, 0, 0)
                End If
                tb.HorizontalAlignment = Windows.HorizontalAlignment.Right
                tb.TextAlignment = TextAlignment.Right
                tb.Width = glSeasonW.ActualWidth / 20
                ' Each box starts with the current cap for its slot, and its Tag names that slot
                ' for TB_Opt_Change.
                tb.Text = mOptimizeAtts(a)
                System.Windows.Controls.Grid.SetRow(tb, a - 1)
                System.Windows.Controls.Grid.SetColumn(tb, 1)
                If a > 3 Then
                    System.Windows.Controls.Grid.SetRow(tb, a - 4)
                    System.Windows.Controls.Grid.SetColumn(tb, 3)
                End If
                tb.Tag = Format(a, "")
                grid2.Children.Add(tb)
                ' The handler is attached after Text is set, so filling in the starting value does
                ' not fire it.
                AddHandler tb.TextChanged, AddressOf TB_Opt_Change

            Next

            stack = New StackPanel
            ' The Continue button sits in row 13, at the bottom of the grid.
            System.Windows.Controls.Grid.SetRow(stack, 13)
            System.Windows.Controls.Grid.SetColumnSpan(stack, 2)
            stack.Orientation = Orientation.Horizontal
            stack.HorizontalAlignment = Windows.HorizontalAlignment.Center

            grid.Children.Add(stack)
            '**********************************************************************************************
            '24Aug10 - Issue [UpSize]
            '**********************************************************************************************
            stack.Children.Add(AddButton("Continue", "", 91, 0, 0, True, False, False, False, 1, 0, glSeasonW.ActualWidth / 15, 1, False, False, False, False, 1, ""))

        End With
        msg.Owner = glSeasonW
        ' ShowDialog blocks until the window closes, and EndDraft's later steps rely on that.
        msg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Sets each team's Type from 1 to 5 using the ratio of its passing and receiving grades to its
    ''' rushing grade.
    ''' </summary>
    Sub TeamTypeDraft()
        Dim GradeTotal As Single
        Dim PassAttTotal As Single
        Dim Grade As Single
        Dim RunTotal As Single
        Dim ConvertTotal As Single
        Dim ConvertAttTotal As Single
        Dim PAtt() As Single
        Dim PGrade() As Single
        Dim RAtt() As Single
        Dim Conv() As Single
        Dim fRAttTotal As Single
        Dim fConfTot As Single
        Dim c As Integer
        Dim d As Integer
        Dim Swap As Boolean
        Dim g As Single
        '*******************************************************
        'This Sets the Team Types after a draft
        '*******************************************************

        For i = 1 To glTeamDB.Count - 1

            ReDim PAtt(0), PGrade(0), RAtt(0), Conv(0)
            GradeTotal = 0
            PassAttTotal = 0
            c = 0
            d = 0
            For z = 1 To glPlayersDB.Count - 1
                With glPlayersDB(z)
                    ' Each QB's grade is weighted by ATTS, and PassAttTotal collects the weights
                    ' for the later average.
                    If .Team = i Then
                        If .QB.IsQB Then
                            GradeTotal += .QB.ATTS * .DV
                            PassAttTotal += .QB.ATTS

                        End If
                        ' Players with an RB position and RPGS of 0 feed the rushing lists, with
                        ' PAtt = RPG * 1.2 and PGrade = DVR. The same players can also count as
                        ' receivers when PRR is under 3, with their receiving grade lowered by 20.
                        If .RB.Pos > 0 Then
                            If .RB.RPGS = 0 Then
                                c += 1
                                ReDim Preserve PAtt(c)
                                ReDim Preserve PGrade(c)
                                PAtt(c) = CSng(.RB.RPG * 1.2)
                                PGrade(c) = .RB.DVP.DVR
                            End If
                            Grade = .Rec.CPG
                            ' Grade is CPG, less 0.5 when CPGAdd is non-zero; only positive
                            ' results are kept.
                            If .Rec.CPGAdd <> 0 Then Grade -= 0.5
                            If .Rec.CPGS = 0 And Grade > 0 And .Rec.PRR < 3 Then
                                d += 1
                                ReDim Preserve Conv(d)
                                ReDim Preserve RAtt(d)
                                Conv(d) = CSng(Grade * 1.2)
                                RAtt(d) = .Rec.DVP.DVP - 20

                            End If
                        End If
                        ' Receivers without an RB position use DVP unchanged.
                        If .Rec.Pos > 0 And .RB.Pos = 0 Then

                            Grade = .Rec.CPG
                            If .Rec.CPGAdd <> 0 Then Grade -= 0.5
                            If .Rec.CPGS = 0 And Grade > 0 Then
                                d += 1
                                ReDim Preserve Conv(d)
                                ReDim Preserve RAtt(d)
                                Conv(d) = CSng(Grade * 1.2)
                                RAtt(d) = .Rec.DVP.DVP

                            End If
                        End If

                    End If
                End With
            Next
            ' A team with no rushers and no receivers collected gets Type 3.
            If c = 0 And d = 0 Then
                glTeamDB(i).Type = 3
            Else
                'Center the PasRate dependent on type
                Do
                    Swap = True
                    For a = 1 To c - 1
                        If PGrade(a) < PGrade(a + 1) Then
                            Swap = False
                            Grade = PGrade(a)
                            PGrade(a) = PGrade(a + 1)
                            PGrade(a + 1) = Grade
                            Grade = PAtt(a)
                            PAtt(a) = PAtt(a + 1)
                            PAtt(a + 1) = Grade
                        End If
                    Next
                Loop While Swap = False

                Do
                    Swap = True
                    For a = 1 To d - 1
                        If RAtt(a) < RAtt(a + 1) Then
                            Swap = False
                            Grade = RAtt(a)
                            RAtt(a) = RAtt(a + 1)
                            RAtt(a + 1) = Grade
                            Grade = Conv(a)
                            Conv(a) = Conv(a + 1)
                            Conv(a + 1) = Grade
                        End If
                    Next
                Loop While Swap = False
                ' The best rushers are taken until their PAtt sums to 25; RunTotal adds their
                ' grades unweighted and fConfTot counts them. A shortfall adds one extra entry
                ' graded 70 minus 4 per missing attempt. For example, grades 80 and 70 over 20
                ' attempts give 150 + 70 - 20 = 200 across 3 entries, an average of about 66.7.
                ConvertAttTotal = 0
                fConfTot = 0
                RunTotal = 0
                For a = 1 To c
                    If ConvertAttTotal < 25 Then
                        RunTotal += PGrade(a)
                        ConvertAttTotal += PAtt(a)
                        fConfTot += 1
                    Else
                        Exit For
                    End If
                Next
                If ConvertAttTotal < 25 Then
                    RunTotal = RunTotal + 70 - 4 * (25 - ConvertAttTotal)
                    ConvertAttTotal = 25
                    fConfTot += 1
                End If
                ' Receivers are taken until Conv sums to 15, with RAtt weighted by Conv. Any
                ' missing weight is filled at grade 70, so a weight of 12 adds 70 * 3.
                fRAttTotal = 0
                ConvertTotal = 0
                For a = 1 To d
                    If fRAttTotal < 15 Then
                        ConvertTotal += RAtt(a) * Conv(a)

                        fRAttTotal += Conv(a)

                    Else
                        Exit For
                    End If
                Next
                If fRAttTotal < 15 Then
                    ConvertTotal += 70 * (15 - fRAttTotal)
                    fRAttTotal = 15

                End If
                ' The averages are formed only when every divisor and RunTotal are positive.
                If PassAttTotal > 0 And fConfTot > 0 And fRAttTotal > 0 And RunTotal > 0 Then
                    GradeTotal = CSng(GradeTotal / PassAttTotal)
                    RunTotal = CSng(RunTotal / fConfTot)
                    ConvertTotal = CSng(ConvertTotal / fRAttTotal)

                    ' g is the mean of the passing and receiving averages divided by the rushing
                    ' average, rounded to 2 places. Passing 80, receiving 76 and rushing 60 give
                    ' 78 / 60 = 1.30, Type 1. Thresholds 1.3, 1.1, 0.9 and 0.7 give Types 1 to 4,
                    ' and anything lower gives Type 5.
                    g = CSng(Math.Round(((GradeTotal + (ConvertTotal)) / 2) / RunTotal, 2))
                    If g >= 1.3 Then
                        glTeamDB(i).Type = 1
                    ElseIf g >= 1.1 Then
                        glTeamDB(i).Type = 2
                    ElseIf g >= 0.9 Then
                        glTeamDB(i).Type = 3
                    ElseIf g >= 0.7 Then
                        glTeamDB(i).Type = 4
                    Else
                        glTeamDB(i).Type = 5
                    End If
                Else
                    'Shouldn't get here but...
                    glTeamDB(i).Type = 3
                End If
            End If
        Next
    End Sub
#End Region
End Module
