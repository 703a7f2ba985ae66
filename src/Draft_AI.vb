''' <summary>
''' Chooses a draft selection for the team whose turn it is, glDraft.Order(glDraft.Pick), and
''' records it in glDraft.LastPicked and glDraft.SelectedStarter. AIDraftPick walks the positions in
''' a fixed order. For each one it tests the team's counts in glDraft.Teams(iTm).Players(row,
''' column) and scores entries of the matching glDraft.AISort list, so a later position wins only by
''' beating the running best. Starter needs and backup needs are scored into separate maxima that
''' are compared at the end. ForcePick may then overwrite the choice with a kicker, punter or
''' returner. If nothing has been chosen, the Get...Backup routines run in sequence and share the
''' module field mBest as their running best. Picks from glPlayersDB are stored as positive indexes
''' and picks from glDefDB as negated indexes.
''' </summary>
Module Draft_AI

    ''' <summary>
    ''' Running best value shared by every Get...Backup routine during one AIDraftPick call. Each
    ''' routine replaces LastPicked only when its candidate's value is strictly greater than mBest,
    ''' so on a tie the routine called earlier keeps its pick. AIDraftPick sets it to 0 before the
    ''' chain, so a candidate needs a positive value to be taken.
    ''' </summary>
    Dim mBest As Integer

    ''' <summary>
    ''' Keeps two running maxima. iMin tracks starter needs and writes LastPicked and
    ''' SelectedStarter directly. iBestW, iBestX and iBackupChoice track backup needs and are
    ''' applied only at the final comparison. All of them begin at 0, because Integer locals start
    ''' at 0, so a candidate must score above 0 to register. Rows of the team's Players table line
    ''' up with the AISort lists used beside them: 0 QB, 1 RB, 2 BB, 3 WR, 4 TE, 5 K, 6 P, 7 KR, 8
    ''' PR, 9 C, 10 G, 11 T, 12 OL, 13 DE, 14 DT, 15 DL, 16 LB, 17 CB, 18 S, 19 DB.
    ''' </summary>
    Public Sub AIDraftPick()
        Dim iTX As Integer
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iWX As Integer
        Dim iY As Integer
        Dim iTm As Integer
        Dim iMin As Integer
        Dim iFloor As Integer

        Dim iBestW As Integer
        Dim iBestX As Integer
        Dim iBestChoice As Integer
        Dim iBestYOF As Integer
        Dim iBestPos As Integer
        Dim iBackupChoice As Integer
        Dim iQBCount As Integer

        Dim rGames As Integer
        ' rGames is the count returned by Draft_AI_Sort.fGetPVGames(False). Below, it is the
        ' yardstick for the center, guard and tackle tests on column 2, and for the kick and punt
        ' return tests on column 0.
        rGames = Draft_AI_Sort.fGetPVGames(False)

        ' The Get routines, ForcePick and fNeedCatches all recompute this same team index from
        ' glDraft.Order(glDraft.Pick), so Pick must stay unchanged for the whole call.
        iTm = glDraft.Order(glDraft.Pick)
        'OK First look to see if a team needs a QB
        If glDraft.Teams(iTm).Players(0, 3) = 0 And glDraft.Players(0) > 0 Then
            ' Starter QB branch, reached only when column 3 of row 0 is 0 and glDraft.Players(0)
            ' is positive. Column 1 of each AISort entry is a glPlayersDB index and column 2 is a
            ' sort weight. The loop takes the first QB in list order that is on no team (Team 0),
            ' has at least 10 ATTS and has a PV less than 50 above its weight, provided its
            ' adjusted value beats iMin. It then stops instead of looking further down the list.
            For iX = 1 To UBound(glDraft.AISort.QB)
                iH = glDraft.AISort.QB(iX, 1)
                iW = glDraft.AISort.QB(iX, 2)
                With glPlayersDB(iH)
                    If .sName = "Manning" Then iWX = iWX

                    iWX = .DVCross
                    iWX = .PV
                    iY = .DraftYear
                    ' Worked gate: a PV of 130 against a weight of 90 differs by 40 and passes. A
                    ' PV of 150 against the same weight differs by 60 and is skipped. Any QB whose
                    ' Team is nonzero is skipped whatever his value.
                    If iWX - iW < 50 And .Team = 0 And .QB.ATTS >= 10 Then
                        ' fGetFactor returns 1 for every argument, so this multiplication and
                        ' every other fGetFactor multiplication in the module leave the value
                        ' unchanged.
                        iWX = iWX * fGetFactor(iTm, True, False)
                        ' When column 1 of row 0 is 0, the value is scaled by 0.7 + 0.3 × Round:
                        ' 1.0 in round 1, 1.3 in round 2, 1.6 in round 3. The Double product is
                        ' rounded back into the Integer, so 85 × 1.3 = 110.5 is stored as 110
                        ' under banker's rounding.
                        If glDraft.Teams(iTm).Players(0, 1) = 0 Then iWX = iWX * (0.7 + (0.3 * glDraft.Round))
                        ' In a supplemental draft the QB value is multiplied by 5, the largest
                        ' starter boost in this routine. A starter QB therefore outranks other
                        ' starter needs unless their base values are at least one fifth as large
                        ' again.
                        If glDraft.Supplemental = True Then iWX = iWX * 5
                        If iWX > iMin Then
                            iMin = iWX
                            ' LastPicked receives a positive glPlayersDB index. SelectedStarter
                            ' receives the row number, 0 for QB. Later sections overwrite both if
                            ' they beat the updated iMin.
                            glDraft.LastPicked = iH
                            glDraft.SelectedStarter = 0
                            Exit For
                        End If
                    End If
                End With
            Next
        Else
            'See if he needs a backup QB
            If glDraft.Teams(iTm).Players(0, 3) < 2 And glDraft.Players(0) > 0 Then
                ' Backup QB branch, used when column 3 of row 0 is 1. Column 3 below 2 is tested
                ' here, and 0 was handled by the starter branch. The filter and round scaling
                ' match the starter branch, but there is no supplemental boost. The result goes
                ' into iBestW and iBestX instead of iMin, so it competes with starter picks only
                ' in the final comparison.
                For iX = 1 To UBound(glDraft.AISort.QB)
                    iH = glDraft.AISort.QB(iX, 1)
                    iW = glDraft.AISort.QB(iX, 2)
                    With glPlayersDB(iH)
                        iWX = .DVCross
                        iWX = .PV
                        iY = .DraftYear
                        If iWX - iW < 50 And .Team = 0 And .QB.ATTS >= 10 Then
                            iWX = iWX * fGetFactor(iTm, True, False)
                            If glDraft.Teams(iTm).Players(0, 1) = 0 Then iWX = iWX * (0.7 + (0.3 * glDraft.Round))
                            If iWX > iBestW Then
                                iBestW = iWX
                                iBestX = iH
                                iBestYOF = iY
                                iBestChoice = 1
                                iBestPos = 0
                                ' iBackupChoice is the value SelectedStarter takes if this backup
                                ' candidate wins the final comparison. For a QB that value is 0.
                                iBackupChoice = 0
                                Exit For
                            End If
                        End If
                    End With
                Next
            End If
        End If

        '****************************************
        'OK, lets see if he needs a RB
        '*****************************************
        iFloor = 10
        ' Starter RB branch: column 3 of row 1 must be below 3 and glDraft.Players(1) positive.
        ' The branch is skipped when column 3 is exactly 2 and column 0 is above 17; for example,
        ' 2 and 18 fall through to the backup branch instead.
        If glDraft.Teams(iTm).Players(1, 3) < 3 And glDraft.Players(1) > 0 _
        And Not (glDraft.Teams(iTm).Players(1, 3) = 2 And glDraft.Teams(iTm).Players(1, 0) > 17) Then
            Dim sEmergency As Boolean
            sEmergency = False
            Dim iBest As Boolean
            ' At most two passes. The first pass requires RB.RPG of 10 or more. If no unheld
            ' non-fullback RB passes the filters at all, sEmergency drops iFloor to 0 for a second
            ' pass, after which the Loop Until condition ends the loop. iBest only records that
            ' some candidate was eligible, even one that did not beat iMin, and that alone stops a
            ' retry.
            Do
                iBest = False
                If sEmergency = True Then iFloor = 0
                For iX = 1 To UBound(glDraft.AISort.RB)
                    iH = glDraft.AISort.RB(iX, 1)
                    iW = glDraft.AISort.RB(iX, 2)
                    With glPlayersDB(iH)
                        iWX = .DVCross
                        iWX = .PV
                        iY = .DraftYear
                        ' Entries with RB.Pos 1 are excluded here and required in the BB section
                        ' below, so a given entry is never considered for both the RB and the BB
                        ' need.
                        If iWX - iW < 50 And .RB.Pos <> 1 And .Team = 0 And .RB.RPG >= iFloor Then
                            iBest = True
                            iWX = iWX * fGetFactor(iTm, True, True)
                            If glDraft.Teams(iTm).Players(1, 1) = 0 Then
                                iWX = iWX * (0.7 + (0.3 * glDraft.Round))
                            End If
                            ' Supplemental drafts multiply the RB value by 4, after the round
                            ' scaling.
                            If glDraft.Supplemental = True Then iWX = iWX * 4
                            If iWX > iMin Then
                                iMin = iWX
                                glDraft.LastPicked = iH
                                ' SelectedStarter 1 marks the pick as filling row 1.
                                glDraft.SelectedStarter = 1
                                Exit For
                            End If
                        End If
                    End With
                Next
                'OK now hows the best
                If iBest = False Then sEmergency = True

            Loop Until iBest = True Or iFloor = 0
        Else
            'Maybe a backup rb
            If glDraft.Teams(iTm).Players(1, 3) < 4 And glDraft.Players(1) > 0 And glDraft.Teams(iTm).Players(1, 0) < 35 Then
                ' Backup RB branch: column 3 of row 1 below 4, and column 0 below 35. It uses the
                ' same two-pass floor as the starter loop, with iFloor still 10 on entry, but it
                ' records into iBestW with iBackupChoice 1 and applies no supplemental boost.
                Dim sEmergency As Boolean
                sEmergency = False
                Dim iBest As Boolean
                Do
                    iBest = False
                    If sEmergency = True Then iFloor = 0
                    For iX = 1 To UBound(glDraft.AISort.RB)
                        iH = glDraft.AISort.RB(iX, 1)
                        iW = glDraft.AISort.RB(iX, 2)
                        With glPlayersDB(iH)
                            iWX = .DVCross
                            iWX = .PV
                            iY = .DraftYear
                            If iWX - iW < 50 And .RB.Pos <> 1 And .Team = 0 And .RB.RPG >= iFloor Then
                                iBest = True
                                iWX = iWX * fGetFactor(iTm, True, True)
                                If glDraft.Teams(iTm).Players(1, 1) = 0 Then
                                    iWX = iWX * (0.7 + (0.3 * glDraft.Round))
                                End If
                                ' Only a value above iBestW is kept. Because of the Exit For, the
                                ' first such entry ends the scan even if a higher one lies further
                                ' down the list.
                                If iWX > iBestW Then
                                    iBestW = iWX
                                    iBestX = iH
                                    iBestYOF = iY
                                    iBestChoice = 2
                                    iBestPos = 0
                                    iBackupChoice = 1
                                    Exit For
                                End If
                            End If
                        End With
                    Next
                    'OK now hows the best
                    If iBest = False Then sEmergency = True

                Loop Until iBest = True Or iFloor = 0
            End If

        End If

        'Now for the lowly FB
        If glDraft.Teams(iTm).Players(2, 3) = 0 And glDraft.Players(2) > 0 And glSeasonOpt.BB Then
            ' Starter BB pick, made only when glSeasonOpt.BB is set, column 3 of row 2 is 0 and
            ' glDraft.Players(2) is positive. It takes the first unheld entry with RB.Pos 1 whose
            ' PV is within the 50 gap and beats iMin. No round scaling or supplemental boost is
            ' applied.
            For iX = 1 To UBound(glDraft.AISort.BB)
                iH = glDraft.AISort.BB(iX, 1)
                iW = glDraft.AISort.BB(iX, 2)
                With glPlayersDB(iH)
                    iWX = .DVCross
                    iWX = .PV
                    iY = .DraftYear
                    If iWX - iW < 50 And .RB.Pos = 1 And .Team = 0 Then
                        iWX = iWX * fGetFactor(iTm, True, True)
                        If iWX > iMin Then
                            iMin = iWX
                            glDraft.LastPicked = iH
                            glDraft.SelectedStarter = 2
                            Exit For
                        End If
                    End If
                End With
            Next
        Else
            'Lets not permant anyone to future FB
        End If


        ' glSeasonOpt.Y50 switches the receiver rules. When it is set, one WR starter is sought
        ' (column 3 below 1) and TE uses a catches floor. Otherwise WR uses the catches floor and
        ' TE uses a plain test. Either way only Rec.Pos 6 entries count as WR and only Rec.Pos 5
        ' entries count as TE.
        If glSeasonOpt.Y50 = True Then
            If glDraft.Teams(iTm).Players(3, 3) < 1 And glDraft.Players(3) > 0 Then
                For iX = 1 To UBound(glDraft.AISort.WR)
                    iH = glDraft.AISort.WR(iX, 1)
                    iW = glDraft.AISort.WR(iX, 2)
                    With glPlayersDB(iH)
                        iWX = .DVCross

                        iWX = .PV

                        iY = .DraftYear
                        If iWX - iW < 50 And .Rec.Pos = 6 And .Team = 0 Then
                            iWX = iWX * fGetFactor(iTm, True, False)
                            ' Supplemental boost for this WR starter is 3, lower than the QB, RB
                            ' and TE boosts.
                            If glDraft.Supplemental = True Then iWX = iWX * 3
                            If iWX > iMin Then
                                iMin = iWX
                                glDraft.LastPicked = iH
                                glDraft.SelectedStarter = 3
                                Exit For
                            End If
                        End If
                    End With
                Next iX
            Else
                ' Backup WR under Y50, used when column 3 of row 3 is exactly 1. It applies only
                ' if fNeedCatches finds the combined column 0 of rows 1, 3 and 4 to be 25 or less.
                If glDraft.Teams(iTm).Players(3, 3) < 2 And glDraft.Players(3) > 0 And fNeedCatches() = True Then
                    For iX = 1 To UBound(glDraft.AISort.WR)
                        iH = glDraft.AISort.WR(iX, 1)
                        iW = glDraft.AISort.WR(iX, 2)
                        With glPlayersDB(iH)
                            iWX = .DVCross

                            iWX = .PV

                            iY = .DraftYear
                            If iWX - iW < 50 And .Rec.Pos = 6 And .Team = 0 Then
                                iWX = iWX * fGetFactor(iTm, True, False)
                                If iWX > iBestW Then
                                    iBestW = iWX
                                    iBestX = iH
                                    iBestYOF = iY
                                    iBestChoice = 3
                                    iBestPos = 0
                                    iBackupChoice = 3
                                    Exit For
                                End If
                            End If
                        End With
                    Next iX
                End If
            End If

            'OK lets see about a TE now
            iFloor = 3
            ' Y50 TE starter with a catches floor. Rec.CPG must exceed 3 on the first pass and 0
            ' on the second. sEmergency here means an eligible TE was found, the opposite sense to
            ' the RB loop, and finding one exits at once. Otherwise iFloor goes from 3 to 0, and
            ' after a failed second pass from 0 to -1, which ends the loop. There are never more
            ' than two passes.
            If glDraft.Teams(iTm).Players(4, 3) < 2 And glDraft.Players(4) > 0 Then
                Dim sEmergency As Boolean
                sEmergency = False
                Do
                    For iX = 1 To UBound(glDraft.AISort.TE)
                        iH = glDraft.AISort.TE(iX, 1)
                        iW = glDraft.AISort.TE(iX, 2)
                        With glPlayersDB(iH)
                            iWX = .DVCross

                            iWX = .PV

                            iY = .DraftYear
                            ' The test is strict, so a CPG of exactly 3 fails the first pass and
                            ' passes the second. Entries on a team or with PV 50 or more above
                            ' their weight fail both passes.
                            If iWX - iW < 50 And .Rec.Pos = 5 And .Team = 0 And .Rec.CPG > iFloor Then
                                iWX = iWX * fGetFactor(iTm, True, False)
                                sEmergency = True
                                ' Supplemental boost for a starter TE is 4.
                                If glDraft.Supplemental = True Then iWX = iWX * 4
                                If iWX > iMin Then
                                    iMin = iWX
                                    glDraft.LastPicked = iH
                                    glDraft.SelectedStarter = 4
                                    Exit For
                                End If
                            End If
                        End With
                    Next iX
                    If sEmergency = True Then
                        Exit Do
                    Else
                        'OK no emergency yet now lets consider the emergency
                        If iFloor = 0 Then
                            iFloor = -1
                        Else
                            iFloor = 0
                        End If
                    End If
                Loop Until sEmergency = True Or iFloor = -1
            Else
                'Maybe a backup TE
                If glDraft.Teams(iTm).Players(4, 3) < 4 And glDraft.Players(4) > 0 And fNeedCatches() = True Then
                    Dim sEmergency As Boolean
                    sEmergency = False
                    Do
                        For iX = 1 To UBound(glDraft.AISort.TE)
                            iH = glDraft.AISort.TE(iX, 1)
                            iW = glDraft.AISort.TE(iX, 2)
                            With glPlayersDB(iH)
                                iWX = .DVCross

                                iWX = .PV

                                iY = .DraftYear
                                If iWX - iW < 50 And .Rec.Pos = 5 And .Team = 0 And .Rec.CPG > iFloor Then
                                    iWX = iWX * fGetFactor(iTm, True, False)
                                    sEmergency = True
                                    If iWX > iBestW Then
                                        iBestW = iWX
                                        iBestX = iH
                                        iBestYOF = iY
                                        iBestChoice = 4
                                        iBestPos = 0
                                        iBackupChoice = 4
                                        Exit For
                                    End If
                                End If
                            End With
                        Next iX
                        If sEmergency = True Then
                            Exit Do
                        Else
                            'OK no emergency yet now lets consider the emergency
                            If iFloor = 0 Then
                                iFloor = -1
                            Else
                                iFloor = 0
                            End If
                        End If
                    Loop Until sEmergency = True Or iFloor = -1
                End If
            End If

        Else
            'Non YO1 rules
            'OK lets see about a WR now
            iFloor = 3
            ' Without Y50, a WR starter is sought while column 3 of row 3 is below 2. It uses the
            ' two-pass CPG floor (above 3, then above 0) and a supplemental boost of 4.
            If glDraft.Teams(iTm).Players(3, 3) < 2 And glDraft.Players(3) > 0 Then
                Dim sEmergency As Boolean
                sEmergency = False
                Do
                    For iX = 1 To UBound(glDraft.AISort.WR)
                        iH = glDraft.AISort.WR(iX, 1)
                        iW = glDraft.AISort.WR(iX, 2)
                        With glPlayersDB(iH)
                            iWX = .DVCross
                            iWX = .PV

                            iY = .DraftYear
                            If iWX - iW < 50 And .Rec.Pos = 6 And .Team = 0 And .Rec.CPG > iFloor Then
                                iWX = iWX * fGetFactor(iTm, True, False)
                                sEmergency = True
                                If glDraft.Supplemental = True Then iWX = iWX * 4
                                If iWX > iMin Then
                                    iMin = iWX
                                    glDraft.LastPicked = iH
                                    glDraft.SelectedStarter = 3
                                    Exit For
                                End If
                            End If
                        End With
                    Next iX
                    If sEmergency = True Then
                        Exit Do
                    Else
                        'OK no emergency yet now lets consider the emergency
                        If iFloor = 0 Then
                            iFloor = -1
                        Else
                            iFloor = 0
                        End If
                    End If
                Loop Until sEmergency = True Or iFloor = -1
            Else
                'Maybe a backup WR
                If glDraft.Teams(iTm).Players(3, 3) < 4 And glDraft.Players(3) > 0 And fNeedCatches() = True Then
                    ' Backup WR without Y50: column 3 of row 3 is 2 or 3 and fNeedCatches holds.
                    ' It follows the same floor logic and records iBackupChoice 3 for the final
                    ' comparison.
                    Dim sEmergency As Boolean
                    sEmergency = False
                    Do
                        For iX = 1 To UBound(glDraft.AISort.WR)
                            iH = glDraft.AISort.WR(iX, 1)
                            iW = glDraft.AISort.WR(iX, 2)
                            With glPlayersDB(iH)
                                iWX = .DVCross

                                iWX = .PV
                                iY = .DraftYear
                                If iWX - iW < 50 And .Rec.Pos = 6 And .Team = 0 And .Rec.CPG > iFloor Then
                                    iWX = iWX * fGetFactor(iTm, True, False)
                                    sEmergency = True

                                    If iWX > iBestW Then
                                        iBestW = iWX
                                        iBestX = iH
                                        iBestYOF = iY
                                        iBestChoice = 3
                                        iBestPos = 0
                                        iBackupChoice = 3
                                        Exit For
                                    End If
                                End If
                            End With
                        Next iX
                        If sEmergency = True Then
                            Exit Do
                        Else
                            'OK no emergency yet now lets consider the emergency
                            If iFloor = 0 Then
                                iFloor = -1
                            Else
                                iFloor = 0
                            End If
                        End If
                    Loop Until sEmergency = True Or iFloor = -1
                End If
            End If

            ' Without Y50, a TE counts as a starter need only when column 3 of row 4 is 0, with a
            ' supplemental boost of 2. With exactly one, the Else branch scores a backup TE
            ' instead, with no CPG floor.
            If glDraft.Teams(iTm).Players(4, 3) = 0 And glDraft.Players(4) > 0 Then
                For iX = 1 To UBound(glDraft.AISort.TE)
                    iH = glDraft.AISort.TE(iX, 1)
                    iW = glDraft.AISort.TE(iX, 2)
                    With glPlayersDB(iH)
                        iWX = .DVCross

                        iWX = .PV

                        iY = .DraftYear
                        If iWX - iW < 50 And .Rec.Pos = 5 And .Team = 0 Then
                            iWX = iWX * fGetFactor(iTm, True, False)
                            If glDraft.Supplemental = True Then iWX = iWX * 2
                            If iWX > iMin Then
                                iMin = iWX
                                glDraft.LastPicked = iH
                                glDraft.SelectedStarter = 4
                                Exit For
                            End If
                        End If
                    End With
                Next iX
            Else
                'OK lets see about a TE now
                If glDraft.Teams(iTm).Players(4, 3) < 2 And glDraft.Players(4) > 0 Then
                    For iX = 1 To UBound(glDraft.AISort.TE)
                        iH = glDraft.AISort.TE(iX, 1)
                        iW = glDraft.AISort.TE(iX, 2)
                        With glPlayersDB(iH)
                            iWX = .DVCross

                            iWX = .PV

                            iY = .DraftYear
                            If iWX - iW < 50 And .Rec.Pos = 5 And .Team = 0 Then
                                iWX = iWX * fGetFactor(iTm, True, False)
                                If iWX > iBestW Then
                                    iBestW = iWX
                                    iBestX = iH
                                    iBestYOF = iY
                                    iBestChoice = 4
                                    iBestPos = 0
                                    iBackupChoice = 4
                                    Exit For
                                End If
                            End If
                        End With
                    Next iX
                End If
            End If

        End If

        'OK One Kicker Please
        Dim iK As Integer
        ' iK and iFG add up the BaseXP_Att and BaseFG_Att of players already held by the drafting
        ' team. Both stay 0 when column 3 of row 5 is 0, which makes both kicker checks below run.
        Dim iFG As Integer
        iK = 0
        iFG = 0
        If glDraft.Teams(iTm).Players(5, 3) > 0 And glDraft.Players(5) > 0 Then
            If glDraft.Supplemental = False Then
                ' A regular draft sums only entries of the K sort list whose Team equals the
                ' drafting team. Weights in column 2 are not used here.
                For iX = 1 To UBound(glDraft.AISort.K)
                    iH = glDraft.AISort.K(iX, 1)
                    With glPlayersDB(iH)

                        If .Team = glDraft.Order(glDraft.Pick) Then
                            iK = iK + .K.BaseXP_Att
                            iFG = iFG + .K.BaseFG_Att
                        End If
                    End With
                Next iX
            End If
            If glDraft.Supplemental = True Then
                ' A supplemental draft sums over every glPlayersDB entry from 1 to Count - 1 held
                ' by the team, not only the K list.
                For iX = 1 To glPlayersDB.Count - 1
                    With glPlayersDB(iX)
                        If .Team = glDraft.Order(glDraft.Pick) Then
                            iK = iK + .K.BaseXP_Att
                            iFG = iFG + .K.BaseFG_Att
                        End If
                    End With
                Next iX
            End If
        End If

        ' Field-goal need arises when fewer than 5 attempts are summed. Candidates must have
        ' BaseFG_Att above 5. The value is the sort weight, except that a kicker who also punts
        ' (BaseP_Att above 0) is valued at PV when column 3 of row 6 is 0. Supplemental doubles
        ' the value. Example: weight 40 and PV 70 for a kicker who also punts, on a team with a 0
        ' in that column, gives 70, or 140 in a supplemental draft.
        If iFG < 5 And glDraft.Players(5) > 0 Then
            For iX = 1 To UBound(glDraft.AISort.K)
                iH = glDraft.AISort.K(iX, 1)
                iW = glDraft.AISort.K(iX, 2)
                With glPlayersDB(iH)
                    If .K.BaseFG_Att > 5 Then
                        iWX = .DVCross
                        iWX = .PV
                        If .P.BaseP_Att > 0 And glDraft.Teams(iTm).Players(6, 3) = 0 Then iW = iWX
                        If glDraft.Supplemental = True Then iW = iW * 2
                        iY = .DraftYear
                        ' The Team check comes after the value is computed. An entry held by a
                        ' team is passed over, and the scan moves on to the next kicker.
                        If iW > iMin And .Team = 0 Then
                            iMin = iW
                            glDraft.LastPicked = iH
                            glDraft.SelectedStarter = 5
                            Exit For
                        End If
                    End If
                End With
            Next iX
        End If
        ' Extra-point need mirrors the field-goal check using BaseXP_Att, without the supplemental
        ' doubling. It can replace the field-goal pick only by beating the iMin that pick just
        ' set.
        If iK < 5 And glDraft.Players(5) > 0 Then
            For iX = 1 To UBound(glDraft.AISort.K)
                iH = glDraft.AISort.K(iX, 1)
                iW = glDraft.AISort.K(iX, 2)
                With glPlayersDB(iH)
                    If .K.BaseXP_Att > 5 Then
                        iWX = .DVCross
                        iWX = .PV
                        If .P.BaseP_Att > 0 And glDraft.Teams(iTm).Players(6, 3) = 0 Then iW = iWX
                        iY = .DraftYear
                        If iW > iMin And .Team = 0 Then
                            iMin = iW
                            glDraft.LastPicked = iH
                            glDraft.SelectedStarter = 5
                            Exit For
                        End If
                    End If
                End With
            Next iX
        End If

        'OK One Punter Please
        If glDraft.Teams(iTm).Players(6, 3) = 0 And glDraft.Players(6) > 0 Then
            ' Punter need arises when column 3 of row 6 is 0. The value is the sort weight, or PV
            ' for a punter who also kicks field goals when column 3 of row 5 is 0. There is no PV
            ' gap test here, only Team 0 and beating iMin.
            For iX = 1 To UBound(glDraft.AISort.P)
                iH = glDraft.AISort.P(iX, 1)
                iW = glDraft.AISort.P(iX, 2)
                With glPlayersDB(iH)
                    iWX = .DVCross
                    iWX = .PV


                    If .K.BaseFG_Att > 0 And glDraft.Teams(iTm).Players(5, 3) = 0 Then iW = iWX

                    iY = .DraftYear
                    If iW > iMin And .Team = 0 Then
                        iMin = iW
                        glDraft.LastPicked = iH
                        glDraft.SelectedStarter = 6
                        Exit For
                    End If
                End With
            Next iX
        End If

        'One more option to net for better consistency
        iQBCount = rGames - glDraft.Teams(iTm).Players(7, 0)
        ' Kick return need: iQBCount is rGames minus column 0 of row 7. For example, 16 - 12 = 4
        ' is positive, so a need exists. A need also exists when column 2 is below KRMin. The team
        ' must also have column 1 below 5 and glDraft.Players(7) positive, and a pick is made only
        ' if column 3 is 0. The value is the sort weight.
        If (((glDraft.Teams(iTm).Players(7, 2) < glDraftOpt.KRMin) Or iQBCount > 0) And _
            glDraft.Players(7) > 0 And glDraft.Teams(iTm).Players(7, 1) < 5) Then
            'Got a few KRs left
            If glDraft.Teams(iTm).Players(7, 3) = 0 Then
                For iX = 1 To UBound(glDraft.AISort.KR)
                    iH = glDraft.AISort.KR(iX, 1)
                    iW = glDraft.AISort.KR(iX, 2)
                    With glPlayersDB(iH)
                        iWX = .DVCross

                        iWX = .PV

                        iY = .DraftYear
                        If iW > iMin And .Team = 0 Then
                            iMin = iW
                            glDraft.LastPicked = iH
                            glDraft.SelectedStarter = 7
                            Exit For
                        End If
                    End With
                Next iX
            End If
        End If

        ' The same shortfall is reused for punt returns using column 0 of row 8.
        iQBCount = rGames - glDraft.Teams(iTm).Players(8, 0)

        ' Punt return need follows the kick return rule with PRMin. The column 3 = 0 test is part
        ' of the same condition.
        If (((glDraft.Teams(iTm).Players(8, 2) < glDraftOpt.PRMin) Or iQBCount > 0) And _
            glDraft.Teams(iTm).Players(8, 3) = 0 And glDraft.Players(8) > 0 And glDraft.Teams(iTm).Players(8, 1) < 5) Then
            For iX = 1 To UBound(glDraft.AISort.PR)
                iH = glDraft.AISort.PR(iX, 1)
                iW = glDraft.AISort.PR(iX, 2)
                With glPlayersDB(iH)

                    iWX = .DVCross

                    iWX = .PV

                    iY = .DraftYear
                    If iW > iMin And .Team = 0 Then
                        iMin = iW
                        glDraft.LastPicked = iH
                        glDraft.SelectedStarter = 8
                        Exit For
                    End If
                End With
            Next iX
        End If

        iTX = 0
        If (glDraft.Teams(iTm).Players(9, 3)) > 0 Then iTX = iTX + 1
        If (glDraft.Teams(iTm).Players(10, 3) >= 3) Then
            iTX = iTX + 2
        Else
            iTX = iTX + glDraft.Teams(iTm).Players(10, 3)
        End If
        If (glDraft.Teams(iTm).Players(11, 3) >= 3) Then
            iTX = iTX + 2
        Else
            iTX = iTX + glDraft.Teams(iTm).Players(11, 3)
        End If
        iTX = iTX + glDraft.Teams(iTm).Players(12, 3)

        Dim sNeed As Boolean
        sNeed = False
        If glDraft.Teams(iTm).Players(9, 1) = 1 Then sNeed = False
        ' Center need arises when column 2 of row 9 is below rGames, for example 10 against 16.
        ' Beyond that, a center needs only to be unheld and to beat iMin.
        If glDraft.Teams(iTm).Players(9, 2) < rGames Then sNeed = True
        If sNeed = True And glDraft.Players(9) > 0 Then
            For iX = 1 To UBound(glDraft.AISort.C)
                iH = glDraft.AISort.C(iX, 1)
                iW = glDraft.AISort.C(iX, 2)
                ' Center, guard, tackle, line and defensive entries come from glDefDB, not
                ' glPlayersDB. Their candidates have no PV gap test.
                With glDefDB(iH)
                    iWX = .DVCross
                    iWX = .PV
                    '''Reduce If Tm Can Play offense
                    iWX = iWX * fGetFactor(iTm, True, True)
                    iY = .DraftYear

                    If iWX > iMin And .Team = 0 Then
                        iMin = iWX
                        ' The glDefDB index is stored negated, so the sign of LastPicked tells
                        ' which table the pick refers to. The Get routines and the final override
                        ' follow the same convention.
                        glDraft.LastPicked = -iH
                        glDraft.SelectedStarter = 9
                        Exit For
                    End If
                End With
            Next iX
        End If


        sNeed = False
        ' Guard need arises when column 2 of row 10 is below twice rGames, for example below 32
        ' when rGames is 16.
        If glDraft.Teams(iTm).Players(10, 2) < (rGames * 2) Then sNeed = True
        If sNeed = True And glDraft.Players(10) > 0 Then
            For iX = 1 To UBound(glDraft.AISort.G)
                iH = glDraft.AISort.G(iX, 1)
                iW = glDraft.AISort.G(iX, 2)
                With glDefDB(iH)
                    iWX = .DVCross
                    iWX = .PV
                    '''Reduce If Tm Can Play offense
                    iWX = iWX * fGetFactor(iTm, True, True)
                    iY = .DraftYear

                    If iWX > iMin And .Team = 0 Then
                        iMin = iWX
                        glDraft.LastPicked = -iH
                        glDraft.SelectedStarter = 10
                        Exit For
                    End If
                End With
            Next iX
        End If


        sNeed = False
        ' Tackle need uses the same twice-rGames threshold on row 11.
        If glDraft.Teams(iTm).Players(11, 2) < (rGames * 2) Then sNeed = True
        If sNeed = True And glDraft.Players(11) > 0 Then
            For iX = 1 To UBound(glDraft.AISort.T)
                iH = glDraft.AISort.T(iX, 1)
                iW = glDraft.AISort.T(iX, 2)
                With glDefDB(iH)
                    iWX = .DVCross
                    iWX = .PV
                    '''Reduce If Tm Can Play offense
                    iWX = iWX * fGetFactor(iTm, True, False)
                    iY = .DraftYear

                    If iWX > iMin And .Team = 0 Then
                        iMin = iWX
                        glDraft.LastPicked = -iH
                        glDraft.SelectedStarter = 11
                        Exit For
                    End If
                End With
            Next iX
        End If

        'OK Now for the at least 3 guys
        If glDraft.Teams(iTm).Players(12, 3) < 5 And glDraft.Players(12) > 0 Then
            ' Line starter need holds while column 3 of row 12 is below 5. The scan takes the
            ' first unheld entry whose PV beats iMin.
            For iX = 1 To UBound(glDraft.AISort.OL)
                iH = glDraft.AISort.OL(iX, 1)
                iW = glDraft.AISort.OL(iX, 2)
                With glDefDB(iH)
                    iWX = .DVCross
                    iWX = .PV
                    '''Reduce If Tm Can Play offense
                    iWX = iWX * fGetFactor(iTm, True, True)
                    iY = .DraftYear

                    If iWX > iMin And .Team = 0 Then
                        iMin = iWX
                        glDraft.LastPicked = -iH
                        glDraft.SelectedStarter = 12
                        Exit For
                    End If
                End With
            Next iX
        End If



        'OK Now DEs to 3
        iTX = 0
        ' Front total: rows 13 and 14 each contribute their column 3 count capped at 2, and row 15
        ' contributes its full count. The three front sections below run only when the total is
        ' under 4. Example: DE 3, DT 1, DL 0 gives 2 + 1 + 0 = 3, so the block runs; DE is then
        ' skipped (3 is not below 2), but DT remains eligible.
        If (glDraft.Teams(iTm).Players(13, 3) >= 3) Then
            iTX = iTX + 2
        Else
            iTX = iTX + glDraft.Teams(iTm).Players(13, 3)
        End If
        If (glDraft.Teams(iTm).Players(14, 3) >= 3) Then
            iTX = iTX + 2
        Else
            iTX = iTX + glDraft.Teams(iTm).Players(14, 3)
        End If
        iTX = iTX + glDraft.Teams(iTm).Players(15, 3)
        If iTX < 4 Then
            ' Each of the DE, DT and DL scans takes the first unheld entry beating iMin. Because
            ' iMin carries over, a DT or DL can replace a DE chosen just before only by a higher
            ' PV.
            If glDraft.Teams(iTm).Players(13, 3) < 2 And glDraft.Players(13) > 0 Then
                For iX = 1 To UBound(glDraft.AISort.DE)
                    iH = glDraft.AISort.DE(iX, 1)
                    iW = glDraft.AISort.DE(iX, 2)
                    With glDefDB(iH)
                        iWX = .DVCross
                        iWX = .PV
                        iWX = iWX * fGetFactor(iTm, False, True)
                        iY = .DraftYear

                        If iWX > iMin And .Team = 0 Then
                            iMin = iWX
                            glDraft.LastPicked = -iH
                            glDraft.SelectedStarter = 13
                            Exit For
                        End If

                    End With
                Next iX
            End If
            If glDraft.Teams(iTm).Players(14, 3) < 2 And glDraft.Players(14) > 0 Then
                For iX = 1 To UBound(glDraft.AISort.DT)
                    iH = glDraft.AISort.DT(iX, 1)
                    iW = glDraft.AISort.DT(iX, 2)
                    With glDefDB(iH)
                        iWX = .DVCross
                        iWX = .PV
                        iWX = iWX * fGetFactor(iTm, False, True)
                        iY = .DraftYear
                        If iWX > iMin And .Team = 0 Then
                            iMin = iWX
                            glDraft.LastPicked = -iH
                            glDraft.SelectedStarter = 14
                            Exit For
                        End If
                    End With
                Next iX
            End If
            ' DL allows up to 3 already held (column 3 below 4), against up to 1 for DE and DT.
            If glDraft.Teams(iTm).Players(15, 3) < 4 And glDraft.Players(15) > 0 Then
                For iX = 1 To UBound(glDraft.AISort.DL)
                    iH = glDraft.AISort.DL(iX, 1)
                    iW = glDraft.AISort.DL(iX, 2)
                    With glDefDB(iH)
                        iWX = .DVCross
                        iWX = .PV
                        iWX = iWX * fGetFactor(iTm, False, True)
                        iY = .DraftYear

                        If iWX > iMin And .Team = 0 Then
                            iMin = iWX
                            glDraft.LastPicked = -iH
                            glDraft.SelectedStarter = 15
                            Exit For
                        End If
                    End With
                Next iX
            End If
        End If

        ' Linebacker need is not gated by any total: column 3 of row 16 below 4 is enough.
        If glDraft.Teams(iTm).Players(16, 3) < 4 And glDraft.Players(16) > 0 Then
            For iX = 1 To UBound(glDraft.AISort.LB)
                iH = glDraft.AISort.LB(iX, 1)
                iW = glDraft.AISort.LB(iX, 2)
                With glDefDB(iH)
                    iWX = .DVCross
                    iWX = .PV
                    iWX = iWX * fGetFactor(iTm, False, True)
                    iY = .DraftYear

                    If iWX > iMin And .Team = 0 Then
                        iMin = iWX
                        glDraft.LastPicked = -iH
                        glDraft.SelectedStarter = 16
                        Exit For
                    End If
                End With
            Next iX
        End If

        iTX = 0
        ' The secondary total applies the same cap of 2 to rows 17 and 18 and adds row 19 in full.
        ' The CB, S and DB sections run only when it is under 4.
        If (glDraft.Teams(iTm).Players(17, 3) >= 3) Then
            iTX = iTX + 2
        Else
            iTX = iTX + glDraft.Teams(iTm).Players(17, 3)
        End If
        If (glDraft.Teams(iTm).Players(18, 3) >= 3) Then
            iTX = iTX + 2
        Else
            iTX = iTX + glDraft.Teams(iTm).Players(18, 3)
        End If
        iTX = iTX + glDraft.Teams(iTm).Players(19, 3)
        If iTX < 4 Then
            If glDraft.Teams(iTm).Players(17, 3) < 2 And glDraft.Players(17) > 0 Then
                For iX = 1 To UBound(glDraft.AISort.CB)
                    iH = glDraft.AISort.CB(iX, 1)
                    iW = glDraft.AISort.CB(iX, 2)
                    With glDefDB(iH)
                        iWX = .DVCross
                        iWX = .PV
                        iWX = iWX * fGetFactor(iTm, False, True)
                        iY = .DraftYear
                        If iWX > iMin And .Team = 0 Then
                            iMin = iWX
                            glDraft.LastPicked = -iH
                            glDraft.SelectedStarter = 17
                            Exit For
                        End If
                    End With
                Next iX
            End If
            If glDraft.Teams(iTm).Players(18, 3) < 2 And glDraft.Players(18) > 0 Then
                For iX = 1 To UBound(glDraft.AISort.S)
                    iH = glDraft.AISort.S(iX, 1)
                    iW = glDraft.AISort.S(iX, 2)
                    With glDefDB(iH)
                        iWX = .DVCross
                        iWX = .PV
                        iWX = iWX * fGetFactor(iTm, False, True)
                        iY = .DraftYear
                        If iWX > iMin And .Team = 0 Then
                            iMin = iWX
                            glDraft.LastPicked = -iH
                            glDraft.SelectedStarter = 18
                            Exit For
                        End If
                    End With
                Next iX
            End If
            If glDraft.Teams(iTm).Players(19, 3) < 2 And glDraft.Players(19) > 0 Then
                For iX = 1 To UBound(glDraft.AISort.DB)
                    iH = glDraft.AISort.DB(iX, 1)
                    iW = glDraft.AISort.DB(iX, 2)
                    With glDefDB(iH)
                        iWX = .DVCross
                        iWX = .PV
                        iWX = iWX * fGetFactor(iTm, False, True)
                        iY = .DraftYear
                        If iWX > iMin And .Team = 0 Then
                            iMin = iWX
                            glDraft.LastPicked = -iH
                            glDraft.SelectedStarter = 19
                            Exit For
                        End If
                    End With
                Next iX
            End If
        End If

        'OK lets see if we are gonna pass on a better player for a vaguely related  need pos
        If iBestW > iMin + 10 And Not (glDraft.Supplemental = True And iMin > 0) Then
            'Pick the better positional need guy
            glDraft.LastPicked = iBestX
            ' The backup candidate replaces the starter pick only if its value exceeds iMin by
            ' more than 10. For example, with iMin at 100, 111 wins and 110 does not. iMin only
            ' ever rises from 0, so in a supplemental draft a backup can win only when no starter
            ' candidate was taken.
            glDraft.SelectedStarter = iBackupChoice
        End If

        ' ForcePick runs after all scoring and can overwrite whatever was chosen, without regard
        ' to iMin or iBestW.
        ForcePick()
        'Now backup positions
        If glDraft.LastPicked = 0 Then
            ' A LastPicked of 0 here means no selection is recorded. mBest is zeroed so the chain
            ' starts fresh. Each routine replaces the pick only with a strictly greater value, so
            ' for equal values the order of calls decides.
            mBest = 0
            GetQBBackup()
            GetRBBackup()
            ' Under Y50 the receiver backups are FL and E, which both read the WR and TE lists.
            ' Otherwise TE is tried before WR, which matters only for ties.
            If glSeasonOpt.Y50 = True Then
                GetFLBackup()
                GetEBackup()
            Else
                GetTEBackup()
                GetWRBackup()
            End If
            GetKBackup()
            GetPBackup()
            GetKRBackup()
            GetPRBackup()
            GetCBackup()
            GetGBackup()
            GetTBackup()
            GetOLBackup()
            GetDEBackup()
            GetDTBackup()
            GetDLBackup()
            GetLBBackup()
            GetCBBackup()
            GetSBackup()
            GetDBBackup()
        End If
    End Sub
    ''' <summary>
    ''' Forces a specialist when the team has 0 in column 1 of that row and few remain in the draft.
    ''' K and P are forced when glDraft.Players is below (glTeamDB.Count - 1) / 2. KR and PR are
    ''' forced when it is below glTeamDB.Count - 1. With Count 13, a kicker is forced once 5 or
    ''' fewer remain. Each block takes the first unheld list entry without scoring it and sets
    ''' SelectedStarter to -1. Later blocks overwrite earlier ones, so PR takes precedence over KR,
    ''' KR over P and P over K.
    ''' </summary>
    Public Sub ForcePick()

        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iY As Integer
        Dim iTm As Integer

        iTm = glDraft.Order(glDraft.Pick)
        If glDraft.Teams(iTm).Players(5, 1) = 0 And glDraft.Players(5) > 0 _
        And glDraft.Players(5) < (glTeamDB.Count - 1) / 2 Then
            For iX = 1 To UBound(glDraft.AISort.K)
                iH = glDraft.AISort.K(iX, 1)

                iW = glDraft.AISort.K(iX, 2)
                With glPlayersDB(iH)
                    iY = .DraftYear
                    If .Team = 0 Then
                        glDraft.LastPicked = iH
                        glDraft.SelectedStarter = -1
                        Exit For
                    End If
                End With
            Next
        End If

        If glDraft.Teams(iTm).Players(6, 1) = 0 And glDraft.Players(6) > 0 _
        And glDraft.Players(6) < (glTeamDB.Count - 1) / 2 Then
            For iX = 1 To UBound(glDraft.AISort.P)
                iH = glDraft.AISort.P(iX, 1)
                iW = glDraft.AISort.P(iX, 2)
                With glPlayersDB(iH)
                    iY = .DraftYear
                    If .Team = 0 Then
                        glDraft.LastPicked = iH
                        glDraft.SelectedStarter = -1
                        Exit For
                    End If
                End With
            Next
        End If


        If glDraft.Teams(iTm).Players(7, 1) = 0 And glDraft.Players(7) > 0 And glDraft.Players(7) < (glTeamDB.Count - 1) Then
            For iX = 1 To UBound(glDraft.AISort.KR)
                iH = glDraft.AISort.KR(iX, 1)

                iW = glDraft.AISort.KR(iX, 2)
                With glPlayersDB(iH)
                    iY = .DraftYear
                    If .Team = 0 Then
                        glDraft.LastPicked = iH
                        glDraft.SelectedStarter = -1
                        Exit For
                    End If
                End With
            Next
        End If

        If glDraft.Teams(iTm).Players(8, 1) = 0 And glDraft.Players(8) > 0 And glDraft.Players(8) < (glTeamDB.Count - 1) Then
            For iX = 1 To UBound(glDraft.AISort.PR)
                iH = glDraft.AISort.PR(iX, 1)
                iW = glDraft.AISort.PR(iX, 2)
                With glPlayersDB(iH)
                    iY = .DraftYear
                    If .Team = 0 Then
                        glDraft.LastPicked = iH
                        glDraft.SelectedStarter = -1
                        Exit For
                    End If
                End With
            Next
        End If

    End Sub
    ''' <summary>
    ''' Returns False when the team's column 0 of rows 1, 3 and 4 sums to more than 25. For example,
    ''' 10 + 12 + 5 = 27 gives False, while 10 + 10 + 5 = 25 still gives True. AIDraftPick consults
    ''' it only for backup receivers.
    ''' </summary>
    Public Function fNeedCatches() As Boolean
        Dim iTm As Integer
        Dim iW As Integer

        iTm = glDraft.Order(glDraft.Pick)

        ''' First check the depth chart contentiong the coach WANTS a true WR1
        iW = glDraft.Teams(iTm).Players(1, 0) '' lead back can't turn into a WR
        iW = iW + glDraft.Teams(iTm).Players(3, 0)
        iW = iW + glDraft.Teams(iTm).Players(4, 0)

        fNeedCatches = True
        If iW > 25 Then fNeedCatches = False

    End Function
    ''' <summary>
    ''' Returns 1 whatever the team and flags. It is declared As Object, so callers' multiplications
    ''' are late-bound and the product is converted back to Integer when assigned.
    ''' </summary>
    Public Function fGetFactor(ByVal sT As Integer, _
                        ByVal sOff As Boolean, _
                        ByVal sRun As Boolean) As Object

        fGetFactor = 1
    End Function
    ''' <summary>
    ''' Runs when column 2 of row 0 is below QBMin or column 1 is below 2, and only while column 1
    ''' is below 3 and glDraft.Players(0) is positive. The value is the sort weight, multiplied by 5
    ''' when column 3 is 0.
    ''' </summary>
    Public Sub GetQBBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iY As Integer
        Dim iCnt As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim iTest As Integer
        Dim sAnswer As Boolean
        Dim rGames As Integer

        'The Team wants a QB 2nd And Oh Yes ! Who should it be?
        sAnswer = False
        rGames = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)

        If (glDraft.Teams(iTm).Players(0, 2) < glDraftOpt.QBMin Or _
        glDraft.Teams(iTm).Players(0, 1) < 2) And _
        glDraft.Players(0) > 0 And glDraft.Teams(iTm).Players(0, 1) < 3 Then
            For iX = 1 To UBound(glDraft.AISort.QB)

                iH = glDraft.AISort.QB(iX, 1)
                iW = glDraft.AISort.QB(iX, 2)

                With glPlayersDB(iH)
                    iTX = iW
                    iY = .DraftYear
                    ' iTest is the ATTS still needed to reach QBMin; for example, QBMin 30 with 12
                    ' already gives 18. Once the team is past the minimum, the difference is
                    ' negative and the requirement becomes 2.
                    iTest = glDraftOpt.QBMin - glDraft.Teams(iTm).Players(0, 2)
                    If iTest < 0 Then iTest = 2
                    If .Team = 0 And .QB.ATTS >= iTest Then
                        ' iCnt counts eligible QBs. After one has been chosen, the scan continues
                        ' until more than 20 eligible entries have been seen. The pick is
                        ' therefore the highest-valued of about the first 21 eligible entries that
                        ' beat mBest, not simply the first.
                        iCnt = iCnt + 1
                        iTX = iTX * fGetFactor(iTm, True, False)
                        If glDraft.Teams(iTm).Players(0, 3) = 0 Then iTX = iTX * 5
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            If iCnt > 20 Then Exit For
                        End If
                        If sAnswer = True And iCnt > 20 Then
                            Exit For
                        End If
                    End If
                End With
            Next iX
            ' Fallback pass with no ATTS requirement. iCnt restarts from 0, so it again weighs up
            ' to 21 unheld QBs.
            If sAnswer = False Then
                'OK Last Chance To Find This Guy
                iCnt = 0
                For iX = 1 To UBound(glDraft.AISort.QB)

                    iH = glDraft.AISort.QB(iX, 1)
                    iW = glDraft.AISort.QB(iX, 2)

                    With glPlayersDB(iH)
                        iTX = iW
                        iY = .DraftYear
                        If .Team = 0 Then
                            iCnt = iCnt + 1
                            iTX = iTX * fGetFactor(iTm, True, False)
                            If glDraft.Teams(iTm).Players(0, 3) = 0 Then iTX = iTX * 5
                            If iTX > mBest Then
                                mBest = iTX
                                glDraft.LastPicked = iH
                                glDraft.SelectedStarter = -1
                                sAnswer = True
                                If iCnt > 20 Then Exit For
                            End If
                            If sAnswer = True And iCnt > 20 Then
                                Exit For
                            End If
                        End If
                    End With
                Next iX
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs while column 2 of row 1 is below 3 × rGames and glDraft.Players(1) is positive. The
    ''' value is RB.DVP.ADVR, not the sort weight.
    ''' </summary>
    Public Sub GetRBBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iY As Integer
        Dim iCnt As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rPVG As Integer
        Dim rGames As Integer

        sAnswer = False
        rGames = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        If glDraft.Teams(iTm).Players(1, 2) < 3 * rGames _
        And glDraft.Players(1) > 0 Then
            'OK then He Only Wants One Backup
            If glDraft.Teams(iTm).Players(1, 1) > 4 Then
                rPVG = 0
            Else
                ' rPVG is the minimum RB.RPG wanted: (30 - column 0) / (5 - column 1), rounded to
                ' Integer. For example, 10 and 2 give 20 / 3 = 6.67, which becomes 7. When column
                ' 1 exceeds 4 the floor is 0, and otherwise the divisor is at least 1.
                rPVG = (30 - glDraft.Teams(iTm).Players(1, 0)) / (5 - glDraft.Teams(iTm).Players(1, 1))
            End If
            sAnswer = False
            ' Each pass scans the whole list with no early exit, keeping the highest value above
            ' mBest. If no unheld RB meets rPVG, the floor drops to 0 and the list is scanned
            ' again. If that also fails, or the floor was already 0, rPVG becomes -1 and the loop
            ' ends.
            Do
                For iX = 1 To UBound(glDraft.AISort.RB)
                    iH = glDraft.AISort.RB(iX, 1)
                    With glPlayersDB(iH)
                        iW = .RB.DVP.ADVR
                        iTX = iW
                        iY = .DraftYear
                        If .Team = 0 And .RB.RPG >= rPVG Then
                            sAnswer = True
                            iCnt = iCnt + 1
                            If glDraft.Teams(iTm).Players(1, 0) > 25 Then
                                iTX = .RB.DVP.ADVR
                            End If
                            iTX = iTX * fGetFactor(iTm, True, True)
                            If iTX > mBest Then
                                mBest = iTX
                                glDraft.LastPicked = iH
                                glDraft.SelectedStarter = -1
                            End If

                        End If
                    End With
                Next iX
                If sAnswer = False Then
                    If rPVG = 0 Then
                        rPVG = -1
                    Else
                        rPVG = 0
                    End If
                End If
            Loop Until sAnswer = True Or rPVG = -1
        End If
    End Sub
    ''' <summary>
    ''' Runs while column 2 of row 3 is below 4 × rGames. The value is Rec.DVP.DVP. Once a pick is
    ''' made, the scan stops after 51 unheld entries have been seen.
    ''' </summary>
    Public Sub GetWRBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iY As Integer
        Dim iCnt As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rGames As Integer

        sAnswer = False
        rGames = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        If glDraft.Teams(iTm).Players(3, 2) < 4 * rGames _
        And glDraft.Players(3) > 0 Then
            'OK then He Only Wants One Backup
            For iX = 1 To UBound(glDraft.AISort.WR)
                iH = glDraft.AISort.WR(iX, 1)
                With glPlayersDB(iH)
                    iW = .Rec.DVP.DVP
                    iTX = iW
                    iY = .DraftYear
                    If .Team = 0 Then
                        iCnt = iCnt + 1
                        iTX = iTX * fGetFactor(iTm, True, False)
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            If iCnt > 50 Then Exit For
                        End If
                        If sAnswer = True And iCnt > 50 Then
                            Exit For
                        End If
                    End If
                End With
            Next iX
        End If
    End Sub
    ''' <summary>
    ''' Same scoring as GetWRBackup, but it runs only while column 2 of row 3 is below 1 × rGames.
    ''' It is called only under Y50.
    ''' </summary>
    Public Sub GetFLBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iCnt As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rGames As Integer

        sAnswer = False
        rGames = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        'Surprise guy they need a FL but he wants a backup first
        If glDraft.Teams(iTm).Players(3, 2) < 1 * rGames _
        And glDraft.Players(3) > 0 Then
            'OK then He Only Wants One Backup
            For iX = 1 To UBound(glDraft.AISort.WR)
                iH = glDraft.AISort.WR(iX, 1)
                With glPlayersDB(iH)
                    iW = .Rec.DVP.DVP
                    iTX = iW
                    If .Team = 0 Then
                        iCnt = iCnt + 1
                        iTX = iTX * fGetFactor(iTm, True, False)
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            If iCnt > 50 Then Exit For
                        End If
                        If sAnswer = True And iCnt > 50 Then
                            Exit For
                        End If
                    End If
                End With
            Next iX
        End If
    End Sub
    ''' <summary>
    ''' Runs while column 2 of row 4 is below 2 × rGames. It scores Rec.DVP.DVP and caps the scan at
    ''' about 21 unheld entries once something is chosen.
    ''' </summary>
    Public Sub GetTEBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iCnt As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rGames As Integer

        'OK Lowest on Priority Ol' TE2
        sAnswer = False
        rGames = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        If glDraft.Teams(iTm).Players(4, 2) < 2 * rGames _
        And glDraft.Players(4) > 0 Then
            'OK then He Only Wants One Backup
            For iX = 1 To UBound(glDraft.AISort.TE)
                iH = glDraft.AISort.TE(iX, 1)
                iW = glDraft.AISort.TE(iX, 2)
                With glPlayersDB(iH)
                    iTX = .DVCross
                    If .Team = 0 Then
                        iTX = .Rec.DVP.DVP
                        iTX = iTX * fGetFactor(iTm, True, False)
                        iCnt = iCnt + 1
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            If iCnt > 20 Then Exit For
                        End If

                        If sAnswer = True And iCnt > 20 Then
                            Exit For
                        End If
                    End If
                End With
            Next iX
        End If
    End Sub
    ''' <summary>
    ''' Y50 counterpart of GetTEBackup with a looser threshold of 4 × rGames on column 2 of row 4.
    ''' </summary>
    Public Sub GetEBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iCnt As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rGames As Integer

        'OK Lowest on Priority Ol' TE2
        sAnswer = False
        rGames = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        If glDraft.Teams(iTm).Players(4, 2) < 4 * rGames _
        And glDraft.Players(4) > 0 Then
            'OK then He Only Wants One Backup
            For iX = 1 To UBound(glDraft.AISort.TE)
                iH = glDraft.AISort.TE(iX, 1)
                iW = glDraft.AISort.TE(iX, 2)
                With glPlayersDB(iH)
                    iTX = .DVCross
                    If .Team = 0 Then
                        iTX = .Rec.DVP.DVP
                        iTX = iTX * fGetFactor(iTm, True, False)
                        iCnt = iCnt + 1
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            If iCnt > 20 Then Exit For
                        End If

                        If sAnswer = True And iCnt > 20 Then
                            Exit For
                        End If
                    End If
                End With
            Next iX
        End If
    End Sub
    ''' <summary>
    ''' Skipped entirely when fOLOK reports the line covered or fCOK reports centers covered.
    ''' Otherwise it runs while column 1 of row 9 is below 3. It takes the first unheld C entry
    ''' whose DVCross beats mBest and stops there.
    ''' </summary>
    Public Sub GetCBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rPVG As Integer

        sAnswer = False
        rPVG = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        If fOLOK() = True Then Exit Sub
        If fCOK() = True Then Exit Sub
        If glDraft.Players(9) > 0 Then
            If glDraft.Teams(iTm).Players(9, 1) < 3 Then
                For iX = 1 To UBound(glDraft.AISort.C)
                    iH = glDraft.AISort.C(iX, 1)
                    iW = glDraft.AISort.C(iX, 2)
                    With glDefDB(iH)
                        iTX = .DVCross
                        If .Team = 0 Then
                            iTX = iTX * fGetFactor(iTm, True, True)
                            If iTX > mBest Then
                                mBest = iTX
                                glDraft.LastPicked = -iH
                                glDraft.SelectedStarter = -1
                                sAnswer = True
                                Exit For
                            End If
                        End If
                    End With
                Next iX
            End If
        End If
    End Sub
    ''' <summary>
    ''' Guard backup: skipped when fOLOK is true. It requires column 1 of row 10 below 4 and takes
    ''' the first unheld entry whose DVCross beats mBest.
    ''' </summary>
    Public Sub GetGBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rPVG As Integer

        sAnswer = False
        rPVG = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        If fOLOK() = True Then Exit Sub
        If glDraft.Players(10) > 0 Then
            If glDraft.Teams(iTm).Players(10, 1) < 4 Then
                For iX = 1 To UBound(glDraft.AISort.G)
                    iH = glDraft.AISort.G(iX, 1)
                    iW = glDraft.AISort.G(iX, 2)
                    With glDefDB(iH)
                        iTX = .DVCross
                        If .Team = 0 Then
                            iTX = iTX * fGetFactor(iTm, True, True)
                            If iTX > mBest Then
                                mBest = iTX
                                glDraft.LastPicked = -iH
                                glDraft.SelectedStarter = -1
                                sAnswer = True
                                Exit For
                            End If
                        End If
                    End With
                Next iX
            End If
        End If


    End Sub
    ''' <summary>
    ''' True only when column 1 of row 9 is exactly 2 and column 2 has reached the count from
    ''' fGetPVGames. With a count of 16, two centers totalling 16 give True, while three centers, or
    ''' two totalling 15, give False.
    ''' </summary>
    Public Function fCOK() As Boolean
        Dim iTest As Integer
        Dim iC As Integer
        Dim iT As Integer
        Dim iTm As Integer
        Dim iG As Integer

        iTest = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        iC = 0
        iT = 0
        For iG = 9 To 9
            iC = iC + glDraft.Teams(iTm).Players(iG, 2)
            iT = iT + glDraft.Teams(iTm).Players(iG, 1)
        Next
        If iT = 2 And iC >= iTest Then
            Return True
        End If

        Return False

    End Function
    ''' <summary>
    ''' Sums columns 1 and 2 over rows 9 to 12. It returns True when the column 2 total exceeds 8
    ''' times the game count (129 or more at 16), or when the column 1 total reaches 10.
    ''' </summary>
    Public Function fOLOK() As Boolean
        Dim iTest As Integer
        Dim iC As Integer
        Dim iT As Integer
        Dim iTm As Integer
        Dim iG As Integer

        iTest = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        iC = 0
        iT = 0
        For iG = 9 To 12
            iC = iC + glDraft.Teams(iTm).Players(iG, 2)
            iT = iT + glDraft.Teams(iTm).Players(iG, 1)
        Next

        If iC > iTest * 8 Then
            Return True
        End If

        If iT >= 10 Then
            Return True
        End If
        fOLOK = False
    End Function
    ''' <summary>
    ''' Tackle backup: unlike the C, G and OL routines, it scores the sort weight from column 2 of
    ''' the list rather than DVCross.
    ''' </summary>
    Public Sub GetTBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rPVG As Integer

        sAnswer = False
        rPVG = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        If fOLOK() = True Then Exit Sub
        If glDraft.Players(11) > 0 Then
            If glDraft.Teams(iTm).Players(11, 1) < 4 Then
                For iX = 1 To UBound(glDraft.AISort.T)
                    iH = glDraft.AISort.T(iX, 1)
                    iW = glDraft.AISort.T(iX, 2)
                    With glDefDB(iH)
                        iTX = .DVCross
                        If .Team = 0 Then
                            iW = iW * fGetFactor(iTm, True, False)
                            If iW > mBest Then
                                mBest = iW
                                glDraft.LastPicked = -iH
                                glDraft.SelectedStarter = -1
                                sAnswer = True
                                Exit For
                            End If
                        End If
                    End With
                Next iX
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs only while column 2 of row 12 is below 8 × rPVG and fOLOK is false. It takes the first
    ''' unheld entry beating mBest.
    ''' </summary>
    Public Sub GetOLBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rPVG As Integer


        sAnswer = False
        rPVG = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        If fOLOK() = True Then Exit Sub
        If (glDraft.Teams(iTm).Players(12, 2)) < rPVG * 8 And _
            glDraft.Players(12) > 0 Then
            For iX = 1 To UBound(glDraft.AISort.OL)
                iH = glDraft.AISort.OL(iX, 1)
                iW = glDraft.AISort.OL(iX, 2)
                With glDefDB(iH)
                    iTX = .DVCross
                    If .Team = 0 Then
                        iTX = iTX * fGetFactor(iTm, True, False)
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = -iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            Exit For
                        End If

                    End If
                End With
            Next iX
        End If


    End Sub
    ''' <summary>
    ''' Front backups first add column 2 over rows 13 to 15 and skip when the total exceeds 6 ×
    ''' rPVG. DE then needs its own column 2 below 3 × rPVG. With rPVG 16, a front total of 97 stops
    ''' all three front routines.
    ''' </summary>
    Public Sub GetDEBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iCnt As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rPVG As Integer

        sAnswer = False
        rPVG = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        iCnt = 0
        For iX = 13 To 15
            iCnt = iCnt + glDraft.Teams(iTm).Players(iX, 2)
        Next
        If iCnt > rPVG * 6 Then Exit Sub
        If (glDraft.Teams(iTm).Players(13, 2)) < rPVG * 3 And _
        glDraft.Players(13) > 0 Then
            For iX = 1 To UBound(glDraft.AISort.DE)
                iH = glDraft.AISort.DE(iX, 1)
                iW = glDraft.AISort.DE(iX, 2)
                With glDefDB(iH)
                    iTX = .DVCross
                    If .Team = 0 Then
                        iTX = iTX * fGetFactor(iTm, True, False)
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = -iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            Exit For
                        End If
                    End If
                End With
            Next iX
        End If


    End Sub
    ''' <summary>
    ''' DT uses the same front total check and a 3 × rPVG limit on row 14.
    ''' </summary>
    Public Sub GetDTBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iCnt As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rPVG As Integer

        sAnswer = False
        rPVG = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        iCnt = 0
        For iX = 13 To 15
            iCnt = iCnt + glDraft.Teams(iTm).Players(iX, 2)
        Next
        If iCnt > rPVG * 6 Then Exit Sub
        If (glDraft.Teams(iTm).Players(14, 2)) < rPVG * 3 And _
        glDraft.Players(14) > 0 Then
            For iX = 1 To UBound(glDraft.AISort.DT)
                iH = glDraft.AISort.DT(iX, 1)
                iW = glDraft.AISort.DT(iX, 2)
                With glDefDB(iH)
                    iTX = .DVCross
                    If .Team = 0 Then
                        iTX = iTX * fGetFactor(iTm, True, False)
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = -iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            Exit For
                        End If
                    End If
                End With
            Next iX
        End If
    End Sub
    ''' <summary>
    ''' DL uses the same front total check, but its own row 15 may reach 6 × rPVG, twice the DE and
    ''' DT limit.
    ''' </summary>
    Public Sub GetDLBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iCnt As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rPVG As Integer

        sAnswer = False
        rPVG = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        iCnt = 0
        For iX = 13 To 15
            iCnt = iCnt + glDraft.Teams(iTm).Players(iX, 2)
        Next

        If iCnt > rPVG * 6 Then Exit Sub

        If (glDraft.Teams(iTm).Players(15, 2)) < rPVG * 6 And _
        glDraft.Players(15) > 0 Then
            For iX = 1 To UBound(glDraft.AISort.DL)
                iH = glDraft.AISort.DL(iX, 1)
                iW = glDraft.AISort.DL(iX, 2)
                With glDefDB(iH)
                    iTX = .DVCross
                    If .Team = 0 Then
                        iTX = iTX * fGetFactor(iTm, True, False)
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = -iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            Exit For
                        End If
                    End If
                End With
            Next iX
        End If
    End Sub
    ''' <summary>
    ''' Linebacker backup has no group total. It needs only column 2 of row 16 below 7 × rPVG.
    ''' </summary>
    Public Sub GetLBBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rPVG As Integer

        sAnswer = False
        rPVG = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        If (glDraft.Teams(iTm).Players(16, 2)) < rPVG * 7 And _
        glDraft.Players(16) > 0 Then
            For iX = 1 To UBound(glDraft.AISort.LB)
                iH = glDraft.AISort.LB(iX, 1)
                iW = glDraft.AISort.LB(iX, 2)
                With glDefDB(iH)
                    iTX = .DVCross
                    If .Team = 0 Then
                        iTX = iTX * fGetFactor(iTm, True, False)
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = -iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            Exit For
                        End If
                    End If
                End With
            Next iX
        End If
    End Sub
    ''' <summary>
    ''' Secondary backups add column 2 over rows 17 to 19 and skip above 6 × rPVG. CB then needs row
    ''' 17 below 3 × rPVG.
    ''' </summary>
    Public Sub GetCBBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iCnt As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rPVG As Integer

        sAnswer = False
        rPVG = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        'OK Do The DBs Now
        iCnt = 0
        For iX = 17 To 19
            iCnt = iCnt + glDraft.Teams(iTm).Players(iX, 2)
        Next

        If iCnt > rPVG * 6 Then Exit Sub

        If (glDraft.Teams(iTm).Players(17, 2)) < rPVG * 3 And _
        glDraft.Players(17) > 0 Then
            For iX = 1 To UBound(glDraft.AISort.CB)
                iH = glDraft.AISort.CB(iX, 1)
                iW = glDraft.AISort.CB(iX, 2)
                With glDefDB(iH)
                    iTX = .DVCross
                    If .Team = 0 Then
                        iTX = iTX * fGetFactor(iTm, True, False)
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = -iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            Exit For
                        End If
                    End If
                End With
            Next iX
        End If

    End Sub
    ''' <summary>
    ''' S mirrors the CB rule on row 18.
    ''' </summary>
    Public Sub GetSBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iCnt As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rPVG As Integer

        sAnswer = False
        rPVG = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        'OK Do The DBs Now
        iCnt = 0
        For iX = 17 To 19
            iCnt = iCnt + glDraft.Teams(iTm).Players(iX, 2)
        Next

        If iCnt > rPVG * 6 Then Exit Sub

        If (glDraft.Teams(iTm).Players(18, 2)) < rPVG * 3 And _
        glDraft.Players(18) > 0 Then
            For iX = 1 To UBound(glDraft.AISort.S)
                iH = glDraft.AISort.S(iX, 1)
                iW = glDraft.AISort.S(iX, 2)
                With glDefDB(iH)
                    iTX = .DVCross
                    If .Team = 0 Then
                        iTX = iTX * fGetFactor(iTm, True, False)
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = -iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            Exit For
                        End If
                    End If
                End With
            Next iX
        End If

    End Sub
    ''' <summary>
    ''' DB mirrors the rule on row 19, with the looser 6 × rPVG limit.
    ''' </summary>
    Public Sub GetDBBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iCnt As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rPVG As Integer

        sAnswer = False
        rPVG = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        'OK Do The DBs Now
        iCnt = 0
        For iX = 17 To 19
            iCnt = iCnt + glDraft.Teams(iTm).Players(iX, 2)
        Next

        If iCnt > rPVG * 6 Then Exit Sub

        If (glDraft.Teams(iTm).Players(19, 2)) < rPVG * 6 And _
        glDraft.Players(19) > 0 Then
            For iX = 1 To UBound(glDraft.AISort.DB)
                iH = glDraft.AISort.DB(iX, 1)
                iW = glDraft.AISort.DB(iX, 2)
                With glDefDB(iH)
                    iTX = .DVCross
                    If .Team = 0 Then
                        iTX = iTX * fGetFactor(iTm, True, False)
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = -iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            Exit For
                        End If
                    End If
                End With
            Next iX
        End If

    End Sub
    ''' <summary>
    ''' iCnt is rGames minus column 0 of row 5 and is positive when the team is short. It runs when
    ''' column 2 is below KMin or iCnt is positive, with column 1 below 3. Up to three passes
    ''' follow, each taking the first unheld K whose K.DVP.DV beats mBest and stopping there.
    ''' </summary>
    Public Sub GetKBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iY As Integer
        Dim iCnt As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rGames As Integer

        sAnswer = False
        rGames = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        iCnt = rGames - glDraft.Teams(iTm).Players(5, 0)
        If ((glDraft.Teams(iTm).Players(5, 2) < glDraftOpt.KMin) Or iCnt > 0) _
            And glDraft.Players(5) > 0 And glDraft.Teams(iTm).Players(5, 1) < 3 Then
            'Ok Lets See
            Dim iMinQ As Integer
            Dim iMaxQ As Integer
            'OK NOw if I want at least 15 and I have 3 I want 10 to 12 But If I have 15 I only want or need
            'Up To 3
            iMinQ = glDraftOpt.KMin - glDraft.Teams(iTm).Players(5, 2)
            ' iMinQ is the attempt shortfall against KMin, and the window runs from iMinQ to iMinQ
            ' + 3. KMin 15 with 3 already gives 12 to 15. Once past KMin, the window is 5 to 8.
            If iMinQ < 0 Then iMinQ = 5
            iMaxQ = iMinQ + 3
            'OK Take Expeirnced Ks First, those with a few returing Experinec Slots
            For iX = 1 To UBound(glDraft.AISort.K)
                iH = glDraft.AISort.K(iX, 1)
                iW = glDraft.AISort.K(iX, 2)
                With glPlayersDB(iH)
                    iTX = .DVCross
                    ' iY is rGames minus InjRat. The first pass requires iY above iCnt as well as
                    ' BaseFG_Att inside the window.
                    iY = rGames - .InjRat
                    If .Team = 0 And .K.BaseFG_Att >= iMinQ And .K.BaseFG_Att <= iMaxQ _
                    And iY > iCnt Then
                        iTX = .K.DVP.DV
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            Exit For
                        End If
                    End If
                End With
            Next iX
            ' The second pass ignores attempts and requires InjRat above iCnt.
            If sAnswer = False Then
                'No He dOesnt Want An Experinced K Just Get Him A Hurt One
                For iX = 1 To UBound(glDraft.AISort.K)
                    iH = glDraft.AISort.K(iX, 1)
                    iW = glDraft.AISort.K(iX, 2)
                    With glPlayersDB(iH)
                        iTX = .DVCross
                        If .Team = 0 And .InjRat > iCnt Then
                            iTX = .K.DVP.DV
                            If iTX > mBest Then
                                mBest = iTX
                                glDraft.LastPicked = iH
                                glDraft.SelectedStarter = -1
                                sAnswer = True
                                Exit For
                            End If
                        End If
                    End With
                Next iX
            End If
            ' The third pass accepts any unheld kicker.
            If sAnswer = False Then
                'Whih BURNS Forget A Veteran Just Whos Best?
                For iX = 1 To UBound(glDraft.AISort.K)
                    iH = glDraft.AISort.K(iX, 1)
                    iW = glDraft.AISort.K(iX, 2)
                    With glPlayersDB(iH)
                        iTX = .DVCross
                        If .Team = 0 Then
                            iTX = .K.DVP.DV
                            If iTX > mBest Then
                                mBest = iTX
                                glDraft.LastPicked = iH
                                glDraft.SelectedStarter = -1
                                sAnswer = True
                                Exit For
                            End If
                        End If
                    End With
                Next iX
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same three-pass scheme as GetKBackup, using PMin, BaseP_Att and P.DVP.DV. A negative iMinQ
    ''' is kept as is, so PMin 10 with 14 already gives a window of -4 to -1.
    ''' </summary>
    Public Sub GetPBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iY As Integer
        Dim iCnt As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rGames As Integer

        sAnswer = False
        rGames = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        iCnt = rGames - glDraft.Teams(iTm).Players(6, 0)

        If ((glDraft.Teams(iTm).Players(6, 2) < glDraftOpt.PMin Or iCnt > 0) _
            And glDraft.Players(6) > 0 And glDraft.Teams(iTm).Players(6, 1) < 3) Then
            'Ok Lets See
            Dim iMinQ As Integer
            Dim iMaxQ As Integer
            'OK NOw if I want at least 15 and I have 3 I want 10 to 12 But If I have 15 I only want or need
            'Up To 3
            iMinQ = glDraftOpt.PMin - glDraft.Teams(iTm).Players(6, 2)
            iMaxQ = iMinQ + 3
            For iX = 1 To UBound(glDraft.AISort.P)
                iH = glDraft.AISort.P(iX, 1)
                iW = glDraft.AISort.P(iX, 2)
                With glPlayersDB(iH)
                    iTX = .DVCross
                    iY = rGames - .InjRat
                    If .Team = 0 And .P.BaseP_Att >= iMinQ And .P.BaseP_Att <= iMaxQ _
                    And iY > iCnt Then
                        iTX = .P.DVP.DV
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            Exit For
                        End If
                    End If
                End With
            Next iX
            If sAnswer = False Then
                For iX = 1 To UBound(glDraft.AISort.P)
                    iH = glDraft.AISort.P(iX, 1)
                    iW = glDraft.AISort.P(iX, 2)
                    With glPlayersDB(iH)
                        iTX = .DVCross
                        If .Team = 0 And .InjRat > iCnt Then

                            iTX = .P.DVP.DV
                            If iTX > mBest Then
                                mBest = iTX
                                glDraft.LastPicked = iH
                                glDraft.SelectedStarter = -1
                                sAnswer = True
                                Exit For
                            End If
                        End If
                    End With
                Next iX
            End If

            If sAnswer = False Then
                'OK Whos the best guy I can get?
                For iX = 1 To UBound(glDraft.AISort.P)
                    iH = glDraft.AISort.P(iX, 1)
                    iW = glDraft.AISort.P(iX, 2)
                    With glPlayersDB(iH)
                        iTX = .DVCross
                        If .Team = 0 Then
                            iTX = .P.DVP.DV
                            If iTX > mBest Then
                                mBest = iTX
                                glDraft.LastPicked = iH
                                glDraft.SelectedStarter = -1
                                sAnswer = True
                                Exit For
                            End If
                        End If
                    End With
                Next iX
            End If
        End If
    End Sub
    ''' <summary>
    ''' Kick return version of the three-pass scheme. It applies while column 1 of row 7 is below 5
    ''' and uses KRMin, BaseKR_Att and KR.DVP.DV. iMinQ is not adjusted when negative.
    ''' </summary>
    Public Sub GetKRBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iY As Integer
        Dim iCnt As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rGames As Integer

        sAnswer = False
        rGames = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        iCnt = rGames - glDraft.Teams(iTm).Players(7, 0)
        If ((glDraft.Teams(iTm).Players(7, 2) < glDraftOpt.KRMin Or iCnt > 0) _
            And glDraft.Players(7) > 0 And glDraft.Teams(iTm).Players(7, 1) < 5) Then
            'Ok Lets See
            If glDraft.Teams(iTm).Players(7, 1) > 5 Then iTm = iTm
            Dim iMinQ As Integer
            Dim iMaxQ As Integer
            'OK NOw if I want at least 15 and I have 3 I want 10 to 12 But If I have 15 I only want or need
            'Up To 3
            iMinQ = glDraftOpt.KRMin - glDraft.Teams(iTm).Players(7, 2)
            iMaxQ = iMinQ + 3
            'OK Take Expeirnced Ks First, those with a few returing Experinec Slots
            For iX = 1 To UBound(glDraft.AISort.KR)
                iH = glDraft.AISort.KR(iX, 1)
                iW = glDraft.AISort.KR(iX, 2)
                With glPlayersDB(iH)
                    iTX = .DVCross
                    iY = rGames - .InjRat
                    If .Team = 0 And .KR.BaseKR_Att >= iMinQ And .KR.BaseKR_Att <= iMaxQ _
                    And iY > iCnt Then
                        iTX = .KR.DVP.DV
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            Exit For
                        End If
                    End If
                End With
            Next iX
            If sAnswer = False Then
                'No He dOesnt Want An Experinced K Just Get Him A Hurt One
                For iX = 1 To UBound(glDraft.AISort.KR)
                    iH = glDraft.AISort.KR(iX, 1)
                    iW = glDraft.AISort.KR(iX, 2)
                    With glPlayersDB(iH)
                        iTX = .DVCross
                        If .Team = 0 And .InjRat > iCnt Then
                            iTX = .KR.DVP.DV
                            If iTX > mBest Then
                                mBest = iTX
                                glDraft.LastPicked = iH
                                glDraft.SelectedStarter = -1
                                sAnswer = True
                                Exit For
                            End If
                        End If
                    End With
                Next iX
            End If
            If sAnswer = False Then
                'Whih BURNS Forget A Veteran Just Whos Best?
                For iX = 1 To UBound(glDraft.AISort.KR)
                    iH = glDraft.AISort.KR(iX, 1)
                    iW = glDraft.AISort.KR(iX, 2)
                    With glPlayersDB(iH)
                        iTX = .DVCross
                        If .Team = 0 Then
                            iTX = .KR.DVP.DV
                            If iTX > mBest Then
                                mBest = iTX
                                glDraft.LastPicked = iH
                                glDraft.SelectedStarter = -1
                                sAnswer = True
                                Exit For
                            End If
                        End If
                    End With
                Next iX
            End If
        End If

    End Sub
    ''' <summary>
    ''' Punt return version, applied while column 1 of row 8 is below 5. It uses PRMin, BasePR_Att
    ''' and PR.DVP.DV, with the same rGames - InjRat test in the first pass.
    ''' </summary>
    Public Sub GetPRBackup()
        Dim iX As Integer
        Dim iH As Integer
        Dim iW As Integer
        Dim iY As Integer
        Dim iCnt As Integer
        Dim iTX As Integer
        Dim iTm As Integer
        Dim sAnswer As Boolean
        Dim rGames As Integer

        sAnswer = False
        rGames = Draft_AI_Sort.fGetPVGames(False)
        iTm = glDraft.Order(glDraft.Pick)
        iCnt = rGames - glDraft.Teams(iTm).Players(8, 0)
        If ((glDraft.Teams(iTm).Players(8, 2) < glDraftOpt.PRMin Or iCnt > 0) _
            And glDraft.Players(8) > 0 And glDraft.Teams(iTm).Players(8, 1) < 5) Then
            'Ok Lets See
            Dim iMinQ As Integer
            Dim iMaxQ As Integer
            'OK NOw if I want at least 15 and I have 3 I want 10 to 12 But If I have 15 I only want or need
            'Up To 3
            iMinQ = glDraftOpt.PRMin - glDraft.Teams(iTm).Players(8, 2)
            iMaxQ = iMinQ + 3
            'OK Take Expeirnced Ks First, those with a few returing Experinec Slots
            For iX = 1 To UBound(glDraft.AISort.PR)
                iH = glDraft.AISort.PR(iX, 1)
                iW = glDraft.AISort.PR(iX, 2)
                With glPlayersDB(iH)
                    iTX = .DVCross
                    iY = rGames - .InjRat
                    If .Team = 0 And .PR.BasePR_Att >= iMinQ And .PR.BasePR_Att <= iMaxQ _
                    And iY > iCnt Then
                        iTX = .PR.DVP.DV
                        If iTX > mBest Then
                            mBest = iTX
                            glDraft.LastPicked = iH
                            glDraft.SelectedStarter = -1
                            sAnswer = True
                            Exit For
                        End If
                    End If
                End With
            Next iX
            If sAnswer = False Then
                'No He dOesnt Want An Experinced K Just Get Him A Hurt One
                For iX = 1 To UBound(glDraft.AISort.PR)
                    iH = glDraft.AISort.PR(iX, 1)
                    iW = glDraft.AISort.PR(iX, 2)
                    With glPlayersDB(iH)
                        iTX = .DVCross
                        If .Team = 0 And .InjRat > iCnt Then

                            iTX = .PR.DVP.DV
                            If iTX > mBest Then
                                mBest = iTX
                                glDraft.LastPicked = iH
                                glDraft.SelectedStarter = -1
                                sAnswer = True
                                Exit For
                            End If
                        End If
                    End With
                Next iX
            End If
            If sAnswer = False Then
                'Whih BURNS Forget A Veteran Just Whos Best?
                For iX = 1 To UBound(glDraft.AISort.PR)
                    iH = glDraft.AISort.PR(iX, 1)
                    iW = glDraft.AISort.PR(iX, 2)
                    With glPlayersDB(iH)
                        iTX = .DVCross
                        If .Team = 0 Then
                            iTX = .PR.DVP.DV
                            If iTX > mBest Then
                                mBest = iTX
                                glDraft.LastPicked = iH
                                glDraft.SelectedStarter = -1
                                sAnswer = True
                                Exit For
                            End If
                        End If
                    End With
                Next iX
            End If
        End If

    End Sub
End Module
