''' <summary>
''' Prepares the league for a draft. It marks the draft started at round 1, pick 1, and saves the
''' team order. It releases players to the pool and counts the draftable players in each position
''' bucket, keeping a copy of those counts in PlayersStart. It wipes each team's record and stat
''' arrays. In a supplemental draft, league ratings are adjusted first, and players already on a
''' team stay there and are not counted.
''' </summary>
Module Draft_Start
    Public Sub StartDraft()
        Dim ftaPosLimit As Integer = 0
        With glDraft
            .Started = True
            .Pick = 1
            .Round = 1
            ' Index 0 gets a placeholder, so StoreOrder(n) holds Order(n) for team n, matching the
            ' 1-based team indexes.
            .StoreOrder.Clear()
            .StoreOrder.Add(0)
            For ftaTeam As Int32 = 1 To glTeamDB.Count - 1
                .StoreOrder.Add(.Order(ftaTeam))
            Next ftaTeam

            'reset pick for each player's draft
            If (.Supplemental) Then AdjustRatings_League()
            ' Index 0 of each player table is skipped. In a regular draft every player goes to
            ' team 0 and is counted. In a supplemental draft only players with no team are, so
            ' rostered players keep their round and pick. One player can add to several buckets: a
            ' quarterback with kick-return attempts counts in bucket 0 and bucket 7.
            For ftaPlayer As Int32 = 1 To glPlayersDB.Count - 1
                With glPlayersDB.Item(ftaPlayer)
                    If Not (glDraft.Supplemental And .Team > 0) Then
                        .Team = 0
                        .DraftRound = 0
                        .DraftPick = 0
                        .SuppDraft = .SuppDraft
                        If (.QB.IsQB) Then glDraft.Players(0) += 1
                        If (.RB.Pos > 1) Then glDraft.Players(1) += 1
                        If (.RB.Pos = 1) Then glDraft.Players(2) += 1
                        If (.Rec.Pos = 6) Then glDraft.Players(3) += 1
                        If (.Rec.Pos = 5) Then glDraft.Players(4) += 1
                        If (.K.BaseFG_Att + .K.BaseKO_Att + .K.BaseXP_Att > 0) Then glDraft.Players(5) += 1
                        If (.P.BaseP_Att <> 0) Then glDraft.Players(6) += 1
                        If (.KR.BaseKR_Att <> 0) Then glDraft.Players(7) += 1
                        If (.PR.BasePR_Att <> 0) Then glDraft.Players(8) += 1
                    End If
                End With
            Next ftaPlayer
            For ftaPlayer As Int32 = 1 To glDefDB.Count - 1
                With glDefDB.Item(ftaPlayer)
                    If Not (glDraft.Supplemental And .Team > 0) Then
                        .Team = 0
                        ' InjRat is zeroed only when all seven defensive ratings are below 5; a
                        ' single rating of 5 or more leaves it unchanged.
                        If .Def.RunOff < 5 AndAlso
                            .Def.PROff < 5 AndAlso
                            .Def.RunDef < 5 AndAlso
                            .Def.PCDef < 5 AndAlso
                            .Def.LPCDef < 5 AndAlso
                            .Def.SackDef < 5 AndAlso
                            .Def.IntDef < 5 Then .InjRat = 0
                        .DraftRound = 0
                        .DraftPick = 0
                        .SuppDraft = .SuppDraft
                        ' Offensive and defensive tallies are separate, so one record can count
                        ' once by OffPos and once by DefPos. Positions outside the listed ranges
                        ' add nothing.
                        Select Case .Def.OffPos
                            Case 7 : glDraft.Players(12) += 1
                            Case 8 : glDraft.Players(9) += 1
                            Case 9 To 11 : glDraft.Players(10) += 1
                            Case 12 To 14 : glDraft.Players(11) += 1
                        End Select
                        Select Case .Def.DefPos
                            Case 15 : glDraft.Players(15) += 1
                            Case 16 : glDraft.Players(13) += 1
                            Case 17 : glDraft.Players(14) += 1
                            Case 18 To 20 : glDraft.Players(16) += 1
                            Case 21 : glDraft.Players(19) += 1
                            Case 22 To 24 : glDraft.Players(17) += 1
                            Case 25 To 27 : glDraft.Players(18) += 1
                        End Select
                    End If
                End With
            Next ftaPlayer

            ' Buckets 0 through 20 are copied only after both tallies finish, so PlayersStart
            ' holds the counts from before any pick.
            For ftaSearch As Int32 = 0 To 20
                glDraft.PlayersStart(ftaSearch) = glDraft.Players(ftaSearch)
            Next ftaSearch

            For ftaTeam As Int32 = 1 To glTeamDB.Count - 1
                glTeamDB.Item(ftaTeam).Draft = True
                glTeamDB.Item(ftaTeam).win = 0
                glTeamDB.Item(ftaTeam).Loss = 0
                glTeamDB.Item(ftaTeam).Tie = 0

                For s As Int32 = 0 To 90
                    glTeamDB.Item(ftaTeam).StatsD(s) = 0
                    glTeamDB.Item(ftaTeam).StatsO(s) = 0
                Next
            Next ftaTeam
            ' These are called only after rosters, counts and team records above have been reset.
            CalculateDVs()
            AIDraftSort(True)
            If .Supplemental Then SetSupplementalAI()
        End With
    End Sub
End Module
