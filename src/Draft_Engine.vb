''' <summary>
''' Runs each pick of a draft. MakePick takes the player chosen in glDraft.LastPicked and gives it
''' to the team whose turn it is, then moves the draft on. A positive value indexes glPlayersDB, a
''' negative one indexes glDefDB, and zero means the turn was skipped. UpdateOffNos and UpdateDefNos
''' keep per-position tallies in glDraft.Players and in each team's Players grid. Both read the team
''' from glDraft.Order(glDraft.Pick), so they must run before MoveDraftOn moves Pick on. MoveDraftOn
''' ends rounds and the draft, and SetRoundOrder rebuilds the turn order for each new round.
''' </summary>
Module Draft_Engine

    '********************MakePick*************************************************
    'This is the main header method that loads up the draft pick into the correct teams etc.
    'This is a BIG ONE
    '*****************************************************************************

    Public Sub MakePick(ByVal bAIPick As Boolean)
        ' Started is set even for a skipped turn, since every branch ends in MoveDraftOn.
        glDraft.Started = True
        If glDraft.LastPicked > 0 Then
            With glPlayersDB(glDraft.LastPicked)
                ' The owning team is the team number held in Order at the current pick slot, not
                ' the pick number itself: with Order(3) = 7, pick 3 goes to team 7.
                .Team = glDraft.Order(glDraft.Pick)
                .DraftRound = glDraft.Round
                .DraftPick = glDraft.Pick
                'Now Update player inputs
                UpdateOffNos(glDraft.LastPicked, bAIPick)
                'Check for cross player pick
                If .CrossDef <> 0 Then
                    ' A cross player is held in both lists, and CrossDef links to its defensive
                    ' entry. That entry gets the same team and is counted in the defensive tallies
                    ' too, so one pick can fill slots in both grids.
                    glDefDB(.CrossDef).Team = glDraft.Order(glDraft.Pick)
                    UpdateDefNos(.CrossDef)
                End If
                ' Row 20, column 1 of the team's grid sums the PV of each drafted entry; only this
                ' entry's PV is added, not the cross entry's.
                glDraft.Teams(glDraft.Order(glDraft.Pick)).Players(20, 1) += .PV
                'Just on singlePlayer
                If glDraft.SinglePlayer = 1 Then
                    'Check if other players got the same name and remove duplicates
                    RemoveDuplicates(glDraft.LastPicked)
                End If
            End With
        ElseIf glDraft.LastPicked < 0 Then
            ' A negative LastPicked is negated to find the defensive entry, so -42 reads
            ' glDefDB(42).
            With glDefDB(-glDraft.LastPicked)
                .Team = glDraft.Order(glDraft.Pick)
                .DraftRound = glDraft.Round
                .DraftPick = glDraft.Pick
                'Now Update Player nos
                UpdateDefNos(-glDraft.LastPicked)
                'Check for cross player pick
                If .CrossSkill <> 0 Then
                    ' CrossSkill links back to the offensive entry, which is counted with the same
                    ' bAIPick flag.
                    glPlayersDB(.CrossSkill).Team = glDraft.Order(glDraft.Pick)
                    UpdateOffNos(.CrossSkill, bAIPick)
                End If
                glDraft.Teams(glDraft.Order(glDraft.Pick)).Players(20, 1) += .PV
                'Just on singlePlayer
                If glDraft.SinglePlayer = 1 Then
                    'Check if other players got the same name and remove duplicates
                    RemoveDuplicates(glDraft.LastPicked)
                End If
            End With
        Else
            ' A zero LastPicked means the team passed. Skipped counts passes within the round, and
            ' MoveDraftOn ends the draft when every team has passed in one round.
            glDraft.Skipped += 1
        End If
        ' Called on every path, so the pick always advances, LastPicked returns to 0 and
        ' SelectedStarter to -1.
        MoveDraftOn()
    End Sub
    Public Sub RemoveDuplicates(ByVal iP As Integer)
        Dim sFn, sLN As String
        Dim f, i As Integer
        ' Marks every undrafted entry in either list whose first and last names both match the
        ' drafted player as Team -1, so the same person cannot be picked again from the other
        ' list. The sign of iP picks which list supplies the names, as in MakePick.
        If iP > 0 Then
            sFn = glPlayersDB(iP).cName
            sLN = glPlayersDB(iP).sName
        Else
            sFn = glDefDB(-iP).cName
            sLN = glDefDB(-iP).sName
        End If

        'Players
        For f = 1 To glPlayersDB.Count - 1
            With glPlayersDB(f)
                ' Only entries with Team 0 are touched. The drafted entry and any cross entry
                ' already carry a team number when this runs, so they keep it.
                If glPlayersDB(f).Team = 0 Then
                    If glPlayersDB(f).cName = sFn And glPlayersDB(f).sName = sLN Then
                        glPlayersDB(f).Team = -1
                    End If
                End If
            End With
        Next
        'Def
        For i = 1 To glDefDB.Count - 1
            With glDefDB(i)
                If glDefDB(i).Team = 0 Then
                    If glDefDB(i).cName = sFn And glDefDB(i).sName = sLN Then
                        glDefDB(i).Team = -1
                    End If
                End If
            End With
        Next
    End Sub


    '********************UpdateDefNos*************************************************
    'Mani method that updates Players needed in draft
    '*****************************************************************************

    Public Sub UpdateDefNos(ByVal iP As Integer)
        '''''''
        'This should update the starters in the draft and all players.
        'Check new dbOffStart see if needs throttled.
        '''''''
        Dim iPosID As Integer
        ' The team is read from the current pick slot, so this must run before MoveDraftOn
        ' increments Pick.
        Dim iT As Integer = glDraft.Order(glDraft.Pick)
        'Used for loop moves.
        iPosID = 0
        With glDefDB(iP)
            ' OffPos codes 7 to 14 map to offensive slots 9 to 12: OffPos 10 counts in slot 10 and
            ' 13 in slot 11. Any other code leaves iPosID at 0 and skips this pass.
            Select Case .Def.OffPos
                Case 7 : iPosID = 12
                Case 8 : iPosID = 9
                Case 9 To 11 : iPosID = 10
                Case 12 To 14 : iPosID = 11
            End Select
            'Drop Off Guys
            If iPosID > 0 Then
                ' Players(slot) is the league-wide count still available. The team grid adds one
                ' to column 1, the expected games (fGetPVGames(False) less InjRat) to column 2,
                ' and one to column 3 when the player counts as a starter.
                glDraft.Players(iPosID) -= 1
                glDraft.Teams(iT).Players(iPosID, 1) += 1
                glDraft.Teams(iT).Players(iPosID, 2) += (fGetPVGames(False) - .InjRat)
                ' A starter is counted when this side's DV beats the slot's Starter threshold, or
                ' when SelectedStarter names this slot; SelectedStarter is reset to -1 after each
                ' pick.
                If (.Def.DVPO.DV > glDraft.Starter(iPosID)) Or (glDraft.SelectedStarter = iPosID) Then
                    glDraft.Teams(iT).Players(iPosID, 3) += 1
                End If
            End If

            'Do 2nd loop
            iPosID = 0
            ' This second pass is independent and maps DefPos codes 15 to 27 onto slots 13 to 19,
            ' e.g. DefPos 19 to slot 16, so a player with both codes is counted in two slots.
            Select Case .Def.DefPos
                Case 15 : iPosID = 15
                Case 16 : iPosID = 13
                Case 17 : iPosID = 14
                Case 18 To 20 : iPosID = 16
                Case 21 : iPosID = 19
                Case 22 To 24 : iPosID = 17
                Case 25 To 27 : iPosID = 18
            End Select
            If iPosID > 0 Then
                glDraft.Players(iPosID) -= 1
                glDraft.Teams(iT).Players(iPosID, 1) += 1
                glDraft.Teams(iT).Players(iPosID, 2) += (fGetPVGames(False) - .InjRat)
                If (.Def.DVPD.DV > glDraft.Starter(iPosID)) Or (glDraft.SelectedStarter = iPosID) Then
                    glDraft.Teams(iT).Players(iPosID, 3) += 1
                End If
            End If


        End With

    End Sub

    '********************UpdateOffNos*************************************************
    'Mani method that updates Players needed in draft
    '*****************************************************************************
    Public Sub UpdateOffNos(ByVal iP As Integer, ByVal bAIPick As Boolean)
        'Checks the team first
        '''''''
        'This should update the starters in the draft and all players.
        'Check new dbOffStart see if needs throttled.
        '''''''
        Dim iT As Integer = glDraft.Order(glDraft.Pick)
        ' Slots 0 to 8 hold QB, RB, FB, WR, TE, K, P, KR and PR. The tests are separate, so one
        ' player can add to several slots, such as an RB who also returns kicks.
        With glPlayersDB(iP)
            'QB
            If .QB.IsQB Then
                Dim iValue As Integer = 999
                If glDraft.Teams(glDraft.Order(glDraft.Pick)).AI Or bAIPick Then
                    If glDraft.Teams(iT).Players(0, 1) > 0 Then 'Already has a QB
                        For x As Integer = 1 To glPlayersDB.Count - 1
                            If glPlayersDB(x).Team = glDraft.Order(glDraft.Pick) Then
                                If glPlayersDB(x).QB.IsQB Then
                                    If glPlayersDB(x).QB.DVP.DVP > 0 Then
                                        If glPlayersDB(x).QB.DVP.DVP < iValue Then
                                            iValue = glPlayersDB(x).QB.DVP.DVP
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        If iValue > .QB.DVP.DVP Then
                            'Now work out the number of attempts should be a QB   Fudge : 27-att of existing QBS
                            'Need to set it here as we cannot change it in the sort.
                        End If
                    End If

                End If
                ' With BackupQB on, the drafted QB's own ATTS is overwritten with 27 less the
                ' attempts the team's QBs already hold, never below 1. A team holding 20 gives 7,
                ' one holding 30 gives 1. This runs before the attempts are added to column 2.
                If glDraft.BackupQB Then
                    Dim A As Integer = 27 - glDraft.Teams(iT).Players(0, 2)
                    If A < 1 Then A = 1
                    .QB.ATTS = A

                End If
                ' For QBs, column 2 sums attempts rather than games.
                glDraft.Players(0) -= 1
                glDraft.Teams(iT).Players(0, 1) += 1
                glDraft.Teams(iT).Players(0, 2) += .QB.ATTS
                ' SelectedStarter 0 makes any QB a starter. Otherwise ATTS must exceed QBMin times
                ' StarterPct and ADV must beat Starter(1).
                If glDraft.SelectedStarter = 0 Then
                    glDraft.Teams(iT).Players(0, 3) += 1
                Else
                    If .QB.ATTS > (glDraftOpt.QBMin * glDraftOpt.StarterPct) Then
                        If .QB.DVP.ADV > glDraft.Starter(1) Then
                            glDraft.Teams(iT).Players(0, 3) += 1
                        End If
                    End If
                End If
            End If

            'RB
            If .RB.Pos > 1 Then
                ' Pos above 1 counts as RB and Pos 1 as FB below, so a player lands in at most one
                ' of these two slots.
                glDraft.Players(1) -= 1
                glDraft.Teams(iT).Players(1, 1) += 1
                glDraft.Teams(iT).Players(1, 2) += (fGetPVGames(False) - .InjRat)
                'Gets RPG and CPG
                If .RB.RPGS = 0 Then
                    ' Column 0 sums per-game rushes (RPG) and catches (CPG), each added only while
                    ' its RPGS or CPGS flag is zero.
                    glDraft.Teams(iT).Players(1, 0) += (.RB.RPG)
                End If
                If .Rec.CPGS = 0 Then
                    glDraft.Teams(iT).Players(1, 0) += (.Rec.CPG)
                End If
                If glDraft.SelectedStarter = 1 Then
                    glDraft.Teams(iT).Players(1, 3) += 1
                Else
                    If .RB.DVP.DV > glDraft.Starter(2) Then
                        glDraft.Teams(iT).Players(1, 3) += 1
                    End If
                End If
            End If

            'FB
            If .RB.Pos = 1 Then
                glDraft.Players(2) -= 1
                glDraft.Teams(iT).Players(2, 1) += 1
                glDraft.Teams(iT).Players(2, 2) += (fGetPVGames(False) - .InjRat)
                ' A fullback always counts as a starter, with no threshold.
                glDraft.Teams(iT).Players(2, 3) += 1
            End If

            'WR
            If .Rec.Pos = 6 Then
                glDraft.Players(3) -= 1
                glDraft.Teams(iT).Players(3, 1) += 1
                glDraft.Teams(iT).Players(3, 2) += (fGetPVGames(False) - .InjRat)
                If (.Rec.DVP.DV > glDraft.Starter(3)) Or (glDraft.SelectedStarter = 3) Then
                    glDraft.Teams(iT).Players(3, 3) += 1
                End If
                If .Rec.CPGS = 0 Then
                    ' Column 0 again sums catches per game, gated by CPGS; Rec.Pos 6 and 5 keep WR
                    ' and TE apart.
                    glDraft.Teams(iT).Players(3, 0) += .Rec.CPG
                End If
            End If

            'TE
            If .Rec.Pos = 5 Then
                glDraft.Players(4) -= 1
                glDraft.Teams(iT).Players(4, 1) += 1
                glDraft.Teams(iT).Players(4, 2) += (fGetPVGames(False) - .InjRat)
                If (.Rec.DVP.DV > glDraft.Starter(4)) Or (glDraft.SelectedStarter = 4) Then
                    glDraft.Teams(iT).Players(4, 3) += 1
                End If
                If .Rec.CPGS = 0 Then
                    glDraft.Teams(iT).Players(4, 0) += .Rec.CPG
                End If
            End If

            'K POS 5
            If (.K.BaseFG_Att + .K.BaseKO_Att + .K.BaseXP_Att) > 0 Then
                ' A kicker qualifies on any field goal, kickoff or extra point attempt. Column 2
                ' sums field goal attempts only and column 0 holds games, the reverse of the skill
                ' positions.
                glDraft.Players(5) -= 1
                glDraft.Teams(iT).Players(5, 1) += 1
                glDraft.Teams(iT).Players(5, 2) += .K.BaseFG_Att
                glDraft.Teams(iT).Players(5, 0) += (fGetPVGames(False) - .InjRat)
                If (glDraft.SelectedStarter = 5) Then
                    glDraft.Teams(iT).Players(5, 3) += 1
                Else
                    ' With KMin 20 and StarterPct 0.5, a kicker needs more than 10 base FG
                    ' attempts and an ADV above Starter(5) to count as a starter.
                    If .K.BaseFG_Att > glDraftOpt.KMin * glDraftOpt.StarterPct Then
                        If .K.DVP.ADV > glDraft.Starter(5) Then

                            glDraft.Teams(iT).Players(5, 3) += 1
                        End If
                    End If
                End If
            End If
            'P
            If .P.BaseP_Att > 0 Then
                ' Punters follow the kicker layout: attempts in column 2, games in column 0, and a
                ' threshold of PMin times StarterPct.
                glDraft.Players(6) -= 1
                glDraft.Teams(iT).Players(6, 1) += 1
                glDraft.Teams(iT).Players(6, 2) += .P.BaseP_Att
                glDraft.Teams(iT).Players(6, 0) += (fGetPVGames(False) - .InjRat)
                If (glDraft.SelectedStarter = 6) Then
                    glDraft.Teams(iT).Players(6, 3) += 1
                Else
                    If .P.BaseP_Att > glDraftOpt.PMin * glDraftOpt.StarterPct Then
                        If .P.DVP.ADV > glDraft.Starter(6) Then

                            glDraft.Teams(iT).Players(6, 3) += 1
                        End If
                    End If
                End If
            End If

            'KR
            If .KR.BaseKR_Att > 0 Then
                ' Returners use the same layout, but unlike K and P they have no SelectedStarter
                ' override; only the attempt and ADV thresholds make them starters.
                glDraft.Players(7) -= 1
                glDraft.Teams(iT).Players(7, 1) += 1
                glDraft.Teams(iT).Players(7, 2) += (.KR.BaseKR_Att)
                glDraft.Teams(iT).Players(7, 0) += (fGetPVGames(False) - .InjRat)
                'Gets KRDV
                If .KR.BaseKR_Att > (glDraftOpt.KRMin * glDraftOpt.StarterPct) Then
                    If .KR.DVP.ADV > glDraft.Starter(7) Then
                        glDraft.Teams(iT).Players(7, 3) += 1
                    End If
                End If
            End If

            'PR
            If .PR.BasePR_Att > 0 Then
                ' Punt returners mirror kick returners, using PRMin and Starter(8).
                glDraft.Players(8) -= 1
                glDraft.Teams(iT).Players(8, 1) += 1
                glDraft.Teams(iT).Players(8, 2) += (.PR.BasePR_Att)
                glDraft.Teams(iT).Players(8, 0) += (fGetPVGames(False) - .InjRat)
                'Gets PRDV
                If .PR.BasePR_Att > (glDraftOpt.PRMin * glDraftOpt.StarterPct) Then
                    If .PR.DVP.ADV > glDraft.Starter(8) Then
                        glDraft.Teams(iT).Players(8, 3) += 1
                    End If
                End If
            End If

        End With
    End Sub


    '********************MoveDraftOn**********************************************
    'Checks if the draft needs to move to round 2 or whether the draft should stop.
    '*****************************************************************************
    Public Sub MoveDraftOn()
        ' Clearing LastPicked makes an unset next pick a skip. SelectedStarter -1 matches no slot
        ' number used here.
        glDraft.Pick += 1
        glDraft.LastPicked = 0
        glDraft.SelectedStarter = -1
        Dim bExit As Boolean = False
        'Check if last pick of round
        If glDraft.Pick > glTeamDB.Count - 1 Then
            'Check if still on roster spot
            If glDraft.Skipped = glTeamDB.Count - 1 Then
                ' A round ends when Pick passes the last team index, glTeamDB.Count - 1, since the
                ' loops start at 1. With Count 13 the round ends after pick 12, and if all 12
                ' teams passed in it the draft is over.
                glDraft.Pick = 1
                glDraft.Over = True
                bExit = True
            End If
            ' Skipped is reset at each round end, so passes are counted per round.
            glDraft.Skipped = 0

            'check if round is set the max
            If glDraft.Round = glDraft.MaxRounds Then
                ' Reaching MaxRounds ends the draft after that round's last pick.
                glDraft.Pick = 1
                glDraft.Over = True
                bExit = True
            End If

            ' Only a continuing draft starts the next round, and SetRoundOrder then sees the new
            ' round number.
            If glDraft.Over = False Then
                glDraft.Pick = 1
                glDraft.Round += 1
                SetRoundOrder()
            End If
        End If

    End Sub
    '********************SetRoundOrder********************************************
    'Make sure the draft order is corrected for each type of draft.
    '*****************************************************************************
    Public Sub SetRoundOrder()
        'If it's a snake draft every odd round you should reverse the order
        Select Case glDraft.Type
            ' Type 1 reverses the order after every round, and any other Type besides 2 leaves
            ' Order unchanged. The copy into TempOrder is needed because reversing in place would
            ' read values already overwritten. Order(i) takes TempOrder(Count - i), so with Count
            ' 13 slot 1 gets the old slot 12.
            Case 1 'Classic Draft
                Dim TempOrder(glTeamDB.Count - 1) As Integer
                For i As Integer = 1 To glTeamDB.Count - 1
                    TempOrder(i) = glDraft.Order(i)
                Next
                For i As Integer = 1 To glTeamDB.Count - 1
                    glDraft.Order(i) = TempOrder(glTeamDB.Count - i)
                Next
            Case 2 'Snake Draft 
                ' Type 2 reverses on even-numbered rounds as Type 1 does. On odd rounds it resets
                ' Order to 1, 2, 3 and so on, then makes one random swap per team, so round 3
                ' starts from a fresh shuffle rather than from round 2's order.
                If (glDraft.Round Mod 2) = 0 Then
                    Dim TempOrder(glTeamDB.Count - 1) As Integer
                    For i As Integer = 1 To glTeamDB.Count - 1
                        TempOrder(i) = glDraft.Order(i)
                    Next
                    For i As Integer = 1 To glTeamDB.Count - 1
                        glDraft.Order(i) = TempOrder(glTeamDB.Count - i)
                    Next
                Else
                    For i As Integer = 1 To glTeamDB.Count - 1
                        glDraft.Order(i) = i
                    Next
                    For i As Integer = 1 To glTeamDB.Count - 1
                        ' Both indexes come from fRand with bounds Count - 1 and 0; when the two
                        ' match, the swap leaves the order unchanged.
                        Dim ran1 As Integer = CInt(fRand(CUInt(glTeamDB.Count - 1), 0))
                        Dim ran2 As Integer = CInt(fRand(CUInt(glTeamDB.Count - 1), 0))
                        Dim temp As Integer = 0
                        temp = glDraft.Order(ran1)
                        glDraft.Order(ran1) = glDraft.Order(ran2)
                        glDraft.Order(ran2) = temp
                    Next
                End If
        End Select

    End Sub

End Module
