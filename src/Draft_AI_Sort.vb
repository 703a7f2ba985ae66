''' <summary>
''' Ranks every undrafted player (Team = 0) in the offensive and defensive databases, position by
''' position, for AI draft decisions. Each position gets its own two-column table in glDraft.AISort,
''' filled with the database index in column 1 and a value in column 2, then bubble-sorted into
''' descending value order. When asked, it also records in glDraft.Starter the value found at a
''' fixed depth in each sorted table, where the depth is the league's game count times a
''' per-position multiplier. fGetPVGames supplies that game count, falling back to 16 when no usable
''' figure is set.
''' </summary>
Module Draft_AI_Sort

    ''' <summary>
    ''' Rebuilds all position tables from scratch on each call; sStart only controls whether the
    ''' glDraft.Starter thresholds are also written, so with False the tables are refreshed but
    ''' Starter keeps whatever it held before.
    ''' </summary>
    Public Sub AIDraftSort(sStart As Boolean)
        Dim q As Integer, bRePass As Boolean, ctr As Integer, tmp As Integer
        Dim Sorted As Integer, Pos As Integer
        ' Fill counters for the defensive-database tables, one slot per table (1 C, 2 G, 3 T, 4
        ' OL, 5 DE, 6 DT, 7 DL, 8 LB, 9 CB, 10 S, 11 DB); slot 0 is never used. Being local, they
        ' start at zero on every call.
        Dim Defsorted(11) As Integer

        ' ReDim without Preserve discards the previous table, so rows never written below stay
        ' zero; row 0 and column 0 are never filled because all loops here start at 1.
        ReDim glDraft.AISort.QB(glDraft.Players(0), 2)
        Sorted = 0
        ' Index 0 of glPlayersDB is skipped; only players with Team = 0 and flagged as QBs are
        ' taken, in database order.
        For q = 1 To glPlayersDB.Count - 1
            If (glPlayersDB(q).Team = 0) And (glPlayersDB(q).QB.IsQB = True) Then
                Sorted += 1
                glDraft.AISort.QB(Sorted, 1) = q 'Player DB index
                glDraft.AISort.QB(Sorted, 2) = glPlayersDB(q).DVCross 'Player DV
            End If
        Next q
        ' Bubble sort: keep making passes until one pass completes with no swap, at which point
        ' bRePass stays True and the table is ordered.
        Do 'Sort QBs
            bRePass = True
            ' This pass runs over the allocated size glDraft.Players(0) rather than the Sorted
            ' count, so any unfilled zero rows take part in the comparisons too.
            For ctr = 1 To glDraft.Players(0) - 1
                ' Swapping only when the left value is strictly smaller gives descending order,
                ' and players with equal values keep their database order.
                If glDraft.AISort.QB(ctr, 2) < glDraft.AISort.QB(ctr + 1, 2) Then
                    tmp = glDraft.AISort.QB(ctr, 2)
                    glDraft.AISort.QB(ctr, 2) = glDraft.AISort.QB(ctr + 1, 2)
                    glDraft.AISort.QB(ctr + 1, 2) = tmp
                    ' The index column is swapped along with the value so each row still pairs a
                    ' player with his own value.
                    tmp = glDraft.AISort.QB(ctr, 1)
                    glDraft.AISort.QB(ctr, 1) = glDraft.AISort.QB(ctr + 1, 1)
                    glDraft.AISort.QB(ctr + 1, 1) = tmp
                    bRePass = False
                End If
            Next ctr
        Loop Until bRePass
        ' The Else belongs to the inner If, so nothing happens when sStart is False. With 16 games
        ' the QB threshold is the value at rank 32 when more than 32 rows exist; with Players(0) =
        ' 20 it is the value in row 20 instead; with Players(0) = 0 it reads row 0, which is
        ' always 0.
        If sStart Then If glDraft.Players(0) > fGetPVGames(False) * 2 Then glDraft.Starter(0) = glDraft.AISort.QB(fGetPVGames(False) * 2, 2) Else glDraft.Starter(0) = glDraft.AISort.QB(glDraft.Players(0), 2)

        ' Running backs are split into two tables from the same pass, each sized by its own
        ' glDraft.Players entry.
        ReDim glDraft.AISort.RB(glDraft.Players(1), 2) 'RB
        ReDim glDraft.AISort.BB(glDraft.Players(2), 2) 'BB
        Sorted = 0
        Pos = 0
        For q = 1 To glPlayersDB.Count - 1
            If (glPlayersDB(q).Team = 0) Then
                If (glPlayersDB(q).RB.Pos > 0) Then
                    ' RB.Pos = 1 sends the player to the BB table; any other positive RB.Pos goes
                    ' to the RB table, and 0 or less means neither.
                    If (glPlayersDB(q).RB.Pos = 1) Then
                        Pos += 1
                        glDraft.AISort.BB(Pos, 1) = q
                        glDraft.AISort.BB(Pos, 2) = glPlayersDB(q).DVCross
                    Else
                        Sorted += 1
                        glDraft.AISort.RB(Sorted, 1) = q
                        glDraft.AISort.RB(Sorted, 2) = glPlayersDB(q).DVCross
                    End If
                End If
            End If
        Next q
        ' Unlike the other sorts here, this pass is bounded by Sorted, the number of rows actually
        ' filled, so unfilled rows at the end of RB are not compared.
        Do 'Sort RBs
            bRePass = True
            For q = 1 To Sorted - 1
                If glDraft.AISort.RB(q, 2) < glDraft.AISort.RB(q + 1, 2) Then
                    tmp = glDraft.AISort.RB(q, 2)
                    glDraft.AISort.RB(q, 2) = glDraft.AISort.RB(q + 1, 2)
                    glDraft.AISort.RB(q + 1, 2) = tmp
                    tmp = glDraft.AISort.RB(q, 1)
                    glDraft.AISort.RB(q, 1) = glDraft.AISort.RB(q + 1, 1)
                    glDraft.AISort.RB(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        ' BB is sorted over its full allocated size glDraft.Players(2), with Pos (its fill count)
        ' not used as the bound.
        Do 'Sort BBs
            bRePass = True
            For q = 1 To glDraft.Players(2) - 1
                If glDraft.AISort.BB(q, 2) < glDraft.AISort.BB(q + 1, 2) Then
                    tmp = glDraft.AISort.BB(q, 2)
                    glDraft.AISort.BB(q, 2) = glDraft.AISort.BB(q + 1, 2)
                    glDraft.AISort.BB(q + 1, 2) = tmp
                    tmp = glDraft.AISort.BB(q, 1)
                    glDraft.AISort.BB(q, 1) = glDraft.AISort.BB(q + 1, 1)
                    glDraft.AISort.BB(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        ' RBs use a depth of three per game: with 16 games, Starter(2) takes the value at rank 48
        ' when more than 48 rows exist, else the last row's value.
        If sStart Then If glDraft.Players(1) > fGetPVGames(False) * 3 Then glDraft.Starter(2) = glDraft.AISort.RB(fGetPVGames(False) * 3, 2) Else glDraft.Starter(2) = glDraft.AISort.RB(glDraft.Players(1), 2)
        ' BB's threshold goes to Starter(20) at two per game, for example rank 32 with 16 games.
        If sStart Then If glDraft.Players(2) > fGetPVGames(False) * 2 Then glDraft.Starter(20) = glDraft.AISort.BB(fGetPVGames(False) * 2, 2) Else glDraft.Starter(20) = glDraft.AISort.BB(glDraft.Players(2), 2)

        ' Receivers are split the same way as backs: one scan of glPlayersDB fills both WR and TE.
        ReDim glDraft.AISort.WR(glDraft.Players(3), 2) 'WR
        ReDim glDraft.AISort.TE(glDraft.Players(4), 2) 'TE
        Sorted = 0
        Pos = 0
        For q = 1 To glPlayersDB.Count - 1
            If (glPlayersDB(q).Team = 0) Then
                If glPlayersDB(q).Rec.Pos > 0 Then
                    ' Rec.Pos = 5 marks the TE table; every other positive Rec.Pos lands in WR.
                    If glPlayersDB(q).Rec.Pos = 5 Then
                        Pos += 1
                        glDraft.AISort.TE(Pos, 1) = q
                        glDraft.AISort.TE(Pos, 2) = glPlayersDB(q).DVCross
                    Else
                        Sorted += 1
                        glDraft.AISort.WR(Sorted, 1) = q
                        glDraft.AISort.WR(Sorted, 2) = glPlayersDB(q).DVCross
                    End If
                End If
            End If
        Next q
        Do 'Sort WRs
            bRePass = True
            For q = 1 To glDraft.Players(3) - 1
                If glDraft.AISort.WR(q, 2) < glDraft.AISort.WR(q + 1, 2) Then
                    tmp = glDraft.AISort.WR(q, 2)
                    glDraft.AISort.WR(q, 2) = glDraft.AISort.WR(q + 1, 2)
                    glDraft.AISort.WR(q + 1, 2) = tmp
                    tmp = glDraft.AISort.WR(q, 1)
                    glDraft.AISort.WR(q, 1) = glDraft.AISort.WR(q + 1, 1)
                    glDraft.AISort.WR(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        Do 'Sort TEs
            bRePass = True
            For q = 1 To glDraft.Players(4) - 1
                If glDraft.AISort.TE(q, 2) < glDraft.AISort.TE(q + 1, 2) Then
                    tmp = glDraft.AISort.TE(q, 2)
                    glDraft.AISort.TE(q, 2) = glDraft.AISort.TE(q + 1, 2)
                    glDraft.AISort.TE(q + 1, 2) = tmp
                    tmp = glDraft.AISort.TE(q, 1)
                    glDraft.AISort.TE(q, 1) = glDraft.AISort.TE(q + 1, 1)
                    glDraft.AISort.TE(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        ' WR threshold at three per game into Starter(3); TE at two per game into Starter(4) on
        ' the next line.
        If sStart Then If glDraft.Players(3) > fGetPVGames(False) * 3 Then glDraft.Starter(3) = glDraft.AISort.WR(fGetPVGames(False) * 3, 2) Else glDraft.Starter(3) = glDraft.AISort.WR(glDraft.Players(3), 2)
        If sStart Then If glDraft.Players(4) > fGetPVGames(False) * 2 Then glDraft.Starter(4) = glDraft.AISort.TE(fGetPVGames(False) * 2, 2) Else glDraft.Starter(4) = glDraft.AISort.TE(glDraft.Players(4), 2)

        ' Kicker, punter and return tables below use position-specific DVP.ADV values instead of
        ' DVCross, and admit players by attempt counts rather than a position code.
        ReDim glDraft.AISort.K(glDraft.Players(5), 2) 'K
        Sorted = 0
        For q = 1 To glPlayersDB.Count - 1
            ' A kicker qualifies if his field-goal, kickoff and extra-point base attempts do not
            ' sum to zero, so a player with any one of them counts.
            If (glPlayersDB(q).Team = 0) And ((glPlayersDB(q).K.BaseFG_Att + glPlayersDB(q).K.BaseKO_Att + glPlayersDB(q).K.BaseXP_Att) <> 0) Then
                Sorted += 1
                glDraft.AISort.K(Sorted, 1) = q
                'BAD Lookup table hack - just use the ADV version which tweaks as per length but is for normal years
                glDraft.AISort.K(Sorted, 2) = glPlayersDB(q).K.DVP.ADV
            End If
        Next q
        ' Same descending bubble sort as above, bounded by glDraft.Players(5).
        Do
            bRePass = True
            For q = 1 To glDraft.Players(5) - 1
                If glDraft.AISort.K(q, 2) < glDraft.AISort.K(q + 1, 2) Then
                    tmp = glDraft.AISort.K(q, 2)
                    glDraft.AISort.K(q, 2) = glDraft.AISort.K(q + 1, 2)
                    glDraft.AISort.K(q + 1, 2) = tmp
                    tmp = glDraft.AISort.K(q, 1)
                    glDraft.AISort.K(q, 1) = glDraft.AISort.K(q + 1, 1)
                    glDraft.AISort.K(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        ' Kicker threshold at two per game stored in Starter(5); for example with 10 games, rank
        ' 20 when more than 20 rows exist.
        If sStart Then If glDraft.Players(5) > fGetPVGames(False) * 2 Then glDraft.Starter(5) = glDraft.AISort.K(fGetPVGames(False) * 2, 2) Else glDraft.Starter(5) = glDraft.AISort.K(glDraft.Players(5), 2)

        ' Punters qualify on a nonzero BaseP_Att; the table is sized by glDraft.Players(6).
        ReDim glDraft.AISort.P(glDraft.Players(6), 2) 'P
        Sorted = 0
        For q = 1 To glPlayersDB.Count - 1
            If (glPlayersDB(q).Team = 0) And (glPlayersDB(q).P.BaseP_Att) <> 0 Then
                Sorted += 1
                glDraft.AISort.P(Sorted, 1) = q
                'BAD Lookup table hack - just use the ADV version which tweaks as per length but is for normal years
                glDraft.AISort.P(Sorted, 2) = glPlayersDB(q).P.DVP.ADV
            End If
        Next q
        Do
            bRePass = True
            For q = 1 To glDraft.Players(6) - 1
                If glDraft.AISort.P(q, 2) < glDraft.AISort.P(q + 1, 2) Then
                    tmp = glDraft.AISort.P(q, 2)
                    glDraft.AISort.P(q, 2) = glDraft.AISort.P(q + 1, 2)
                    glDraft.AISort.P(q + 1, 2) = tmp
                    tmp = glDraft.AISort.P(q, 1)
                    glDraft.AISort.P(q, 1) = glDraft.AISort.P(q + 1, 1)
                    glDraft.AISort.P(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        ' Punter threshold at two per game into Starter(6).
        If sStart Then If glDraft.Players(6) > fGetPVGames(False) * 2 Then glDraft.Starter(6) = glDraft.AISort.P(fGetPVGames(False) * 2, 2) Else glDraft.Starter(6) = glDraft.AISort.P(glDraft.Players(6), 2)

        ' Kick returners qualify on a nonzero BaseKR_Att, sized by glDraft.Players(7).
        ReDim glDraft.AISort.KR(glDraft.Players(7), 2) 'KR
        Sorted = 0
        For q = 1 To glPlayersDB.Count - 1
            If (glPlayersDB(q).Team = 0) And (glPlayersDB(q).KR.BaseKR_Att) <> 0 Then
                Sorted += 1
                glDraft.AISort.KR(Sorted, 1) = q
                'BAD Lookup table hack - just use the ADV version which tweaks as per length but is for normal years
                glDraft.AISort.KR(Sorted, 2) = glPlayersDB(q).KR.DVP.ADV
            End If
        Next q
        Do
            bRePass = True
            For q = 1 To glDraft.Players(7) - 1
                If glDraft.AISort.KR(q, 2) < glDraft.AISort.KR(q + 1, 2) Then
                    tmp = glDraft.AISort.KR(q, 2)
                    glDraft.AISort.KR(q, 2) = glDraft.AISort.KR(q + 1, 2)
                    glDraft.AISort.KR(q + 1, 2) = tmp
                    tmp = glDraft.AISort.KR(q, 1)
                    glDraft.AISort.KR(q, 1) = glDraft.AISort.KR(q + 1, 1)
                    glDraft.AISort.KR(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        ' Kick-return threshold at two per game into Starter(7).
        If sStart Then If glDraft.Players(7) > fGetPVGames(False) * 2 Then glDraft.Starter(7) = glDraft.AISort.KR(fGetPVGames(False) * 2, 2) Else glDraft.Starter(7) = glDraft.AISort.KR(glDraft.Players(7), 2)

        ' Punt returners qualify on a nonzero BasePR_Att, sized by glDraft.Players(8).
        ReDim glDraft.AISort.PR(glDraft.Players(8), 2) 'PR
        Sorted = 0
        For q = 1 To glPlayersDB.Count - 1
            If (glPlayersDB(q).Team = 0) And (glPlayersDB(q).PR.BasePR_Att) <> 0 Then
                Sorted += 1
                glDraft.AISort.PR(Sorted, 1) = q
                'BAD Lookup table hack - just use the ADV version which tweaks as per length but is for normal years
                glDraft.AISort.PR(Sorted, 2) = glPlayersDB(q).PR.DVP.ADV
            End If
        Next q
        Do
            bRePass = True
            For q = 1 To glDraft.Players(8) - 1
                If glDraft.AISort.PR(q, 2) < glDraft.AISort.PR(q + 1, 2) Then
                    tmp = glDraft.AISort.PR(q, 2)
                    glDraft.AISort.PR(q, 2) = glDraft.AISort.PR(q + 1, 2)
                    glDraft.AISort.PR(q + 1, 2) = tmp
                    tmp = glDraft.AISort.PR(q, 1)
                    glDraft.AISort.PR(q, 1) = glDraft.AISort.PR(q + 1, 1)
                    glDraft.AISort.PR(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        ' Punt-return threshold at two per game into Starter(8).
        If sStart Then If glDraft.Players(8) > fGetPVGames(False) * 2 Then glDraft.Starter(8) = glDraft.AISort.PR(fGetPVGames(False) * 2, 2) Else glDraft.Starter(8) = glDraft.AISort.PR(glDraft.Players(8), 2)

        'Defense
        ReDim glDraft.AISort.C(glDraft.Players(9), 2)
        ' All eleven defensive-database tables are reallocated before one shared scan; C, G, T and
        ' OL are filled from OffPos, the rest from DefPos, each sized by glDraft.Players(9)
        ' through (19).
        ReDim glDraft.AISort.G(glDraft.Players(10), 2)
        ReDim glDraft.AISort.T(glDraft.Players(11), 2)
        ReDim glDraft.AISort.OL(glDraft.Players(12), 2)
        ReDim glDraft.AISort.DE(glDraft.Players(13), 2)
        ReDim glDraft.AISort.DT(glDraft.Players(14), 2)
        ReDim glDraft.AISort.DL(glDraft.Players(15), 2)
        ReDim glDraft.AISort.LB(glDraft.Players(16), 2)
        ReDim glDraft.AISort.CB(glDraft.Players(17), 2)
        ReDim glDraft.AISort.S(glDraft.Players(18), 2)
        ReDim glDraft.AISort.DB(glDraft.Players(19), 2)
        ' glDefDB is scanned from index 1 with the same Team = 0 filter as the offensive scans.
        For q = 1 To glDefDB.Count - 1
            If (glDefDB(q).Team = 0) Then
                ' OffPos 7 goes to OL, 8 to C, 9 to 11 to G, 12 to 14 to T; any other OffPos adds
                ' the player to none of these four tables.
                Select Case glDefDB(q).Def.OffPos
                    Case 7 To 7
                        Defsorted(4) += 1
                        glDraft.AISort.OL(Defsorted(4), 1) = q
                        glDraft.AISort.OL(Defsorted(4), 2) = glDefDB(q).DVCross
                    Case 8 To 8
                        Defsorted(1) += 1
                        glDraft.AISort.C(Defsorted(1), 1) = q
                        glDraft.AISort.C(Defsorted(1), 2) = glDefDB(q).DVCross
                    Case 9 To 11
                        Defsorted(2) += 1
                        glDraft.AISort.G(Defsorted(2), 1) = q
                        glDraft.AISort.G(Defsorted(2), 2) = glDefDB(q).DVCross
                    Case 12 To 14
                        Defsorted(3) += 1
                        glDraft.AISort.T(Defsorted(3), 1) = q
                        glDraft.AISort.T(Defsorted(3), 2) = glDefDB(q).DVCross
                End Select
                ' This Select runs independently of the one above, so one player can be entered
                ' both in a line table and in a defensive table. DefPos 15 goes to DL, 16 to DE,
                ' 17 to DT, 18 to 20 to LB, 21 to DB, 22 to 24 to CB, 25 to 27 to S.
                Select Case glDefDB(q).Def.DefPos
                    Case 16 To 16
                        Defsorted(5) += 1
                        glDraft.AISort.DE(Defsorted(5), 1) = q
                        glDraft.AISort.DE(Defsorted(5), 2) = glDefDB(q).DVCross
                    Case 17 To 17
                        Defsorted(6) += 1
                        glDraft.AISort.DT(Defsorted(6), 1) = q
                        glDraft.AISort.DT(Defsorted(6), 2) = glDefDB(q).DVCross
                    Case 15 To 15
                        Defsorted(7) += 1
                        glDraft.AISort.DL(Defsorted(7), 1) = q
                        glDraft.AISort.DL(Defsorted(7), 2) = glDefDB(q).DVCross
                    Case 18 To 20
                        Defsorted(8) += 1
                        glDraft.AISort.LB(Defsorted(8), 1) = q
                        glDraft.AISort.LB(Defsorted(8), 2) = glDefDB(q).DVCross
                    Case 21 To 21
                        Defsorted(11) += 1
                        glDraft.AISort.DB(Defsorted(11), 1) = q
                        glDraft.AISort.DB(Defsorted(11), 2) = glDefDB(q).DVCross
                    Case 22 To 24
                        Defsorted(9) += 1
                        glDraft.AISort.CB(Defsorted(9), 1) = q
                        glDraft.AISort.CB(Defsorted(9), 2) = glDefDB(q).DVCross
                    Case 25 To 27
                        Defsorted(10) += 1
                        glDraft.AISort.S(Defsorted(10), 1) = q
                        glDraft.AISort.S(Defsorted(10), 2) = glDefDB(q).DVCross
                End Select
            End If
        Next q
        ' Each defensive-database table is sorted and, where it has one, given its threshold
        ' before the next table is handled; the order between tables does not matter since they
        ' share no data.
        Do 'Sort Cs
            bRePass = True
            For q = 1 To glDraft.Players(9) - 1
                If glDraft.AISort.C(q, 2) < glDraft.AISort.C(q + 1, 2) Then
                    tmp = glDraft.AISort.C(q, 2)
                    glDraft.AISort.C(q, 2) = glDraft.AISort.C(q + 1, 2)
                    glDraft.AISort.C(q + 1, 2) = tmp
                    tmp = glDraft.AISort.C(q, 1)
                    glDraft.AISort.C(q, 1) = glDraft.AISort.C(q + 1, 1)
                    glDraft.AISort.C(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        ' C threshold at two per game into Starter(9).
        If sStart Then If glDraft.Players(9) > fGetPVGames(False) * 2 Then glDraft.Starter(9) = glDraft.AISort.C(fGetPVGames(False) * 2, 2) Else glDraft.Starter(9) = glDraft.AISort.C(glDraft.Players(9), 2)

        Do 'Sort Gs
            bRePass = True
            For q = 1 To glDraft.Players(10) - 1
                If glDraft.AISort.G(q, 2) < glDraft.AISort.G(q + 1, 2) Then
                    tmp = glDraft.AISort.G(q, 2)
                    glDraft.AISort.G(q, 2) = glDraft.AISort.G(q + 1, 2)
                    glDraft.AISort.G(q + 1, 2) = tmp
                    tmp = glDraft.AISort.G(q, 1)
                    glDraft.AISort.G(q, 1) = glDraft.AISort.G(q + 1, 1)
                    glDraft.AISort.G(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        ' G threshold at three per game into Starter(10); with 16 games that is rank 48.
        If sStart Then If glDraft.Players(10) > fGetPVGames(False) * 3 Then glDraft.Starter(10) = glDraft.AISort.G(fGetPVGames(False) * 3, 2) Else glDraft.Starter(10) = glDraft.AISort.G(glDraft.Players(10), 2)

        Do 'Sort Ts
            bRePass = True
            For q = 1 To glDraft.Players(11) - 1
                If glDraft.AISort.T(q, 2) < glDraft.AISort.T(q + 1, 2) Then
                    tmp = glDraft.AISort.T(q, 2)
                    glDraft.AISort.T(q, 2) = glDraft.AISort.T(q + 1, 2)
                    glDraft.AISort.T(q + 1, 2) = tmp
                    tmp = glDraft.AISort.T(q, 1)
                    glDraft.AISort.T(q, 1) = glDraft.AISort.T(q + 1, 1)
                    glDraft.AISort.T(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        ' T threshold at three per game into Starter(11).
        If sStart Then If glDraft.Players(11) > fGetPVGames(False) * 3 Then glDraft.Starter(11) = glDraft.AISort.T(fGetPVGames(False) * 3, 2) Else glDraft.Starter(11) = glDraft.AISort.T(glDraft.Players(11), 2)

        ' OL is sorted but no Starter entry is written for it.
        Do 'Sort OLs
            bRePass = True
            For q = 1 To glDraft.Players(12) - 1
                If glDraft.AISort.OL(q, 2) < glDraft.AISort.OL(q + 1, 2) Then
                    tmp = glDraft.AISort.OL(q, 2)
                    glDraft.AISort.OL(q, 2) = glDraft.AISort.OL(q + 1, 2)
                    glDraft.AISort.OL(q + 1, 2) = tmp
                    tmp = glDraft.AISort.OL(q, 1)
                    glDraft.AISort.OL(q, 1) = glDraft.AISort.OL(q + 1, 1)
                    glDraft.AISort.OL(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        Do 'Sort DEs
            bRePass = True
            For q = 1 To glDraft.Players(13) - 1
                If glDraft.AISort.DE(q, 2) < glDraft.AISort.DE(q + 1, 2) Then
                    tmp = glDraft.AISort.DE(q, 2)
                    glDraft.AISort.DE(q, 2) = glDraft.AISort.DE(q + 1, 2)
                    glDraft.AISort.DE(q + 1, 2) = tmp
                    tmp = glDraft.AISort.DE(q, 1)
                    glDraft.AISort.DE(q, 1) = glDraft.AISort.DE(q + 1, 1)
                    glDraft.AISort.DE(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        ' DE threshold at three per game into Starter(13).
        If sStart Then If glDraft.Players(13) > fGetPVGames(False) * 3 Then glDraft.Starter(13) = glDraft.AISort.DE(fGetPVGames(False) * 3, 2) Else glDraft.Starter(13) = glDraft.AISort.DE(glDraft.Players(13), 2)

        Do 'Sort DTs
            bRePass = True
            For q = 1 To glDraft.Players(14) - 1
                If glDraft.AISort.DT(q, 2) < glDraft.AISort.DT(q + 1, 2) Then
                    tmp = glDraft.AISort.DT(q, 2)
                    glDraft.AISort.DT(q, 2) = glDraft.AISort.DT(q + 1, 2)
                    glDraft.AISort.DT(q + 1, 2) = tmp
                    tmp = glDraft.AISort.DT(q, 1)
                    glDraft.AISort.DT(q, 1) = glDraft.AISort.DT(q + 1, 1)
                    glDraft.AISort.DT(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        ' DT threshold at three per game into Starter(14).
        If sStart Then If glDraft.Players(14) > fGetPVGames(False) * 3 Then glDraft.Starter(14) = glDraft.AISort.DT(fGetPVGames(False) * 3, 2) Else glDraft.Starter(14) = glDraft.AISort.DT(glDraft.Players(14), 2)

        ' DL is sorted but gets no Starter entry.
        Do 'Sort DLs
            bRePass = True
            For q = 1 To glDraft.Players(15) - 1
                If glDraft.AISort.DL(q, 2) < glDraft.AISort.DL(q + 1, 2) Then
                    tmp = glDraft.AISort.DL(q, 2)
                    glDraft.AISort.DL(q, 2) = glDraft.AISort.DL(q + 1, 2)
                    glDraft.AISort.DL(q + 1, 2) = tmp
                    tmp = glDraft.AISort.DL(q, 1)
                    glDraft.AISort.DL(q, 1) = glDraft.AISort.DL(q + 1, 1)
                    glDraft.AISort.DL(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        Do 'Sort LBs
            bRePass = True
            For q = 1 To glDraft.Players(16) - 1
                If glDraft.AISort.LB(q, 2) < glDraft.AISort.LB(q + 1, 2) Then
                    tmp = glDraft.AISort.LB(q, 2)
                    glDraft.AISort.LB(q, 2) = glDraft.AISort.LB(q + 1, 2)
                    glDraft.AISort.LB(q + 1, 2) = tmp
                    tmp = glDraft.AISort.LB(q, 1)
                    glDraft.AISort.LB(q, 1) = glDraft.AISort.LB(q + 1, 1)
                    glDraft.AISort.LB(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        ' LB uses the deepest multiplier, five per game: with 16 games Starter(16) reads rank 80
        ' when more than 80 rows exist, else the last row.
        If sStart Then If glDraft.Players(16) > fGetPVGames(False) * 5 Then glDraft.Starter(16) = glDraft.AISort.LB(fGetPVGames(False) * 5, 2) Else glDraft.Starter(16) = glDraft.AISort.LB(glDraft.Players(16), 2)

        Do 'Sort CBs
            bRePass = True
            For q = 1 To glDraft.Players(17) - 1
                If glDraft.AISort.CB(q, 2) < glDraft.AISort.CB(q + 1, 2) Then
                    tmp = glDraft.AISort.CB(q, 2)
                    glDraft.AISort.CB(q, 2) = glDraft.AISort.CB(q + 1, 2)
                    glDraft.AISort.CB(q + 1, 2) = tmp
                    tmp = glDraft.AISort.CB(q, 1)
                    glDraft.AISort.CB(q, 1) = glDraft.AISort.CB(q + 1, 1)
                    glDraft.AISort.CB(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        ' CB threshold at three per game into Starter(17).
        If sStart Then If glDraft.Players(17) > fGetPVGames(False) * 3 Then glDraft.Starter(17) = glDraft.AISort.CB(fGetPVGames(False) * 3, 2) Else glDraft.Starter(17) = glDraft.AISort.CB(glDraft.Players(17), 2)

        Do 'Sort Ss
            bRePass = True
            For q = 1 To glDraft.Players(18) - 1
                If glDraft.AISort.S(q, 2) < glDraft.AISort.S(q + 1, 2) Then
                    tmp = glDraft.AISort.S(q, 2)
                    glDraft.AISort.S(q, 2) = glDraft.AISort.S(q + 1, 2)
                    glDraft.AISort.S(q + 1, 2) = tmp
                    tmp = glDraft.AISort.S(q, 1)
                    glDraft.AISort.S(q, 1) = glDraft.AISort.S(q + 1, 1)
                    glDraft.AISort.S(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
        ' S threshold at three per game into Starter(18).
        If sStart Then If glDraft.Players(18) > fGetPVGames(False) * 3 Then glDraft.Starter(18) = glDraft.AISort.S(fGetPVGames(False) * 3, 2) Else glDraft.Starter(18) = glDraft.AISort.S(glDraft.Players(18), 2)

        ' DB is the last table sorted and, like OL and DL, has no Starter entry.
        Do 'Sort DBs
            bRePass = True
            For q = 1 To glDraft.Players(19) - 1
                If glDraft.AISort.DB(q, 2) < glDraft.AISort.DB(q + 1, 2) Then
                    tmp = glDraft.AISort.DB(q, 2)
                    glDraft.AISort.DB(q, 2) = glDraft.AISort.DB(q + 1, 2)
                    glDraft.AISort.DB(q + 1, 2) = tmp
                    tmp = glDraft.AISort.DB(q, 1)
                    glDraft.AISort.DB(q, 1) = glDraft.AISort.DB(q + 1, 1)
                    glDraft.AISort.DB(q + 1, 1) = tmp
                    bRePass = False
                End If
            Next q
        Loop Until bRePass = True
    End Sub

    ''' <summary>
    ''' Returns the game count that scales the ranking depths above; every call in this module
    ''' passes False, reading glDraft.Games.
    ''' </summary>
    Public Function fGetPVGames(bSeason As Boolean) As Integer
        If bSeason Then
            fGetPVGames = glSeasonOpt.PVGames
            ' A season setting below 12 is replaced by 16: for example 10 becomes 16, while 12 or
            ' 14 is returned unchanged.
            If fGetPVGames < 12 Then fGetPVGames = 16
        Else
            fGetPVGames = glDraft.Games
            ' Only an exact 0 falls back to 16 here, so a draft game count of 5 is returned as 5
            ' and gives a QB depth of 10.
            If fGetPVGames = 0 Then fGetPVGames = 16
        End If
    End Function

End Module
