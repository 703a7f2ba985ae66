''' <summary>
''' Records per-play box-score statistics for the game selected by glGlobal.RTSGame into the GAStats
''' rows of glGA, with one Update routine per kind of play. GAStats rows 0 and 1 serve as the two
''' teams' totals and are indexed directly by OriginalPoss or 1 minus it. Each player's row is
''' appended on demand by FindPlayerStats, FindPlayerStatsUID or fFindTeamFranchise, and its index
''' is kept in the player's StatID, so a StatID of 0 means the player has no row yet. Most routines
''' apply the same increments twice in a For 1 To 2 loop, first to the player row and then to the
''' team row. In college mode, a fumble recovered by a different player and not lost hands part of
''' the yards to the matching *Fumble routine. A local flag set after that call keeps the original
''' ball carrier from also getting the TD. Along the way the routines set the game's scoring fields,
''' MVP trackers, ShowStats milestone flags and Animate popup values.
''' </summary>
Module Engine_Stats
    ''' <summary>
    ''' Holds the yards of the last quarterback run credited by UpdateRunStatsQB. UpdateSackStats
    ''' clears it, calls UpdateRunStatsQB, then reads it back as the sack yardage in college mode.
    ''' </summary>
    Dim mQBYds As Integer

    ''' <summary>
    ''' Makes sure player sID of team sT owns a GAStats row. When StatID is 0, a row is appended,
    ''' stamped with the player's UID in Data(0) and the team in Data(1), and its index is written
    ''' back to StatID. A player who already has a row is left untouched, so callers run this just
    ''' before reading StatID and always reach the same row.
    ''' </summary>
    Public Sub FindPlayerStats(ByVal sID As Integer, ByVal sT As Integer)
        Dim g As c_GA
        g = glGA(glGlobal.RTSGame)

        If glGame(glGlobal.RTSGame).Players(sT).Players(sID).StatID = 0 Then

            g.GAStats.Add(New c_Stats1_COL(90))
            g.GAStats(g.GAStats.Count - 1).Data(0) = glGame(glGlobal.RTSGame).Players(sT).Players(sID).UID 'UID
            If g.GAStats(g.GAStats.Count - 1).Data(0) = Nothing Then g.GAStats(g.GAStats.Count - 1).Data(0) = Nothing
            g.GAStats(g.GAStats.Count - 1).Data(1) = sT
            ' Count - 1 is the index of the row just added, because Add appends at the end.
            glGame(glGlobal.RTSGame).Players(sT).Players(sID).StatID = g.GAStats.Count - 1

        End If

        g = Nothing
    End Sub

    ''' <summary>
    ''' Searches from index 1 upward for a row whose Data(0) holds team sT's franchise and whose
    ''' Data(1) holds sT, and returns that row's index. When no row matches, it appends one stamped
    ''' the same way, so repeated calls for a team reuse a single row. UpdateRunStatsQB,
    ''' UpdateBlockedPuntStatsC and UpdateCollPunt use it to credit a play to the franchise row
    ''' instead of to a player.
    ''' </summary>
    Public Function fFindTeamFranchise(ByVal sT As Integer)
        Dim i As Integer
        Dim g As c_GA
        g = glGA(glGlobal.RTSGame)

        For i = 1 To g.GAStats.Count - 1
            If g.GAStats(i).Data(0) = glTeamDB(glGame(glGlobal.RTSGame).Teams(sT).ID).Franchise Then
                If g.GAStats(i).Data(1) = sT Then
                    Return i
                End If
            End If
        Next

        g.GAStats.Add(New c_Stats1_COL(90))
        g.GAStats(g.GAStats.Count - 1).Data(0) = glTeamDB(glGame(glGlobal.RTSGame).Teams(sT).ID).Franchise
        g.GAStats(g.GAStats.Count - 1).Data(1) = sT

        Return g.GAStats.Count - 1
    End Function

    ''' <summary>
    ''' Finds the roster index of the player on team sT whose UID equals UID, gives that player a
    ''' GAStats row the same way FindPlayerStats does, and returns the roster index, not the row;
    ''' callers read StatID themselves. The scan starts at roster index 1, and when nothing matches
    ''' pID stays 0, so roster slot 0 is used. Example: with roster entries 1 and 2 holding UIDs 501
    ''' and 733, UID 733 stops the loop at i = 2 and the function returns 2.
    ''' </summary>
    Public Function FindPlayerStatsUID(ByVal UID As Integer, ByVal sT As Integer) As Integer
        Dim i As Integer, pID As Integer = 0
        Dim g As c_GA
        g = glGA(glGlobal.RTSGame)

        For i = 1 To glGame(glGlobal.RTSGame).Players(sT).Players.Count - 1
            If glGame(glGlobal.RTSGame).Players(sT).Players(i).UID = UID Then
                pID = i
                Exit For
            End If
        Next

        If glGame(glGlobal.RTSGame).Players(sT).Players(pID).StatID = 0 Then

            g.GAStats.Add(New c_Stats1_COL(90))
            g.GAStats(g.GAStats.Count - 1).Data(0) = glGame(glGlobal.RTSGame).Players(sT).Players(pID).UID 'UID
            If g.GAStats(g.GAStats.Count - 1).Data(0) = Nothing Then g.GAStats(g.GAStats.Count - 1).Data(0) = Nothing
            g.GAStats(g.GAStats.Count - 1).Data(1) = sT
            glGame(glGlobal.RTSGame).Players(sT).Players(pID).StatID = g.GAStats.Count - 1

        End If

        g = Nothing

        Return pID

    End Function

    ''' <summary>
    ''' Credits a pass attempt to the passer (VeryOriginalQB) and the offense's team row. On a
    ''' completion it also credits the passer, the receiver, any lateral player and the team, then
    ''' raises milestone flags. Snapshots (oldpassyds, sOldWRS, sPD) are taken before the increments
    ''' so each threshold check fires only on the play that crosses it. In college mode, yards after
    ''' a teammate's fumble recovery are split off to UpdatePassStatsFumble.
    ''' </summary>
    Public Sub UpdatePassStats()
        Dim sWR As Integer
        Dim pbp As c_PBP
        Dim Ga As c_GA
        Dim g As c_Game
        Dim sIntended As Boolean
        Dim sFCTHRU As Integer
        Dim sFCRAT As Integer
        Dim sWRS As Integer
        Dim sOldWRS As Integer
        Dim sStat As Integer
        Dim sPD As Integer, sPDTot As Integer
        Dim sPRRCat As Integer
        Dim Temp As Integer
        Dim i As Integer
        Dim oldpassyds As Integer
        Dim sAudibleP As Integer
        Dim sAudiblePU As Integer
        Dim sNoCalc As Boolean

        g = glGame(glGlobal.RTSGame)
        Ga = glGA(glGlobal.RTSGame)
        pbp = Ga.GAPBP(g.PBPNo)

        sIntended = (g.Play.Player = 0)

        'get the player that (threw) the ball
        sWR = 1
        If g.Play.Audible Then sWR = 2
        If pbp.HailMary Then sWR = 3

        ' The passer's row has to exist before its StatID is read on the next line. The passer
        ' credited here is VeryOriginalQB; only the season milestone check further down reads
        ' OriginalQB.
        FindPlayerStats(g.Play.VeryOriginalQB, g.Play.OriginalPoss)
        sAudibleP = g.Players(g.Play.OriginalPoss).Players(g.Play.VeryOriginalQB).StatID
        sAudiblePU = g.Players(g.Play.OriginalPoss).Players(g.Play.VeryOriginalQB).UID

        'quarterback statistics
        Ga.GAStats(sAudibleP).Data(2) += 1  'attempts
        'team totals
        Ga.GAStats(g.Play.OriginalPoss).Data(2) += 1

        ' Passer's game yards before this play; the 300/400/500 and season checks compare against
        ' this value so that each flag is raised once.
        oldpassyds = Ga.GAStats(sAudibleP).Data(4)

        If g.Play.Complete Then
            ' With Player 0, this block is skipped and sFCTHRU, sFCRAT, sPD, sWRS and sStat keep
            ' their default of 0 for the code after it.
            If g.Play.Player > 0 Then

                'determine qb yards (yards returned for score minus fumbled too far backward)
                sFCRAT = g.Play.ReturnYds + g.Play.FX
                ' sFCRAT becomes the receiver's yards and sFCTHRU the passer's; the two start
                ' equal and differ only in the college fumble branch.
                sFCTHRU = sFCRAT

                'college
                If glUserOpt.College Then
                    ' Applies only when someone other than the fumbler recovered. The receiver
                    ' keeps ReturnYds plus FumbleYardsAdjust. The rest of FumbleYds beyond the
                    ' adjustment goes to the recovering teammate through UpdatePassStatsFumble and
                    ' still counts for the passer. Example: ReturnYds 12, FX 0, FumbleYardsAdjust
                    ' -2 and FumbleYds 8 give the receiver 10 and Temp 10, and the passer 12 - 2 +
                    ' 10 = 20.
                    If Not pbp.FumblePlayerRec = pbp.FumblePlayer Then
                        sFCRAT = g.Play.ReturnYds + g.Play.FumbleYardsAdjust
                        sFCTHRU += g.Play.FumbleYardsAdjust
                        Temp = pbp.FumbleYds - g.Play.FumbleYardsAdjust
                        ' A zero-yard recovery still goes through when it scored. A lost fumble
                        ' skips the split entirely and leaves the passer at ReturnYds plus the
                        ' adjustment.
                        If Temp <> 0 Or pbp.FumbleTD Then
                            If Not pbp.FumbleLost Then
                                UpdatePassStatsFumble()
                                sFCTHRU += Temp
                                ' Tells the receiver loop and the popup block below that the
                                ' recoverer owns any score, so the receiver gets neither the TD
                                ' count nor the TD popup.
                                sNoCalc = True
                            End If
                        End If
                    End If
                End If

                ' Read before FindPlayerStats, so it is 0 when the receiver had no row before this
                ' catch; the single-game receiver milestones at the end are then skipped.
                sOldWRS = g.Players(g.Play.OriginalPoss).Players(g.Play.Player).StatID

                'get the wide receiver stat id
                FindPlayerStats(g.Play.Player, g.Play.OriginalPoss)

                sWRS = g.Players(g.Play.OriginalPoss).Players(g.Play.Player).StatID
                ' sStat holds the receiver's UID, not a row index, and is used as the scoring and
                ' popup player.
                sStat = g.Players(g.Play.OriginalPoss).Players(g.Play.Player).UID


                'receiver statistics
                Reduce3CPG(g.Play.OriginalPoss, g.Play.Player)


                '==========================================================================
                '  PRR
                '==========================================================================

                sPRRCat = fGetPRRStats(g.Play.OriginalPoss, g.Play.Player)
                ' Clamps the receiver's Rec values when fGetPRRStats returns category 5 or 6 and
                ' either PRR is above 2 or CPG is at most 2. Category 5 limits Yds to 4, LGR to 5
                ' and YDSPM to 0. Category 6 then tightens LGR and Yds to 3.
                With g.Players(g.Play.OriginalPoss).Players(g.Play.Player)
                    If .Rec.PRR > 2 Or .Rec.CPG <= 2 Then
                        If sPRRCat > 4 Then     'pr of 20 to 25
                            ' In a single-line If, every statement after Then is conditional, so
                            ' Yds(0) is reset only when Yds(1) was clamped, and the two stay
                            ' equal.
                            If .Rec.Yds(1) > 4 Then .Rec.Yds(1) = 4 : .Rec.Yds(0) = 4
                            If .Rec.LGR > 5 Then .Rec.LGR = 5
                            If .Rec.YDSPM > 0 Then .Rec.YDSPM = 0
                            If sPRRCat = 6 Then     'pr above 25
                                If .Rec.YDSPM > 0 Then .Rec.YDSPM = 0
                                If .Rec.LGR > 3 Then .Rec.LGR = 3
                                If .Rec.Yds(1) > 3 Then .Rec.Yds(1) = 3 : .Rec.Yds(0) = 3
                            End If
                        End If
                    End If

                End With

                'receiver yards before this catch
                sPD = Ga.GAStats(sWRS).Data(79)
                'receiver catches before this catch
                sPDTot = Ga.GAStats(sWRS).Data(78)

            End If


            Dim mYds As Integer
            Dim mID As Integer
            Dim sTotalYds As Integer
            ' The passer's yards include lateral yards gained after the catch; the receiver's
            ' total (sTotalYds) does not, because the lateral player is credited separately below.
            mYds = sFCTHRU + pbp.LateralYds
            sTotalYds = sFCRAT

            ' mID takes the passer row, then the team row. Both get the same mYds, so the team's
            ' Data(5) ends up as the longest completion by any passer on the team.
            For i = 1 To 2
                mID = sAudibleP
                If i = 2 Then mID = g.Play.OriginalPoss

                With Ga.GAStats(mID)

                    .Data(3) += 1   'completions
                    .Data(4) += mYds    'yards
                    If mYds > .Data(5) Then .Data(5) = mYds ' longest pass
                    If g.Play.PassTD Then .Data(6) += 1 'tds

                End With

            Next


            Dim sFCT As Integer
            Dim sFCSC As Integer

            For sFCT = 1 To 2

                sFCSC = sWRS
                If sFCT = 2 Then sFCSC = g.Play.OriginalPoss

                ' Receiver row first, then team row. The receiver's TD is counted only when no
                ' lateral followed and no recovering teammate scored; otherwise the lateral block
                ' or UpdatePassStatsFumble takes it. The TD branch also writes the scoring and MVP
                ' fields, once per pass of the loop, with the same values.
                With Ga.GAStats(sFCSC)

                    .Data(78) += 1                  'number of pass rec
                    .Data(79) += sTotalYds        'number of pass rec yds

                    'td
                    If g.Play.PassTD And pbp.LateralWR = 0 And Not sNoCalc Then g.ScoringUID = sStat : g.ScoringPts = 2 : g.ScoringTeam = g.Play.OriginalPoss : .Data(81) += 1 : ClearMVP() : Ga.MVP.LastTD = sStat : Ga.MVP.LastQB = sAudiblePU : Ga.MVP.MVPStats(25) = sTotalYds
                    ' SAF runs after the TD line and overwrites its scoring values, giving the
                    ' score to the other team with no scoring player.
                    If g.Play.SAF Then g.ScoringUID = 0 : g.ScoringTeam = 1 - g.Play.OriginalPoss : g.ScoringPts = 9
                    ' For the team row, this keeps the longest single receiving gain by any
                    ' player.
                    If sTotalYds > .Data(80) Then .Data(80) = sTotalYds

                    ' Not x < 20 means x is at least 20. A 40-yard gain raises both Data(82) and
                    ' Data(83), a 25-yard gain only Data(82), and a 19-yard gain neither.
                    If Not sTotalYds < 20 Then .Data(82) += 1
                    If Not sTotalYds < 40 Then .Data(83) += 1

                End With

            Next


            ' The popup is set only when the play is being watched (not AutoPlay, or Viewing on)
            ' and the recoverer did not take the TD; it names the passer and the receiver by UID.
            If Not g.AutoPlay Or g.Viewing Then
                If g.Play.PassTD And Not sNoCalc Then
                    If glUserOpt.ShowPopups Then
                        g.Animate = 1
                        g.AnimateP = sAudiblePU
                        g.AnimateP1 = sStat
                        g.AnimateT = g.Play.OriginalPoss
                    End If
                End If
            End If


            ' LateralWR > 0 means a lateral followed the catch. The lateral player gets
            ' LateralYds, longest and any TD, but no reception, because Data(78) is not touched
            ' here.
            If pbp.LateralWR > 0 Then


                FindPlayerStats(g.Play.LateralPlayer, g.Play.OriginalPoss)
                Dim sID As Integer = g.Players(g.Play.OriginalPoss).Players(g.Play.LateralPlayer).StatID

                For sFCT = 1 To 2

                    sFCSC = sID
                    If sFCT = 2 Then sFCSC = g.Play.OriginalPoss

                    With Ga.GAStats(sFCSC)

                        'number of pass rec yds
                        .Data(79) += pbp.LateralYds

                        'td
                        If g.Play.PassTD Then
                            .Data(81) += 1
                            ' The lateral player is the scorer; the receiver loop skipped its TD
                            ' branch because LateralWR is non-zero.
                            g.ScoringUID = g.Players(g.Play.OriginalPoss).Players(g.Play.LateralPlayer).UID : g.ScoringPts = 2 : g.ScoringTeam = g.Play.OriginalPoss : ClearMVP() : Ga.MVP.LastTD = g.ScoringUID : Ga.MVP.LastQB = sAudiblePU : Ga.MVP.MVPStats(25) = pbp.LateralYds
                        End If
                        If pbp.LateralYds > .Data(80) Then .Data(80) = pbp.LateralYds

                        If Not pbp.LateralYds < 20 Then .Data(82) += 1
                        If Not pbp.LateralYds < 40 Then .Data(83) += 1

                    End With

                Next

                ' Runs after the receiver popup block, so on a lateral TD these values replace the
                ' receiver's.
                If Not g.AutoPlay Or g.Viewing Then
                    If glUserOpt.ShowPopups Then
                        If g.Play.PassTD Then
                            g.Animate = 1
                            g.AnimateP = sAudiblePU
                            g.AnimateP1 = g.Players(g.Play.OriginalPoss).Players(g.Play.LateralPlayer).UID
                            g.AnimateT = g.Play.OriginalPoss
                        End If
                    End If
                End If


            End If

            ' Each flag fires on the play that carries the passer's game yards across the mark.
            ' Example: oldpassyds 290 and a new total of 312 set YPass300 only.
            If Ga.GAStats(sAudibleP).Data(4) >= 300 And oldpassyds < 300 Then g.Play.ShowStats.YPass300 = True
            If Ga.GAStats(sAudibleP).Data(4) >= 400 And oldpassyds < 400 Then g.Play.ShowStats.YPass400 = True
            If Ga.GAStats(sAudibleP).Data(4) >= 500 And oldpassyds < 500 Then g.Play.ShowStats.YPass500 = True

            ' Season yards come from OriginalQB, converted with CInt, and are added to the passer
            ' row's game yards before and after this play.
            Dim sPY As Integer = CInt(g.Players(g.Play.OriginalPoss).Players(g.Play.OriginalQB).SeasonYds)

            ' Example: SeasonYds 2900 with game yards going from 80 to 110 gives 2980 before and
            ' 3010 after, so YPass3000 is set.
            If sPY + Ga.GAStats(sAudibleP).Data(4) >= 3000 And sPY + oldpassyds < 3000 Then g.Play.ShowStats.YPass3000 = True
            If sPY + Ga.GAStats(sAudibleP).Data(4) >= 4000 And sPY + oldpassyds < 4000 Then g.Play.ShowStats.YPass4000 = True

            ' After this TD has been added, Data(6) > 3 means it is at least the passer's fourth
            ' TD pass of the game.
            If Ga.GAStats(sAudibleP).Data(6) > 3 And g.Play.PassTD Then g.Play.ShowStats.QBTD = True

            ' A non-zero sOldWRS equals sWRS, and sPD is the receiver's yardage taken before the
            ' Data(79) update, so each check detects a crossing on this catch.
            If sOldWRS > 0 Then
                If sPD < 100 And Ga.GAStats(sOldWRS).Data(79) >= 100 Then g.Play.ShowStats.YRec100 = True
                If sPD < 200 And Ga.GAStats(sOldWRS).Data(79) >= 200 Then g.Play.ShowStats.YRec200 = True
                If sPD < 300 And Ga.GAStats(sOldWRS).Data(79) >= 300 Then g.Play.ShowStats.YRec300 = True

                ' The season check needs SeasonPYds plus game yards to go from below 1000 before
                ' the catch to 1000 or more after it.
                If g.Players(g.Play.OriginalPoss).Players(g.Play.Player).SeasonPYds + sPD < 1000 Then
                    If Ga.GAStats(sOldWRS).Data(79) + g.Players(g.Play.OriginalPoss).Players(g.Play.Player).SeasonPYds >= 1000 Then g.Play.ShowStats.YRec1000 = True
                End If

                ' The catch count already includes this catch, so the flag fires exactly when the
                ' game total reaches an even number from 6 to 16.
                Select Case Ga.GAStats(sOldWRS).Data(78)
                    Case 6, 8, 10, 12, 14, 16
                        g.Play.ShowStats.Catches = True
                End Select

            End If

        End If


        g = Nothing
        Ga = Nothing
    End Sub

    ''' <summary>
    ''' Credits the teammate who recovered a fumble after a completion with PassYds (FumbleYds minus
    ''' FumbleYardsAdjust) as receiving yards, plus longest, 20/40-yard counts and any TD, on that
    ''' player's row and on the offense team row. FumblePlayerRec holds a UID, which is resolved
    ''' against team OriginalPoss; -1 means no recoverer, and nothing is recorded. No reception is
    ''' counted.
    ''' </summary>
    Public Sub UpdatePassStatsFumble()
        Dim i As Integer
        Dim OldPassYds As Integer, PassYds As Integer
        Dim WR As Integer, Wrstatid As Integer
        Dim rec As Integer
        Dim Ga As c_GA
        Dim g As c_Game
        Dim pbp As c_PBP

        Dim sWR As Integer
        Dim sQB As Integer

        g = glGame(glGlobal.RTSGame)
        Ga = glGA(glGlobal.RTSGame)
        pbp = Ga.GAPBP(g.PBPNo)

        PassYds = pbp.FumbleYds - g.Play.FumbleYardsAdjust

        sWR = g.Play.Player
        ' sQB is a team index here (OriginalPoss); it is used both for the roster lookup and as
        ' the team row.
        sQB = g.Play.OriginalPoss


        rec = pbp.FumblePlayerRec
        If rec = -1 Then Exit Sub

        ' Returns a roster index, and the call also sets that player's StatID, so WR below is a
        ' real row.
        i = FindPlayerStatsUID(rec, sQB)

        'find the recovering player's statid
        WR = g.Players(sQB).Players(i).StatID

        'receiver statistics
        OldPassYds = Ga.GAStats(WR).Data(79)

        For i = 1 To 2

            Wrstatid = WR
            If i = 2 Then Wrstatid = sQB

            With Ga.GAStats(Wrstatid)

                'number of pass rec yds
                .Data(79) += PassYds

                'td
                If g.Play.PassTD Then
                    .Data(81) += 1 'tds
                    g.ScoringUID = pbp.FumblePlayerRec
                    g.ScoringTeam = sQB
                    g.ScoringPts = 1

                    ClearMVP() : Ga.MVP.LastTD = pbp.FumblePlayerRec : Ga.MVP.MVPStats(25) = PassYds

                End If
                ' SAF is checked after the TD branch, so when both are set it overwrites the TD
                ' scoring with the other team and no scorer.
                If g.Play.SAF Then g.ScoringUID = 0 : g.ScoringTeam = 1 - sQB : g.ScoringPts = 9

                If Not PassYds < 20 Then .Data(82) += 1
                If Not PassYds < 40 Then .Data(83) += 1

                If PassYds > .Data(80) Then .Data(80) = PassYds

            End With

        Next

        ' Flags a crossing of 100 or 200 receiving yards by the recoverer, compared with
        ' OldPassYds taken before the loop.
        If Ga.GAStats(WR).Data(79) >= 100 And OldPassYds < 100 Then g.Play.ShowStats.YR100 = True
        If Ga.GAStats(WR).Data(79) >= 200 And OldPassYds < 200 Then g.Play.ShowStats.YR200 = True

        If Ga.GAStats(WR).Data(79) > 2 And g.Play.RushTD Then g.Play.ShowStats.RBTD = True


        ' This popup is keyed on RushTD and names the recoverer by UID.
        If g.Play.RushTD Then
            If glUserOpt.ShowPopups Then
                If Not g.AutoPlay Or g.Viewing Then
                    g.Animate = 3
                    g.AnimateP = pbp.FumblePlayerRec
                    g.AnimateT = sQB
                End If
            End If
        End If


        g = Nothing
        Ga = Nothing
    End Sub

    ''' <summary>
    ''' Compares the receiver's catch count, including the catch in progress (Data(78) + 1, or 0
    ''' with no row), with a limit of CPG × 3 when CPG is 3 or less and CPG × 4 otherwise. At or
    ''' past the limit, it sets PCRL and PCRS to -16 and caps LGR at 3. UpdatePassStats calls it
    ''' before incrementing Data(78), which is why the +1 is needed. Example: CPG 2 gives a limit of
    ''' 6, reached on the sixth catch when Data(78) is 5.
    ''' </summary>
    Public Sub Reduce3CPG(ByVal sTeam As Integer, ByVal sPlayer As Integer)
        Dim g As c_Game
        Dim sStat As Integer
        Dim StatCPG As Integer
        Dim sCPG As Integer
        g = glGame(glGlobal.RTSGame)
        sStat = g.Players(sTeam).Players(sPlayer).StatID
        StatCPG = 0
        If sStat > 0 Then StatCPG = CInt(glGA(glGlobal.RTSGame).GAStats(sStat).Data(78) + 1)
        sCPG = g.Players(sTeam).Players(sPlayer).Rec.CPG
        If Not sCPG > 3 Then sCPG *= 3 Else sCPG *= 4
        If Not StatCPG < sCPG Then

            With g.Players(sTeam).Players(sPlayer)
                If .Rec.PCRL = -16 Then .Rec.PCRL = -16
                .Rec.PCRL = -16
                .Rec.PCRS = -16
                If .Rec.LGR > 3 Then .Rec.LGR = 3
            End With
        End If
        g = Nothing
    End Sub


    ''' <summary>
    ''' Returns Rec.PRR raised by how far the catch count, including this catch (Data(78) + 1, or 0
    ''' with no row), has reached CPG. With d = targets - CPG and d at least 0, the result is PRR +
    ''' d + 1, capped at 6. Fewer catches than CPG return PRR unchanged. Example: PRR 2, Data(78) 3
    ''' and CPG 3 give targets 4, d 1 and a result of 4. With Data(78) 6, d is 4, and 2 + 5 = 7 is
    ''' capped to 6.
    ''' </summary>
    Public Function fGetPRRStats(ByVal sTeam As Integer, ByVal sPlayer As Integer) As Integer
        Dim targets As Integer
        Dim SID As Integer
        Dim rat As Integer
        Dim catches As Integer, custattempts As Integer
        With glGame(glGlobal.RTSGame).Players(sTeam).Players(sPlayer)

            rat = .Rec.PRR
            SID = .StatID
            targets = 0
            If SID > 0 Then targets = CInt(glGA(glGlobal.RTSGame).GAStats(SID).Data(78) + 1)

            catches = .Rec.CPG
            custattempts = targets - catches
            Select Case custattempts
                Case Is < 0
                Case Else
                    rat += custattempts + 1
            End Select
            If rat > 6 Then rat = 6

        End With
        Return rat
    End Function


    ''' <summary>
    ''' Credits a run by VeryOriginalQB to that player's row and the offense team row through
    ''' UpdateRunID, and stores the yards in mQBYds for UpdateSackStats. For ThisPlay 12 in college
    ''' mode, the player is skipped: the franchise row from fFindTeamFranchise takes one run for
    ''' minus two yards, and the team row still gets the full UpdateRunID credit. sGotFr is set when
    ''' a recovering teammate's yards go to UpdateRunStatsFumble, and it suppresses the runner's TD
    ''' and popup.
    ''' </summary>
    Public Sub UpdateRunStatsQB()
        Dim sQB As Integer
        Dim Temp As Integer
        Dim n As Integer, sStat As Integer, CC As Integer, i As Integer, W As Integer, OldYds As Integer, sGotFr As Boolean
        Dim Ga As c_GA
        Dim g As c_Game
        Dim sFCRAT As Integer

        g = glGame(glGlobal.RTSGame)
        Ga = glGA(glGlobal.RTSGame)

        sQB = g.Play.VeryOriginalQB
        W = g.Play.OriginalPoss

        'FC
        sFCRAT = g.Play.ReturnYds + g.Play.FX

        ' Same college split as in UpdatePassStats: the runner keeps ReturnYds plus
        ' FumbleYardsAdjust, and the rest of FumbleYds goes to the recoverer when the fumble was
        ' not lost.
        If glUserOpt.College Then
            If Not Ga.GAPBP(g.PBPNo).FumblePlayerRec = Ga.GAPBP(g.PBPNo).FumblePlayer Then
                sFCRAT = g.Play.ReturnYds + g.Play.FumbleYardsAdjust

                Temp = Ga.GAPBP(g.PBPNo).FumbleYds - g.Play.FumbleYardsAdjust
                If Temp <> 0 Or Ga.GAPBP(g.PBPNo).FumbleTD Then
                    If Not Ga.GAPBP(g.PBPNo).FumbleLost Then
                        UpdateRunStatsFumble()
                        sGotFr = True
                    End If
                End If

            End If
        End If


        n = 1
        ' With n = 2 the loop below starts at the team row, so sStat stays 0, no player row is
        ' read or written, and the milestone and popup block is skipped.
        If g.Play.ThisPlay = 12 And glUserOpt.College Then
            Dim cT As Integer
            n = 2
            cT = fFindTeamFranchise(W)
            Ga.GAStats(cT).Data(10) += 1
            Ga.GAStats(cT).Data(11) -= 2
        End If

        If n = 1 Then
            FindPlayerStats(sQB, W)
            sStat = g.Players(W).Players(sQB).StatID
            OldYds = Ga.GAStats(sStat).Data(11)
        End If

        'get quarterbacks stats
        For CC = n To 2
            i = sStat
            If CC = 2 Then i = W
            ' CalledRuns goes up once per play, on the player pass only, so it is not counted when
            ' n = 2.
            If (g.Play.ThisPlay = 2 Or g.Play.ThisPlay = 10) And CC = 1 Then
                g.Players(W).Players(sQB).CalledRuns += 1
            End If
            ' sGotFr is passed as sNOTD, so a recovering teammate's TD is not counted a second
            ' time on this row.
            UpdateRunID(i, sFCRAT, g.Players(W).Players(sQB).UID, W, sGotFr, False)
            ' Assigned on each pass with the same value, so mQBYds ends up as sFCRAT whichever
            ' pass runs.
            mQBYds = sFCRAT
        Next

        If n = 1 Then
            'check for yards
            i = g.Players(W).Players(sQB).StatID
            If Not g.AutoPlay Or g.Viewing Then
                ' The 100-yard QB rushing flag is raised only while the play is being watched.
                If Ga.GAStats(i).Data(11) >= 100 And OldYds < 100 Then g.Play.ShowStats.YRQB100 = True
            End If
            If Not g.AutoPlay Or g.Viewing Then
                If g.Play.RushTD And Not sGotFr Then
                    If glUserOpt.ShowPopups Then
                        g.Animate = 2
                        g.AnimateP = g.Players(W).Players(g.Play.VeryOriginalQB).UID
                        g.AnimateT = W
                    End If
                End If
            End If

        End If

        g = Nothing
        Ga = Nothing
    End Sub

    ''' <summary>
    ''' Variant of UpdateRunStatsQB that credits OriginalQB with SOF yards and has no fumble split,
    ''' so sGotFr stays False and a RushTD is always counted. The player's row is created and read
    ''' before the ThisPlay 12 college check, but with n = 2 only the team row is updated. The later
    ''' 100-yard check then compares an unchanged row with its own snapshot and cannot fire.
    ''' </summary>
    Public Sub UpdateRunStatsQBIFP()
        Dim sQB As Integer
        Dim n As Integer, sStat As Integer, CC As Integer, i As Integer, W As Integer, OldYds As Integer, sGotFr As Boolean
        Dim Ga As c_GA
        Dim g As c_Game
        Dim sFCTHRU As Integer

        g = glGame(glGlobal.RTSGame)
        Ga = glGA(glGlobal.RTSGame)

        sFCTHRU = g.Play.SOF
        sQB = g.Play.OriginalQB
        W = g.Play.OriginalPoss


        'get quarterbacks stats
        n = 1
        FindPlayerStats(sQB, W)
        sStat = g.Players(W).Players(sQB).StatID
        i = sStat
        OldYds = Ga.GAStats(sStat).Data(11)

        n = 1
        If g.Play.ThisPlay = 12 And glUserOpt.College Then n = 2

        For CC = n To 2
            i = sStat
            If CC = 2 Then i = W
            If (g.Play.ThisPlay = 2 Or g.Play.ThisPlay = 10) And CC = 1 Then
                g.Players(W).Players(sQB).CalledRuns += 1
            End If
            UpdateRunID(i, sFCTHRU, g.Players(W).Players(sQB).UID, W, sGotFr, False)
        Next

        'check for yards
        i = g.Players(W).Players(sQB).StatID
        If Not g.AutoPlay Or g.Viewing Then
            If Ga.GAStats(i).Data(11) >= 100 And OldYds < 100 Then g.Play.ShowStats.YRQB100 = True
        End If

        If Not g.AutoPlay Or g.Viewing Then
            If g.Play.RushTD And Not sGotFr Then
                If glUserOpt.ShowPopups Then
                    g.Animate = 2
                    g.AnimateP = g.Players(W).Players(g.Play.VeryOriginalQB).UID
                    g.AnimateT = W
                End If
            End If
        End If


        g = Nothing
        Ga = Nothing
    End Sub

    ''' <summary>
    ''' Adds one run to row sID with sRet yards. When RushTD is set and sNOTD is False, it also adds
    ''' a TD and records player sUID of team sT as scorer and MVP LastTD. sNoRun True skips the run
    ''' count; UpdateRunStatsFumble uses this so a recovery adds yards without an attempt. Callers
    ''' invoke it once for the player row and once for the team row, so the scoring fields are
    ''' written twice with the same values.
    ''' </summary>
    Public Sub UpdateRunID(ByVal sID As Integer, ByVal sRet As Integer, ByVal sUID As Integer, ByVal sT As Integer, Optional ByVal sNOTD As Boolean = False, Optional ByVal sNoRun As Boolean = False)
        Dim Ga As c_GA
        Dim g As c_Game
        Ga = glGA(glGlobal.RTSGame)
        g = glGame(glGlobal.RTSGame)

        'runner statistics
        If Not sNoRun Then Ga.GAStats(sID).Data(10) += 1  'runs
        Ga.GAStats(sID).Data(11) += sRet 'yards

        'td
        If g.Play.RushTD And Not sNOTD Then
            Ga.GAStats(sID).Data(13) += 1
            g.ScoringUID = sUID
            g.ScoringTeam = sT
            g.ScoringPts = 1
            ClearMVP() : Ga.MVP.LastTD = sUID : Ga.MVP.MVPStats(25) = sRet
        End If
        ' SAF is checked whatever sNOTD says, and it gives the score to the other team with no
        ' scorer.
        If g.Play.SAF Then g.ScoringUID = 0 : g.ScoringTeam = 1 - sT : g.ScoringPts = 9


        ' Example: sRet 45 raises both Data(14) and Data(89), sRet 20 raises only Data(14), and a
        ' loss raises neither.
        If Not sRet < 20 Then Ga.GAStats(sID).Data(14) += 1
        If Not sRet < 40 Then Ga.GAStats(sID).Data(89) += 1

        'longest
        If sRet > Ga.GAStats(sID).Data(12) Then Ga.GAStats(sID).Data(12) = sRet


        g = Nothing
        Ga = Nothing
    End Sub

    ''' <summary>
    ''' Records a sack when the play's yardage is negative. The quarterback g.QB of the offense gets
    ''' a count and the lost yards; the sacking defender PlayerSack, if any, and the defense team
    ''' row get a sack, the yards as a positive amount and, when SAF is set, a SAF count. In college
    ''' mode the play is first credited as a quarterback run through UpdateRunStatsQB, and the
    ''' yardage is taken from mQBYds; otherwise ReturnYds is used. Zero or positive yardage records
    ''' nothing here.
    ''' </summary>
    Public Sub UpdateSackStats()
        Dim sYds As Integer, sQB As Integer
        Dim sT As Integer, sP As Integer
        Dim sID As Integer
        Dim SackID As Integer, SackT As Integer
        Dim g As c_Game

        'Sack
        g = glGame(glGlobal.RTSGame)

        'sack stats
        sYds = g.Play.ReturnYds
        If glUserOpt.College Then
            ' Cleared before the call so a value from an earlier play is not read back.
            ' UpdateRunStatsQB always sets it, because its loop runs at least once.
            mQBYds = 0
            UpdateRunStatsQB()

            'update yards of sacked player
            sYds = mQBYds
            If sYds <> g.Play.ReturnYds Then sYds = sYds
            If sYds >= 0 Then sYds = sYds
        End If


        If sYds < 0 Then
            sT = g.Play.OriginalPoss
            sQB = g.QB(sT)
            sP = g.Play.PlayerSack

            FindPlayerStats(sQB, sT)
            sID = g.Players(sT).Players(sQB).StatID


            'quarterback statistics

            If sP > 0 Then
                FindPlayerStats(sP, 1 - sT)
                SackID = g.Players(1 - sT).Players(sP).StatID
            End If

            ' SackT 1 updates the defender's row and is skipped when there is no defender (SackID
            ' 0). SackT 2 reuses SackID for the defense team row, 1 - sT.
            For SackT = 1 To 2

                If Not (SackT = 1 And SackID = 0) Then
                    If SackT = 2 Then SackID = (1 - sT)
                    glGA(glGlobal.RTSGame).GAStats(SackID).Data(24) += 1
                    g.Play.ShowStats.Sacks = True
                    ' Subtracting the negative yardage stores it as a positive total: sYds of -7
                    ' adds 7.
                    glGA(glGlobal.RTSGame).GAStats(SackID).Data(25) -= sYds

                    If g.Play.SAF Then
                        glGA(glGlobal.RTSGame).GAStats(SackID).Data(26) += 1 : g.ScoringUID = g.Players(1 - sT).Players(sP).UID : ClearMVP() : glGA(glGlobal.RTSGame).MVP.LastSAF = g.ScoringUID : g.ScoringPts = 9 : g.ScoringTeam = 1 - sT
                    End If

                End If

            Next

            ' The quarterback and offense team rows each get one sack taken and the lost yards as
            ' a positive amount.
            glGA(glGlobal.RTSGame).GAStats(sID).Data(8) += 1
            glGA(glGlobal.RTSGame).GAStats(sID).Data(9) -= sYds
            glGA(glGlobal.RTSGame).GAStats(sT).Data(8) += 1
            glGA(glGlobal.RTSGame).GAStats(sT).Data(9) -= sYds


            ' Once the quarterback has been sacked more than twice, SetQBNumbers is called for the
            ' offense on every further sack.
            If glGA(glGlobal.RTSGame).GAStats(sID).Data(8) > 2 Then SetQBNumbers(sT, False)

        End If

        g = Nothing
    End Sub

    ''' <summary>
    ''' Credits the teammate who recovered a runner's fumble with RT yards (FumbleYds minus
    ''' FumbleYardsAdjust) on their row and the offense team row. It uses UpdateRunID with sNoRun
    ''' True, so yards, 20/40-yard counts, longest and any TD are added without a run attempt. The
    ''' recoverer comes from the FumblePlayerRec UID, and -1 skips everything. Callers then pass
    ''' their own flag to UpdateRunID so the original runner is not also credited with the TD.
    ''' </summary>
    Public Sub UpdateRunStatsFumble()
        Dim i As Integer
        Dim RT As Integer
        Dim OldYds As Integer
        Dim t As Integer

        Dim WR As Integer
        Dim WRstatid As Integer
        Dim rec As Integer
        Dim Ga As c_GA
        Dim g As c_Game
        Dim pbp As c_PBP

        Dim sRunner As Integer
        Dim sQB As Integer

        g = glGame(glGlobal.RTSGame)
        Ga = glGA(glGlobal.RTSGame)
        pbp = Ga.GAPBP(g.PBPNo)

        RT = pbp.FumbleYds - g.Play.FumbleYardsAdjust

        sRunner = g.Play.Player
        sQB = g.Play.OriginalPoss

        rec = pbp.FumblePlayerRec
        If rec = -1 Then Exit Sub


        i = FindPlayerStatsUID(rec, sQB)

        'find the recovering player's statid
        WR = g.Players(sQB).Players(i).StatID

        OldYds = Ga.GAStats(WR).Data(11)
        For t = 1 To 2
            WRstatid = WR
            If t = 2 Then WRstatid = sQB

            ' rec is passed as the scoring UID, so on a RushTD the recoverer becomes ScoringUID
            ' and MVP LastTD.
            UpdateRunID(WRstatid, RT, rec, sQB, False, True)

        Next

        WRstatid = g.Players(sQB).Players(i).StatID
        ' The recoverer's game rushing milestones are measured against OldYds, taken before the
        ' two UpdateRunID calls. RBTD requires at least the third rushing TD on that row.
        If Ga.GAStats(WRstatid).Data(11) >= 100 And OldYds < 100 Then g.Play.ShowStats.YR100 = True
        If Ga.GAStats(WRstatid).Data(11) >= 200 And OldYds < 200 Then g.Play.ShowStats.YR200 = True
        If Ga.GAStats(WRstatid).Data(13) > 2 And g.Play.RushTD Then g.Play.ShowStats.RBTD = True


        If g.Play.RushTD Then
            If glUserOpt.ShowPopups Then
                If Not g.AutoPlay Or g.Viewing Then
                    ' The popup is set only for a positive recoverer UID.
                    If rec > 0 Then
                        g.Animate = 2
                        g.AnimateP = rec
                        g.AnimateT = sQB
                    End If
                End If
            End If
        End If


        g = Nothing
        Ga = Nothing
    End Sub


    ''' <summary>
    ''' Counts one attempt in Data(48) for g.Play.Player and the offense team row, with no made
    ''' count. It records the scorer as PT2Player of the newest play-by-play entry (the last in
    ''' GAPBP, not PBPNo), with ScoringPts 100 for the offense.
    ''' </summary>
    Public Sub UpdateXPStatsDef()
        Dim sRunner As Integer, sQB As Integer
        Dim sID As Integer
        Dim i As Integer
        Dim g As c_Game

        g = glGame(glGlobal.RTSGame)

        sRunner = g.Play.Player
        sQB = g.Play.OriginalPoss

        FindPlayerStats(sRunner, sQB)
        sID = g.Players(sQB).Players(sRunner).StatID


        g.ScoringUID = glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1).PT2Player : g.ScoringPts = 100 : g.ScoringTeam = sQB

        'scoring stats
        For i = 1 To 2
            If i = 2 Then sID = sQB
            glGA(glGlobal.RTSGame).GAStats(sID).Data(48) += 1  'plays of attempts
        Next

        g = Nothing
    End Sub


    ''' <summary>
    ''' Counts an attempt for g.Play.Player and the offense team row, and on a make also Data(49)
    ''' and Data(85); the scorer is set to that player with ScoringPts 6. After a make, the score in
    ''' Pts(0, team) decides the MVP snapshot. A one-point lead copies the MVP Last* values into the
    ''' GA* fields and sets NeedMVPTime. A lead above seven clears those fields, and any other
    ''' margin leaves them alone.
    ''' </summary>
    Public Sub UpdateXPStats()
        Dim sRunner As Integer, sQB As Integer
        Dim sID As Integer
        Dim i As Integer
        Dim g As c_Game

        g = glGame(glGlobal.RTSGame)

        sRunner = g.Play.Player
        sQB = g.Play.OriginalPoss

        FindPlayerStats(sRunner, sQB)
        sID = g.Players(sQB).Players(sRunner).StatID


        g.ScoringUID = g.Players(sQB).Players(sRunner).UID : g.ScoringPts = 6 : g.ScoringTeam = sQB

        'scoring stats
        For i = 1 To 2
            If i = 2 Then sID = sQB
            glGA(glGlobal.RTSGame).GAStats(sID).Data(48) += 1  'plays of attempts

            If g.Play.Good Then
                glGA(glGlobal.RTSGame).GAStats(sID).Data(49) += 1 'plays of made
                glGA(glGlobal.RTSGame).GAStats(sID).Data(85) += 1
            End If


        Next

        If g.Play.Good Then
            ' Example: 21-20 after the kick is a difference of 1, so the snapshot is taken. 28-20
            ' fails this test and passes the next, which clears the fields. 27-20 matches neither.
            If glGA(glGlobal.RTSGame).Pts(0, g.Poss) > glGA(glGlobal.RTSGame).Pts(0, 1 - g.Poss) Then            'if pats make game 1 point
                If glGA(glGlobal.RTSGame).Pts(0, g.Poss) - glGA(glGlobal.RTSGame).Pts(0, 1 - g.Poss) < 2 Then
                    ' Copies LastQB, LastDef, LastST and LastTD as they were last set, for example
                    ' by the TD branches in this module. GASec is Seconds minus LastTime.
                    glGA(glGlobal.RTSGame).MVP.GAFG = 0 : glGA(glGlobal.RTSGame).MVP.GAQB = glGA(glGlobal.RTSGame).MVP.LastQB : glGA(glGlobal.RTSGame).MVP.GAQtr = glGA(glGlobal.RTSGame).Quarter : glGA(glGlobal.RTSGame).MVP.GASec = g.Seconds - g.LastTime : g.NeedMVPTime = True : glGA(glGlobal.RTSGame).MVP.DefTD = glGA(glGlobal.RTSGame).MVP.LastDef : glGA(glGlobal.RTSGame).MVP.STTD = glGA(glGlobal.RTSGame).MVP.LastST : glGA(glGlobal.RTSGame).MVP.GATD = glGA(glGlobal.RTSGame).MVP.LastTD : glGA(glGlobal.RTSGame).MVP.GASaf = 0
                End If
            End If
            If glGA(glGlobal.RTSGame).Pts(0, g.Poss) > glGA(glGlobal.RTSGame).Pts(0, 1 - g.Poss) Then
                If glGA(glGlobal.RTSGame).Pts(0, g.Poss) - 7 > glGA(glGlobal.RTSGame).Pts(0, 1 - g.Poss) Then
                    glGA(glGlobal.RTSGame).MVP.GAFG = 0 : glGA(glGlobal.RTSGame).MVP.GAQB = 0 : glGA(glGlobal.RTSGame).MVP.GAQtr = 0 : glGA(glGlobal.RTSGame).MVP.GASec = 0 : glGA(glGlobal.RTSGame).MVP.DefTD = False : glGA(glGlobal.RTSGame).MVP.STTD = False : glGA(glGlobal.RTSGame).MVP.GATD = 0 : glGA(glGlobal.RTSGame).MVP.GASaf = 0
                End If
            End If

        End If

        ' Animate is 8 for a make and 9 for a miss, both naming the kicker by UID.
        If glUserOpt.ShowPopups Then
            If Not g.AutoPlay Or g.Viewing Then
                If g.Play.Good Then
                    g.Animate = 8 : g.AnimateP = g.Players(sQB).Players(sRunner).UID : g.AnimateT = sQB
                Else
                    g.Animate = 9 : g.AnimateP = g.Players(sQB).Players(sRunner).UID : g.AnimateT = sQB
                End If
            End If
        End If

        g = Nothing
    End Sub

    ''' <summary>
    ''' Credits defensive participants on team 1 - OriginalPoss on their own rows and on the defense
    ''' team row: the tackler, up to two assisting players, a hurry player and a PD player. A roster
    ''' index of 0 in any of these Play fields skips that block. Example: a tackle with one assist
    ''' adds Data(28) and Data(33), but not Data(34), to the tackler, adds Data(32) and Data(33) to
    ''' the assister, and adds two to the team's Data(33).
    ''' </summary>
    Public Sub UpdateTacklesStats()
        Dim i As Integer, T As Integer
        Dim sStat As Integer
        Dim T1 As Integer
        Dim g As c_Game

        g = glGame(glGlobal.RTSGame)
        T = 1 - g.Play.OriginalPoss

        i = g.Play.Player_Tackle
        If i > 0 Then
            FindPlayerStats(i, T)
            sStat = g.Players(T).Players(i).StatID
            For T1 = 1 To 2
                ' The player pass is skipped when StatID is still 0, so only the team row changes.
                If Not (T1 = 1 And sStat = 0) Then
                    If T1 = 2 Then sStat = T

                    ' Data(34) goes up only for an unassisted tackle, while Data(28) and Data(33)
                    ' go up for every tackle.
                    If g.Play.Player_Assist = 0 Then glGA(glGlobal.RTSGame).GAStats(sStat).Data(34) += 1
                    glGA(glGlobal.RTSGame).GAStats(sStat).Data(28) += 1
                    glGA(glGlobal.RTSGame).GAStats(sStat).Data(33) += 1

                    If g.Play.Player_Stuff > 0 Then glGA(glGlobal.RTSGame).GAStats(sStat).Data(29) += 1

                    ' The Data(35) count for a fumble on this play goes to the tackler only when
                    ' nobody assisted.
                    If glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).Fumble Then
                        If g.Play.Player_Assist = 0 Then glGA(glGlobal.RTSGame).GAStats(sStat).Data(35) += 1
                    End If
                End If

            Next

        End If


        'assisted tackle
        i = g.Play.Player_Assist
        If i > 0 Then
            FindPlayerStats(i, T)
            sStat = g.Players(T).Players(i).StatID
            For T1 = 1 To 2
                If Not (T1 = 1 And sStat = 0) Then
                    If T1 = 2 Then sStat = T
                    glGA(glGlobal.RTSGame).GAStats(sStat).Data(32) += 1
                    glGA(glGlobal.RTSGame).GAStats(sStat).Data(33) += 1

                    If g.Play.Player_Stuff > 0 Then glGA(glGlobal.RTSGame).GAStats(sStat).Data(29) += 1

                End If
            Next
        End If



        'assisted tackle 2
        i = g.Play.Player_Assist1
        If i > 0 Then
            FindPlayerStats(i, T)
            sStat = g.Players(T).Players(i).StatID
            For T1 = 1 To 2
                If Not (T1 = 1 And sStat = 0) Then
                    If T1 = 2 Then sStat = T
                    glGA(glGlobal.RTSGame).GAStats(sStat).Data(32) += 1
                    glGA(glGlobal.RTSGame).GAStats(sStat).Data(33) += 1

                    If g.Play.Player_Stuff > 0 Then glGA(glGlobal.RTSGame).GAStats(sStat).Data(29) += 1


                End If
            Next
        End If


        i = g.Play.Player_Hurry
        If i > 0 Then
            FindPlayerStats(i, T)
            sStat = g.Players(T).Players(i).StatID
            For T1 = 1 To 2
                If Not (T1 = 1 And sStat = 0) Then
                    If T1 = 2 Then sStat = T
                    glGA(glGlobal.RTSGame).GAStats(sStat).Data(30) += 1
                End If
            Next
        End If


        i = g.Play.Player_PD
        If i > 0 Then
            FindPlayerStats(i, T)
            sStat = g.Players(T).Players(i).StatID
            For T1 = 1 To 2
                If Not (T1 = 1 And sStat = 0) Then
                    If T1 = 2 Then sStat = T
                    glGA(glGlobal.RTSGame).GAStats(sStat).Data(31) += 1
                End If
            Next
        End If


        g = Nothing
    End Sub

    ''' <summary>
    ''' Credits a run by g.Play.Player to that player's row and the offense team row through
    ''' UpdateRunID, and counts a called run when the runner is flagged IsQB. It then raises the
    ''' game (100, 200) and season (1000, 2000, using SeasonRYds) rushing flags and the third-TD
    ''' flag. In college mode a recovering teammate's share goes first to UpdateRunStatsFumble, and
    ''' sGotFr then blocks the runner's TD and popup.
    ''' </summary>
    Public Sub UpdateRunStats()
        'runner statistics
        Dim C As Integer, n As Integer, sStat As Integer, CC As Integer
        Dim OldRushYds As Integer, sGotFr As Boolean
        Dim sRunner As Integer
        Dim Temp As Integer
        Dim sFCRAT As Integer
        Dim g As c_Game

        g = glGame(glGlobal.RTSGame)
        sRunner = g.Play.Player
        If sRunner = Nothing Then sRunner = Nothing

        'FC
        sFCRAT = g.Play.ReturnYds + g.Play.FX

        If glUserOpt.College Then
            If Not glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayerRec = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayer Then
                sFCRAT = g.Play.ReturnYds + g.Play.FumbleYardsAdjust

                Temp = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleYds - g.Play.FumbleYardsAdjust
                If Temp <> 0 Or glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleTD Then
                    If Not glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleLost Then
                        UpdateRunStatsFumble()
                        sGotFr = True
                    End If
                End If

            End If
        End If

        C = g.Play.OriginalPoss

        If g.Players(C).Players(sRunner).QB.IsQB Then g.Players(C).Players(sRunner).CalledRuns += 1


        'get the runner stat id
        FindPlayerStats(sRunner, C)

        n = g.Players(C).Players(sRunner).StatID

        'find old yards
        OldRushYds = 0
        sStat = n
        ' Yards before this play, taken after FindPlayerStats has ensured a row, so every
        ' milestone below fires only on the crossing play.
        If n > 0 Then OldRushYds = glGA(glGlobal.RTSGame).GAStats(n).Data(11)
        If n < 2 Then n = n

        For CC = 1 To 2
            n = sStat
            If CC = 2 Then n = C
            UpdateRunID(n, sFCRAT, g.Players(C).Players(sRunner).UID, C, sGotFr, False)
        Next

        n = g.Players(C).Players(sRunner).StatID

        'check for yards
        If glGA(glGlobal.RTSGame).GAStats(n).Data(11) >= 100 And OldRushYds < 100 Then g.Play.ShowStats.YR100 = True


        If glGA(glGlobal.RTSGame).GAStats(n).Data(11) >= 200 And OldRushYds < 200 Then g.Play.ShowStats.YR200 = True

        ' Example: SeasonRYds 950 with game yards going from 40 to 55 gives 990 before and 1005
        ' after, so YRush1000 is set.
        If (glGA(glGlobal.RTSGame).GAStats(n).Data(11) + g.Players(C).Players(g.Play.Player).SeasonRYds >= 1000) _
            And (g.Players(C).Players(g.Play.Player).SeasonRYds + OldRushYds < 1000) Then g.Play.ShowStats.YRush1000 = True

        If (glGA(glGlobal.RTSGame).GAStats(n).Data(11) + g.Players(C).Players(g.Play.Player).SeasonRYds >= 2000) _
            And (g.Players(C).Players(g.Play.Player).SeasonRYds + OldRushYds < 2000) Then g.Play.ShowStats.YRush2000 = True


        ' Data(13) already includes this TD, so RBTD means at least the third rushing TD of the
        ' game.
        If glGA(glGlobal.RTSGame).GAStats(n).Data(13) > 2 And g.Play.RushTD Then g.Play.ShowStats.RBTD = True
        If g.Play.RushTD And Not sGotFr Then
            If glUserOpt.ShowPopups Then
                If Not g.AutoPlay Or g.Viewing Then
                    g.Animate = 2
                    g.AnimateP = g.Players(C).Players(g.Play.Player).UID
                    g.AnimateT = C
                End If
            End If
        End If

        g = Nothing
    End Sub

    ''' <summary>
    ''' Records a punt for g.Play.Punter and the kicking team, and a return for g.Play.Player and
    ''' the receiving team when the ball was returned. TB, PuntOB, FC, Muff and PuntReturn 4 decide
    ''' which of the count, inside-20, out-of-bounds, fair-catch and return columns change.
    ''' HoldRetYds receives the return yardage computed here, or 0 when no return was processed.
    ''' Nothing is recorded when g.Delay is set.
    ''' </summary>
    Public Sub UpdatePuntStats()
        Dim PT As Integer, sT As Integer
        Dim PR As Integer, TT As Integer
        Dim PYds As Integer
        Dim n As Integer, StatID As Integer, Temp As Integer = 0
        Dim sStat As Integer
        Dim sGotFr As Boolean
        Dim g As c_Game


        g = glGame(glGlobal.RTSGame)

        PT = g.Play.Punter : sT = g.Play.OriginalPoss

        If g.Delay Then Exit Sub

        ' The receiving team's Punt_Return counts successive punts handled here with PuntReturn =
        ' 1, and any other value resets it to 0.
        If g.Play.PuntReturn = 1 Then g.Teams(1 - g.Play.OriginalPoss).Punt_Return += 1 Else g.Teams(1 - g.Play.OriginalPoss).Punt_Return = 0

        If PT = 0 Then PT = 0
        'get punter stat id
        FindPlayerStats(PT, sT)
        StatID = g.Players(sT).Players(PT).StatID

        glGA(glGlobal.RTSGame).GAStats(StatID).Data(68) += 1  'punt plays
        glGA(glGlobal.RTSGame).GAStats(StatID).Data(69) += g.Play.PuntLength  'yards
        If g.Play.PuntLength > glGA(glGlobal.RTSGame).GAStats(StatID).Data(71) Then glGA(glGlobal.RTSGame).GAStats(StatID).Data(71) = g.Play.PuntLength  'highest yards

        'team totals
        glGA(glGlobal.RTSGame).GAStats(sT).Data(68) += 1    'punt plays
        glGA(glGlobal.RTSGame).GAStats(sT).Data(69) += g.Play.PuntLength    'yards
        If g.Play.PuntLength > glGA(glGlobal.RTSGame).GAStats(sT).Data(71) Then glGA(glGlobal.RTSGame).GAStats(sT).Data(71) = g.Play.PuntLength    'highest yards

        n = g.Play.PuntLength    'yards to minus from total



        'total for punter
        If g.Play.TB Then
            glGA(glGlobal.RTSGame).GAStats(sT).Data(73) += 1    'punts tbd
            glGA(glGlobal.RTSGame).GAStats(StatID).Data(73) += 1 'punts tbd

            n = g.Play.PuntLength - 20    'yards to minus from total
        Else
            'punts inside 20
            If (g.Play.OriginalYardLine + (g.Play.PuntLength - g.Play.ReturnYds)) > 80 Then glGA(glGlobal.RTSGame).GAStats(StatID).Data(75) += 1 : glGA(glGlobal.RTSGame).GAStats(sT).Data(75) += 1    'punt inside
            ' Both tests here apply only when TB is not set. The inside-20 test on the line above
            ' counts a punt whose spot after the return, OriginalYardLine + PuntLength -
            ' ReturnYds, exceeds 80; for example, 40 + 45 - 3 = 82 counts.
            If g.Play.PuntOB Then glGA(glGlobal.RTSGame).GAStats(StatID).Data(76) += 1 : glGA(glGlobal.RTSGame).GAStats(sT).Data(76) += 1  'punt ob
        End If

        ' TB, PuntOB, Muff and PuntReturn 4 all skip the returner lookup, leaving PR, sStat, TT
        ' and PYds at 0.
        If Not g.Play.TB And Not g.Play.PuntOB And Not g.Play.Muff And Not g.Play.PuntReturn = 4 Then
            'determine punt returner
            PR = g.Play.Player : TT = 1 - g.Play.OriginalPoss
            If PR > 0 Then
                'punt return player
                FindPlayerStats(PR, TT)
                sStat = g.Players(TT).Players(PR).StatID
            End If


            PYds = g.Play.ReturnYds + g.Play.FX

            'college
            If glUserOpt.College Then
                ' Same college split as the other routines, through UpdatePRStatsFumble. A
                ' negative RetYL is then added, which lowers the returner's yards.
                If Not glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayerRec = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayer Then
                    PYds = g.Play.ReturnYds + g.Play.FumbleYardsAdjust
                    Temp = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleYds - g.Play.FumbleYardsAdjust
                    If Temp <> 0 Or glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleTD Then
                        If Not glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleLost Then
                            UpdatePRStatsFumble()
                            sGotFr = True
                        End If
                    End If
                End If
                If g.Play.RetYL < 0 Then PYds += g.Play.RetYL
            End If
        End If
        g.HoldRetYds = PYds

        ' The fair-catch columns use sStat and TT from the returner block above.
        If g.Play.FC And Not g.Play.Muff Then

            'punt FC
            glGA(glGlobal.RTSGame).GAStats(StatID).Data(72) += 1 'punt FC
            glGA(glGlobal.RTSGame).GAStats(sT).Data(72) += 1 'punt FC


            glGA(glGlobal.RTSGame).GAStats(sStat).Data(67) += 1 'punt return fair catch
            glGA(glGlobal.RTSGame).GAStats(TT).Data(67) += 1 'punt return

        Else
            If Not g.Play.TB And Not g.Play.PuntOB And Not g.Play.Muff Then

                n -= (g.Play.ReturnYds + g.Play.FX)

                'punt return player
                glGA(glGlobal.RTSGame).GAStats(sStat).Data(63) += 1 'punt return plays
                glGA(glGlobal.RTSGame).GAStats(TT).Data(63) += 1 'punt return plays
                glGA(glGlobal.RTSGame).GAStats(sStat).Data(64) += PYds    'punt return yds
                glGA(glGlobal.RTSGame).GAStats(TT).Data(64) += PYds    'punt return yds

                ' The punter and kicking team are charged ReturnYds + FX, without the college
                ' adjustment that was applied to PYds.
                glGA(glGlobal.RTSGame).GAStats(StatID).Data(70) += g.Play.ReturnYds + g.Play.FX
                glGA(glGlobal.RTSGame).GAStats(sT).Data(70) += g.Play.ReturnYds + g.Play.FX

                ' In this routine, SAF credits the kicking team sT and sets NoEndDrive.
                If g.Play.SAF Then
                    g.ScoringUID = 0 : g.ScoringPts = 9 : g.ScoringTeam = sT
                    g.ScoringUID = 0 : g.NoEndDrive = True
                End If

                ' Data(77) on the punter and kicking team counts any returned TD, including one by
                ' a recovering teammate. The returner's TD count and scoring happen only without
                ' sGotFr.
                If g.Play.RushTD Then
                    If Not sGotFr Then
                        g.ScoringUID = g.Players(TT).Players(PR).UID : g.ScoringPts = 3 : g.ScoringTeam = TT : glGA(glGlobal.RTSGame).GAStats(sStat).Data(65) += 1
                        glGA(glGlobal.RTSGame).GAStats(TT).Data(65) += 1
                        ClearMVP() : glGA(glGlobal.RTSGame).MVP.LastTD = g.ScoringUID : glGA(glGlobal.RTSGame).MVP.LastST = True : glGA(glGlobal.RTSGame).MVP.MVPStats(25) = PYds
                    End If
                    glGA(glGlobal.RTSGame).GAStats(StatID).Data(77) += 1
                    glGA(glGlobal.RTSGame).GAStats(sT).Data(77) += 1
                    g.NoEndDrive = True
                End If

                'longest
                If PYds > glGA(glGlobal.RTSGame).GAStats(sStat).Data(66) Then glGA(glGlobal.RTSGame).GAStats(sStat).Data(66) = PYds

                ' The team's longest uses ReturnYds + FX, while the player's longest above uses
                ' PYds.
                If g.Play.ReturnYds + g.Play.FX > glGA(glGlobal.RTSGame).GAStats(TT).Data(66) Then glGA(glGlobal.RTSGame).GAStats(TT).Data(66) = g.Play.ReturnYds + g.Play.FX
                If g.Play.RushTD And Not sGotFr Then
                    If glUserOpt.ShowPopups Then
                        If Not g.AutoPlay Or g.Viewing Then
                            g.Animate = 6 : g.AnimateP = g.Players(TT).Players(PR).UID : g.AnimateT = TT
                        End If
                    End If
                End If
            End If ' not td bb etc

        End If 'fc

        g = Nothing
    End Sub

    ''' <summary>
    ''' Credits the receiving-team player who recovered a punt returner's fumble with Temp =
    ''' FumbleYds - FumbleYardsAdjust as punt-return yards, TD and longest, on their row and on the
    ''' receiving team row, without counting a return. The player comes from the FumblePlayerRec
    ''' UID, and -1 skips everything. sYdsBack holds the receiving team's index here.
    ''' </summary>
    Public Sub UpdatePRStatsFumble()
        Dim Temp As Integer
        Dim t As Integer, sKO As Integer

        Dim WR As Integer
        Dim WRstatid As Integer, sYdsBack As Integer
        Dim i As Integer
        Dim rec As Integer
        Dim Ga As c_GA
        Dim g As c_Game
        Dim pbp As c_PBP

        Dim PRs As Integer

        g = glGame(glGlobal.RTSGame)
        Ga = glGA(glGlobal.RTSGame)
        pbp = Ga.GAPBP(g.PBPNo)

        sKO = g.KOKick(g.Play.OriginalPoss)

        'PR
        sYdsBack = 1 - g.Play.OriginalPoss
        Temp = pbp.FumbleYds - g.Play.FumbleYardsAdjust

        PRs = g.Play.Player

        rec = pbp.FumblePlayerRec
        If rec = -1 Then Exit Sub

        i = FindPlayerStatsUID(rec, sYdsBack)

        'find returner statid
        WR = g.Players(sYdsBack).Players(i).StatID


        For t = 1 To 2
            WRstatid = WR
            If t = 2 Then WRstatid = sYdsBack

            With Ga.GAStats(WRstatid)

                'punt return yds
                .Data(64) += Temp

                ' On SAF, the recoverer is left as ScoringUID, the points go to team 1 - sYdsBack,
                ' and NoEndDrive is set.
                If g.Play.SAF Then g.ScoringUID = 0 : g.ScoringUID = pbp.FumblePlayerRec : g.ScoringPts = 9 : g.ScoringTeam = 1 - sYdsBack : g.NoEndDrive = True

                If g.Play.RushTD Then
                    g.NoEndDrive = True
                    .Data(65) += 1
                    g.ScoringUID = pbp.FumblePlayerRec : g.ScoringPts = 3 : g.ScoringTeam = sYdsBack
                    ClearMVP() : Ga.MVP.LastTD = pbp.FumblePlayerRec : Ga.MVP.LastST = True : Ga.MVP.MVPStats(25) = Temp
                End If


                'longest
                If Temp > .Data(66) Then .Data(66) = Temp


            End With

        Next

        g = Nothing
        Ga = Nothing
    End Sub

    ''' <summary>
    ''' Records a kick for the kicker and the kicking team, and, when the ball was returned, records
    ''' the return for the returner, any lateral player and the receiving team. The kicker is KOKick
    ''' of the kicking team, or Punt when the play-by-play Play is 27. Play 16 counts only Data(56),
    ''' plus Data(57) with OSKR. Other plays count a normal kick with yardage unless KickOB and
    ''' KOOBRule 3 both hold, then handle the return unless TB, KickOB, OSKR or SquibRec is set.
    ''' </summary>
    Public Sub UpdateKORStats()

        Dim PR As Integer, TT As Integer
        Dim OldPDYds As Integer
        Dim StatID As Integer
        Dim sYdsBack As Integer, sT As Integer, sNP As Integer
        Dim g As c_Game
        Dim sPDTD As Boolean

        g = glGame(glGlobal.RTSGame)
        PR = g.Play.Player
        sT = g.Play.OriginalPoss
        sNP = g.KOKick(sT)
        If glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).Play = 27 Then sNP = g.Punt(sT)
        TT = 1 - g.Play.OriginalPoss


        FindPlayerStats(sNP, sT)
        StatID = g.Players(sT).Players(sNP).StatID

        If glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).Play = 16 Then
            glGA(glGlobal.RTSGame).GAStats(StatID).Data(56) += 1

            'team totals
            glGA(glGlobal.RTSGame).GAStats(sT).Data(56) += 1
            If g.Play.OSKR Then
                glGA(glGlobal.RTSGame).GAStats(StatID).Data(57) += 1
                'team totals
                glGA(glGlobal.RTSGame).GAStats(sT).Data(57) += 1
            End If
        Else
            ' Not A Or Not B: the kick is left out of these counts only when KickOB is set under
            ' KOOBRule 3.
            If Not g.Play.KickOB Or Not (glSeasonRules.KOOBRule = 3) Then
                'total stats
                glGA(glGlobal.RTSGame).GAStats(StatID).Data(53) += 1  'ko-normal


                '"normal" team totals
                glGA(glGlobal.RTSGame).GAStats(sT).Data(53) += 1    'ko-normal
                glGA(glGlobal.RTSGame).GAStats(StatID).Data(87) += 1
                glGA(glGlobal.RTSGame).GAStats(sT).Data(87) += 1


                'ko-normal yards
                If g.Play.TB And Not g.Play.FCTB Then
                    If glUserOpt.College Then
                        glGA(glGlobal.RTSGame).GAStats(StatID).Data(54) += 100 - g.Play.OriginalYardLine   'ko-normal yards
                        glGA(glGlobal.RTSGame).GAStats(sT).Data(54) += 100 - g.Play.OriginalYardLine   'ko-normal yards

                    Else
                        If g.Play.KOLength >= 110 - g.Play.OriginalYardLine Then
                            glGA(glGlobal.RTSGame).GAStats(StatID).Data(54) += 100 - g.Play.OriginalYardLine  'ko-normal yards
                            glGA(glGlobal.RTSGame).GAStats(sT).Data(54) += 100 - g.Play.OriginalYardLine   'ko-normal yards
                        Else
                            glGA(glGlobal.RTSGame).GAStats(StatID).Data(54) += g.Play.KOLength  'ko-normal yards
                            glGA(glGlobal.RTSGame).GAStats(sT).Data(54) += g.Play.KOLength  'ko-normal yards
                        End If

                    End If
                Else
                    glGA(glGlobal.RTSGame).GAStats(StatID).Data(54) += g.Play.KOLength  'ko-normal yards
                    glGA(glGlobal.RTSGame).GAStats(sT).Data(54) += g.Play.KOLength  'ko-normal yards
                End If

                If g.Play.TB And Not g.Play.FCTB Then
                    glGA(glGlobal.RTSGame).GAStats(StatID).Data(55) += 1   'ko-tb
                    glGA(glGlobal.RTSGame).GAStats(sT).Data(55) += 1   'ko-tb
                End If
            End If

            If Not g.Play.TB And Not g.Play.KickOB And Not g.Play.OSKR And Not g.Play.SquibRec Then
                'kick return player
                If PR = Nothing Then PR = Nothing

                ' In this routine sYdsBack holds the return yards, not a team index.
                sYdsBack = g.Play.ReturnYds + g.Play.FX
                If glUserOpt.College Then
                    If Not glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayerRec = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayer Then
                        If g.Play.FumbleYardsAdjust <> 0 Then g.Play.FumbleYardsAdjust = g.Play.FumbleYardsAdjust
                        sYdsBack = g.Play.ReturnYds + g.Play.FumbleYardsAdjust
                        OldPDYds = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleYds - g.Play.FumbleYardsAdjust
                        If OldPDYds <> 0 Or glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleTD Then
                            If Not glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleLost Then
                                UpdateKORStatsFumble()
                                sPDTD = True
                            End If
                        End If
                    End If
                End If

                'delete fc vs strip
                If g.Play.RetYL < 0 And glUserOpt.College Then sYdsBack += g.Play.RetYL
                ' HoldRetYds takes the adjusted return yards, and it is set only when this return
                ' block runs.
                g.HoldRetYds = sYdsBack

                'kick return player
                FindPlayerStats(PR, TT)
                StatID = g.Players(TT).Players(PR).StatID

                'team lateral yards
                glGA(glGlobal.RTSGame).GAStats(TT).Data(60) += glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds

                ' The team's longest covers the whole play (ReturnYds + FX + LateralYds), so the
                ' loop below updates Data(62) only on the returner's row. The team's Data(60) gets
                ' LateralYds here and sYdsBack in the loop.
                If g.Play.ReturnYds + glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds + g.Play.FX > glGA(glGlobal.RTSGame).GAStats(TT).Data(62) Then glGA(glGlobal.RTSGame).GAStats(TT).Data(62) = g.Play.ReturnYds + g.Play.FX + glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds

                Dim sStat As Integer
                For sStat = 1 To 2
                    If sStat = 2 Then StatID = TT
                    glGA(glGlobal.RTSGame).GAStats(StatID).Data(59) += 1   'returns attempts
                    glGA(glGlobal.RTSGame).GAStats(StatID).Data(60) += sYdsBack    'returns yards
                    If g.Play.SAF Then
                        g.ScoringUID = 0 : g.ScoringPts = 9 : g.ScoringTeam = 1 - TT : g.NoEndDrive = True
                    End If

                    'td
                    If g.Play.RushTD And Not sPDTD And glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds = 0 Then
                        ' The returner gets no TD when a lateral gained yards or a recovering
                        ' teammate scored; the lateral block or UpdateKORStatsFumble credits
                        ' those.
                        g.NoEndDrive = True
                        glGA(glGlobal.RTSGame).GAStats(StatID).Data(61) += 1   'returns tds
                        g.ScoringUID = g.Players(TT).Players(PR).UID : g.ScoringPts = 3 : g.ScoringTeam = TT
                        ClearMVP() : glGA(glGlobal.RTSGame).MVP.LastTD = g.ScoringUID : glGA(glGlobal.RTSGame).MVP.LastST = True : glGA(glGlobal.RTSGame).MVP.MVPStats(25) = g.Play.ReturnYds
                    End If

                    'longest
                    If sStat = 1 Then
                        If sYdsBack > glGA(glGlobal.RTSGame).GAStats(StatID).Data(62) Then glGA(glGlobal.RTSGame).GAStats(StatID).Data(62) = sYdsBack
                    End If
                Next

                If g.Play.RushTD And Not sPDTD Then
                    If glUserOpt.ShowPopups Then
                        If Not g.AutoPlay Or g.Viewing Then
                            g.Animate = 5 : g.AnimateP = g.Players(TT).Players(PR).UID : g.AnimateT = TT
                        End If
                    End If
                End If

            End If

            ' Runs whenever laterals gained yards, even if the return block was skipped.
            ' LateralPlayer gets the yards, longest and any TD, and the team gets the TD, but no
            ' return attempt is counted.
            If glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds > 0 Then
                PR = g.Play.LateralPlayer
                'kr
                FindPlayerStats(PR, TT)
                StatID = g.Players(TT).Players(PR).StatID

                glGA(glGlobal.RTSGame).GAStats(StatID).Data(60) += glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds

                If glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds > glGA(glGlobal.RTSGame).GAStats(StatID).Data(62) Then glGA(glGlobal.RTSGame).GAStats(StatID).Data(62) = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds


                If g.Play.RushTD Then
                    g.NoEndDrive = True
                    glGA(glGlobal.RTSGame).GAStats(StatID).Data(61) += 1   'returns tds
                    glGA(glGlobal.RTSGame).GAStats(TT).Data(61) += 1 'tds
                    g.ScoringUID = g.Players(TT).Players(PR).UID : g.ScoringPts = 3 : g.ScoringTeam = TT
                    ClearMVP() : glGA(glGlobal.RTSGame).MVP.LastTD = g.ScoringUID : glGA(glGlobal.RTSGame).MVP.LastST = True : glGA(glGlobal.RTSGame).MVP.MVPStats(25) = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds
                End If

                If g.Play.RushTD And glUserOpt.ShowPopups And (Not g.AutoPlay Or g.Viewing) Then
                    g.Animate = 5 : g.AnimateP = g.Players(TT).Players(PR).UID : g.AnimateT = TT
                End If
            End If

        End If

        g = Nothing
    End Sub

    ''' <summary>
    ''' Credits the receiving-team player who recovered a kick returner's fumble with Temp yards, TD
    ''' and longest, on their row and on the receiving team row, without counting a return. Temp is
    ''' FumbleYds plus FumbleYardsAdjust when FumbleLost and minus it otherwise; UpdateKORStats
    ''' calls it only with FumbleLost False. A FumblePlayerRec of -1 skips everything.
    ''' </summary>
    Public Sub UpdateKORStatsFumble()
        Dim i As Integer
        Dim Temp As Integer, PR As Integer
        Dim sKO As Integer
        Dim KR As Integer
        Dim WRstatid As Integer, sYdsBack As Integer
        Dim sStat As Integer
        Dim g As c_Game

        g = glGame(glGlobal.RTSGame)

        sKO = g.KOKick(g.Play.OriginalPoss)

        'KO
        sYdsBack = 1 - g.Play.OriginalPoss
        If glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleLost Then
            Temp = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleYds + g.Play.FumbleYardsAdjust
        Else
            Temp = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleYds - g.Play.FumbleYardsAdjust
        End If

        PR = g.Play.Player
        KR = g.Play.OriginalPoss

        'get statid
        If glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayerRec = -1 Then Exit Sub
        ' Returns a roster index; i is reused as the loop counter afterward.
        i = FindPlayerStatsUID(glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayerRec, sYdsBack)

        'find returner statid
        sStat = g.Players(sYdsBack).Players(i).StatID

        For i = 1 To 2
            WRstatid = sStat
            If i = 2 Then WRstatid = sYdsBack

            'kick return yds
            glGA(glGlobal.RTSGame).GAStats(WRstatid).Data(60) += Temp

            If g.Play.SAF Then g.ScoringUID = 0 : g.ScoringUID = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayerRec : g.ScoringPts = 9 : g.ScoringTeam = 1 - sYdsBack : g.NoEndDrive = True

            'td
            If g.Play.RushTD Then
                g.NoEndDrive = True
                glGA(glGlobal.RTSGame).GAStats(WRstatid).Data(61) += 1 'tds
                g.ScoringUID = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayerRec : g.ScoringPts = 3 : g.ScoringTeam = sYdsBack
                ClearMVP() : glGA(glGlobal.RTSGame).MVP.LastTD = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayerRec : glGA(glGlobal.RTSGame).MVP.LastST = True : glGA(glGlobal.RTSGame).MVP.MVPStats(25) = g.Play.ReturnYds
            End If

            'longest
            If Temp > glGA(glGlobal.RTSGame).GAStats(WRstatid).Data(62) Then glGA(glGlobal.RTSGame).GAStats(WRstatid).Data(62) = Temp

        Next

        g = Nothing
    End Sub

    ''' <summary>
    ''' Records an interception. The passer VeryOriginalQB and the offense team row get an
    ''' interception and an attempt, and the offense's Turnovers count goes up. The defender
    ''' PlayerInt and the defense team row get the interception, return yards, longest and any TD.
    ''' In college mode a recovering teammate's yards go first to UpdateIntStatsFumble, and sGotFr
    ''' stops the interceptor's TD. Laterals are credited to LateralPlayer at the end.
    ''' </summary>
    Public Sub UpdateIntStats()

        Dim c As Integer, T As Integer, i As Integer, Temp As Integer, sI As Integer
        Dim sFCT As Integer
        Dim Y As Integer, Y1 As Integer
        Dim qbStat As Integer
        Dim sGotFr As Boolean
        Dim Ga As c_GA
        Dim g As c_Game

        g = glGame(glGlobal.RTSGame)
        Ga = glGA(glGlobal.RTSGame)


        'pass interception
        c = g.Play.PlayerInt
        T = 1 - g.Play.OriginalPoss

        g.Play.ShowStats.Turnover(1 - T) = True

        g.Teams(g.Play.OriginalPoss).Turnovers += 1

        'offensive
        Y = g.Play.VeryOriginalQB : Y1 = g.Play.PassLength
        i = 1
        If g.Play.Audible Then i = 2
        If Ga.GAPBP(g.PBPNo).HailMary Then i = 3

        'get the player that (threw) the ball
        FindPlayerStats(Y, 1 - T)
        qbStat = g.Players(1 - T).Players(Y).StatID

        'quarterback statistics
        Ga.GAStats(qbStat).Data(7) += 1
        Ga.GAStats(qbStat).Data(2) += 1
        Ga.GAStats(1 - T).Data(7) += 1
        Ga.GAStats(1 - T).Data(2) += 1
        ' After the passer's third interception, SetQBNumbers is called for the offense on every
        ' further one.
        If Ga.GAStats(qbStat).Data(7) > 2 Then SetQBNumbers(1 - T, False)

        'defensive player ints
        'FC
        sFCT = g.Play.ReturnYds + g.Play.FX

        If glUserOpt.College Then
            If Not glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayerRec = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayer Then
                sFCT = g.Play.ReturnYds + g.Play.FumbleYardsAdjust

                Temp = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleYds - g.Play.FumbleYardsAdjust
                If Temp <> 0 Or glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleTD Then
                    If Not glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleLost Then
                        UpdateIntStatsFumble()
                        sGotFr = True
                    End If
                End If

            End If
        End If

        'delete fc vs strip
        If g.Play.RetYL < 0 And glUserOpt.College Then sFCT += g.Play.RetYL
        ' HoldRetYds takes the return yards after the college fumble and RetYL adjustments.
        g.HoldRetYds = sFCT


        If c > 0 Then
            FindPlayerStats(c, T)
            sI = g.Players(T).Players(c).StatID
            Ga.GAStats(sI).Data(20) += 1

            'show statistic
            If Ga.GAStats(sI).Data(20) > 0 Or (glUserOpt.ShowPopups And Not g.Play.IntTD) Then g.Play.ShowStats.Ints = True


            ' The Ints flag is cleared when popups are on and the interceptor scored without a
            ' recovering teammate.
            If glUserOpt.ShowPopups And g.Play.IntTD And Not sGotFr Then g.Play.ShowStats.Ints = False

            '1st player
            If Not g.Play.TB Then
                Ga.GAStats(sI).Data(21) += sFCT       'yards
                If sFCT > Ga.GAStats(sI).Data(23) Then Ga.GAStats(sI).Data(23) = sFCT
                ' On SAF the score goes to the offense, 1 - T.
                If g.Play.SAF Then g.ScoringUID = 0 : g.ScoringPts = 9 : g.ScoringTeam = 1 - T : g.NoEndDrive = True
                'td
                If g.Play.IntTD And Not sGotFr And glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds = 0 Then
                    g.NoEndDrive = True
                    g.ScoringUID = g.Players(T).Players(c).UID : g.ScoringPts = 3 : g.ScoringTeam = T
                    Ga.GAStats(sI).Data(22) += 1
                    ClearMVP() : Ga.MVP.LastTD = g.ScoringUID : Ga.MVP.LastDef = True : Ga.MVP.MVPStats(25) = sFCT
                    If glUserOpt.ShowPopups And (Not g.AutoPlay Or g.Viewing) Then
                        g.Animate = 7 : g.AnimateP = g.Players(T).Players(c).UID : g.AnimateT = T
                    End If
                End If
            End If
        End If


        'team int total
        Ga.GAStats(T).Data(20) += 1

        If Not g.Play.TB Then
            ' Team return yards and longest include lateral yards, while the interceptor's row
            ' above excludes them.
            Ga.GAStats(T).Data(21) += sFCT + glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds    'interception return yards
            If sFCT + glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds > Ga.GAStats(T).Data(23) Then Ga.GAStats(T).Data(23) = sFCT + glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds
            ' The team TD is counted here even when a recovering teammate scored, because
            ' UpdateIntStatsFumble credits only the player row. When a lateral gained yards, the
            ' lateral block adds the team TD instead.
            If g.Play.IntTD And glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds = 0 Then Ga.GAStats(T).Data(22) += 1 'td int returns
        End If

        If glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds > 0 Then
            c = g.Play.LateralPlayer
            'LAT
            FindPlayerStats(c, T)
            sI = g.Players(T).Players(c).StatID
            Ga.GAStats(sI).Data(21) += glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds    'interception return yards
            If glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds > Ga.GAStats(sI).Data(23) Then Ga.GAStats(sI).Data(23) = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds
            If g.Play.IntTD Then
                g.NoEndDrive = True
                g.ScoringUID = g.Players(T).Players(c).UID : g.ScoringPts = 3
                g.ScoringTeam = T
                Ga.GAStats(T).Data(22) += 1
                Ga.GAStats(sI).Data(22) += 1
                ClearMVP() : Ga.MVP.LastTD = g.Players(T).Players(c).UID : Ga.MVP.LastDef = True
                If glUserOpt.ShowPopups And (Not g.AutoPlay Or g.Viewing) Then
                    g.Animate = 7 : g.AnimateP = g.Players(T).Players(c).UID : g.AnimateT = T
                End If
            End If
        End If


        g = Nothing
        Ga = Nothing
    End Sub

    ''' <summary>
    ''' Credits the defender who recovered an interceptor's fumble (the FumblePlayerRec UID on team
    ''' 1 - OriginalPoss) with Temp = FumbleYds - FumbleYardsAdjust as return yards and longest, on
    ''' their row and on the defense team row. A TD is counted on the player row only. A UID of -1
    ''' returns at once, 0 records nothing, and TB skips the credit.
    ''' </summary>
    Public Sub UpdateIntStatsFumble()
        Dim T As Integer, i As Integer, Temp As Integer, Rec As Integer, sI As Integer


        Dim Ga As c_GA
        Dim g As c_Game

        g = glGame(glGlobal.RTSGame)
        Ga = glGA(glGlobal.RTSGame)

        Rec = Ga.GAPBP(g.PBPNo).FumblePlayerRec
        T = 1 - g.Play.OriginalPoss


        If Rec = -1 Then Exit Sub

        'get rec yds
        Temp = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleYds - g.Play.FumbleYardsAdjust

        'player stats
        If Rec > 0 Then

            i = FindPlayerStatsUID(Rec, T)
            sI = g.Players(T).Players(i).StatID

            '1st player
            If Not g.Play.TB Then
                Ga.GAStats(sI).Data(21) += Temp       'yards
                If Temp > Ga.GAStats(sI).Data(23) Then Ga.GAStats(sI).Data(23) = Temp

                'team int total
                Ga.GAStats(T).Data(21) += Temp       'yards
                If Temp > Ga.GAStats(T).Data(23) Then Ga.GAStats(T).Data(23) = Temp
                If g.Play.SAF Then g.ScoringUID = 0 : g.ScoringUID = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayerRec : g.ScoringPts = 9 : g.ScoringTeam = 1 - T : g.NoEndDrive = True

                'td
                If g.Play.IntTD And glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).LateralYds = 0 Then
                    g.NoEndDrive = True : g.ScoringUID = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayerRec : g.ScoringPts = 3 : g.ScoringTeam = T : Ga.GAStats(sI).Data(22) += 1
                    ClearMVP() : Ga.MVP.LastTD = Rec : Ga.MVP.LastDef = True : Ga.MVP.MVPStats(25) = Temp
                    If glUserOpt.ShowPopups And (Not g.AutoPlay Or g.Viewing) Then
                        g.Animate = 7 : g.AnimateP = Rec : g.AnimateT = T
                    End If
                End If
            End If
        End If


        g = Nothing
        Ga = Nothing
    End Sub

    ''' <summary>
    ''' Records a field-goal attempt by the offense's Kick player on the player row and the team
    ''' row. It counts the attempt, a length bucket, makes, longest make and blocks, and sets the
    ''' scoring fields: ScoringPts 88 for any attempt, 8 when Good, and a score for 1 - sQB by
    ''' ReturnedBy on RushTD. A BLKTD then credits the blocker and the defense team; otherwise the
    ''' made or missed popup is set.
    ''' </summary>
    Public Sub UpdateFGStats()
        Dim sRunner As Integer, sQB As Integer, FC As Integer, i As Integer, PTS As Integer
        Dim g As c_Game

        g = glGame(glGlobal.RTSGame)
        sRunner = g.Kick(g.Play.OriginalPoss)
        sQB = g.Play.OriginalPoss

        Dim sFGLength As Integer = g.Play.FGLength
        ' Bucket index by length: under 20 gives 38, 20–29 gives 39, 30–39 gives 40, 40–49 gives
        ' 41, and 50 or more gives 42. A make also adds to FC + 5, which is 43 to 47. Example: 45
        ' yards gives FC 41, and a make adds to Data(46).
        Dim sFG As Boolean = (sFGLength < 20)
        If sFG Then
            FC = 38
        Else
            sFG = sFGLength < 30
            If sFG Then
                FC = 39
            Else
                sFG = sFGLength < 40
                If sFG Then
                    FC = 40
                Else
                    sFG = sFGLength < 50
                    If sFG Then
                        FC = 41
                    Else
                        FC = 42
                    End If
                End If
            End If
        End If


        'get the kicker stat id
        FindPlayerStats(sRunner, sQB)
        Dim sStat As Integer = g.Players(sQB).Players(sRunner).StatID


        'kicker statistics
        For i = 1 To 2

            PTS = sStat
            If i = 2 Then PTS = sQB

            glGA(glGlobal.RTSGame).GAStats(PTS).Data(36) += 1  'plays of attempt

            glGA(glGlobal.RTSGame).GAStats(PTS).Data(FC) += 1


            'poss td
            g.ScoringPts = 88
            g.ScoringUID = g.Players(sQB).Players(sRunner).UID
            g.ScoringTeam = sQB

            If g.Play.Good Then

                ' Made-kick length accumulates in Data(87) on the kicker's row only.
                If i = 1 Then glGA(glGlobal.RTSGame).GAStats(PTS).Data(87) += g.Play.FGLength

                'poss td
                g.ScoringUID = g.Players(sQB).Players(sRunner).UID
                g.ScoringPts = 8
                g.ScoringTeam = sQB

                glGA(glGlobal.RTSGame).GAStats(PTS).Data(37) += 1   'fgs made
                glGA(glGlobal.RTSGame).GAStats(PTS).Data(FC + 5) += 1
            End If

            ' RushTD is checked after the Good branch and overwrites its scorer with ReturnedBy
            ' for the other team.
            If g.Play.RushTD Then
                g.ScoringUID = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).ReturnedBy
                g.ScoringTeam = 1 - sQB : g.ScoringPts = 3
                ClearMVP() : glGA(glGlobal.RTSGame).MVP.LastTD = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).ReturnedBy : glGA(glGlobal.RTSGame).MVP.MVPStats(25) = g.Play.ReturnYds
            End If


            If g.Play.FGBlocked Then
                glGA(glGlobal.RTSGame).GAStats(PTS).Data(52) += 1   'fgs blocked
                If g.Play.BLKTD Then glGA(glGlobal.RTSGame).GAStats(PTS).Data(58) += 1   'fgs blocked
            End If

            'fg
            If g.Play.Good And g.Play.FGLength > glGA(glGlobal.RTSGame).GAStats(PTS).Data(50) Then glGA(glGlobal.RTSGame).GAStats(PTS).Data(50) = g.Play.FGLength


        Next

        ' The blocker's own Data(27) and MVP credit need BlockPlayer > 0, while the defense team's
        ' Data(27) and the scoring fields are set for every BLKTD.
        If g.Play.BLKTD Then
            If g.Play.BlockPlayer > 0 Then
                FindPlayerStats(g.Play.BlockPlayer, 1 - sQB)
                PTS = g.Players(1 - sQB).Players(g.Play.BlockPlayer).StatID
                glGA(glGlobal.RTSGame).GAStats(PTS).Data(27) += 1
                ClearMVP() : glGA(glGlobal.RTSGame).MVP.LastTD = g.Players(1 - sQB).Players(g.Play.BlockPlayer).UID : glGA(glGlobal.RTSGame).MVP.DefTD = True : glGA(glGlobal.RTSGame).MVP.MVPStats(25) = g.Play.ReturnYds
            End If


            'poss td
            g.ScoringUID = g.Players(1 - sQB).Players(g.Play.BlockPlayer).UID
            g.ScoringPts = 3
            g.ScoringTeam = 1 - sQB

            'blocked FG returned for TD
            glGA(glGlobal.RTSGame).GAStats(1 - sQB).Data(27) += 1
        Else
            If glUserOpt.ShowPopups And (Not g.AutoPlay Or g.Viewing) Then
                If g.Play.Good Then
                    g.Animate = 10 : g.AnimateP = g.Players(sQB).Players(sRunner).UID : g.AnimateT = sQB
                Else
                    g.Animate = 11 : g.AnimateP = g.Players(sQB).Players(sRunner).UID : g.AnimateT = sQB
                End If
            End If
        End If

        g = Nothing
    End Sub

    ''' <summary>
    ''' Credits a run by g.Play.Player to that player's row and the offense team row through
    ''' UpdateRunID, with ReturnYds + FX yards. In college mode a recovering teammate's share goes
    ''' to UpdateRunStatsFumble, and Rec then blocks the runner's TD and popup. No milestone flags
    ''' are checked.
    ''' </summary>
    Public Sub UpdateFakePuntStats()
        Dim FC As Integer
        Dim Temp As Integer

        Dim c As Integer, t As Integer
        Dim sRecStat As Integer
        Dim Rec As Boolean
        Dim sYd As Integer, sT As Integer
        Dim g As c_Game

        g = glGame(glGlobal.RTSGame)

        'run
        FC = g.Play.ReturnYds + g.Play.FX

        If glUserOpt.College Then
            If Not glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayerRec = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayer Then
                FC = g.Play.ReturnYds + g.Play.FumbleYardsAdjust

                Temp = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleYds - g.Play.FumbleYardsAdjust
                If Temp <> 0 Or glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleTD Then
                    If Not glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleLost Then
                        UpdateRunStatsFumble()
                        Rec = True
                    End If
                End If

            End If
        End If

        c = g.Play.Player
        sT = g.Play.OriginalPoss

        FindPlayerStats(c, sT)
        sRecStat = g.Players(sT).Players(c).StatID

        For t = 1 To 2

            sYd = sRecStat
            If t = 2 Then sYd = sT

            UpdateRunID(sYd, FC, g.Players(sT).Players(c).UID, sT, Rec, False)

        Next

        If g.Play.RushTD And Not Rec And glUserOpt.ShowPopups And (Not g.AutoPlay Or g.Viewing) Then
            g.Animate = 2 : g.AnimateP = g.Players(sT).Players(c).UID : g.AnimateT = sT
        End If
        g = Nothing
    End Sub

    ''' <summary>
    ''' Same run crediting as UpdateFakePuntStats: g.Play.Player gets the run on their row and on
    ''' the offense team row, and a recovering teammate's college share goes to
    ''' UpdateRunStatsFumble.
    ''' </summary>
    Public Sub UpdateFakeFGStats()
        Dim FC As Integer
        Dim Temp As Integer

        Dim c As Integer, t As Integer
        Dim sRecStat As Integer
        Dim Rec As Boolean
        Dim sYd As Integer, sT As Integer
        Dim g As c_Game

        g = glGame(glGlobal.RTSGame)

        'run
        FC = g.Play.ReturnYds + g.Play.FX

        If glUserOpt.College Then
            If Not glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayerRec = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayer Then
                FC = g.Play.ReturnYds + g.Play.FumbleYardsAdjust

                Temp = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleYds - g.Play.FumbleYardsAdjust
                If Temp <> 0 Or glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleTD Then
                    If Not glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleLost Then
                        UpdateRunStatsFumble()
                        Rec = True
                    End If
                End If

            End If
        End If

        c = g.Play.Player
        sT = g.Play.OriginalPoss

        FindPlayerStats(c, sT)
        sRecStat = g.Players(sT).Players(c).StatID

        For t = 1 To 2

            sYd = sRecStat
            If t = 2 Then sYd = sT

            UpdateRunID(sYd, FC, g.Players(sT).Players(c).UID, sT, Rec, False)

        Next

        If g.Play.RushTD And Not Rec And glUserOpt.ShowPopups And (Not g.AutoPlay Or g.Viewing) Then
            g.Animate = 2 : g.AnimateP = g.Players(sT).Players(c).UID : g.AnimateT = sT
        End If

        g = Nothing
    End Sub

    ''' <summary>
    ''' Run crediting identical to the fake punt and fake field-goal routines. Unlike
    ''' UpdateRunStats, it counts no called run and checks no milestones or third-TD flag.
    ''' </summary>
    Public Sub UpdateEARStats()
        Dim FC As Integer
        Dim Temp As Integer

        Dim c As Integer, t As Integer
        Dim sRecStat As Integer
        Dim Rec As Boolean
        Dim sYd As Integer, sT As Integer

        Dim g As c_Game

        g = glGame(glGlobal.RTSGame)

        'run
        FC = g.Play.ReturnYds + g.Play.FX

        'college
        If glUserOpt.College Then
            If Not glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayerRec = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumblePlayer Then
                FC = g.Play.ReturnYds + g.Play.FumbleYardsAdjust

                Temp = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleYds - g.Play.FumbleYardsAdjust
                If Temp <> 0 Or glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleTD Then
                    If Not glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).FumbleLost Then
                        UpdateRunStatsFumble()
                        Rec = True
                    End If
                End If

            End If
        End If

        c = g.Play.Player
        sT = g.Play.OriginalPoss

        FindPlayerStats(c, sT)
        sRecStat = g.Players(sT).Players(c).StatID

        For t = 1 To 2

            sYd = sRecStat
            If t = 2 Then sYd = sT

            UpdateRunID(sYd, FC, g.Players(sT).Players(c).UID, sT, Rec, False)

        Next

        If g.Play.RushTD And Not Rec And glUserOpt.ShowPopups And (Not g.AutoPlay Or g.Viewing) Then
            g.Animate = 2 : g.AnimateP = g.Players(sT).Players(c).UID : g.AnimateT = sT
        End If

        g = Nothing
    End Sub

    ''' <summary>
    ''' In college mode, hands the whole play to UpdateBlockedPuntStatsC. Otherwise it counts a
    ''' blocked punt for the punter and the kicking team, and credits a SAF to the blocking player
    ''' (when BlockPlayer is positive) and to the other team. On a BLKTD it counts Data(77) for the
    ''' kicking side and Data(27) for the blocker and the other team, and sets the scoring, MVP and
    ''' popup values.
    ''' </summary>
    Public Sub UpdateBlockedPuntStats()
        Dim g As c_Game
        g = glGame(glGlobal.RTSGame)

        If glUserOpt.College Then
            UpdateBlockedPuntStatsC()
        Else
            Dim sP As Integer = g.Play.Punter
            Dim sT As Integer = g.Play.OriginalPoss

            'team first
            glGA(glGlobal.RTSGame).GAStats(sT).Data(74) += 1   'blocked punts

            FindPlayerStats(sP, sT)
            Dim sStat As Integer = g.Players(sT).Players(sP).StatID
            glGA(glGlobal.RTSGame).GAStats(sStat).Data(74) += 1   'blocked punts

            'safe
            If g.Play.SAF Then

                If g.Play.BlockPlayer > 0 Then
                    FindPlayerStats(g.Play.BlockPlayer, 1 - sT)
                    sStat = g.Players(1 - sT).Players(g.Play.BlockPlayer).StatID
                    ClearMVP() : glGA(glGlobal.RTSGame).MVP.LastSAF = g.Players(1 - sT).Players(g.Play.BlockPlayer).UID
                    g.ScoringPts = 9 : g.ScoringTeam = 1 - sT : glGA(glGlobal.RTSGame).GAStats(sStat).Data(26) += 1 : g.ScoringUID = g.Players(1 - sT).Players(g.Play.BlockPlayer).UID
                End If
                ' The team-level SAF points and team are set even when no blocker is named.
                g.ScoringPts = 9 : g.ScoringTeam = 1 - sT
                glGA(glGlobal.RTSGame).GAStats(1 - sT).Data(26) += 1
                If g.Play.BlockPlayer > 0 AndAlso glUserOpt.ShowPopups AndAlso (Not g.AutoPlay Or g.Viewing) Then
                    g.Animate = 13 : g.AnimateP = g.Players(1 - sT).Players(g.Play.BlockPlayer).UID : g.AnimateT = 1 - sT
                End If
            End If

            If g.Play.BLKTD Then
                glGA(glGlobal.RTSGame).GAStats(sStat).Data(77) += 1   'blocked punts
                glGA(glGlobal.RTSGame).GAStats(sT).Data(77) += 1
                If g.Play.BlockPlayer > 0 Then
                    FindPlayerStats(g.Play.BlockPlayer, 1 - sT)
                    sStat = g.Players(1 - sT).Players(g.Play.BlockPlayer).StatID
                    glGA(glGlobal.RTSGame).GAStats(sStat).Data(27) += 1 : ClearMVP() : glGA(glGlobal.RTSGame).MVP.LastTD = g.Players(1 - sT).Players(g.Play.BlockPlayer).UID : glGA(glGlobal.RTSGame).MVP.DefTD = True : glGA(glGlobal.RTSGame).MVP.MVPStats(25) = g.Play.ReturnYds
                End If

                'poss td
                g.ScoringUID = g.Players(1 - sT).Players(g.Play.BlockPlayer).UID
                g.ScoringPts = 3 : g.ScoringTeam = 1 - sT

                glGA(glGlobal.RTSGame).GAStats(1 - sT).Data(27) += 1
                If g.Play.BlockPlayer > 0 AndAlso glUserOpt.ShowPopups AndAlso (Not g.AutoPlay Or g.Viewing) Then
                    g.Animate = 12 : g.AnimateP = g.Players(1 - sT).Players(g.Play.BlockPlayer).UID : g.AnimateT = 1 - sT
                End If

            End If
        End If
        g = Nothing
    End Sub

    ''' <summary>
    ''' College handling of a blocked punt. The kicking team row and its franchise row, rather than
    ''' the punter, get a punt and a blocked punt. BLKTD and SAF credit the blocker and the
    ''' receiving team as in UpdateBlockedPuntStats. A positive return sPR is recorded as a punt
    ''' return for the blocker and the receiving team and charged to the punter and the kicking team
    ''' in Data(70).
    ''' </summary>
    Public Sub UpdateBlockedPuntStatsC()
        Dim sYds As Integer

        Dim g As c_Game
        g = glGame(glGlobal.RTSGame)

        sYds = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).Yards

        ' sYds is clamped so that OriginalYardLine + sYds never goes below 0: OriginalYardLine 5
        ' with Yards -9 gives sYds -5.
        If g.Play.OriginalYardLine + glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).Yards < 0 Then sYds = 0 - g.Play.OriginalYardLine



        Dim sP As Integer = g.Play.Punter
        Dim sT As Integer = g.Play.OriginalPoss

        ' Example: ReturnYds 12 and sYds -5 give sPR 17; a zero or negative sPR records no return.
        Dim sPR As Integer = g.Play.ReturnYds - sYds

        'team first
        glGA(glGlobal.RTSGame).GAStats(sT).Data(68) += 1
        glGA(glGlobal.RTSGame).GAStats(sT).Data(74) += 1   'blocked punts

        Dim sStat As Integer
        sStat = fFindTeamFranchise(sT)
        glGA(glGlobal.RTSGame).GAStats(sStat).Data(68) += 1
        glGA(glGlobal.RTSGame).GAStats(sStat).Data(74) += 1   'blocked punts

        If g.Play.BLKTD Then
            glGA(glGlobal.RTSGame).GAStats(sStat).Data(77) += 1   'blocked punts
            glGA(glGlobal.RTSGame).GAStats(sT).Data(77) += 1   'blocked punts

            If g.Play.BlockPlayer > 0 Then
                FindPlayerStats(g.Play.BlockPlayer, 1 - sT)
                sStat = g.Players(1 - sT).Players(g.Play.BlockPlayer).StatID
                glGA(glGlobal.RTSGame).GAStats(sStat).Data(27) += 1
            End If
            glGA(glGlobal.RTSGame).GAStats(1 - sT).Data(27) += 1
            ClearMVP() : glGA(glGlobal.RTSGame).MVP.LastTD = g.Players(1 - sT).Players(g.Play.BlockPlayer).UID : glGA(glGlobal.RTSGame).MVP.DefTD = True : glGA(glGlobal.RTSGame).MVP.MVPStats(25) = g.Play.ReturnYds
            'blocked pb
            g.ScoringUID = g.Players(1 - sT).Players(g.Play.BlockPlayer).UID : g.ScoringPts = 3 : g.ScoringTeam = 1 - sT
            If g.Play.BlockPlayer > 0 AndAlso glUserOpt.ShowPopups AndAlso (Not g.AutoPlay Or g.Viewing) Then
                g.Animate = 12 : g.AnimateP = g.Players(1 - sT).Players(g.Play.BlockPlayer).UID : g.AnimateT = 1 - sT
            End If
        End If


        'safe
        If g.Play.SAF Then
            'find player stat and mvp
            If g.Play.BlockPlayer > 0 Then
                FindPlayerStats(g.Play.BlockPlayer, 1 - sT)
                sStat = g.Players(1 - sT).Players(g.Play.BlockPlayer).StatID
                ClearMVP() : glGA(glGlobal.RTSGame).MVP.LastSAF = g.Players(1 - sT).Players(g.Play.BlockPlayer).UID
                g.ScoringPts = 9 : g.ScoringTeam = 1 - sT : glGA(glGlobal.RTSGame).GAStats(sStat).Data(26) += 1 : g.ScoringUID = g.Players(1 - sT).Players(g.Play.BlockPlayer).UID
            End If

            g.ScoringPts = 9 : g.ScoringTeam = 1 - sT
            glGA(glGlobal.RTSGame).GAStats(1 - sT).Data(26) += 1
            If g.Play.BlockPlayer > 0 AndAlso glUserOpt.ShowPopups AndAlso (Not g.AutoPlay Or g.Viewing) Then
                g.Animate = 14 : g.AnimateP = g.Players(1 - sT).Players(g.Play.BlockPlayer).UID : g.AnimateT = 1 - sT
            End If
        End If

        If sPR > 0 Then
            'pr
            If g.Play.BlockPlayer > 0 Then
                FindPlayerStats(g.Play.BlockPlayer, 1 - sT)
                sStat = g.Players(1 - sT).Players(g.Play.BlockPlayer).StatID

                'player pr
                glGA(glGlobal.RTSGame).GAStats(sStat).Data(63) += 1 'punt return plays
                glGA(glGlobal.RTSGame).GAStats(sStat).Data(64) += sPR    'punt return yds
                If sPR > glGA(glGlobal.RTSGame).GAStats(sStat).Data(66) Then glGA(glGlobal.RTSGame).GAStats(sStat).Data(66) = sPR  'longest
            End If

            'team pr
            glGA(glGlobal.RTSGame).GAStats(1 - sT).Data(63) += 1 'punt return plays
            glGA(glGlobal.RTSGame).GAStats(1 - sT).Data(64) += sPR    'punt return yds
            If sPR > glGA(glGlobal.RTSGame).GAStats(1 - sT).Data(66) Then glGA(glGlobal.RTSGame).GAStats(1 - sT).Data(66) = sPR  'longest

            'punter avg
            FindPlayerStats(sP, sT)

            sStat = g.Players(sT).Players(sP).StatID
            glGA(glGlobal.RTSGame).GAStats(sStat).Data(70) += sPR

            glGA(glGlobal.RTSGame).GAStats(sT).Data(70) += sPR
        End If

        g = Nothing
    End Sub

    ''' <summary>
    ''' Counts the play as a run for the OldPoss team: one attempt and the clamped yardage, using
    ''' the same clamp as UpdateBlockedPuntStatsC, on its franchise row and on its team row.
    ''' </summary>
    Public Sub UpdateCollPunt()
        Dim sYds As Integer

        Dim g As c_Game
        g = glGame(glGlobal.RTSGame)

        sYds = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).Yards
        If g.Play.OriginalYardLine + glGA(glGlobal.RTSGame).GAPBP(g.PBPNo).Yards < 0 Then sYds = 0 - g.Play.OriginalYardLine

        Dim sStat As Integer


        sStat = fFindTeamFranchise(g.OldPoss)

        glGA(glGlobal.RTSGame).GAStats(sStat).Data(10) += 1 : glGA(glGlobal.RTSGame).GAStats(sStat).Data(11) += sYds

        'team stats
        glGA(glGlobal.RTSGame).GAStats(g.OldPoss).Data(10) += 1 : glGA(glGlobal.RTSGame).GAStats(g.OldPoss).Data(11) += sYds

        g = Nothing
    End Sub

    ''' <summary>
    ''' Records a fumble from the newest play-by-play entry when sPen is True, or from entry PBPNo
    ''' otherwise. The fumbling player and team T get fumble, lost and lost-yards counts. The
    ''' recovering player and team PlayerWho get recovery and yardage counts. A lost fumble also
    ''' sets the drive result, and a fumble TD or FumbleSaf sets the scoring fields. Per and KID are
    ''' UIDs resolved through FindPlayerStatsUID; a KID of -1 or 0 records no recovering player.
    ''' </summary>
    Public Sub UpdateFumbles(ByVal sPen As Boolean)
        Dim pbp As New c_PBP
        Dim T As Integer, Per As Integer, KID As Integer, PlayerWho As Integer
        Dim sYds As Integer, SID As Integer, i As Integer
        Dim sDrive As Integer
        Dim g As c_Game

        g = glGame(glGlobal.RTSGame)

        If sPen Then
            pbp = glGA(glGlobal.RTSGame).GAPBP(glGA(glGlobal.RTSGame).GAPBP.Count - 1)
        Else
            pbp = glGA(glGlobal.RTSGame).GAPBP(g.PBPNo)
        End If

        If pbp.FumbleTeam = -1 Then T = T
        T = pbp.FumbleTeam : Per = pbp.FumblePlayer : KID = pbp.FumblePlayerRec
        PlayerWho = T
        If KID = -1 Then KID = -1
        sYds = pbp.FumbleYds

        If sYds > 0 Then sYds = sYds

        ' In college mode, when someone other than the fumbler recovered, the recovery yards are
        ' FumbleYds plus FumbleYardsAdjust for a lost fumble and FumbleYds minus it otherwise.
        ' Example: FumbleYds 8 and an adjustment of -2 give 6 if lost and 10 if kept.
        If glUserOpt.College Then
            If Not pbp.FumblePlayerRec = pbp.FumblePlayer Then
                If Not pbp.FumbleYardsAdjust = Nothing Then pbp.FumbleYardsAdjust = pbp.FumbleYardsAdjust
                sYds = pbp.FumbleYds - pbp.FumbleYardsAdjust
                If pbp.FumbleLost Then
                    sYds = pbp.FumbleYds + pbp.FumbleYardsAdjust
                Else
                    sYds = pbp.FumbleYds - pbp.FumbleYardsAdjust
                End If
            End If
        End If

        sDrive = glGA(glGlobal.RTSGame).GADrive.Count - 1
        ' A lost fumble switches the recovering side to 1 - T, flags the turnover and closes the
        ' current drive. YardsGained is FumbleSpot minus DriveBegan, and Result is 4 for play code
        ' 4, else 5.
        If pbp.FumbleLost Then
            PlayerWho = 1 - T
            g.Play.ShowStats.Turnover(T) = True
            g.Teams(T).Turnovers += 1
            glGA(glGlobal.RTSGame).GADrive(sDrive).YardsGained = pbp.FumbleSpot - glGA(glGlobal.RTSGame).GADrive(sDrive).DriveBegan
            If pbp.Play = 4 Then glGA(glGlobal.RTSGame).GADrive(sDrive).Result = 4 Else glGA(glGlobal.RTSGame).GADrive(sDrive).Result = 5
            If pbp.FumbleTD Then g.NoEndDrive = True
        End If

        ' The fumbler's personal credit is dropped when no fumbler is given, or the recoverer UID
        ' is below 1 and not -1, unless FumbleYdsByOrig is -5 or less. Example: KID 0 with
        ' FumbleYdsByOrig -3 sets Per to 0, leaving only the team count.
        If (Per = 0 Or (KID < 1 And Not KID = -1)) And g.Play.FumbleYdsByOrig > -5 Then Per = 0

        If Per > 0 Then
            i = FindPlayerStatsUID(Per, T)
            SID = g.Players(T).Players(i).StatID
            glGA(glGlobal.RTSGame).GAStats(SID).Data(15) += 1
        End If

        'record the actual fumble
        glGA(glGlobal.RTSGame).GAStats(T).Data(15) += 1

        ' Lost yards are recorded for the fumbler and the team only when FX is 0.
        If g.Play.FX = 0 Then
            'player lost yds
            If Per > 0 Then glGA(glGlobal.RTSGame).GAStats(SID).Data(18) += g.Play.FumbleYdsByOrig
            'team lost yds
            glGA(glGlobal.RTSGame).GAStats(T).Data(18) += g.Play.FumbleYdsByOrig
        End If


        If pbp.FumbleLost Then
            If Per > 0 Then glGA(glGlobal.RTSGame).GAStats(SID).Data(16) += 1
            glGA(glGlobal.RTSGame).GAStats(T).Data(16) += 1
        End If


        ' PlayerWho equals T for a kept fumble, counted in Data(17), and is the other team for a
        ' lost one, counted in Data(90).
        If PlayerWho = T Then
            'recovered
            glGA(glGlobal.RTSGame).GAStats(PlayerWho).Data(17) += 1
        Else
            'opponents
            glGA(glGlobal.RTSGame).GAStats(PlayerWho).Data(90) += 1
        End If

        ' Recovery yards are added for every lost fumble, and for a kept one only when FX is 0.
        If Not T = PlayerWho Or g.Play.FX = 0 Then
            'made it
            glGA(glGlobal.RTSGame).GAStats(PlayerWho).Data(18) += sYds
        End If


        If KID > 0 Then

            ' SID now holds the recoverer's row, which the TD branch below uses.
            i = FindPlayerStatsUID(KID, PlayerWho)
            SID = g.Players(PlayerWho).Players(i).StatID

            If PlayerWho = T Then
                'recovered
                glGA(glGlobal.RTSGame).GAStats(SID).Data(17) += 1
            Else
                'opponents
                glGA(glGlobal.RTSGame).GAStats(SID).Data(90) += 1
            End If

            If Not T = PlayerWho Or g.Play.FX = 0 Then
                'made it
                glGA(glGlobal.RTSGame).GAStats(SID).Data(18) += sYds
            End If

        End If


        ' FumbleSaf gives the score to the team that did not recover, with no scorer, and sets MVP
        ' LastSAF to -1.
        If pbp.FumbleSaf Then
            g.ScoringPts = 9 : g.ScoringTeam = 1 - PlayerWho : g.ScoringUID = 0
            ClearMVP() : glGA(glGlobal.RTSGame).MVP.LastSAF = -1
        End If

        ' A kept fumble recovered by the fumbler never counts a fumble TD here.
        If Not (T = PlayerWho And pbp.FumblePlayer = pbp.FumblePlayerRec) Then
            If pbp.FumbleTD Then
                g.ScoringPts = 3 : g.ScoringTeam = PlayerWho : g.ScoringUID = pbp.FumblePlayerRec

                'player
                If KID > 0 Then
                    glGA(glGlobal.RTSGame).GAStats(SID).Data(19) += 1
                End If

                'team
                glGA(glGlobal.RTSGame).GAStats(PlayerWho).Data(19) += 1

                ClearMVP() : glGA(glGlobal.RTSGame).MVP.LastTD = g.ScoringUID : glGA(glGlobal.RTSGame).MVP.LastDef = True : glGA(glGlobal.RTSGame).MVP.MVPStats(25) = sYds


            End If
        End If


        g = Nothing
    End Sub

End Module
