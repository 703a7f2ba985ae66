''' <summary>
''' Prepares global league state for a draft. SetupDraft loads the season and its draft file,
''' optionally swaps in a pool of players, merges records that share a name and draft year, links
''' each skill record to its defensive record, and then calls ClearDraftForStart, which builds a
''' fresh glDraft. CombineINOUT folds each matching record into the first one found and marks the
''' absorbed copy Team = -1 so SetupDraft can delete it. SetSupplementalAI tallies each team's
''' roster into glDraft.Teams by position slot, so it relies on the one-entry-per-team layout that
''' ClearDraftForStart creates. Every loop over glPlayersDB and glDefDB starts at 1, which leaves
''' entry 0 as a blank placeholder.
''' </summary>
Module Draft_Setup
	''' <summary>
	''' The order of steps matters. The year must be set before the draft.s10 path is built. Players
	''' must be combined before the Team = -1 purge runs. Cross-links must be built before the UIDs
	''' are zeroed. ClearDraftForStart must run last because it replaces glDraft. An empty sPool
	''' keeps the season's own players. Supplemental and FYPV are passed through to the new draft
	''' object, and FYPV also triggers FuturePV.
	''' </summary>
	Public Sub SetupDraft(ByVal sSeason As String, ByVal sPool As String, Optional ByVal Supplemental As Boolean = False, Optional ByVal FYPV As Boolean = False)
	' Top Level Draft Setup from Title Page

        Dim tDraftPool As New c_DraftPool

        ' Nothing in this module sets the flag back to False, so it stays set after this routine
        ' returns.
        glGlobal.Drafting = True

        ' Year is part of the draft.s10 path built on the lines below, so it has to be assigned
        ' first.
        glGlobal.Year = sSeason
        ' Each status text change is followed by Refresh so the new message is drawn before the
        ' next step runs.
        glGlobal.V9Msg.Text = "Loading Season"
        glGlobal.V9Msg.Refresh()
        LoadSaveSeason(True, False)
        ' The existence check is taken before LSBinary, so it records whether a draft file was
        ' there on entry. GetSeasons runs only when it was not.
        Dim bGetSeasons As Boolean = Not IO.File.Exists(glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\draft.s10")
        LSBinary(glDraft, glUserPath & fSeasonDir() & "\" & glGlobal.Year & "\draft.s10", False)
        If bGetSeasons Then GetSeasons()

        With tDraftPool

            ' With an empty pool name, the lists loaded with the season are used as they are.
            ' Otherwise they are replaced wholesale by the pool file's contents.
            If sPool <> "" Then
                glGlobal.V9Msg.Text = "Loading Pool Players"
                glGlobal.V9Msg.Refresh()
                Dim sPoolPath As String = glUserPath & "DraftPool"
                ' The College option switches the folder name, so "DraftPool" becomes
                ' "DraftPool_C" before the pool name and the .spp extension are appended.
                If glUserOpt.College = True Then sPoolPath = sPoolPath & "_C"
                LSBinary(tDraftPool, sPoolPath & "\" & sPool & ".spp", True)
                ' a pool exists

                glPlayersDB.Clear()
                ' Clear also removes the placeholder at index 0, so a blank record is re-added
                ' first. That way pool players land at index 1 and up, where every loop over these
                ' lists begins.
                glPlayersDB.Add(New c_PlayersDB)
                glDefDB.Clear()
                glDefDB.Add(New c_PlayersDefDB)

                ' The pool lists are zero-based and copied in order, so pool entry r ends up at
                ' index r + 1 in the global list.
                For r As Integer = 0 To tDraftPool.Players.Count - 1
                    glPlayersDB.Add(tDraftPool.Players(r))
                Next
                For r As Integer = 0 To tDraftPool.Def.Count - 1
                    glDefDB.Add(tDraftPool.Def(r))
                Next

            End If
        End With

        glGlobal.V9Msg.Text = "Combining Players"
        glGlobal.V9Msg.Refresh()
        ' CombineINOUT only marks absorbed duplicates with Team = -1. The two loops below do the
        ' actual removal.
        CombineINOUT()

        Dim i As Integer

        ' After each RemoveAt the scan restarts from index 1, because removal shifts the later
        ' entries down and would throw off the For counter. The loop ends only when a full pass
        ' finds no Team = -1, and index 0 is never examined.
        Dim bDone As Boolean = True
        Do
            bDone = True
            For i = 1 To glPlayersDB.Count - 1
                If glPlayersDB(i).Team = -1 Then
                    glPlayersDB.RemoveAt(i)
                    bDone = False
                    Exit For
                End If
            Next
        Loop While bDone = False
        ' Same restart-after-removal purge, applied to the defensive list.
        Do
            bDone = True
            For i = 1 To glDefDB.Count - 1
                If glDefDB(i).Team = -1 Then
                    glDefDB.RemoveAt(i)
                    bDone = False
                    Exit For
                End If
            Next
        Loop While bDone = False


        ' Old cross-links are cleared before the matching below rebuilds them. Slots 0 to 70 of
        ' RealStatsS are copied into RealStatsT for every defensive record; the skill loop that
        ' follows does the same.
        For i = 1 To glDefDB.Count - 1
            glDefDB(i).CrossSkill = 0
            For k = 0 To 70
                glDefDB(i).RealStatsT(k) = glDefDB(i).RealStatsS(k)
            Next
        Next
        For i = 1 To glPlayersDB.Count - 1
            glPlayersDB(i).CrossDef = 0
            For k = 0 To 70
                glPlayersDB(i).RealStatsT(k) = glPlayersDB(i).RealStatsS(k)
            Next
        Next

        Dim iWHCnt As Integer = 0

        ' Pool records are linked by an exact, case-sensitive match on cName, sName and DraftYear,
        ' unlike the lower-cased comparison in CombineINOUT. Exit For stops at the first matching
        ' skill record. If two defensive records match the same skill record, its CrossDef ends up
        ' holding the later defensive index.
        If sPool <> "" Then

            For i = 1 To glDefDB.Count - 1
                For p = 1 To glPlayersDB.Count - 1
                    If glDefDB(i).cName = glPlayersDB(p).cName Then
                        If glDefDB(i).sName = glPlayersDB(p).sName Then
                            If glDefDB(i).DraftYear = glPlayersDB(p).DraftYear Then
                                glPlayersDB(p).CrossDef = i
                                glDefDB(i).CrossSkill = p
                                Exit For
                            End If
                        End If
                    End If
                Next
            Next


        Else
            ' Without a pool, records are linked by UID plus DraftYear. The same first-match rule
            ' applies, with Exit For on the first skill record found.
            For i = 1 To glDefDB.Count - 1
                For p = 1 To glPlayersDB.Count - 1
                    If glDefDB(i).UID = glPlayersDB(p).UID Then
                        If glDefDB(i).DraftYear = glPlayersDB(p).DraftYear Then
                            glPlayersDB(p).CrossDef = i
                            glDefDB(i).CrossSkill = p
                            Exit For
                        End If
                    End If
                Next
            Next
        End If

        ' UIDs are zeroed only after linking, because the season branch above depends on them.
        ' From here on, only CrossDef and CrossSkill connect the two lists.
        For i = 1 To glDefDB.Count - 1
            glDefDB(i).UID = 0
        Next
        For p = 1 To glPlayersDB.Count - 1
            glPlayersDB(p).UID = 0
        Next

        ' FuturePV runs while the merged and linked lists are in place and before
        ' ClearDraftForStart resets the season.
        If FYPV Then
            glGlobal.V9Msg.Text = "SettingFuturePV"
            glGlobal.V9Msg.Refresh()
            FuturePV(False)
        End If

        glGlobal.V9Msg.Text = "Clearing Draft Down"
        glGlobal.V9Msg.Refresh()


        ClearDraftForStart(Supplemental, FYPV)

    End Sub
    ''' <summary>
    ''' ResetSeason runs first. Then glDraft is replaced by a new c_Draft, so any draft state read
    ''' earlier from draft.s10 no longer sits in glDraft. The two flags are copied onto the new
    ''' object.
    ''' </summary>
    Public Sub ClearDraftForStart(ByVal Supplemental As Boolean, ByVal FYPV As Boolean)


        ResetSeason(False, False, False, False, False)

        glDraft = New c_Draft
        glDraft.Supplemental = Supplemental
        glDraft.FYPV = FYPV

        ' glTeamDB also holds the placeholder at index 0, so a Count of 2 means one real team and
        ' sets SingleTeam.
        If glTeamDB.Count - 1 = 1 Then glDraft.SingleTeam = True

        ' The lists are emptied so the loop below leaves exactly one entry per glTeamDB index.
        glDraft.Order.Clear()
        glDraft.StoreOrder.Clear()
        glDraft.Teams.Clear()

        ' The loop starts at 0, so Order, StoreOrder and Teams line up index-for-index with
        ' glTeamDB. With 13 glTeamDB entries, each list gets 13 slots. SetSupplementalAI relies on
        ' this when it reads Teams(i) for team i.
        For i As Integer = 0 To glTeamDB.Count - 1
            glDraft.Order.Add(0)

            glDraft.StoreOrder.Add(0)
            glDraft.Teams.Add(New c_DraftAI)

        Next

        ' Going to have to reset all players stats based on the current year

        For i As Integer = 1 To glPlayersDB.Count - 1
            ' Each live attempt or rate figure is overwritten by its Base counterpart, so any
            ' change made to the live value after loading is dropped here. Base values are the
            ' ones CombineINOUT summed.
            With glPlayersDB(i)
                .QB.ATTS = .QB.BaseATT
                .RB.RPGAdd = .RB.BaseRPGAdd
                .RB.RPG = .RB.BaseRPG
                .Rec.CPG = .Rec.BaseCPG
                .Rec.CPGAdd = .Rec.BaseCPGAdd
                .K.FG_Att = .K.BaseFG_Att
                .K.KO_Att = .K.BaseKO_Att
                .K.XP_Att = .K.BaseXP_Att
                .P.P_Att = .P.BaseP_Att
                .KR.KR_Att = .KR.BaseKR_Att
                .PR.PR_Att = .PR.BasePR_Att
            End With
        Next

        ' The defensive key is cleared before ShowDraftOptions, so the options screen opens on the
        ' fully reset state.
        ClearDefensiveKey(False, 0, False)
        ShowDraftOptions()


    End Sub

    ''' <summary>
    ''' Only skill records with a nonzero GIn or GOut start a merge. For each such record, the
    ''' injury figure is recomputed, every other record with the same lower-cased cName, sName and
    ''' DraftYear is folded in by usage-weighted averages, and the partner is marked Team = -1. Each
    ''' merge scans the whole list, so the work grows with the square of the player count.
    ''' </summary>
    Public Sub CombineINOUT()
        For i As Integer = 1 To glPlayersDB.Count - 1
            With glPlayersDB(i)

                If .GOut > 0 Or .GIn > 0 Then

                    ' Worked cases with Games 16. GIn 5, GOut 0, InjRat 6: gin drops to 4, and 6 -
                    ' 4 gives 2. GOut 10, GIn 0, InjRat 8: 8 - (16 - 10) gives 2. GIn 5, GOut 10,
                    ' InjRat 10: 10 - (16 - (10 - 4)) gives 0.
                    Dim gin As Integer = .GIn
                    Dim gout As Integer = .GOut
                    Dim iSwitchInjRat As Integer = .InjRat
                    ' GIn is reduced by one before any of the three subtraction cases uses it.
                    If gin > 0 Then gin -= 1
                    Dim gdo As Integer = .Games
                    If gout > 0 And gin = 0 Then iSwitchInjRat -= (gdo - gout)
                    If gin > 0 And gout = 0 Then iSwitchInjRat -= (gin)
                    If gin > 0 And gout > 0 Then iSwitchInjRat -= (gdo - (gout - gin))

                    ' InjRat is cleared and then given only a positive remainder, so it never goes
                    ' below zero here.
                    .InjRat = 0
                    If iSwitchInjRat > 0 Then .InjRat += iSwitchInjRat


                    ' Each partner is also scanned against later records. A third copy with the
                    ' same name and year is folded into the same surviving record.
                    For k As Integer = 1 To glPlayersDB.Count - 1
                        If i <> k Then


                            If LCase(.cName) = LCase(glPlayersDB(k).cName) Then
                                If LCase(.sName) = LCase(glPlayersDB(k).sName) Then
                                    If .DraftYear = glPlayersDB(k).DraftYear Then
                                        ' The partner goes through the same injury formula, and
                                        ' any positive remainder is added to this record. A merged
                                        ' record therefore carries the sum of both positive
                                        ' remainders, unless a position block below zeroes InjRat.
                                        gin = glPlayersDB(k).GIn
                                        gout = glPlayersDB(k).GOut
                                        iSwitchInjRat = glPlayersDB(k).InjRat
                                        If gin > 0 Then gin -= 1
                                        gdo = glPlayersDB(k).Games
                                        If gout > 0 And gin = 0 Then iSwitchInjRat -= (gdo - gout)
                                        If gin > 0 And gout = 0 Then iSwitchInjRat -= (gin)
                                        If gin > 0 And gout > 0 Then iSwitchInjRat -= (gdo - (gout - gin))
                                        If iSwitchInjRat > 0 Then .InjRat += iSwitchInjRat
                                        ' Zeroing the partner's GIn and GOut stops it from
                                        ' starting a second merge when the outer loop reaches it.
                                        ' Team = -1 queues it for the purge in SetupDraft.
                                        glPlayersDB(k).GIn = 0
                                        glPlayersDB(k).GOut = 0
                                        glPlayersDB(k).Team = -1

                                        ' Rule used for every PV field: when both values are
                                        ' positive, they are averaged and CInt applies banker's
                                        ' rounding, so 7 and 8 give 8 while 6 and 7 give 6. When
                                        ' only the partner's is positive, it is taken. Otherwise
                                        ' this record's value stays.
                                        If .QB.PV > 0 And glPlayersDB(k).QB.PV > 0 Then
                                            .QB.PV = CInt((.QB.PV + glPlayersDB(k).QB.PV) / 2)
                                        ElseIf glPlayersDB(k).QB.PV > 0 Then
                                            .QB.PV = glPlayersDB(k).QB.PV
                                        End If
                                        If .RB.PV > 0 And glPlayersDB(k).RB.PV > 0 Then
                                            .RB.PV = CInt((.RB.PV + glPlayersDB(k).RB.PV) / 2)
                                        ElseIf glPlayersDB(k).RB.PV > 0 Then
                                            .RB.PV = glPlayersDB(k).RB.PV
                                        End If
                                        If .Rec.PV > 0 And glPlayersDB(k).Rec.PV > 0 Then
                                            .Rec.PV = CInt((.Rec.PV + glPlayersDB(k).Rec.PV) / 2)
                                        ElseIf glPlayersDB(k).Rec.PV > 0 Then
                                            .Rec.PV = glPlayersDB(k).Rec.PV
                                        End If
                                        If .K.PV > 0 And glPlayersDB(k).K.PV > 0 Then
                                            .K.PV = CInt((.K.PV + glPlayersDB(k).K.PV) / 2)
                                        ElseIf glPlayersDB(k).K.PV > 0 Then
                                            .K.PV = glPlayersDB(k).K.PV
                                        End If
                                        If .P.PV > 0 And glPlayersDB(k).P.PV > 0 Then
                                            .P.PV = CInt((.P.PV + glPlayersDB(k).P.PV) / 2)
                                        ElseIf glPlayersDB(k).P.PV > 0 Then
                                            .P.PV = glPlayersDB(k).P.PV
                                        End If
                                        If .KR.PV > 0 And glPlayersDB(k).KR.PV > 0 Then
                                            .KR.PV = CInt((.KR.PV + glPlayersDB(k).KR.PV) / 2)
                                        ElseIf glPlayersDB(k).KR.PV > 0 Then
                                            .KR.PV = glPlayersDB(k).KR.PV
                                        End If
                                        If .PR.PV > 0 And glPlayersDB(k).PR.PV > 0 Then
                                            .PR.PV = CInt((.PR.PV + glPlayersDB(k).PR.PV) / 2)
                                        ElseIf glPlayersDB(k).PR.PV > 0 Then
                                            .PR.PV = glPlayersDB(k).PR.PV
                                        End If
                                        If .PV > 0 And glPlayersDB(k).PV > 0 Then
                                            .PV = CInt((.PV + glPlayersDB(k).PV) / 2)
                                        ElseIf glPlayersDB(k).PV > 0 Then
                                            .PV = glPlayersDB(k).PV
                                        End If


                                        Dim qbATTS As Single
                                        Dim rb1RPG As Single
                                        Dim rb2RPG As Single
                                        Dim rbTotalRPG As Single
                                        Dim rec1cpg As Single
                                        Dim rec2cpg As Single
                                        Dim rectotalcpg As Single

                                        ' The combined attempt total is the divisor for every
                                        ' weighted average in this block. Checking that it is
                                        ' positive keeps those divisions away from zero.
                                        qbATTS = .QB.ATTS + glPlayersDB(k).QB.ATTS

                                        If .QB.IsQB = True Or glPlayersDB(k).QB.IsQB = True Then
                                            If qbATTS > 0 Then
                                                qbATTS = .QB.ATTS + glPlayersDB(k).QB.ATTS
                                                ' Rush weight: (RPG*16 - RPGAdd*8)/100, or RPG/100
                                                ' when RPGS is 1. For example, RPG 10 with RPGAdd 1
                                                ' gives (160 - 8)/100 = 1.52, while RPG 10 with RPGS
                                                ' 1 gives 0.10.
                                                rb1RPG = (.RB.RPG * 16 - .RB.RPGAdd * 8) / 100
                                                If .RB.RPGS = 1 Then rb1RPG = .RB.RPG / 100
                                                rb2RPG = (glPlayersDB(k).RB.RPG * 16 - glPlayersDB(k).RB.RPGAdd * 8) / 100
                                                If glPlayersDB(k).RB.RPGS = 1 Then rb2RPG = glPlayersDB(k).RB.RPG / 100
                                                rbTotalRPG = rb2RPG + rb1RPG
                                                ' Attempt-weighted mean rounded to one decimal. A
                                                ' BaseHUR of 5.0 over 300 attempts and 3.0 over 100
                                                ' gives (1500 + 300)/400 = 4.5.
                                                .QB.BaseHUR = Math.Round((.QB.BaseHUR * .QB.ATTS + glPlayersDB(k).QB.BaseHUR * glPlayersDB(k).QB.ATTS) / qbATTS, 1)
                                                .QB.Intercept = Math.Round((.QB.Intercept * .QB.ATTS + glPlayersDB(k).QB.Intercept * glPlayersDB(k).QB.ATTS) / qbATTS, 1)
                                                .QB.PC(1) = Math.Round((.QB.PC(1) * .QB.ATTS + glPlayersDB(k).QB.PC(1) * glPlayersDB(k).QB.ATTS) / qbATTS, 1)
                                                .QB.PC(2) = Math.Round((.QB.PC(2) * .QB.ATTS + glPlayersDB(k).QB.PC(2) * glPlayersDB(k).QB.ATTS) / qbATTS, 1)
                                                .QB.PC(3) = Math.Round((.QB.PC(3) * .QB.ATTS + glPlayersDB(k).QB.PC(3) * glPlayersDB(k).QB.ATTS) / qbATTS, 1)
                                                .QB.PC(4) = Math.Round((.QB.PC(4) * .QB.ATTS + glPlayersDB(k).QB.PC(4) * glPlayersDB(k).QB.ATTS) / qbATTS, 1)
                                                .QB.PC(5) = Math.Round((.QB.PC(5) * .QB.ATTS + glPlayersDB(k).QB.PC(5) * glPlayersDB(k).QB.ATTS) / qbATTS, 1)
                                                ' SCR is rounded to one decimal and then CInt makes
                                                ' it whole. Sack, Sneak and RZP are rounded straight
                                                ' to zero decimals.
                                                .QB.SCR = CInt(Math.Round((.QB.SCR * .QB.ATTS + glPlayersDB(k).QB.SCR * glPlayersDB(k).QB.ATTS) / qbATTS, 1))
                                                .QB.Sack = Math.Round((.QB.Sack * .QB.ATTS + glPlayersDB(k).QB.Sack * glPlayersDB(k).QB.ATTS) / qbATTS, 0)
                                                .QBRB.Sneak = CInt(Math.Round((.QBRB.Sneak * .QB.ATTS + glPlayersDB(k).QBRB.Sneak * glPlayersDB(k).QB.ATTS) / qbATTS, 0))
                                                .QB.RZP = Math.Round((.QB.RZP * .QB.ATTS + glPlayersDB(k).QB.RZP * glPlayersDB(k).QB.ATTS) / qbATTS, 0)
                                                ' Runs is weighted by the two rush weights rather
                                                ' than by passing attempts, and is skipped when
                                                ' neither record has a positive rush weight.
                                                If rbTotalRPG > 0 Then

                                                    .QBRB.Runs = Math.Round((.QBRB.Runs * rb1RPG + glPlayersDB(k).QBRB.Runs * rb2RPG) / rbTotalRPG, 0)
                                                End If


                                                ' Attempts become the sum. This branch then zeroes
                                                ' GIn, GOut and InjRat, so a record that passes
                                                ' through it ends with InjRat 0, whatever the injury
                                                ' step above produced.
                                                .QB.ATTS = CInt(qbATTS)
                                                .GIn = 0
                                                .GOut = 0
                                                .InjRat = 0
                                                glPlayersDB(k).Team = -1
                                            End If
                                        End If


                                        ' Runs when either record has an RB.Pos above zero. Fumble
                                        ' and the three BaseRat values are weighted by the rush
                                        ' weights, computed the same way as in the block above.
                                        If .RB.Pos > 0 Or glPlayersDB(k).RB.Pos > 0 Then
                                            rb1RPG = (.RB.RPG * 16 - .RB.RPGAdd * 8) / 100
                                            If .RB.RPGS = 1 Then rb1RPG = .RB.RPG / 100
                                            rb2RPG = (glPlayersDB(k).RB.RPG * 16 - glPlayersDB(k).RB.RPGAdd * 8) / 100
                                            If glPlayersDB(k).RB.RPGS = 1 Then rb2RPG = glPlayersDB(k).RB.RPG / 100
                                            rbTotalRPG = rb2RPG + rb1RPG
                                            rectotalcpg = rec2cpg + rec1cpg
                                            If rbTotalRPG > 0 Then

                                                .RB.Fumble = CInt(Math.Round((.RB.Fumble * rb1RPG + glPlayersDB(k).RB.Fumble * rb2RPG) / rbTotalRPG, 0))
                                                ' LGR and LGRD are taken as a pair from whichever
                                                ' record has the larger LGR, so they never come from
                                                ' different records.
                                                If glPlayersDB(k).RB.LGR > .RB.LGR Then
                                                    .RB.LGR = glPlayersDB(k).RB.LGR
                                                    .RB.LGRD = glPlayersDB(k).RB.LGRD
                                                End If
                                                .RB.BaseRat = Math.Round((.RB.BaseRat * rb1RPG + glPlayersDB(k).RB.BaseRat * rb2RPG) / rbTotalRPG, 0)
                                                .RB.BaseRatI = Math.Round((.RB.BaseRatI * rb1RPG + glPlayersDB(k).RB.BaseRatI * rb2RPG) / rbTotalRPG, 0)
                                                .RB.BaseRatO = Math.Round((.RB.BaseRatO * rb1RPG + glPlayersDB(k).RB.BaseRatO * rb2RPG) / rbTotalRPG, 0)
                                                ' A positive RatA on the partner replaces this
                                                ' record's value, while RatTD keeps the smaller of
                                                ' the two values.
                                                If glPlayersDB(k).RB.RatA > 0 Then .RB.RatA = glPlayersDB(k).RB.RatA
                                                If glPlayersDB(k).RB.RatTD < .RB.RatTD Then .RB.RatTD = glPlayersDB(k).RB.RatTD
                                            End If
                                            ' The summed weight is converted back to a whole RPG.
                                            ' For example, 1.52 + 0.80 = 2.32, and 2.32/16*100 =
                                            ' 14.5. Math.Round rounds half to even and gives 14,
                                            ' which the table below maps to WH 2. RPGAdd and RPGS
                                            ' are reset because the new RPG is a plain value.
                                            .RB.RPG = CInt(Math.Round(rbTotalRPG / 16 * 100, 0))
                                            .RB.RPGAdd = 0
                                            .RB.RPGS = 0
                                            ' WH bands: RPG 0 to 2 gives 4, 3 to 8 gives 3, 9 to
                                            ' 14 gives 2, and anything above 14 gives 1.
                                            Select Case .RB.RPG
                                                Case 0 To 2
                                                    .RB.WH = 4
                                                Case 3 To 8
                                                    .RB.WH = 3
                                                Case 9 To 14
                                                    .RB.WH = 2
                                                Case Else
                                                    .RB.WH = 1
                                            End Select

                                            .InjRat = 0

                                            glPlayersDB(k).Team = -1
                                        End If


                                        ' Catch weights use the same formula as rush weights, with
                                        ' CPG, CPGAdd and CPGS. EARFreq is summed, EARRat keeps
                                        ' the smaller value, and the rates are weighted by catch
                                        ' weight.
                                        If .Rec.Pos > 0 Or glPlayersDB(k).Rec.Pos > 0 Then
                                            rec1cpg = (.Rec.CPG * 16 - .Rec.CPGAdd * 8) / 100
                                            If .Rec.CPGS = 1 Then rec1cpg = .Rec.CPG / 100
                                            rec2cpg = (glPlayersDB(k).Rec.CPG * 16 - glPlayersDB(k).Rec.CPGAdd * 8) / 100
                                            If glPlayersDB(k).Rec.CPGS = 1 Then rec2cpg = glPlayersDB(k).Rec.CPG / 100
                                            rectotalcpg = rec2cpg + rec1cpg
                                            .Rec.EARFreq = .Rec.EARFreq + (glPlayersDB(k).Rec.EARFreq)
                                            If glPlayersDB(k).Rec.EARRat < .Rec.EARRat Then .Rec.EARRat = glPlayersDB(k).Rec.EARRat
                                            If rectotalcpg > 0 Then
                                                .Rec.PCRL = Math.Round((.Rec.PCRL * rec1cpg + glPlayersDB(k).Rec.PCRL * rec2cpg) / rectotalcpg, 0)
                                                .Rec.PCRS = Math.Round((.Rec.PCRS * rec1cpg + glPlayersDB(k).Rec.PCRS * rec2cpg) / rectotalcpg, 0)
                                                If glPlayersDB(k).Rec.LGR > .Rec.LGR Then .Rec.LGR = glPlayersDB(k).Rec.LGR
                                                If glPlayersDB(k).Rec.YDSPM > .Rec.YDSPM Then .Rec.YDSPM = glPlayersDB(k).Rec.YDSPM
                                                If glPlayersDB(k).Rec.Yds(1) > .Rec.Yds(1) Then
                                                    .Rec.Yds(1) = glPlayersDB(k).Rec.Yds(1)
                                                    .Rec.Yds(0) = glPlayersDB(k).Rec.Yds(0)
                                                End If
                                                ' The red-zone pair is taken from whichever record
                                                ' has the larger RZRat + RZPlus, and its two parts
                                                ' are always copied together.
                                                If glPlayersDB(k).Rec.RZRat + glPlayersDB(k).Rec.RZPlus > .Rec.RZRat + .Rec.RZPlus Then
                                                    .Rec.RZRat = glPlayersDB(k).Rec.RZRat
                                                    .Rec.RZPlus = glPlayersDB(k).Rec.RZPlus

                                                End If

                                            End If

                                            ' The combined catch weight is turned back into CPG
                                            ' units. With CPG 5 plus CPGAdd 1 (weight 0.72) and
                                            ' CPG 3 (weight 0.48), the total is 1.2 and newcpg
                                            ' comes to 7.5.
                                            Dim newcpg As Single = (rectotalcpg * 100) / 16


                                            ' adjust cpgadd

                                            .Rec.CPGS = 0
                                            ' Below 0.5 the value is stored as newcpg*16 with CPGS
                                            ' set to 1. Otherwise CPG is rounded up with CPGAdd 1
                                            ' at a fraction of .5 or more. So 7.5 becomes CPG 8
                                            ' with CPGAdd 1, which re-derives to (128 - 8)/100 =
                                            ' 1.2.
                                            If newcpg < 0.5 Then
                                                .Rec.CPG = (newcpg * 16)
                                                .Rec.CPGS = 1
                                            Else
                                                .Rec.CPG = Int(newcpg)
                                                newcpg = newcpg - Int(newcpg)
                                                .Rec.CPGAdd = 0
                                                If newcpg >= 0.5 Then
                                                    .Rec.CPG += 1
                                                    .Rec.CPGAdd = 1
                                                End If
                                            End If

                                            ' PRR bands: CPG 5 or more gives 1, 3 to 4 gives 2, 2
                                            ' gives 3, and anything else gives 4.
                                            Select Case .Rec.CPG
                                                Case Is >= 5
                                                    .Rec.PRR = 1
                                                Case 3 To 4
                                                    .Rec.PRR = 2
                                                Case 2
                                                    .Rec.PRR = 3
                                                Case Else
                                                    .Rec.PRR = 4
                                            End Select


                                            .GIn = 0
                                            .GOut = 0
                                            .InjRat = 0
                                            glPlayersDB(k).Team = -1
                                        End If


                                        ' Field-goal, extra-point and kickoff rates are each
                                        ' weighted by their own base attempt count. Each base
                                        ' count is then summed, and the live count is set equal to
                                        ' it. For example, R30 of 80 over 30 attempts and 70 over
                                        ' 10 gives 3100/40 = 77.5, which rounds to 78.
                                        If (.K.BaseFG_Att + .K.BaseKO_Att + .K.BaseXP_Att > 0) Or (glPlayersDB(k).K.BaseFG_Att + glPlayersDB(k).K.BaseKO_Att + glPlayersDB(k).K.BaseXP_Att) Then
                                            qbATTS = .K.BaseFG_Att + glPlayersDB(k).K.BaseFG_Att
                                            If qbATTS > 0 Then
                                                .K.R30 = CInt(Math.Round((.K.R30 * .K.BaseFG_Att + glPlayersDB(k).K.R30 * glPlayersDB(k).K.BaseFG_Att) / qbATTS, 0))
                                                .K.BaseFG_Att += glPlayersDB(k).K.BaseFG_Att
                                                .K.FG_Att = .K.BaseFG_Att
                                            End If
                                            qbATTS = .K.BaseXP_Att + glPlayersDB(k).K.BaseXP_Att
                                            If qbATTS > 0 Then
                                                .K.XP = CInt(Math.Round((.K.XP * .K.BaseXP_Att + glPlayersDB(k).K.XP * glPlayersDB(k).K.BaseXP_Att) / qbATTS, 0))
                                                .K.BaseXP_Att += glPlayersDB(k).K.BaseXP_Att
                                                .K.XP_Att = .K.BaseXP_Att
                                            End If
                                            qbATTS = .K.BaseKO_Att + glPlayersDB(k).K.BaseKO_Att
                                            If qbATTS > 0 Then
                                                .K.KOR = CInt(Math.Round((.K.KOR * .K.BaseKO_Att + glPlayersDB(k).K.KOR * glPlayersDB(k).K.BaseKO_Att) / qbATTS, 0))
                                                .K.TB = CInt(Math.Round((.K.TB * .K.BaseKO_Att + glPlayersDB(k).K.TB * glPlayersDB(k).K.BaseKO_Att) / qbATTS, 0))
                                                .K.BaseKO_Att += glPlayersDB(k).K.BaseKO_Att
                                                .K.KO_Att = .K.BaseKO_Att
                                            End If
                                            ' LNG keeps the larger of the two values.
                                            If glPlayersDB(k).K.LNG > .K.LNG Then .K.LNG = glPlayersDB(k).K.LNG
                                            .GIn = 0
                                            .GOut = 0
                                            .InjRat = 0
                                            glPlayersDB(k).Team = -1
                                        End If

                                        ' Rating and FakeRat are weighted by base attempts. Blk
                                        ' takes the partner's value only when that value is
                                        ' positive and smaller, FakeFreq is summed, and both
                                        ' attempt counts become the combined total.
                                        If .P.BaseP_Att > 0 Or glPlayersDB(k).P.BaseP_Att > 0 Then
                                            rec1cpg = .P.BaseP_Att
                                            rec2cpg = glPlayersDB(k).P.BaseP_Att
                                            rectotalcpg = rec2cpg + rec1cpg
                                            If rectotalcpg > 0 Then
                                                .P.Rating = CInt(Math.Round((.P.Rating * rec1cpg + glPlayersDB(k).P.Rating * rec2cpg) / rectotalcpg, 0))
                                                If glPlayersDB(k).P.Blk > 0 Then
                                                    If glPlayersDB(k).P.Blk < .P.Blk Then
                                                        .P.Blk = glPlayersDB(k).P.Blk
                                                    End If
                                                End If
                                                .P.FakeRat = CInt(Math.Round((.P.FakeRat * rec1cpg + glPlayersDB(k).P.FakeRat * rec2cpg) / rectotalcpg, 0))
                                            End If
                                            If glPlayersDB(k).P.LG > .P.LG Then .P.LG = glPlayersDB(k).P.LG
                                            .P.FakeFreq = .P.FakeFreq + glPlayersDB(k).P.FakeFreq
                                            .P.BaseP_Att = CInt(rectotalcpg)
                                            .P.P_Att = CInt(rectotalcpg)
                                            .GIn = 0
                                            .GOut = 0
                                            .InjRat = 0
                                            glPlayersDB(k).Team = -1
                                        End If

                                        ' Rat, fc and TD are weighted by base attempts. LGR and
                                        ' LGRD move together from the record with the larger LGR,
                                        ' and both attempt fields become the sum.
                                        If .PR.BasePR_Att > 0 Or glPlayersDB(k).PR.BasePR_Att > 0 Then
                                            rec1cpg = .PR.BasePR_Att
                                            rec2cpg = glPlayersDB(k).PR.BasePR_Att
                                            rectotalcpg = rec2cpg + rec1cpg
                                            If rectotalcpg > 0 Then
                                                .PR.Rat = CInt(Math.Round((.PR.Rat * rec1cpg + glPlayersDB(k).PR.Rat * rec2cpg) / rectotalcpg, 0))
                                                .PR.fc = CInt(Math.Round((.PR.fc * rec1cpg + glPlayersDB(k).PR.fc * rec2cpg) / rectotalcpg, 0))
                                                .PR.TD = CInt(Math.Round((.PR.TD * rec1cpg + glPlayersDB(k).PR.TD * rec2cpg) / rectotalcpg, 0))
                                            End If

                                            If glPlayersDB(k).PR.LGR > .PR.LGR Then
                                                .PR.LGR = glPlayersDB(k).PR.LGR
                                                .PR.LGRD = glPlayersDB(k).PR.LGRD
                                            End If
                                            .PR.PR_Att = CInt(rectotalcpg)
                                            .PR.BasePR_Att = CInt(rectotalcpg)
                                            .GIn = 0
                                            .GOut = 0
                                            .InjRat = 0
                                            glPlayersDB(k).Team = -1
                                        End If

                                        ' Same weighting scheme as the block above, for the KR
                                        ' figures. Unlike the other position blocks, this one
                                        ' leaves InjRat as it was.
                                        If .KR.BaseKR_Att > 0 Or glPlayersDB(k).KR.BaseKR_Att > 0 Then
                                            rec1cpg = .KR.BaseKR_Att
                                            rec2cpg = glPlayersDB(k).KR.BaseKR_Att
                                            rectotalcpg = rec2cpg + rec1cpg
                                            If rectotalcpg > 0 Then
                                                .KR.Rat = CInt(Math.Round((.KR.Rat * rec1cpg + glPlayersDB(k).KR.Rat * rec2cpg) / rectotalcpg, 0))
                                                .KR.TD = CInt(Math.Round((.KR.TD * rec1cpg + glPlayersDB(k).KR.TD * rec2cpg) / rectotalcpg, 0))
                                            End If
                                            If glPlayersDB(k).KR.LGR > .KR.LGR Then
                                                .KR.LGR = glPlayersDB(k).KR.LGR
                                                .KR.LGRD = glPlayersDB(k).KR.LGRD
                                            End If
                                            .KR.BaseKR_Att = CInt(rectotalcpg)
                                            .KR.KR_Att = CInt(rectotalcpg)
                                            .GIn = 0
                                            .GOut = 0
                                            glPlayersDB(k).Team = -1
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
                ' This sits outside the GOut/GIn test, so every skill record ends the loop with
                ' GIn and GOut at zero.
                .GIn = 0
                .GOut = 0
            End With
        Next

        ' Combine Defensive Players

        For i As Integer = 1 To glDefDB.Count - 1
            ' Defensive records use the same injury arithmetic, but the partner's InjRat is read
            ' before its GIn and GOut are adjusted, and the merge never zeroes InjRat.
            With glDefDB(i)
                If .GOut > 0 Or .GIn > 0 Then

                    Dim gin As Integer = .GIn
                    Dim gout As Integer = .GOut
                    Dim iSwitchInjRat As Integer = .InjRat
                    If gin > 0 Then gin -= 1
                    Dim gdo As Integer = .Games
                    If gout > 0 And gin = 0 Then iSwitchInjRat -= (gdo - gout)
                    If gin > 0 And gout = 0 Then iSwitchInjRat -= (gin)
                    If gin > 0 And gout > 0 Then iSwitchInjRat -= (gdo - (gout - gin))

                    .InjRat = 0
                    If iSwitchInjRat > 0 Then .InjRat += iSwitchInjRat

                    For k As Integer = 1 To glDefDB.Count - 1
                        If i <> k Then
                            If LCase(.cName) = LCase(glDefDB(k).cName) Then
                                If LCase(.sName) = LCase(glDefDB(k).sName) Then
                                    If .DraftYear = glDefDB(k).DraftYear Then

                                        iSwitchInjRat = glDefDB(k).InjRat
                                        gin = glDefDB(k).GIn
                                        gout = glDefDB(k).GOut
                                        If gin > 0 Then gin -= 1
                                        gdo = glDefDB(k).Games
                                        If gout > 0 And gin = 0 Then iSwitchInjRat -= (gdo - gout)
                                        If gin > 0 And gout = 0 Then iSwitchInjRat -= (gin)
                                        If gin > 0 And gout > 0 Then iSwitchInjRat -= (gdo - (gout - gin))

                                        If iSwitchInjRat > 0 Then .InjRat += iSwitchInjRat

                                        glDefDB(k).GIn = 0
                                        glDefDB(k).GOut = 0
                                        ' Weights are 16 minus InjRat, and this record's InjRat
                                        ' already includes the partner's remainder added just
                                        ' above. With InjRat 2 and a partner at 6, the weights are
                                        ' 14 and 10. An IntDef of 50 and 74 then gives (700 +
                                        ' 740)/24 = 60.
                                        Dim rb1rpg As Single = 16 - .InjRat
                                        Dim rb2rpg As Single = 16 - glDefDB(k).InjRat


                                        Dim rbtotalrpg As Single = rb2rpg + rb1rpg

                                        ' The PV, PVD and PVO fields follow the same averaging
                                        ' rule as the skill records: average when both are
                                        ' positive, otherwise take the partner's positive value.
                                        If .PV > 0 And glDefDB(k).PV > 0 Then
                                            .PV = CInt((.PV + glDefDB(k).PV) / 2)
                                        ElseIf glDefDB(k).PV > 0 Then
                                            .PV = glDefDB(k).PV
                                        End If


                                        If .Def.PVD > 0 And glDefDB(k).Def.PVD > 0 Then
                                            .Def.PVD = CInt((.Def.PVD + glDefDB(k).Def.PVD) / 2)
                                        ElseIf glDefDB(k).Def.PVD > 0 Then
                                            .Def.PVD = glDefDB(k).Def.PVD
                                        End If
                                        If .Def.PVO > 0 And glDefDB(k).Def.PVO > 0 Then
                                            .Def.PVO = CInt((.Def.PVO + glDefDB(k).Def.PVO) / 2)
                                        ElseIf glDefDB(k).Def.PVO > 0 Then
                                            .Def.PVO = glDefDB(k).Def.PVO
                                        End If

                                        ' The twelve Def ratings are weighted averages rounded to
                                        ' whole numbers. They are skipped when the two weights do
                                        ' not sum to a positive number.
                                        If rbtotalrpg > 0 Then
                                            .Def.IntDef = CInt(Math.Round((.Def.IntDef * rb1rpg + glDefDB(k).Def.IntDef * rb2rpg) / rbtotalrpg, 0))
                                            .Def.IntNum = CInt(Math.Round((.Def.IntNum * rb1rpg + glDefDB(k).Def.IntNum * rb2rpg) / rbtotalrpg, 0))
                                            .Def.IntRat = CInt(Math.Round((.Def.IntRat * rb1rpg + glDefDB(k).Def.IntRat * rb2rpg) / rbtotalrpg, 0))
                                            .Def.LPCDef = CInt(Math.Round((.Def.LPCDef * rb1rpg + glDefDB(k).Def.LPCDef * rb2rpg) / rbtotalrpg, 0))
                                            .Def.MPCDef = CInt(Math.Round((.Def.MPCDef * rb1rpg + glDefDB(k).Def.MPCDef * rb2rpg) / rbtotalrpg, 0))
                                            .Def.PCDef = CInt(Math.Round((.Def.PCDef * rb1rpg + glDefDB(k).Def.PCDef * rb2rpg) / rbtotalrpg, 0))
                                            .Def.PROff = CInt(Math.Round((.Def.PROff * rb1rpg + glDefDB(k).Def.PROff * rb2rpg) / rbtotalrpg, 0))
                                            .Def.RunOff = CInt(Math.Round((.Def.RunOff * rb1rpg + glDefDB(k).Def.RunOff * rb2rpg) / rbtotalrpg, 0))
                                            .Def.RunDef = CInt(Math.Round((.Def.RunDef * rb1rpg + glDefDB(k).Def.RunDef * rb2rpg) / rbtotalrpg, 0))
                                            .Def.Penalty = CInt(Math.Round((.Def.Penalty * rb1rpg + glDefDB(k).Def.Penalty * rb2rpg) / rbtotalrpg, 0))
                                            .Def.SackDef = CInt(Math.Round((.Def.SackDef * rb1rpg + glDefDB(k).Def.SackDef * rb2rpg) / rbtotalrpg, 0))
                                            .Def.SackNum = CInt(Math.Round((.Def.SackNum * rb1rpg + glDefDB(k).Def.SackNum * rb2rpg) / rbtotalrpg, 0))
                                        End If
                                        ' Star and Starter entries keep the larger value from
                                        ' either record.
                                        If glDefDB(k).Def.Star(0) > .Def.Star(0) Then .Def.Star(0) = glDefDB(k).Def.Star(0)
                                        If glDefDB(k).Def.Star(1) > .Def.Star(1) Then .Def.Star(1) = glDefDB(k).Def.Star(1)
                                        If glDefDB(k).Def.Starter(0) > .Def.Starter(0) Then .Def.Starter(0) = glDefDB(k).Def.Starter(0)
                                        If glDefDB(k).Def.Starter(1) > .Def.Starter(1) Then .Def.Starter(1) = glDefDB(k).Def.Starter(1)

                                        .GIn = 0
                                        .GOut = 0
                                        ' The absorbed defensive record has its GIn and GOut
                                        ' zeroed and is marked Team = -1, just like a skill
                                        ' partner.
                                        glDefDB(k).Team = -1

                                    End If
                                End If
                            End If
                        End If
                    Next
                    .GIn = 0
                    .GOut = 0
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Zeroes the defensive and offensive totals and the win, loss and tie counts for each team
    ''' from index 1 up. Entry 0 is left as it is.
    ''' </summary>
    Public Sub AdjustRatings_League()
        For i As Integer = 1 To glTeamDB.Count - 1
            glTeamDB(i).DefRun = 0
            glTeamDB(i).DefInt = 0
            glTeamDB(i).DefLPC = 0
            glTeamDB(i).DefMPC = 0
            glTeamDB(i).DefPC = 0
            glTeamDB(i).DefRun = 0
            glTeamDB(i).DefSack = 0
            glTeamDB(i).OffRun = 0

            glTeamDB(i).OffPR = 0
            glTeamDB(i).win = 0
            glTeamDB(i).Loss = 0
            glTeamDB(i).Tie = 0
        Next
    End Sub

    ''' <summary>
    ''' For each team i and position slot s, Teams(i).Players(s, c) accumulates values by column:
    ''' column 1 counts players, column 2 sums usage, column 3 counts starters, and column 0 holds
    ''' an extra figure (RPG for slot 1, games less InjRat for slots 5 to 8). Every update uses +=,
    ''' so the counts add onto whatever is already stored. Each team scans the whole player list.
    ''' </summary>
    Public Sub SetSupplementalAI()


        For i As Integer = 1 To glTeamDB.Count - 1


            Dim e As Integer

            For e = 1 To glPlayersDB.Count - 1

                With glPlayersDB(e)
                    If .Team = i Then


                        ' When SelectedStarter is 1, every IsQB player counts as a starter.
                        ' Otherwise the player needs more than QBMin*StarterPct attempts, for
                        ' example more than 100 when the minimum is 200 and the percentage 0.5,
                        ' and an ADV above Starter(1).
                        If .QB.IsQB = True Then
                            glDraft.Teams(i).Players(0, 1) += 1
                            glDraft.Teams(i).Players(0, 2) += .QB.ATTS
                            If glDraft.SelectedStarter = 1 Then
                                glDraft.Teams(i).Players(0, 3) += 1
                            Else
                                If .QB.ATTS > glDraftOpt.QBMin * glDraftOpt.StarterPct Then
                                    If .QB.DVP.ADV > glDraft.Starter(1) Then
                                        glDraft.Teams(i).Players(0, 3) += 1
                                    End If
                                End If
                            End If
                        End If


                        ' Slot 2 always counts the player as a starter, and its usage is
                        ' fGetPVGames(False) less InjRat.
                        If .RB.Pos = 1 Then 'pure fullback 
                            glDraft.Teams(i).Players(2, 1) += 1
                            glDraft.Teams(i).Players(2, 2) += (fGetPVGames(False) - .InjRat)
                            glDraft.Teams(i).Players(2, 3) += 1
                        End If


                        ' Slot 1 adds RPG to column 0 only for plain RPG values (RPGS 0). Its
                        ' starter test looks at DV against Starter(2) and has no SelectedStarter
                        ' override.
                        If .RB.Pos > 1 Then

                            glDraft.Teams(i).Players(1, 1) += 1
                            glDraft.Teams(i).Players(1, 2) += (fGetPVGames(False) - .InjRat)
                            If .RB.RPGS = 0 Then
                                glDraft.Teams(i).Players(1, 0) += .RB.RPG
                            End If
                            If .RB.DVP.DV > glDraft.Starter(2) Then

                                glDraft.Teams(i).Players(1, 3) += 1
                            End If
                        End If

                        ' Rec.Pos 6 goes to slot 3 and Rec.Pos 5 to slot 4. Either one counts as a
                        ' starter when its DV beats the slot's Starter value or when the user
                        ' selected that slot.
                        If .Rec.Pos = 6 Then
                            glDraft.Teams(i).Players(3, 1) += 1
                            glDraft.Teams(i).Players(3, 2) += (fGetPVGames(False) - .InjRat)
                            If .Rec.DVP.DV > glDraft.Starter(3) Or glDraft.SelectedStarter = 3 Then
                                glDraft.Teams(i).Players(3, 3) += 1
                            End If
                        End If

                        If .Rec.Pos = 5 Then
                            glDraft.Teams(i).Players(4, 1) += 1
                            glDraft.Teams(i).Players(4, 2) += (fGetPVGames(False) - .InjRat)
                            If .Rec.DVP.DV > glDraft.Starter(4) Or glDraft.SelectedStarter = 4 Then
                                glDraft.Teams(i).Players(4, 3) += 1
                            End If
                        End If


                        ' For slots 5 to 8, column 2 holds base attempts and column 0 holds games
                        ' less injury. A starter needs attempts above the option minimum times
                        ' StarterPct and an ADV above the slot's Starter value.
                        If .K.BaseFG_Att + .K.BaseKO_Att + .K.BaseXP_Att > 0 Then
                            glDraft.Teams(i).Players(5, 1) += 1
                            glDraft.Teams(i).Players(5, 2) += .K.BaseFG_Att
                            glDraft.Teams(i).Players(5, 0) += (fGetPVGames(False) - .InjRat)
                            If .K.BaseFG_Att > glDraftOpt.KMin * glDraftOpt.StarterPct Then
                                If .K.DVP.ADV > glDraft.Starter(5) Then
                                    glDraft.Teams(i).Players(5, 3) += 1
                                End If
                            End If
                        End If


                        If .P.BaseP_Att > 0 Then
                            glDraft.Teams(i).Players(6, 1) += 1
                            glDraft.Teams(i).Players(6, 2) += .P.BaseP_Att
                            glDraft.Teams(i).Players(6, 0) += (fGetPVGames(False) - .InjRat)
                            If .P.BaseP_Att > glDraftOpt.PMin * glDraftOpt.StarterPct Then
                                If .P.DVP.ADV > glDraft.Starter(6) Then
                                    glDraft.Teams(i).Players(6, 3) += 1
                                End If
                            End If
                        End If

                        If .KR.BaseKR_Att > 0 Then
                            glDraft.Teams(i).Players(7, 1) += 1
                            glDraft.Teams(i).Players(7, 2) += .KR.BaseKR_Att
                            glDraft.Teams(i).Players(7, 0) += (fGetPVGames(False) - .InjRat)
                            If .KR.BaseKR_Att > glDraftOpt.KRMin * glDraftOpt.StarterPct Then
                                If .KR.DVP.ADV > glDraft.Starter(7) Then
                                    glDraft.Teams(i).Players(7, 3) += 1
                                End If
                            End If
                        End If

                        If .PR.BasePR_Att > 0 Then
                            glDraft.Teams(i).Players(8, 1) += 1
                            glDraft.Teams(i).Players(8, 2) += .PR.BasePR_Att
                            glDraft.Teams(i).Players(8, 0) += (fGetPVGames(False) - .InjRat)
                            If .PR.BasePR_Att > glDraftOpt.PRMin * glDraftOpt.StarterPct Then
                                If .PR.DVP.ADV > glDraft.Starter(8) Then
                                    glDraft.Teams(i).Players(8, 3) += 1
                                End If
                            End If
                        End If

                    End If
                End With


            Next

            ' Defense Assignment.

            Dim drpos As Integer
            Dim pvg As Integer = fGetPVGames(False)

            For e = 1 To glDefDB.Count - 1
                If glDefDB(e).Team = i Then


                    ' Offensive positions map to slots: 8 goes to 9, 9 to 11 go to 10, 12 to 14 go
                    ' to 11, and 7 goes to 12.
                    If glDefDB(e).Def.OffPos > 0 Then

                        Select Case glDefDB(e).Def.OffPos
                            Case 8
                                drpos = 9
                            Case 9 To 11
                                drpos = 10
                            Case 12 To 14
                                drpos = 11
                            Case 7
                                drpos = 12
                        End Select

                        glDraft.Teams(i).Players(drpos, 1) += 1
                        glDraft.Teams(i).Players(drpos, 2) += (fGetPVGames(False) - glDefDB(e).InjRat)

                        ' The starter test uses DVPO for the offensive slot, with the same
                        ' SelectedStarter override as the receiver slots.
                        If glDefDB(e).Def.DVPO.DV > glDraft.Starter(drpos) Or glDraft.SelectedStarter = drpos Then
                            glDraft.Teams(i).Players(drpos, 3) += 1
                        End If
                    End If

                    ' Defensive positions map to slots: 15 goes to 15, 16 to 13, 17 to 14, 18 to
                    ' 20 go to 16, 21 to 19, 22 to 24 go to 17, and 25 to 27 go to 18. A record
                    ' with both OffPos and DefPos set is counted in two slots.
                    If glDefDB(e).Def.DefPos > 0 Then

                        Select Case glDefDB(e).Def.DefPos
                            Case 15
                                drpos = 15
                            Case 16
                                drpos = 13
                            Case 17
                                drpos = 14
                            Case 18 To 20
                                drpos = 16
                            Case 21
                                drpos = 19
                            Case 22 To 24
                                drpos = 17
                            Case 25 To 27
                                drpos = 18
                        End Select


                        glDraft.Teams(i).Players(drpos, 1) += 1
                        glDraft.Teams(i).Players(drpos, 2) += (fGetPVGames(False) - glDefDB(e).InjRat)
                        If glDefDB(e).Def.DVPD.DV > glDraft.Starter(drpos) Or glDraft.SelectedStarter = drpos Then
                            glDraft.Teams(i).Players(drpos, 3) += 1
                        End If
                    End If
                End If
            Next

        Next

    End Sub

End Module
